/*
 * Builds a flow report for the terminal named by "termid": "type" 0 gives an accumulated-flow
 * table and "type" 1 an interruption table. createreport() picks the builder, binds its result and
 * stores it in session "fr_viewdt", which paging later rebinds from. Each builder opens its own
 * connection and maps the terminal to a monitoring point through Business.Get_MeasureID. It then
 * queries FluxAnalyse with a one-row point list, renames columns for display and fills the title,
 * time-range and terminal cells. "timeid" is stored on first load and compared on every postback.
 */
using System;
using System.Configuration;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Error;

namespace DataCheck.analyse
{
	/// <summary>
	/// FluxReport 的摘要说明。
	/// </summary>
	public class FluxReport : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measure;
		protected System.Web.UI.WebControls.Label FR_lab_position;
		protected System.Web.UI.WebControls.Label FR_lab_count;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;

		/// <summary>
		/// A request without "type" is ended before anything else runs.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(Request["type"] == null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择终端站点！</span>");
				Response.End();
			}
			
			if(!this.IsPostBack)
			{
				// Records this request's timeid; a later postback whose timeid differs from the
				// stored value is ended with an expiry message.
				this.Session["fr_timeid"] = Request["timeid"];

				createreport();
			}
			else
			{
				//验证
				if((string)this.Session["fr_timeid"] != Request["timeid"].ToString())
				{
					Response.Write("<span style='font-size:9pt;color:red'>页面已经过期，请重新操作！</span>");
					Response.End();
				}

				// A postback rebuilds the report only when the session table is missing.
				if(this.Session["fr_viewdt"] == null)
					createreport();
			}
		}
		#region 处理
		/// <summary>
		/// An unknown "type" binds an empty table. The page count is rows/25 rounded up, including
		/// any total row: 26 rows give 2 pages, and an empty table gives 0.
		/// </summary>
		private void createreport()
		{
			DataTable theDataTable_view = new DataTable();

			switch(Request["type"])
			{
				case "0": //累计流量统计
					theDataTable_view = FluxStat();
					break;
				case "1": //中断统计
					theDataTable_view = FluxIntermit();
					break;
				default:
					break;
			}

			//绑定显示控件
			this.DataGrid1.DataSource = theDataTable_view;
			this.DataGrid1.DataBind();
				
			//设置显示控件
			this.FR_lab_count.Text = Math.Ceiling(theDataTable_view.Rows.Count / 25.0).ToString();
			this.FR_lab_position.Text = "1";

			this.Session["fr_viewdt"] = theDataTable_view;
		}
		//--生成报表--
		private DataTable FluxStat()
		{
			// Builds the "type" 0 report. "stattype" 0 totals per day and 1 per hour; any other
			// value returns an empty table but still sets the terminal cell.
			DataBase db;
			Business business;
			FluxAnalyse fluxanalyse;

			DataTable theDataTable_View =new DataTable();

			//创建新的数据操作实例
			db=new DataBase();
			//获取系统数据库链接字符串
			string m_connStr=ConfigurationSettings.AppSettings["DBConn"];

			//连接数据库
			try
			{
				db.Create_Connection(m_connStr);
			}
			catch (Exception ex)
			{
				ErrorProcess the_ep = new ErrorProcess(Server.MapPath("..\\"));
				the_ep.Add("DataCheck.analyse.AbnormityInfo.createchart",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			try
			{
				business =new Business();
				business.DB = db;
				fluxanalyse = new FluxAnalyse();
				fluxanalyse.DB = db;

				//获取检测点MeasureID
				string measureid = business.Get_MeasureID(Request["termid"],"06");
				//构造 DataTable
				DataTable measurelist = new DataTable();
				// The point id found with code "06" is wrapped in a one-row table with a single
				// "measureid" column, so it can be passed as the point list to FluxAnalyse.
				measurelist.Columns.Add("measureid");
				measurelist.Rows.Add(measurelist.NewRow());
				measurelist.Rows[0][0] = measureid;

				// totalnum sums the flow values for the closing total row; the casts to decimal
				// require those cells to hold decimals.
				decimal totalnum = 0;
				//执行查询
				switch(Request["stattype"])
				{
					case "0": //按日
				
						DateTime startday = DateTime.Parse(Request["starttime"].ToString()).Date;
						// The day range runs from midnight of the start date to one second before
						// midnight after the end date, so an end date D becomes D 23:59:59 and
						// that whole day is included.
						DateTime endday = DateTime.Parse(Request["endtime"].ToString()).Date.AddDays(1).AddSeconds(-1);

						DataTable fluxtbl_day = fluxanalyse.FluxDayReport(measurelist,startday ,endday);

						//构造显示DataTable
						theDataTable_View.Columns.Add("日期"); //colldatetime
						theDataTable_View.Columns.Add("累计流量"); //num

						if(fluxtbl_day.Rows.Count > 0)
						{
							//生成数据
							for(int i = 0;i <= fluxtbl_day.Rows.Count-1; i++)
							{
								DataRow newrow = theDataTable_View.NewRow();
								// The "colldatetime" and "num" values from FluxDayReport are
								// turned into strings for display, with the date as yyyy-MM-dd.
								newrow[0] = ((DateTime)fluxtbl_day.Rows[i]["colldatetime"]).ToString("yyyy-MM-dd");
								newrow[1] = fluxtbl_day.Rows[i]["num"].ToString();

								theDataTable_View.Rows.Add(newrow);

								totalnum += (decimal)fluxtbl_day.Rows[i]["num"];
							}
							//添加合计行
							DataRow totalrow = theDataTable_View.NewRow();
							// The total row has an empty date cell. It is added only when at least
							// one day row exists, so an empty result shows no total.
							totalrow[0] = "";
							totalrow[1] = totalnum.ToString();
							theDataTable_View.Rows.Add(totalrow);
						}

						this.td_title.InnerText = "流量按日累计汇总表";
						this.td_datetime.InnerText = "时间范围：" + startday.ToString("yyyy-MM-dd") + " -- " + endday.ToString("yyyy-MM-dd");
						break;
					case "1":
						DateTime starttime = DateTime.Parse(Request["starttime"].ToString());
						DateTime endtime = DateTime.Parse(Request["endtime"].ToString());
						// Unlike the daily case, the hourly times are used as given and the report
						// table is shown directly. Its "measureid" column is dropped and the next
						// two columns are renamed, so it needs at least two columns after removal.
						theDataTable_View = fluxanalyse.FluxHourReport(measurelist,starttime ,endtime);

						theDataTable_View.Columns.Remove("measureid");
						theDataTable_View.Columns[0].ColumnName = "时段";
						theDataTable_View.Columns[1].ColumnName = "累计流量";

						if(theDataTable_View.Rows.Count > 0)
						{
						   //统计累计流量
							for(int i = 0;i <= theDataTable_View.Rows.Count-1; i++)
								totalnum += (decimal)theDataTable_View.Rows[i][1];

							//添加合计行
							DataRow totalrow = theDataTable_View.NewRow();
							// Here the total row leaves the period cell unset.
							totalrow[1] = totalnum.ToString();
							theDataTable_View.Rows.Add(totalrow);
						}
						this.td_title.InnerText = "流量按时累计汇总表";
						this.td_datetime.InnerText = "时间范围：" + starttime.ToString("yyyy-MM-dd HH") + "时 -- " + endtime.ToString("yyyy-MM-dd HH")+"时";
						break;
					default:
						break;
				}
				
				// The terminal cell is filled for every "stattype", using the name looked up from
				// "termid".
				this.td_measure.InnerText = "终端站点：" + business.Get_TermName(Request["termid"].ToString());

				//关闭连接
				db.Close_Connection();
			}
			catch (Exception ex) //发生异常
			{
				// On failure the connection is closed and the error is logged under this method's
				// name before the response ends.
				db.Close_Connection();
				db = null;
				business = null;


				ErrorProcess the_ep = new ErrorProcess(Server.MapPath("..\\"));
				the_ep.Add("DataCheck.analyse.FluxReport.FluxStat",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}

			db = null;
			business = null;

			return theDataTable_View;
		}
		//--中断报表--
		private DataTable FluxIntermit()
		{
			// Builds the "type" 1 report for the point found with code "02". FluxIntermitReport's
			// rows are shown as returned, after "measureid" is dropped and four columns are
			// renamed to start time, flow before, end time and flow after. No total row is added.
			DataBase db;
			Business business;
			FluxAnalyse fluxanalyse;
			DataTable theDataTable_View =new DataTable();

			//创建新的数据操作实例
			db=new DataBase();
			//获取系统数据库链接字符串
			string m_connStr=ConfigurationSettings.AppSettings["DBConn"];

			//连接数据库
			try
			{
				db.Create_Connection(m_connStr);
			}
			catch (Exception ex)
			{
				ErrorProcess the_ep = new ErrorProcess(Server.MapPath("..\\"));
				the_ep.Add("DataCheck.analyse.AbnormityInfo.createchart",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			try
			{
				business =new Business();
				business.DB = db;
				fluxanalyse = new FluxAnalyse();
				fluxanalyse.DB = db;

				//获取检测点MeasureID
				string measureid = business.Get_MeasureID(Request["termid"],"02");
				//构造 DataTable
				DataTable measurelist = new DataTable();
				measurelist.Columns.Add("measureid");
				measurelist.Rows.Add(measurelist.NewRow());
				measurelist.Rows[0][0] = measureid;

				//执行查询

				DateTime startday = DateTime.Parse(Request["starttime"].ToString());
				// Start and end times are passed as parsed, with no truncation to whole days,
				// though the heading shows only their dates.
				DateTime endday = DateTime.Parse(Request["endtime"].ToString());

				theDataTable_View = fluxanalyse.FluxIntermitReport(measurelist,startday ,endday);

				theDataTable_View.Columns.Remove("measureid");
				theDataTable_View.Columns[0].ColumnName = "中断开始时间";
				theDataTable_View.Columns[1].ColumnName = "中断开始前瞬时流量值";
				theDataTable_View.Columns[2].ColumnName = "中断结束时间";
				theDataTable_View.Columns[3].ColumnName = "中断结束后瞬时流量值";

				this.td_title.InnerText = "流量中断情况汇总表";
				this.td_datetime.InnerText = "时间范围：" + startday.ToString("yyyy-MM-dd") + " -- " + endday.ToString("yyyy-MM-dd");
				this.td_measure.InnerText = "终端站点：" + business.Get_TermName(Request["termid"].ToString());
				//关闭连接
				db.Close_Connection();
			}
			catch (Exception ex) //发生异常
			{
				db.Close_Connection();
				db = null;
				business = null;


				ErrorProcess the_ep = new ErrorProcess(Server.MapPath("..\\"));
				the_ep.Add("DataCheck.analyse.FluxReport.FluxIntermit",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}

			db = null;
			business = null;

			return theDataTable_View;
		}
		#endregion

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
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		#region datagrid设计
		/// <summary>
		/// Rebinds from "fr_viewdt", which Page_Load restores on a postback if it is missing, so
		/// the table is present before this handler runs.
		/// </summary>
		private void DataGrid1_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			this.DataGrid1.CurrentPageIndex = e.NewPageIndex;
			this.DataGrid1.DataSource = (DataTable)this.Session["fr_viewdt"];
			this.DataGrid1.DataBind();
			this.FR_lab_position.Text = (this.DataGrid1.CurrentPageIndex+1).ToString();
		}

		/// <summary>
		/// Header cells get class "td_top" and wrapping is turned off. This is done in ItemCreated,
		/// so it also applies when items are recreated from view state on postbacks.
		/// </summary>
		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			ListItemType itemType = e.Item.ItemType;

			switch(itemType)
			{
				case(ListItemType.Header):
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						e.Item.Cells[i].Wrap = false;
					}
					break;
			}
		}
		#endregion
	}
}
