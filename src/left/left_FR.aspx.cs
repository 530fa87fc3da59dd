/*
 * Builds a query panel that sends a terminal, a date-and-hour range, a run type and a statistic
 * type to FluxReport.aspx in the frame named main. On first load, Page_Load seeds both calendars
 * with today and initpage fills the hour lists and the terminal list. Postbacks do not refill
 * them. RadioButtonList1 shows or hides the hour rows. Button1_Click assembles start and end
 * timestamps and checks them with checkdatetime. Only when they pass does it open the report with
 * the choices as query parameters.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.left
{
	/// <summary>
	/// left_FR 的摘要说明。
	/// </summary>
	public class left_FR : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.DropDownList DropDownList4;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_type_name;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_type_value;	
		protected System.Web.UI.WebControls.Button Button1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			
			if(!IsPostBack)
			{
				// ToString gives the date and the time separated by a space, and Split() with no
				// argument breaks on whitespace. Index 0 therefore keeps only the text before the
				// first space, which is the date part in cultures that print the date first.
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
				Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
				initpage();
			}
		}
		private void initpage()
		{
			// Adds 24 entries, 0 through 23, whose text is the bare hour number that Button1_Click
			// later splices into the timestamps.
			for(int i=0;i<=23;i++)
			{
				this.DropDownList1.Items.Add(i.ToString());
				this.DropDownList2.Items.Add(i.ToString());
			}
			this.DropDownList1.SelectedIndex=0;
			// The defaults cover a whole day: hour 0 becomes 0:00:00 and hour 23 becomes 23:59:59.
			this.DropDownList2.SelectedIndex=23;

				DataBase mydb=null;
				try
				{
					//连接数据库，从表中获取数据
					string tablename,strcon;
					DataTable dt;
					strcon=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
					
					mydb=new DataBase();
					mydb.Create_Connection(strcon);

					tablename="terminalsetting";
					string sql;
					// Lists terminals by termid and leaves out rows whose mobileno is either
					// listed value. termname is shown and termid is posted back.
					sql = "select termid,termname from "+tablename+" where mobileno not in ('10000000000','20000000000') order by termid";

					dt=mydb.Get_Data(sql);
					this.DropDownList4.DataSource = dt;
					this.DropDownList4.DataTextField = "termname";
					this.DropDownList4.DataValueField = "termid";
					this.DropDownList4.DataBind();
				}
				catch(Exception ex)
				{
					//创建错误日志信息
					Error.ErrorProcess myerror=new Error.ErrorProcess(this.Server.MapPath(@"..\"));
					myerror.Add("DataCheck.analyse.left_FR.initpage",ex.ToString());
					Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
					// Response.End unwinds the request after the log entry and message, and the
					// finally block still runs and closes the connection.
					Response.End();
				}
				finally
				{
					// mydb is still null if the failure came before the constructor finished.
					if(mydb!=null)
						mydb.Close_Connection();
					mydb = null;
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.RadioButtonList1.SelectedIndexChanged += new System.EventHandler(this.RadioButtonList1_SelectedIndexChanged);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			

		}
		#endregion


		//选择运行还是停止 显示或隐藏运行类型
		private void RadioButtonList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 0 shows the hour selectors and any other index hides them. Button1_Click still
			// reads both hour lists either way.
			if(this.RadioButtonList1.SelectedIndex==0)
			{
				this.tr_type_name.Visible=true;
				this.tr_type_value.Visible=true;
				this.DropDownList1.Visible=true;
				this.DropDownList2.Visible=true;
			}
			else
			{
				this.tr_type_name.Visible=false;
				this.tr_type_value.Visible=false;
				this.DropDownList1.Visible=false;
				this.DropDownList2.Visible=false;
			}
		}



	
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string starttime,endtime;
			// With hour 5 the start becomes "<date> 5:00:00". With end hour 23 the end becomes
			// "<date> 23:59:59", so the end hour is inclusive.
			starttime=Webcalendar1.Value.ToString()+" "+this.DropDownList1.SelectedItem.Text.ToString()+":00:00";
			endtime=Webcalendar2.Value.ToString()+" "+this.DropDownList2.SelectedItem.Text.ToString()+":59:59";
			if(!checkdatetime(starttime,endtime))
			{
				// On a bad range it writes the error into the main frame and returns without
				// opening a report.
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
				return;
			}
			string param="";
			param="termid="+HttpUtility.UrlEncode(this.DropDownList4.SelectedItem.Value.ToString());
			param=param+"&starttime="+HttpUtility.UrlEncode(starttime);
			param=param+"&endtime="+HttpUtility.UrlEncode(endtime);
			// type and stattype are sent as item positions, not values, so reordering those items
			// changes what the report receives.
			param=param+"&type="+this.RadioButtonList1.SelectedIndex.ToString();
			param=param+"&stattype="+this.Dropdownlist3.SelectedIndex.ToString();
			// timeid appends the current time so each opened URL differs from the previous one.
			this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/FluxReport.aspx?"+param+"&timeid="+DateTime.Now.ToString()+"','main');</script>");
	
			return;
		}
		/// <summary>
		/// Returns true only when both strings parse and start is not after end. Any parse
		/// exception yields false.
		/// </summary>
		private bool checkdatetime(string starttime,string endtime)
		{
			bool ret=false;
			try
			{
				DateTime starttime1,endtime1;
				starttime1=System.DateTime.Parse(starttime);
				endtime1=System.DateTime.Parse(endtime);
				if(starttime1 <=endtime1)
				{
					ret=true;
				}
			}
			catch
			{
				ret=false;
			}
			return ret;
		}

	}
}
