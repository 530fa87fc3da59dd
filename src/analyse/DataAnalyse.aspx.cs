/*
 * Builds a pressure report page that shows one chart and one grid. Page_Load reads the "type"
 * query value and picks one of four builders: hourly or daily values for a single measure point,
 * or an hourly or daily comparison across the points listed in the session table "measurelisttbl".
 * Each builder opens a DataBase connection from the DBConn app setting and fetches rows through
 * Business. It reads the pressure unit from app_data_config and flattens the values into
 * comma-separated strings in hidden fields for client-side chart script. It then binds a table to
 * DataGrid1. Missing input or a failure writes a message and stops the request with Response.End.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// The builders fill the hidden fields and labels, and DataGrid1_ItemCreated styles the grid
	/// header that DataBind produces.
	/// </summary>
	public class DataAnalyse : System.Web.UI.Page
	{
		/// <summary>
		/// Title cell, set in Page_Load from the chosen "type".
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		/// <summary>
		/// Shows the measure point name, or a fixed label in the comparison views.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTableCell td_cyd;
		/// <summary>
		/// Shows the time or date range taken from the query values.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTableCell td_rq;
		/// <summary>
		/// Chart values as one comma-separated string; empty entries mark slots with no data so
		/// positions stay aligned with hdn_datainfo.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_data;
		/// <summary>
		/// X-axis labels, one per slot: the hour (0 to 23) or the day of the month.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_datainfo;
		/// <summary>
		/// Series names, one per series, in the same order as the series in hdn_data.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_dataname;
		/// <summary>
		/// Label spacing for the x axis: fixed at 3 for hourly views, derived from the day count
		/// for daily views.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_xinterval;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.HtmlControls.HtmlGenericControl s_unit;
		/// <summary>
		/// Comma-separated series colours read by the chart script.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_color;
	
		/// <summary>
		/// Runs on every request, wired in InitializeComponent.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Response.End stops the request here, so the switch below never sees a null type.
			if(Request["type"] == null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择操作！</span>");
				Response.End();
			}
			// Any value other than "1" to "4" falls back to the hourly pressure view, but without
			// setting the grid width.
			switch(Request["type"])
			{
				case "1":
					DataGrid1.Width = Unit.Parse("500px");
					td_title.InnerText = "时压力曲线";
					hour_pressure();
					break;
				case "2":
					DataGrid1.Width = Unit.Parse("500px");
					td_title.InnerText = "日压力曲线";
					day_pressure();
					break;
				case "3":
					td_title.InnerText = "时对比曲线";
					hour_compare();
					DataGrid1.Width = Unit.Parse("650px");
					break;
				case "4":
					DataGrid1.Width = Unit.Parse("600px");
					td_title.InnerText = "日对比曲线";
					day_compare();
					break;
				default:
					td_title.InnerText = "时压力曲线";
					hour_pressure();
					break;
			}
			
			
		}
		/// <summary>
		/// 时压力曲线
		/// </summary>
		private void hour_pressure()
		{
			// Each builder creates its own connection and closes it at the end of its body.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				// Logs the exception through ErrorProcess, rooted at the folder above this page,
				// before writing the message and ending the request.
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.hour_pressure",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				Business bll=new Business();
				bll.DB=db;
				// measureid is required; Response.End stops execution before the index below is
				// read.
				if(Request["measureid"]==null)
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				string[] id=new String[1];
				id[0]=Request["measureid"].ToString();
				DateTime start,end;
				// "date" holds a date only; appending the times makes the range cover that whole
				// day, from midnight to 23:59:59.
				start=DateTime.Parse(Request["date"].ToString() + " 00:00:00");
				end=DateTime.Parse(Request["date"].ToString() + " 23:59:59");

				DataTable dt=bll.Get_Pressure(id,start,end);
				// The query is expected to return exactly two rows, the standard pressure and the
				// unit, in no fixed order.
				string sql="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
				DataTable dataconfigtb=db.Get_Data(sql);

				double standpress;
				string pressunit;
				// The c_cname of the first row decides which row holds the standard pressure and
				// which holds the unit text.
				if(dataconfigtb.Rows[0][1].ToString()=="标准压力")
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[0][0].ToString());
					pressunit=dataconfigtb.Rows[1][0].ToString();
				}
				else
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[1][0].ToString());
					pressunit=dataconfigtb.Rows[0][0].ToString();
				}
                
				string[] data =new string[3];
				string datainfo="";
				// For midnight to 23:59:59, CompareHour returns 23, so the loop runs for i = 0..23
				// and produces 24 hourly slots.
				int hours=CompareHour(start,end),k=0;
				for(int i=0;i<=hours;i++)
				{
					DateTime date=start.AddHours(i);
					datainfo=datainfo + date.Hour.ToString() + ",";
					int m;
					// The scan starts at k, the last matched row, so this assumes dt is sorted by
					// time; earlier rows are not checked again for later hours.
					for(m=k;m<=dt.Rows.Count-1;m++)
						if(date == DateTime.Parse(dt.Rows[m][1].ToString()))
						{
							data[0]+=dt.Rows[m][2].ToString() + ",";
							data[1]+=dt.Rows[m][3].ToString() + ",";
							data[2]+=dt.Rows[m][4].ToString() + ",";
							k=m;
							break;
						}
					// m reaches Rows.Count only when the inner loop found no row for this hour; an
					// empty entry keeps every series at 24 positions.
					if(m==dt.Rows.Count)
					{
						data[0]+=",";
						data[1]+=",";
						data[2]+=",";     

					}
				}
				// Only the last series loses its trailing comma, so the three series join as
				// "a0,…,a23,b0,…,b23,c0,…,c23", with data[0] and data[1] keeping the commas that
				// separate them.
				data[2]=data[2].Substring(0,data[2].Length-1);
				datainfo=datainfo.Substring(0,datainfo.Length-1);
				hdn_data.Value=data[0] + data[1] + data[2];
				hdn_datainfo.Value=datainfo;
				hdn_dataname.Value="平均值,最大值,最小值";
				hdn_xinterval.Value="3";
				
				hdn_color.Value="#799AE1,#d0b83a,#99c741";
				// Get_Limits returns at least three values; indices 0, 1 and 2 become the script
				// globals max, up and down, and min is fixed at 0.
				double[] limits=bll.Get_Limits(Request["measureid"].ToString());
				Page.RegisterStartupScript("open","<script language=javascript>var max=" + limits[0] + ";var min =0; var up=" + limits[1] + ";var down=" + limits[2] + ";</script>");

				td_rq.InnerText="时间范围：" + Request["date"].ToString() + " 00时 -- " + Request["date"].ToString() + " 23时";   
				td_cyd.InnerText="测压点：" + bll.Get_MeasureName(Request["measureid"].ToString());
				s_unit.InnerText="(" + pressunit + ")";
				// Renames the first five columns of dt for the grid; the loop above reads the same
				// layout: time in column 1 and the three values in columns 2 to 4.
				dt.Columns[0].ColumnName="检测量编号";
				dt.Columns[1].ColumnName="时间";
				dt.Columns[2].ColumnName="平均值";
				dt.Columns[3].ColumnName="最大值";
				dt.Columns[4].ColumnName="最小值";
				DataGrid1.DataSource=dt;
				DataGrid1.DataBind();     

			}
			catch(System.Threading.ThreadAbortException)
			{
				// Response.End above: the request ends as it should, and the abort goes on by itself.
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.hour_pressure",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			db.Close_Connection();
			db=null;
			
		}
		/// <summary>
		/// 日压力曲线
		/// </summary>
		private void day_pressure()
		{
			// Follows the same flow as hour_pressure, but over whole days between starttime and
			// endtime.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.day_pressure",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				Business bll=new Business();
				bll.DB=db;
				if(Request["measureid"]==null)
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				string[] id=new String[1];
				id[0]=Request["measureid"].ToString();
				DateTime start,end;
				start=DateTime.Parse(Request["starttime"].ToString());
				end=DateTime.Parse(Request["endtime"].ToString());

				DataTable dt=bll.Get_DayPressure(id,start,end);
				string sql="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
				DataTable dataconfigtb=db.Get_Data(sql);

				double standpress;
				string pressunit;
				if(dataconfigtb.Rows[0][1].ToString()=="标准压力")
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[0][0].ToString());
					pressunit=dataconfigtb.Rows[1][0].ToString();
				}
				else
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[1][0].ToString());
					pressunit=dataconfigtb.Rows[0][0].ToString();
				}
                
				string[] data =new string[3];
				string datainfo="";
				// From day 1 at 00:00:00 to day 10 at 23:59:59 the span is 9 days and 23:59:59, so
				// CompareDay returns 9 and the loop covers 10 days.
				int days=CompareDay(start,end),k=0;
				for(int i=0;i<=days;i++)
				{
					DateTime date=start.AddDays(i);
					datainfo=datainfo + date.Day.ToString() + ",";
					int m;
					for(m=k;m<=dt.Rows.Count-1;m++)
						if(date == DateTime.Parse(dt.Rows[m][1].ToString()))
						{
							data[0]+=dt.Rows[m][2].ToString() + ",";
							data[1]+=dt.Rows[m][3].ToString() + ",";
							data[2]+=dt.Rows[m][4].ToString() + ",";
							k=m;
							break;
						}
					if(m==dt.Rows.Count)
					{
						data[0]+=",";
						data[1]+=",";
						data[2]+=",";     

					}
				}
				data[2]=data[2].Substring(0,data[2].Length-1);
				datainfo=datainfo.Substring(0,datainfo.Length-1);
				hdn_data.Value=data[0] + data[1] + data[2];
				hdn_datainfo.Value=datainfo;
				hdn_dataname.Value="平均值,最大值,最小值";
				// Integer division: 9 days gives (9-1)/5 = 1, 30 days gives 5, and anything up to
				// 5 days gives 0, which is replaced by 1 on the next line.
				hdn_xinterval.Value=((days-1)/5).ToString();
				if(hdn_xinterval.Value=="0")
					hdn_xinterval.Value="1";				
				hdn_color.Value="#799AE1,#d0b83a,#99c741";
				double[] limits=bll.Get_Limits(Request["measureid"].ToString());
				Page.RegisterStartupScript("open","<script language=javascript>var max=" + limits[0] + ";var min =0; var up=" + limits[1] + ";var down=" + limits[2] + ";</script>");

				td_rq.InnerText="日期范围：" + Request["starttime"].ToString().Replace(" 00:00:00","") + " -- " + Request["endtime"].ToString().Replace(" 23:59:59","");   
				td_cyd.InnerText="测压点：" + bll.Get_MeasureName(Request["measureid"].ToString());
				s_unit.InnerText="(" + pressunit + ")";
				dt.Columns[0].ColumnName="检测量编号";
				dt.Columns[1].ColumnName="日期";
				dt.Columns[2].ColumnName="平均值";
				dt.Columns[3].ColumnName="最大值";
				dt.Columns[4].ColumnName="最小值";
				DataGrid1.DataSource=dt;
				DataGrid1.DataBind();     
			}
			catch(System.Threading.ThreadAbortException)
			{
				// Response.End above: the request ends as it should, and the abort goes on by itself.
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.day_pressure",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			db.Close_Connection();
			db=null;
		}
		/// <summary>
		/// 时对比曲线
		/// </summary>
		private void hour_compare()
		{
			// Builds one hourly series per measure point in the session list, plus a grid with one
			// row per point and one column per hour.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.hour_compare",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				Business bll=new Business();
				bll.DB=db;
				// Both the session list and the date are required; Response.End stops the request
				// otherwise.
				if(Session["measurelisttbl"] == null || Request["date"]==null)
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				// Copy keeps the hour columns added below out of the table stored in the session.
				DataTable measurelist = ((DataTable)Session["measurelisttbl"]).Copy();
				// The ids are taken from the "measureid" column, in row order, and that order
				// matches the series order in dataname and data.
				string[] ids = new string[measurelist.Rows.Count];
				for(int i=0;i<=measurelist.Rows.Count-1;i++)
					ids[i]=measurelist.Rows[i]["measureid"].ToString();
				DateTime start = DateTime.Parse(Request["date"].ToString() + " 00:00:00");
				DateTime end =DateTime.Parse(Request["date"].ToString() + " 23:59:59");
				DataTable dt=bll.Get_HourAP(ids,start,end);
				
				string sql="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
				DataTable dataconfigtb=db.Get_Data(sql);

				double standpress;
				string pressunit;
				if(dataconfigtb.Rows[0][1].ToString()=="标准压力")
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[0][0].ToString());
					pressunit=dataconfigtb.Rows[1][0].ToString();
				}
				else
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[1][0].ToString());
					pressunit=dataconfigtb.Rows[0][0].ToString();
				}
                
				string data="",datainfo="",dataname="";
				int hours=CompareHour(start,end);
				
				int k=0;
				for(int j=0;j<=hours;j++)
				{
					DateTime date=start.AddHours(j);
					datainfo=datainfo + date.Hour.ToString() + ",";
					measurelist.Columns.Add(date.Hour.ToString() + "时");
				}				
				for(int i=0;i<=measurelist.Rows.Count-1;i++)
				{
					dataname+= measurelist.Rows[i][1].ToString() + ",";
					for(int j=0;j<=hours;j++)
					{
						DateTime date=start.AddHours(j);
						measurelist.Rows[i][j+2]="--";
						// Scans all of dt again for each cell, matching on the measure id in
						// column 0 and the timestamp in column 1, so the row order of dt does not
						// matter here.
						for(k=0;k<=dt.Rows.Count-1;k++)
						{
							if(measurelist.Rows[i][0].ToString()==dt.Rows[k][0].ToString() && date == DateTime.Parse(dt.Rows[k][1].ToString()))
							{
								// Rounds to three decimals, so 12.34567 shows as "12.346" in both
								// the grid and the chart.
								measurelist.Rows[i][j+2]=System.Convert.ToString(Math.Round(System.Convert.ToDouble(dt.Rows[k][2].ToString()),3));
								data+=measurelist.Rows[i][j+2].ToString() + ",";
								break;
							}
						}						
						// k equals Rows.Count only when no row matched: the grid keeps "--" and
						// the chart gets an empty entry.
						if(k==dt.Rows.Count)
						{
							data+=",";    							
						}
					}
				}
				// data is point-major: all 24 hours of the first point, then of the next; one
				// trailing comma is removed from the whole string.
				data=data.Substring(0,data.Length-1);
				datainfo=datainfo.Substring(0,datainfo.Length-1);
				dataname=dataname.Substring(0,dataname.Length-1);
				hdn_data.Value=data;
				hdn_datainfo.Value=datainfo;
				hdn_dataname.Value=dataname;
				hdn_xinterval.Value="3";
				// Twelve colours are set first; for 24 ids, 24/12 = 2, so the loop runs once and
				// adds the list a second time, and for 13 ids it does not run.
				hdn_color.Value="#d0b83a,#99c741,#00BFFF,#ff9e00,#799AE1,#99c741,#FFC0CB,#008B8B,#c27f34,#FFDEAD,#00FA9A,#ff2222";
				for(int i=1;i<ids.Length/12;i++)
				{
					hdn_color.Value+="#d0b83a,#99c741,#00BFFF,#ff9e00,#799AE1,#99c741,#FFC0CB,#008B8B,#c27f34,#FFDEAD,#00FA9A,#ff2222";
				}
				// This Get_Limits overload takes the whole id array and returns max, up and down
				// in indices 0 to 2.
				double[] limits=bll.Get_Limits(ids);
				Page.RegisterStartupScript("open","<script language=javascript>var max=" + limits[0] + ";var min =0; var up=" + limits[1] + ";var down=" + limits[2] + ";</script>");
				td_cyd.InnerText="相关测压点";   
				td_rq.InnerText="时间范围：" + Request["date"].ToString() + " 00时 -- " + Request["date"].ToString() + " 23时";   
				s_unit.InnerText="(" + pressunit + ")";
				measurelist.Columns[0].ColumnName="编号";
				measurelist.Columns[1].ColumnName="名称";
				DataGrid1.DataSource=measurelist;
				DataGrid1.DataBind();     
				
			}
			catch(System.Threading.ThreadAbortException)
			{
				// Response.End above: the request ends as it should, and the abort goes on by itself.
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.hour_compare",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			db.Close_Connection();
			db=null;
		}
		/// <summary>
		/// 日对比曲线
		/// </summary>
		private void day_compare()
		{
			// Daily counterpart of hour_compare; here only the session list is checked before
			// starttime and endtime are parsed.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.day_compare",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				Business bll=new Business();
				bll.DB=db;
				if(Session["measurelisttbl"] == null)
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				DataTable measurelist = ((DataTable)Session["measurelisttbl"]).Copy();
				string[] ids = new string[measurelist.Rows.Count];
				for(int i=0;i<=measurelist.Rows.Count-1;i++)
					ids[i]=measurelist.Rows[i]["measureid"].ToString();
				DateTime start = DateTime.Parse(Request["starttime"].ToString());
				DateTime end =DateTime.Parse(Request["endtime"].ToString());
				DataTable dt=bll.Get_DayAP(ids,start,end);
				
				string sql="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
				DataTable dataconfigtb=db.Get_Data(sql);

				double standpress;
				string pressunit;
				if(dataconfigtb.Rows[0][1].ToString()=="标准压力")
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[0][0].ToString());
					pressunit=dataconfigtb.Rows[1][0].ToString();
				}
				else
				{
					standpress=System.Convert.ToDouble(dataconfigtb.Rows[1][0].ToString());
					pressunit=dataconfigtb.Rows[0][0].ToString();
				}
                
				string data="",datainfo="",dataname="";
				int days=CompareDay(start,end);
				int k=0;
				for(int j=0;j<=days;j++)
				{
					DateTime date=start.AddDays(j);
					datainfo=datainfo + date.Day.ToString() + ",";
					// Column headers use the "MM-dd" format, a two-digit month and day, while the
					// chart labels use only the day of the month.
					measurelist.Columns.Add(date.ToString("MM-dd"));
				}				
				for(int i=0;i<=measurelist.Rows.Count-1;i++)
				{
					dataname+= measurelist.Rows[i][1].ToString() + ",";
					for(int j=0;j<=days;j++)
					{
						DateTime date=start.AddDays(j);
						measurelist.Rows[i][j+2]="--";
						// Each value is matched on measure id and on the day slot start plus j
						// days, so the stored row times must equal those slot times.
						for(k=0;k<=dt.Rows.Count-1;k++)
						{
							if(measurelist.Rows[i][0].ToString()==dt.Rows[k][0].ToString() && date == DateTime.Parse(dt.Rows[k][1].ToString()))
							{
								measurelist.Rows[i][j+2]=System.Convert.ToString(Math.Round(System.Convert.ToDouble(dt.Rows[k][2].ToString()),3));
								data+=measurelist.Rows[i][j+2].ToString() + ",";
								break;
							}
						}						
						if(k==dt.Rows.Count)
						{
							data+=",";    							
						}
					}
				}
				data=data.Substring(0,data.Length-1);
				datainfo=datainfo.Substring(0,datainfo.Length-1);
				dataname=dataname.Substring(0,dataname.Length-1);
				hdn_data.Value=data;
				hdn_datainfo.Value=datainfo;
				hdn_dataname.Value=dataname;
				// Same label-spacing rule as day_pressure: (days-1)/5, with 0 raised to 1.
				hdn_xinterval.Value=((days-1)/5).ToString();
				if(hdn_xinterval.Value=="0")
					hdn_xinterval.Value="1";				
				hdn_color.Value="#d0b83a,#99c741,#00BFFF,#ff9e00,#799AE1,#99c741,#FFC0CB,#008B8B,#c27f34,#FFDEAD,#00FA9A,#ff2222";
				for(int i=1;i<ids.Length/12;i++)
				{
					hdn_color.Value+="#d0b83a,#99c741,#00BFFF,#ff9e00,#799AE1,#99c741,#FFC0CB,#008B8B,#c27f34,#FFDEAD,#00FA9A,#ff2222";
				}
				double[] limits=bll.Get_Limits(ids);
				Page.RegisterStartupScript("open","<script language=javascript>var max=" + limits[0] + ";var min =0; var up=" + limits[1] + ";var down=" + limits[2] + ";</script>");
				td_cyd.InnerText="相关测压点";   
				td_rq.InnerText="时间范围：" + Request["starttime"].ToString().Replace(" 00:00:00","") + " -- " + Request["endtime"].ToString().Replace(" 23:59:59","");   
				s_unit.InnerText="(" + pressunit + ")";
				measurelist.Columns[0].ColumnName="编号";
				measurelist.Columns[1].ColumnName="名称";
				DataGrid1.DataSource=measurelist;
				DataGrid1.DataBind();     
				
			}
			catch(System.Threading.ThreadAbortException)
			{
				// Response.End above: the request ends as it should, and the abort goes on by itself.
			}
			catch(Exception e)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.DataAnalyse.day_compare",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			db.Close_Connection();
			db=null;
		}
		
		/// <summary>
		/// 计算日期相差小时数
		/// </summary>
		private int CompareHour(DateTime starttime,DateTime endtime)
		{
			// Total whole hours: minutes and seconds are dropped, so a span of 23:59:59 gives 23.
			TimeSpan ts=endtime-starttime;
			return ts.Hours+ts.Days*24;
		}
		/// <summary>
		/// 计算日期相差天数
		/// </summary>
		private int CompareDay(DateTime starttime,DateTime endtime)
		{
			// Whole days only; the remaining hours are dropped.
			return (endtime-starttime).Days;
		}

        /// <summary>
        /// The Load and ItemCreated handlers must be wired in InitializeComponent before
        /// base.OnInit runs.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            // CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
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
		/// Runs for each grid row as DataBind creates it; only the header row is changed.
		/// </summary>
		private void DataGrid1_ItemCreated(object sender, DataGridItemEventArgs e)
		{
			switch(e.Item.ItemType)
			{
				case ListItemType.Header:
					// Grid columns are generated from the bound table, so there is one header cell
					// per column, and each gets the td_top class and no wrapping.
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
					{
                        e.Item.Cells[i].Attributes.Add("class", "td_top");
						e.Item.Cells[i].Wrap =false;
					}
					break;
			}				
		}
	}
}
