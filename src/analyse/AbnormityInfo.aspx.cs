/*
 * Shows one report of abnormal readings for a measuring point over a time range. The report type
 * comes from the query string, and it is drawn in a data grid with a title, a time-range line and
 * a point-name line. Page_Load checks the query parameters and then hands over to createchart.
 * createchart opens a DataBase connection and lets a Business object run the query chosen by type.
 * Any connection or query failure is logged through ErrorProcess, and the response ends with a red
 * message.
 */
using System;
using System.Data;
using System.Drawing.Drawing2D;
using System.Configuration;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// AbnormityInfo 的摘要说明。
	/// </summary>
	public class AbnormityInfo : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measure;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
	
		/// <summary>
		/// Only the first GET builds the report; if any of measureid, starttime, endtime or type is
		/// missing, the response ends with an empty page.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{
				if(Request["measureid"] == null || Request["starttime"] == null || Request["endtime"] == null || Request["type"]==null)
				{
					if(Request["measureid"]==null)
						Response.End();
					Response.End();
				}
				else
				{
					createchart();
				}
			}
		}
		private void createchart()
		{
			DataBase dbobj = new DataBase();
			// The connection string is read from the DBConn application setting on each call.
			string strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AbnormityInfo.createchart",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				// Response.End stops the request here, so the query block below never runs without
				// a connection.
				Response.End();
			}
			DataTable dt;
			
			try
			{
				Business mybiz = new Business();
				mybiz.DB = dbobj;
				
				// A starttime or endtime that DateTime.Parse rejects throws into the catch below,
				// which logs it and shows the generic error.
				DateTime starttime = DateTime.Parse(Request["starttime"].ToString());
				DateTime endtime = DateTime.Parse(Request["endtime"].ToString());
				
				switch(Request["type"])
				{
					case "0":
						dt = mybiz.Get_OutPressure(Request["measureid"].ToString() ,starttime ,endtime);
						td_title.InnerText = "越界数据表";
						break;
					case "1":
						dt = mybiz.Get_BreakPressure(Request["measureid"].ToString(),starttime,endtime);
						td_title.InnerText = "突变数据表";
						break;
					case "2":
						dt = mybiz.Get_VoltageAlert(Request["measureid"].ToString(),starttime,endtime);
						td_title.InnerText = "电池电压表";
						break;
					// Any type other than "1" or "2", including "0", gets the same out-of-range
					// query and title.
					default:
						dt = mybiz.Get_OutPressure(Request["measureid"].ToString(),starttime,endtime);
						td_title.InnerText = "越界数据表";
						break;
				}
				
				// Each raw time string loses its last six characters before "时" is added, so a
				// value ending in ":00:00" is cut back to the hour; a string shorter than six
				// characters makes Substring throw into the catch.
				td_datetime.InnerText = "时间范围：" + Request["starttime"].ToString().Substring(0,Request["starttime"].ToString().Length-6) + "时 -- " + Request["endtime"].ToString().Substring(0,Request["endtime"].ToString().Length-6) + "时";
				// The literal measureid "all" skips the name lookup and shows a fixed all-points
				// label.
				if(Request["measureid"]=="all")
					td_measure.InnerText = "测压点：所有测压点";
				else
					td_measure.InnerText = "测压点：" + mybiz.Get_MeasureName(Request["measureid"].ToString());
				//绑定数据
				DataGrid1.DataSource = dt;
				DataGrid1.DataBind();
				dbobj.Close_Connection();
			}
			catch(Exception ex) 
			{
				// The connection is closed on failure as well before the error is logged and the
				// response ends.
				dbobj.Close_Connection();
				Error.ErrorProcess errorobj= new Error.ErrorProcess(Server.MapPath("..\\"));
				errorobj.Add("DataCheck.analyse.AbnormityInfo.createchart",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			dbobj = null;
		}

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
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		/// <summary>
		/// Styles header cells only, giving each one the td_top class and turning off wrapping;
		/// item and other rows are left as built.
		/// </summary>
		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			switch ( e.Item.ItemType )
			{
				case ListItemType.Header:
					for(int i=0;i<e.Item.Cells.Count;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						e.Item.Cells[i].Wrap = false;
					}
					break;
				default:
					break;
			}
		}
	}
}
