/*
 * Offers option 0, which sends no dates, and option 1, which sends a one-day range, and opens
 * ../analyse/realtimemap.aspx in the main frame with the matching parameters; a second button
 * switches to a map selection page. The calendar is enabled only for option 1, and Page_Load
 * reapplies that rule on every postback as well as in the change handler, so the calendar state
 * follows the selection even when the change event does not fire.
 */
namespace DataCheck.left
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class left_AR : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{
				// First load starts on option 0 with the calendar disabled but already set to
				// today.
				Webcalendar1.Enabled=false;
				RadioButtonList1.SelectedIndex=0;
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split(' ')[0];
			}
			else
			{
				if(this.RadioButtonList1.SelectedIndex==0)
					Webcalendar1.Enabled=false;
				else
					Webcalendar1.Enabled=true;
			}
		}

		private void RadioButtonList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(this.RadioButtonList1.SelectedIndex==0)
				Webcalendar1.Enabled=false;
			else
				Webcalendar1.Enabled=true;
		}

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.RadioButtonList1.SelectedIndexChanged += new System.EventHandler(this.RadioButtonList1_SelectedIndexChanged);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private bool checkdatetime(string time)
		{
			bool result=false;
			try
			{
				DateTime dt=DateTime.Parse(time);
				result=true;
			}
			catch
			{
				result=false;
			}
			return result;
		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			// The calendar date is checked even when option 0 is selected, although it is not sent
			// in that case.
			string time=Webcalendar1.Value.ToString()+" 00:00:00";
			if(!checkdatetime(time))
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			else
			{
				// regionid is read from the request and URL-encoded before it goes into the
				// script; when absent, UrlEncode returns null and the parameter is sent empty.
				string regionid=HttpUtility.UrlEncode(Request["regionid"]);
				string parameter;
				// Option 1 sends the chosen day from 00:00:00 to 23:59:59.
				if(this.RadioButtonList1.SelectedIndex==0)
					parameter="type=0&regionid="+regionid;
				else
					parameter="regionid="+regionid+"&type=1&starttime="+Webcalendar1.Value.ToString()+" 00:00:00&endtime="+Webcalendar1.Value.ToString()+" 23:59:59";
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/realtimemap.aspx?"+parameter+"&time="+DateTime.Now.ToString()+"','main');</script>");
			}
		}

		private void Button2_Click(object sender, System.EventArgs e)
		{
			// Loads the map selection page into main and replaces this left frame with
			// left_ms.aspx through the _self target.
			this.Page.RegisterStartupScript("open","<script language=javascript>window.open('../analyse/mapselect.aspx','main');window.open('left_ms.aspx','_self');</script>");
		}
	}
}
