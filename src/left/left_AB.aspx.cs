/*
 * Gathers a date range with hour bounds, one measure id or "all", and a radio choice, then has the
 * browser open ../analyse/AbnormityInfo.aspx in the frame named main. On first load it sets both
 * calendars to today, fills the hour lists and loads the measure list from the measuresetting
 * table. The button handler builds start and end timestamps, checks them with checkdatetime, and
 * on success registers a startup script that navigates the main frame with the choices in its
 * query string.
 */
namespace DataCheck.left
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class left_AB : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList DropDownList3;
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				// Today's date is turned into text with the server culture and cut at the first
				// space, leaving only the date part when that culture writes date, a space, then
				// the time.
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split(' ')[0];
				Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split(' ')[0];
				initlist();
			}
		}

		private void initlist()
		{
			// Hours 0 through 23 go into both lists as text; the start list defaults to 0 and the
			// end list to 23, so the default range covers whole days.
			for(int i=0;i<=23;i++)
			{
				DropDownList1.Items.Add(i.ToString());
				DropDownList2.Items.Add(i.ToString());
			}
			DropDownList1.SelectedIndex=0;
			DropDownList2.SelectedIndex=23;

			DataBase data=new DataBase();
			try
			{
				string strconn=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
				data.Create_Connection(strconn);
				// Only rows whose measureid has "01" at characters 5 and 6 are listed (SQL
				// substring counts from 1), ordered by groupid.
				string sqlStr="select measureid,measurename from measuresetting where substring(measureid,5,2) = '01' order by groupid";
				DataTable dt=data.Get_Data(sqlStr);
				// A first row with value "all" is inserted at index 0, ahead of the individual
				// entries; that value is later sent through unchanged as measureid.
				DataRow dr=dt.NewRow();
				dr[0]="all";
				dr[1]="所有测压点";
				dt.Rows.InsertAt(dr,0);
				DropDownList3.DataSource=dt;
				DropDownList3.DataTextField="measurename";
				DropDownList3.DataValueField="measureid";
				DropDownList3.DataBind();
				data.Close_Connection();
				data=null;
			}
			catch(Exception f)
			{
				// On any failure the exception is logged through ErrorProcess rooted at the parent
				// folder, an error message is written to the response, and Response.End stops the
				// request.
				Error.ErrorProcess error=new Error.ErrorProcess(Server.MapPath("..\\"));
				error.Add("DataCheck.analyse.left_AB.initlist",f.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				data.Close_Connection();
				Response.End();
			}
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

		private bool checkdatetime(string starttime,string endtime)
		{
			bool result=false;
			try
			{
				// Both strings must parse and the start must not be after the end; a parse error
				// returns false instead of throwing.
				DateTime st=DateTime.Parse(starttime);
				DateTime et=DateTime.Parse(endtime);
				if(st<=et)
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
			// The start is pinned to the first second of its hour and the end to the last, so
			// hours 0 and 23 give ":00:00" at hour 0 through ":59:59" at hour 23.
			string starttime=Webcalendar1.Value.ToString()+" "+DropDownList1.SelectedItem.Text.ToString()+":00:00";
			string endttime=Webcalendar2.Value.ToString()+" "+DropDownList2.SelectedItem.Text.ToString()+":59:59";
			// On bad input the script clears the document of the main frame, two frames up, and
			// writes the error message there.
			if(!checkdatetime(starttime,endttime))
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			else
			{
				// Type is the radio list's selected index, -1 if none is chosen; time appends the
				// current server time so that each request URL differs from the last.
				string parameter="measureid="+DropDownList3.SelectedItem.Value.ToString();
				parameter+="&starttime="+Webcalendar1.Value.ToString()+" "+DropDownList1.SelectedItem.Text.ToString()+":00:00";
				parameter+="&endtime="+Webcalendar2.Value.ToString()+" "+DropDownList2.SelectedItem.Text.ToString()+":59:59";
				parameter+="&type="+RadioButtonList1.SelectedIndex.ToString();
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/AbnormityInfo.aspx?"+parameter+"&time="+DateTime.Now.ToString()+"','main');</script>");
			}
		}
	}
}
