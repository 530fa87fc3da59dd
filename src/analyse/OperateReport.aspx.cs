/*
 * Builds a trend report for one or several selected measures over a requested time range, shown
 * either as a line chart or as a paged grid. The first request reads the selected measures from
 * session and runs oneterm or multterm. These query readings, alert rows, limits and the sampling
 * cycle, then store the prepared tables and chart settings under session keys prefixed "or_".
 * viewchart and the button and grid handlers read those session values, so later postbacks redraw
 * without querying again. A timeid saved on first load must match on every postback, otherwise the
 * page reports itself expired.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// Summary description for OperateReport.
	/// </summary>
	public class OperateReport : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_chart;
		protected System.Web.UI.HtmlControls.HtmlGenericControl div_chart;
		protected Controls.Custom.ChartPolineReport Chat1;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_table;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_termname;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measurename;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_unit;
		protected System.Web.UI.WebControls.Label OR_lab_count;
		protected System.Web.UI.WebControls.Label OR_lab_position;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Response.End aborts the request, so the checks below run only when a report type was
			// supplied.
			if(Request["type"]==null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
				Response.End();
			}
			// or_listtbl holds the selected measures, one row per measure with measureid,
			// measurename and c_unit; both builders need at least one row.
			if(Session["or_listtbl"]==null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
				Response.End();
			}
			else if(((DataTable)Session["or_listtbl"]).Rows.Count==0)
			{
				Response.Write("<span style='font-size:9pt;color:red'>该站点没有设置选择对应的检测量！</span>");
				Response.End();
			}
			if(!IsPostBack)
			{
				// Saves this request's timeid so each postback can be matched to the report build;
				// a newer build in the same session overwrites it.
				Session["or_timeid"] = Request["timeid"];
				createreport();
			}
			else
			{
				// A mismatch means the session now holds data from another report request, so the
				// stored tables are not reused for this page.
				if((string)Session["or_timeid"]!=Request["timeid"].ToString())
				{
					Response.Write("<span style='font-size:9pt;color:red'>页面已经过期，请重新操作！</span>");
					Response.End();
				}
				// Rebuilds only when the grid table is missing from session; otherwise the
				// postback reuses the stored data.
				if(Session["or_viewdt"]==null)
					createreport();			
			}
		}
		/// <summary>
		/// Dispatches on type: "0" builds a single-measure report, "1" a multi-measure one, and any
		/// other value builds nothing, leaving viewchart to read whatever the session already
		/// holds. The page then opens in chart mode, and the button text set here is the state that
		/// Button1_Click toggles on.
		/// </summary>
		private void createreport()
		{
			DataTable dt = new DataTable();
			switch(Request["type"])
			{
				case "0":   //单检测量
					oneterm();
					break;
				case "1":		//多检测量
					multterm();
					break;
			}
			tr_chart.Visible=true;
			tr_table.Visible=false;
			viewchart();
			Button1.Text="显示数据表";
		}

		/// <summary>
		/// 处理单检测量情况
		/// </summary>
		private void oneterm()
		{
			// Connects and loads the selected measure's readings, over-range alerts and break
			// alerts for the period. It snaps faulty-status readings onto the sampling grid, works
			// out the chart maximum and stores everything in session for viewchart and the grid. A
			// failed connection ends the response at once.
			Error.ErrorProcess errs;
			DataBase db = new DataBase();
			bool error = false;
			string connMain = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connMain);
			}
			catch(Exception ex)
			{
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.operatereport.oneterm()",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			
			Business business = null;
			try
			{
				business = new Business();
				business.DB = db;
				DataTable dt = (DataTable)Session["or_listtbl"];
				// Only the first row of or_listtbl is used; further selected measures are ignored
				// in this mode.
				string measureid = dt.Rows[0]["measureid"].ToString();
				string measurename = dt.Rows[0]["measurename"].ToString();
				string unit = dt.Rows[0]["c_unit"].ToString();

				DateTime starttime = DateTime.Parse(Request["starttime"]);
				DateTime endtime = DateTime.Parse(Request["endtime"]);

				string[] measureids = new string[]{measureid};
				// dtSource is read by column position: 0 measure id, 1 collection time, 2 value, 3
				// a status flag where "1" marks a reading taken during a communication fault.
				DataTable dtSource = business.Get_PressureDetails(measureids,starttime,endtime);

				string sql = "select measureid,colldatetime,n_num from measureoutalert where measureid='" + SqlText(measureid) +
					"' and colldatetime between '" + starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.ToString("yyyy-MM-dd HH:mm:ss") + 
					"' order by measureid,colldatetime";
				DataTable dtOut = db.Get_Data(sql);

				sql = "select measureid,collstarttime,n_startnum,collendtime,n_endnum from measurebreakalert where measureid='" + SqlText(measureid) +
					"' and collendtime between '" + starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.ToString("yyyy-MM-dd HH:mm:ss") + 
					"' order by measureid,collstarttime";
				DataTable dtBreak = db.Get_Data(sql);

				// Limits is indexed as 0 maximum, 1 upper line, 2 lower line, matching or_max,
				// or_up and or_down below; a maximum of zero means none is configured, and it is
				// then computed from the data.
				double[] Limits = business.Get_Limits(measureids);
				sql = "select name from datatype_config where id='" + SqlText(Request["datatype"]) + "'";
				DataTable dt_name = db.Get_Data(sql);

				string _MeasureTypeName = dt_name.Rows[0][0].ToString();

				#region 数据的处理,很重要，处理后按规定的采样周期补全数据，没有数据的地方补为空值，以方便折线图按时间段读取
				/*
					 处理后数据
				   时间    数值
				   10:00   100    //10:00和10:20时之间时通讯正常 
				*/
				int iCycle = business.Get_CollCycle(measureids);
				if(iCycle<=0)
					throw new Exception("获取检测量的采样周期错误！");
				if(Request["datatype"]=="06")
					iCycle=3600;//实时数据，把采样周期设为1小时
				int iCount = CollCount(starttime,endtime,iCycle);//得到预计的数据量
				int i=0;
				DataTable dt_chart = new DataTable();
				dt_chart.Columns.Add("measureid");
				dt_chart.Columns.Add("colldatetime");
				dt_chart.Columns.Add("n_num");
			
				string tempid="";
				double maxValue=0;
				// Walks dtSource once with index i; each outer pass handles one run of rows
				// sharing a measure id and restarts the grid cursor temptime at starttime. Normal
				// rows keep their own timestamp. A faulty row is stored at the grid slot that
				// contains it: with starttime 10:00 and a 300 s cycle, a row at 10:07 first moves
				// temptime to 10:05, falls in [10:05, 10:10), is stored as 10:05, and temptime
				// becomes 10:10.
				while(i<dtSource.Rows.Count && dtSource.Rows.Count>0)
				{
					tempid = dtSource.Rows[i][0].ToString();
					DateTime temptime=starttime;
					int m=0;
					while(i<dtSource.Rows.Count)
					{
						if(tempid!=dtSource.Rows[i][0].ToString())
							break;//如果出现一个检测量在该时间段内的数据量不同则退出时间顺序重算
						if(i<dtSource.Rows.Count && dtSource.Rows[i][3].ToString()!="1")	//通讯正常
						{
							DataRow dr=dt_chart.NewRow();
							dr[0]=measureid;
							dr[1]=DateTime.Parse(dtSource.Rows[i][1].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
							dr[2]=dtSource.Rows[i][2].ToString();
							// While no maximum is configured, maxValue tracks the rounded-up
							// largest charted value, e.g. 12.3 raises it to 13.
							if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
								maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
							dt_chart.Rows.Add(dr);
							i++;
						}
						else //通讯异常时把开始结束时间之间的空数据补上
						{
							// Once the grid cursor reaches endtime, remaining faulty rows are
							// dropped without being charted.
							if(temptime>=endtime)//如果大于结束时间则和算
								i++;
							else if(i<dtSource.Rows.Count)
							{
								DateTime colltime = DateTime.Parse(dtSource.Rows[i][1].ToString());
								if(temptime<=colltime && colltime<temptime.AddSeconds(iCycle))
								{
									DataRow dr=dt_chart.NewRow();
									dr[0]=measureid;
									dr[1]=temptime.ToString("yyyy-MM-dd HH:mm:ss");
									dr[2]=dtSource.Rows[i][2].ToString();
									if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
										maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
									dt_chart.Rows.Add(dr);
									i++;
									temptime=temptime.AddSeconds(iCycle);
								}
								else
								{
									// A faulty row earlier than the cursor is skipped, because its
									// slot has already been passed.
									if(temptime>colltime)
										i++;
									else
										temptime=temptime.AddSeconds(iCycle);
								}
							}
							else
								temptime=temptime.AddSeconds(iCycle);
						}
					}
				}
				// The grid copy drops the measure id column and renames the remaining two to the
				// time and value headings shown in the table.
				DataTable dt_view = dt_chart.Copy();
				dt_view.Columns.RemoveAt(0);
				dt_view.Columns[0].ColumnName="时间";
				dt_view.Columns[1].ColumnName="数值";
				#endregion 
				
				// Without a configured maximum, the chart top becomes the largest rounded-up value
				// among readings, over-range alerts and break start and end values, so every
				// plotted point and alert mark stays within range.
				if(Limits[0]==0)
				{
					Limits[0]=maxValue;
					for(i=0;i<=dtOut.Rows.Count-1;i++)
						if(Limits[0]<double.Parse(dtOut.Rows[i]["n_num"].ToString()))
							Limits[0]=Math.Ceiling(double.Parse(dtOut.Rows[i]["n_num"].ToString()));
					for(i=0;i<=dtBreak.Rows.Count-1;i++)
					{
						if(Limits[0]<double.Parse(dtBreak.Rows[i]["n_startnum"].ToString()))
							Limits[0]=Math.Ceiling(double.Parse(dtBreak.Rows[i]["n_startnum"].ToString()));
						if(Limits[0]<double.Parse(dtBreak.Rows[i]["n_endnum"].ToString()))
							Limits[0]=Math.Ceiling(double.Parse(dtBreak.Rows[i]["n_endnum"].ToString()));
					}
				}
				td_termname.InnerHtml="检测量: " + measurename;
				td_measurename.InnerHtml = "检测量类别: "+ _MeasureTypeName;
				td_unit.InnerHtml = "单位: " + unit;
				td_datetime.InnerHtml="时间:" + starttime.ToString("yyyy-MM-dd") + " -- "  + endtime.ToString("yyyy-MM-dd");
				Session["or_max"] = Limits[0];
				Session["or_up"] = Limits [1];
				Session["or_down"] = Limits [2];
				Session["or_starttime"] = starttime;
				// Adding one second keeps a point stamped exactly at endtime inside the chart
				// range.
				Session["or_endtime"] = endtime.AddSeconds(1);
				Session["or_sourcedt"] = dt_chart;
				Session["or_outdt"] = dtOut;
				Session["or_breakdt"] = dtBreak;
				// or_namedt is a copy, so appending the unit to each measurename for chart labels
				// leaves or_listtbl unchanged.
				Session["or_namedt"] = dt.Copy();
				foreach(DataRow dr in ((DataTable)Session["or_namedt"]).Rows)
				{
					dr["measurename"] = dr["measurename"].ToString() + dr["c_unit"].ToString();
				}
				// Page_Load rebuilds on postback whenever this key is missing, so it is set only
				// after every other value is in place.
				Session["or_viewdt"] = dt_view;
				

				db.Close_Connection();
				db=null;
				business=null;   

			}
			catch(Exception ex)
			{
				db.Close_Connection();
				db=null;
				business=null;   
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.operatereport.oneterm",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				error=true;
			}
			// Ending here, outside the try, keeps the ThreadAbortException raised by Response.End
			// from being caught and logged as a runtime error.
			if(error) Response.End();

		}

		/// <summary>
		/// 处理多项检测情况
		/// </summary>
		private void multterm()
		{
			// Builds the multi-measure report with one chart series and one grid column per
			// selected measure, using a single set of limits and one cycle for all of them. No
			// alert tables are loaded here, so empty tables are stored for the chart and the upper
			// and lower lines are zero.
			Error.ErrorProcess errs;
			DataBase db = new DataBase();
			bool error = false;
			string connMain = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connMain);
			}
			catch(Exception ex)
			{
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.operatereport.multerm()",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			Business business = null;
			try
			{
				business = new Business();
				business.DB = db;
				DataTable dt = (DataTable)Session["or_listtbl"];
				string[] s_termid;		              //检测量的编号
                
				string s_termname = "";
				string unit = "";		                //同一同一类检测量的单位一样
				// 预处理后用于输出曲线图的数据集
				// 表结构为   时间 A检测量id  B检测量id     A,B可以是高点的压力或流量,最多为10个点
				//            10:00  105     110
				//            10:05
				DataTable dt_chart = new DataTable();

				#region 设置检测量id和采样值，dt_chart中的检测量id都为字符型，和界限的表名列名一致
				dt_chart.Columns.Add("时间");
				string termid="";
				//取得检测量列表及定义dt_chart表结构
				int i=0;
				// Each selected measure adds a grid column named by its measureid, so column order
				// follows or_listtbl row order; DataGrid1_ItemDataBound relies on this to label
				// the headers.
				for(i=0;i<=dt.Rows.Count-1;i++)
				{
					termid=termid + dt.Rows[i]["measureid"].ToString() + ",";
					s_termname = s_termname + dt.Rows[i]["measurename"].ToString() + ",";
					unit = unit + dt.Rows[i]["c_unit"].ToString() + ",";
					dt_chart.Columns.Add(dt.Rows[i]["measureid"].ToString());
				}
				termid = termid.TrimEnd(',');
				s_termname=s_termname.TrimEnd(',');
				unit = unit.TrimEnd(',');
				s_termid = termid.Split(',');

				#endregion

				DateTime starttime = DateTime.Parse(Request["starttime"]);
				DateTime endtime = DateTime.Parse(Request["endtime"]);
				DataTable dtSource = business.Get_PressureDetails(s_termid,starttime,endtime);
				
				#region 获取界限
				double[] Limits = business.Get_Limits(s_termid);
				#endregion

				string sql  = "select name from datatype_config where id='" + SqlText(Request["datatype"]) + "'";
				DataTable dt_name = db.Get_Data(sql);

				string _MeasureTypeName = dt_name.Rows[0][0].ToString();

				#region 数据的处理,很重要，处理后按规定的采样周期补全数据，没有数据的地方补为空值，以方便折线图按时间段读取
				// 处理后数据
				//    时间  A检测量id  B检测量id     A,B可以是高点的压力或流量,最多为10个点
				//    10:00  105     110
				//    10:05           115
				//    10:10  106      114                                              

				int iCycle = business.Get_CollCycle(s_termid);
				if(iCycle<=0)
					throw new Exception("获取检测量的采样周期错误！");
				if(Request["datatype"]=="06")
					iCycle=3600;//实时数据，把采样周期设为1小时
				// iCount is the number of grid slots; a one-hour range with a 300 s cycle gives
				// ceil(3600 / 300) = 12 rows, stamped from starttime to starttime plus 55 minutes.
				int iCount = CollCount(starttime,endtime,iCycle);//得到预计的数据量
				//首先补足dt_source的数据量,
				for(i=0;i<=iCount-1;i++)
				{
					DataRow dr = dt_chart.NewRow();
					dr[0]=starttime.AddSeconds(i*iCycle).ToString("yyyy-MM-dd HH:mm:ss");//把时间先补充上以方便查值
					for(int j=1;j<=dt_chart.Columns.Count-1;j++)//因为第一列是时间列所以从第二列开始补
						dr[j]="";
					dt_chart.Rows.Add(dr);
				}
			
				//把数据填充到dt_source定义的列中
				i=0;
				DataTable dt_result = new DataTable();
				dt_result.Columns.Add("measureid");
				dt_result.Columns.Add("colldatetime");
				dt_result.Columns.Add("n_num");
			
				string tempid="";
				double maxValue=0;
				while(i<dtSource.Rows.Count && (dtSource.Rows.Count>0 && tempid!=dtSource.Rows[i][0].ToString()) )
				{
					tempid = dtSource.Rows[i][0].ToString();
					DateTime temptime=starttime;
					// m is the index of the dt_chart row whose time equals temptime, and the two
					// always advance together. A cell is written only while temptime is before
					// endtime, so m stays below iCount.
					int m=0;
					while(i<dtSource.Rows.Count)
					{
						if(tempid!=dtSource.Rows[i][0].ToString())
							break;//如果出现一个检测量在该时间段内的数据量不同则退出时间顺序重算
						
						if(temptime>=endtime)//如果大于结束时间则和算
							i++;
						else if(i<dtSource.Rows.Count && dtSource.Rows[i][3].ToString()!="1")	//通讯正常
						{
							// Normal-status readings go only to dt_result, the chart's series
							// table, with their own timestamps.
							DataRow dr=dt_result.NewRow();
							dr[0]=tempid;
							dr[1]=DateTime.Parse(dtSource.Rows[i][1].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
							dr[2]=dtSource.Rows[i][2].ToString();
							if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
								maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
							dt_result.Rows.Add(dr);
							i++;
						}
						else  //通讯异常时把开始结束时间之间的空数据补上
						{
							if(i < dtSource.Rows.Count)
							{
								DateTime colltime = DateTime.Parse(dtSource.Rows[i][1].ToString());
								if(temptime<=colltime && colltime<temptime.AddSeconds(iCycle))
								{
									DataRow dr=dt_result.NewRow();
									dr[0]=tempid;
									dr[1]=temptime.ToString("yyyy-MM-dd HH:mm:ss");
									dr[2]=dtSource.Rows[i][2].ToString();
									if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
										maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
									dt_result.Rows.Add(dr);
									// Only readings stored at a grid slot in this branch are
									// written into the grid table, in the column named by the
									// current measure id.
									dt_chart.Rows[m][tempid]=dtSource.Rows[i][2].ToString();
									i++;
									temptime=temptime.AddSeconds(iCycle);
									m++;
								}
								else if(temptime>colltime)
									i++;
								else
								{
									temptime=temptime.AddSeconds(iCycle);
									m++;
								}
							}
							else
							{
								temptime=temptime.AddSeconds(iCycle);
								m++;
							}
						}
					}
				}			

				#endregion 
				// 传递显示参数
				if(Limits[0]==0)
					Limits[0]=maxValue;
				td_termname.InnerHtml="检测量: " + s_termname;
				td_measurename.InnerHtml = "检测量类型: "+ _MeasureTypeName;
				td_unit.InnerHtml = "单位: " + unit;
				td_datetime.InnerHtml="时间:" + starttime.ToString("yyyy-MM-dd") + " -- "  + endtime.ToString("yyyy-MM-dd");
				// or_up and or_down below are stored as double literals because viewchart unboxes
				// them with a (double) cast, which fails on a boxed int.
				Session["or_max"] = Limits[0];
				Session["or_up"] = 0d;
				Session["or_down"] = 0d;
				//补充endtime后的1s,是为了避免把endtime这点的数据去掉了
				Session["or_starttime"] = starttime;
				Session["or_endtime"] = endtime.AddSeconds(1);

				Session["or_sourcedt"] = dt_result;
				// Empty tables let viewchart's Clone and sampling steps run with zero rows.
				Session["or_outdt"] = new DataTable();
				Session["or_breakdt"] = new DataTable();
				Session["or_namedt"] = dt.Copy();
				foreach(DataRow dr in ((DataTable)Session["or_namedt"]).Rows)
				{
					dr["measurename"] = dr["measurename"].ToString() + dr["c_unit"].ToString();
				}
				Session["or_viewdt"] = dt_chart;
				
				db.Close_Connection();
				db=null;
				business=null;   

			}
			catch(Exception ex)
			{
				db.Close_Connection();
				db=null;
				business=null;   
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.operatereport.multerm",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				error=true;   
			}
			if(error) Response.End();		
		}

		/// <summary>
		/// Thins the stored series, over-range and break tables by keeping every div-th row, where
		/// div is the number of whole days in the range, at least 1. It then hands those tables and
		/// the stored limits and times to the chart control. Example: a 7-day range with 100 series
		/// rows gives div 7 and ceil(100 / 7) = 15 rows, taken at indexes 0, 7, ..., 98. Clone
		/// copies only the schema, so the rows come solely from ImportRow.
		/// </summary>
		private void viewchart()
		{
			DateTime start = (DateTime)Session["or_starttime"];
			DateTime end = (DateTime)Session["or_endtime"];
			TimeSpan span = end - start;
			int div = span.Days;//终止时间和开始时间总共要选出面板显示的数值
			if(div<1)
				div=1;
			DataTable dt_source=((DataTable)Session["or_sourcedt"]).Clone();

			DataTable dt_out  = ((DataTable)Session["or_outdt"]).Clone();
			DataTable dt_break = ((DataTable)Session["or_breakdt"]).Clone();
			int i ;
			for(i=0;i<Math.Ceiling(((DataTable)Session["or_sourcedt"]).Rows.Count*1.0/div);i++)
				dt_source.ImportRow(((DataTable)Session["or_sourcedt"]).Rows[i*div]);
			for(i=0;i<Math.Ceiling(((DataTable)Session["or_outdt"]).Rows.Count*1.0/div);i++)
				dt_out.ImportRow(((DataTable)Session["or_outdt"]).Rows[i*div]);
			for(i=0;i<Math.Ceiling(((DataTable)Session["or_breakdt"]).Rows.Count*1.0/div);i++)
				dt_break.ImportRow(((DataTable)Session["or_breakdt"]).Rows[i*div]);
		
			Chat1.Max = (double)Session["or_max"];
			Chat1.Min = 0;
			Chat1.Up = (double)Session["or_up"];
			Chat1.Down = (double)Session["or_down"] ;
			Chat1.StartTime = (DateTime)Session["or_starttime"];
			Chat1.EndTime = (DateTime)Session["or_endtime"];
			Chat1.DataName = (DataTable)Session["or_namedt"];
			Chat1.DataSource = dt_source;
			Chat1.DataOut = dt_out;			//超量表中符合条件的数据组成的数据表
			Chat1.DataBreak = dt_break;		//中断量表中符合条件的数据组成的数据表
			Chat1.ListView = true;
			//设置折线的颜色
			Chat1.Color = new string[]{"#000080","#FF1493","#1C6A0E","#CD853F","#008B8B","#0067bb","#8B0000","#FFD700","#FF00FF","#FFB6C1"};
		}

		/// <summary>
		/// Rounds up, so a gap of 1.2 seconds gives 2; the result is negative when time2 is earlier
		/// than time1.
		/// </summary>
		private int comparetime(DateTime time1,DateTime time2)
		{
			//返回两个时间相差的秒数
			TimeSpan span;
			span = time2 - time1;
			return (int)Math.Ceiling(span.TotalSeconds);
		}

		//计算有多少个采样数
		private int CollCount(DateTime starttime,DateTime endtime,int iCycle)
		{
			// Partial cycles round up: 3601 seconds at a 300 s cycle gives ceil(12.003) = 13
			// slots. Callers reject a cycle of zero or less before calling.
			return int.Parse(Math.Ceiling((endtime-starttime).TotalSeconds/iCycle).ToString());
		}

		/// <summary>
		/// Doubles single quotes so the value can sit inside a quoted SQL string literal; null
		/// becomes an empty string.
		/// </summary>
		private string SqlText(string value)
		{
			if(value==null)
				return "";
			return value.Replace("'","''");
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Handlers are wired before base.OnInit, so Page_Load is subscribed before the Load event
		/// fires.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.DataGrid1.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemDataBound);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// The button's text records the current mode and is kept across postbacks in view state,
		/// so each click switches between grid and chart.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			if(Button1.Text=="显示数据表")
			{
				tr_chart.Visible=false;
				tr_table.Visible=true;
				DataGrid1.DataSource=(DataTable)Session["or_viewdt"];
				DataGrid1.DataBind();
				// Counts pages of 25 rows; for example, 60 rows give ceil(2.4) = 3.
				OR_lab_count.Text=Math.Ceiling((((DataTable)Session["or_viewdt"]).Rows.Count)/25.0).ToString();
				OR_lab_position.Text ="1";
				Button1.Text="显示折线图";
			}
			else
			{
				tr_chart.Visible=true;
				tr_table.Visible=false;
				viewchart();
				Button1.Text="显示数据表";
			}
		}

		/// <summary>
		/// Styles every header cell. For multi-measure reports it also replaces the measureid
		/// headings with the unit-suffixed names from or_namedt; cell i maps to row i-1 because
		/// cell 0 is the time column.
		/// </summary>
		private void DataGrid1_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			switch(e.Item.ItemType)
			{
				case System.Web.UI.WebControls.ListItemType.Header:
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						if(Request["type"]=="1" && i>=1)
							e.Item.Cells[i].Text = ((DataTable)Session["or_namedt"]).Rows[i-1]["measurename"].ToString();
					}
					break;
			}		
		}

		/// <summary>
		/// Rebinds from the session table for the newly chosen page; the position label shows the
		/// 1-based page number.
		/// </summary>
		private void DataGrid1_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			DataGrid1.CurrentPageIndex = e.NewPageIndex;
			DataGrid1.DataSource=(DataTable)Session["or_viewdt"];
			DataGrid1.DataBind();
			OR_lab_position.Text =(DataGrid1.CurrentPageIndex+1).ToString();
		}
	}
}
