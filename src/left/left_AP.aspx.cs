/*
 * Picks one measure and one date, then opens ../analyse/AvgPressure.aspx in the main frame with
 * both as query parameters. The list is loaded from measuresetting on first load only, and the
 * button handler checks the date before writing the navigation script.
 */
namespace DataCheck.left
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class left_AP : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.Button Button1;
		protected Controls.Custom.WebCalendar WebCalendar1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!this.IsPostBack)
			{
				WebCalendar1.Value=System.DateTime.Today.Date.ToString().Split(' ')[0];
				initlist();
			}
		}

		private void initlist()
		{
			string strconn=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			DataBase data=new DataBase();
			data.Create_Connection(strconn);

			// Same "01" filter at characters 5 and 6 as left_AB, but sorted by measureid and with
			// no "all" row, so exactly one entry is chosen.
			string sqlStr="select measureid,measurename from measuresetting where substring(measureid,5,2) = '01' order by measureid";
			DataTable dt=data.Get_Data(sqlStr);
			data.Close_Connection();

			DropDownList1.DataSource=dt;
			DropDownList1.DataTextField="measurename";
			DropDownList1.DataValueField="measureid";
			DropDownList1.DataBind();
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
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// Only checks that the text parses as a date; with a single date there is no range to
		/// compare.
		/// </summary>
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
			// Midnight is appended only for the check; the date sent onward is the calendar value
			// alone.
			string time=WebCalendar1.Value.ToString()+" 00:00:00";
			if(!checkdatetime(time))
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			else
			{
				string parameter="measureid="+DropDownList1.SelectedItem.Value.ToString();
				parameter+="&date="+WebCalendar1.Value.ToString();
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/AvgPressure.aspx?"+parameter+"&time="+DateTime.Now.ToString()+"','main');</script>");
			}
		}
	}
}
