/*
 * Renders a pressure chart, and on request a data table, for the measuring points in the session
 * table measurelisttbl over the starttime to endtime range given in the request. Page_Load checks
 * those inputs, then createchart loads readings through Business, lays them on a grid of fixed
 * sampling slots, and writes the series, axis labels, names and limits into hidden fields for the
 * chart script. The same grid is kept in Session["AN_OM_viewDT"], which Button1_Click and the
 * paging handler bind later, so createchart must have run on an earlier request first.
 */
namespace DataCheck.analyse
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using System.Configuration;		//用来读取WEB配置文件

	public class OneMeasure : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		protected System.Web.UI.HtmlControls.HtmlGenericControl s_unit;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_data;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_datainfo;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_dataname;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_xinterval;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_max;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_min;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_up;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_down;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_chart;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_table;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;

		/// <summary>
		/// Response.End stops the request, so each failed check ends the page after its message;
		/// the chart is built only on the first request, and postbacks rely on the grid saved in
		/// the session.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{	
			if(Session["measurelisttbl"]==null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
				Response.End();
				
			}
			if(!IsPostBack)
			{
				// Without both time parameters the page ends with no output, unless the session
				// table is also missing.
				if(Session["measurelisttbl"]==null||
					Request["starttime"]==null||Request["endtime"]==null)
				{
					if (Session["measurelisttbl"]==null)
					{
						Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
						Response.End();
					}
					Response.End();
				}
				if(((DataTable)Session["measurelisttbl"]).Rows.Count ==0)//请先选择检测点
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				
				createchart();
				tr_chart.Visible=true;
				tr_table.Visible=false;


				// Button1_Click registers the same script again when it switches back to the
				// chart.
				this.RegisterStartupScript("script","<script language='JavaScript' src='../style/pie3.js'></script>");

			}

		
		}


		#region 创建图表
		private void createchart()
		{
			DataBase db = new DataBase();

			string sConn = ConfigurationSettings.AppSettings["DBConn"];

			try
			{
				db.Create_Connection(sConn);
			}
			catch (Exception errMsg)
			{
				#region 错误处理

				// Connection failures are logged under the site root path, then the request ends
				// before any data is read.
				Error.ErrorProcess myErr = new Error.ErrorProcess(Server.MapPath("..\\"));
				myErr.Add("DataCheck.analyse.OneMeasure.createchart",errMsg.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
				
				#endregion
			}

			Business myBusiness;
			DataTable dt;
			DataTable tbl;
			DataTable tblLabel;
			string sql_temp;

			double iStandardPre;		//标准压力
			string sUnit;				//压力单位

			bool bEnd = false;

			try
			{
				myBusiness = new Business();
				myBusiness.DB = db;

				//获得检测点的id信息
				dt=((DataTable)Session["measurelisttbl"]).Copy();

				// The order of id follows the rows of dt, and so does the column order of dtView;
				// DataGrid1_ItemDataBound relies on this to rename headers by position.
				string[] id=new string[dt.Rows.Count];

				//==============================================================================
				//取数据，之后写到DataTable中
				//==============================================================================

				DataTable dtView = new DataTable();
				// Column 0 holds the slot time, and each further column is named by a measureid
				// and holds that point's reading per slot.
				dtView.Columns.Add("时间");
				
				for(int i=0;i<=dt.Rows.Count -1 ;i++)
				{
                    
					dtView.Columns.Add(dt.Rows[i]["measureid"].ToString());
					id[i] = dt.Rows[i]["measureid"].ToString();
				}

				DateTime starttime = DateTime.Parse(Request["starttime"].ToString());
				DateTime endtime = DateTime.Parse(Request["endtime"].ToString());

				tbl = myBusiness.Get_PressureDetails(id,starttime,endtime);

				//----------------------------------------------------------
				//得到标准压力和单位
				//----------------------------------------------------------
				sql_temp = "select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
				tblLabel = db.Get_Data(sql_temp);
                
				// The two config rows can come back in either order, so the row labelled as
				// standard pressure supplies the number and the other row the unit; fewer than two
				// rows throws and lands in the catch.
				if (tblLabel.Rows[0][1].ToString() == "标准压力")
				{
					iStandardPre = System.Convert.ToDouble(tblLabel.Rows[0][0].ToString());
					sUnit = tblLabel.Rows[1][0].ToString();
				}
				else
				{
					iStandardPre = System.Convert.ToDouble(tblLabel.Rows[1][0].ToString());
					sUnit = tblLabel.Rows[0][0].ToString();
				}

				//==============================================================

				//==============================================================
				//循环写数据
				//==============================================================

				string datastr = "";
				string datastrlabel="";

				string datanames="";

				int interval = 0;
				int iCycle = 0;



				iCycle = myBusiness.Get_CollCycle(id);
				if (iCycle<=0)
					throw new Exception("获取检测量的采样周期错误！");

				int iCount = this.CollCount(starttime,endtime,iCycle);

				// The cap counts cells: a cycle of 1 second over one hour gives 3600 slots, and 14
				// points make 50400 cells, which is rejected.
				if (iCount * dt.Rows.Count > 50000)
				{
					Response.Write("<span style='font-size:9pt;color:red'>选择的数据量过大，请缩小时间范围或减少检测点！</span>");
					bEnd = true;
				}
				else
				{
					// For 101 slots the interval is 10, so labels fall on slots 0, 10, …, 100,
					// giving 11 labels; at 10 slots or fewer it is 0 and every slot gets a label.
					interval  = (iCount - 1)/10;//默认分11个显示区间

					//取得每个X坐标
					for(int i = 0 ;i <=iCount-1; i++)
					{
						DataRow dr = dtView.NewRow();

						// Slot i starts at starttime plus i cycles, and "--" marks a slot with no
						// reading yet.
						dr[0]=starttime.AddSeconds(i*iCycle).ToString("yyyy-MM-dd HH:mm:ss");
						for(int j=1;j<=dtView.Columns.Count-1;j++)
							dr[j] = "--";

						dtView.Rows.Add(dr);

						// Unlabelled slots still add a comma, so the label list has one entry per
						// slot.
						if (interval == 0 || i % interval ==0)
							datastrlabel=datastrlabel + starttime.AddSeconds(i * iCycle).ToString("dd日HH:mm:ss") + ",";
						else
							datastrlabel = datastrlabel + ",";
							

					}
					if (datastrlabel.Length >0)
						datastrlabel = datastrlabel.Substring(0,datastrlabel.Length -1);

					//==========================================================

					int k = 0;
					// tbl is read as column 0 id, column 1 time and column 2 value, with each id's
					// rows contiguous and ascending in time; each outer pass handles one id group,
					// and the inner loop walks it against the slots with k as row index and m as
					// slot index.
					string tmpid = "";

					//当检测量不包含于测点时调出循环
					while (k <tbl.Rows.Count &&
						(tbl.Rows.Count>0 && tmpid !=tbl.Rows[k][0].ToString()))
					{

						tmpid  = tbl.Rows[k][0].ToString();
						DateTime curtime = starttime;
						int m = 0;
						while (k<tbl.Rows.Count)
						{
							//不是同一测点则跳出循环
							if (tmpid != tbl.Rows[k][0].ToString())
							{
								break;
							}

							// Once the slot time reaches endtime, the rest of the group is
							// skipped; since writes happen only while curtime = starttime +
							// m·cycle is before endtime, m stays below the slot count.
							if (curtime >=endtime)
							{
								k ++;
							}
							else
							{
								if (k < tbl.Rows.Count)
								{
									DateTime datetime = System.DateTime.Parse(tbl.Rows[k][1].ToString());

									// With a cycle of 60 and the slot at start+120s, a reading at
									// start+150s fills row 2, one at start+100s is skipped as too
									// early, and one at start+200s leaves row 2 as "--" and moves
									// on to the next slot.
									if (curtime<=datetime && datetime <curtime.AddSeconds(iCycle))
									{
										// Advancing the slot after a match means only the first
										// reading inside each slot is kept; later ones in it count
										// as too early and are skipped.
										dtView.Rows[m][tmpid] = tbl.Rows[k][2].ToString();
										k++;
										curtime = curtime.AddSeconds(iCycle);
										m++;
									}
									else if (curtime >datetime)
									{
										k++;
									}
									else
									{
										curtime = curtime.AddSeconds(iCycle);
										m++;
									}
								}
								else
								{
									curtime = curtime.AddSeconds(iCycle);
									m++;
								}
							}
						}
					}


					// The series are laid end to end, one point after another, each with one value
					// per slot and empty entries for "--"; two points over three slots give six
					// values.
					for(int j = 1 ;j<=dtView.Columns.Count-1;j++)
					{
						// The display name is looked up in the session table by the measureid that
						// names the column.
						datanames= datanames +dt.Select("measureid='"+dtView.Columns[j].ColumnName + "'")[0]["measurename"] + ",";
						for(int i = 0 ;i<=dtView.Rows.Count-1; i++)
						{				
							if (dtView.Rows[i][j].ToString() =="--")
								datastr = datastr +  "," ;
							else
								datastr = datastr + dtView.Rows[i][j].ToString() + ","; 	
						}
					}

					//去除最后的"，"
					if (datastr.Length >0)
						datastr = datastr.Substring(0,datastr.Length -1);
					if (datanames.Length>0)
						datanames = datanames.Substring(0,datanames.Length -1);

					// Index 0 is used as the chart maximum, and indexes 1 and 2 as the upper and
					// lower limit lines; the minimum is fixed at 0.
					double[] a_limit= myBusiness.Get_Limits(id);

					this.hdn_data.Value =datastr;
					this.hdn_datainfo.Value = datastrlabel;
					this.hdn_dataname.Value = datanames;
					this.hdn_xinterval.Value =interval.ToString(); 
					this.hdn_max.Value = a_limit[0].ToString();
					this.hdn_min.Value = "0";
					this.hdn_up.Value = a_limit[1].ToString();
					this.hdn_down.Value=a_limit[2].ToString();	

					// The last six characters of each time parameter are cut off before "时" is
					// appended, so a value ending ":00:00" shows only up to the hour.
					this.td_datetime.InnerText ="时间范围：" + Request["starttime"].ToString().Substring(0,Request["starttime"].ToString().Length-6) +"时 -- " + Request["endtime"].ToString().Substring(0,Request["endtime"].ToString().Length-6) + "时";
					this.td_title.InnerText ="相关检测点";
					this.s_unit.InnerText = "(" + sUnit + ")";
			

					// The data-table view and its paging read this saved grid instead of querying
					// again.
					Session["AN_OM_viewDT"] = dtView;
				}
				db.Close_Connection();
				db = null;
				myBusiness = null;

				
			}
			catch (Exception errMsg)
			{
				db.Close_Connection();
				db=null;
				myBusiness = null;
				
				#region Error

				Error.ErrorProcess myErr = new Error.ErrorProcess(Server.MapPath("..\\"));
				myErr.Add("DataCheck.analyse.OneMeasure.createchart",errMsg.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				bEnd = true;
				#endregion
			}
		  
			// Ending here, outside the try, keeps the ThreadAbortException that Response.End
			// raises from being caught and logged by the catch above.
			if (bEnd)
				Response.End();
		}

		private int CollCount(DateTime starttime,DateTime endtime,int iCycle)
		{
			// Partial cycles round up: 3600 seconds with a cycle of 300 gives 12 slots, and 3601
			// seconds gives 13.
			return int.Parse(Math.Ceiling((endtime - starttime).TotalSeconds / iCycle).ToString());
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
		///		设计器支持所需的方法 - 不要使用代码编辑器修改
		///		此方法的内容。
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
		/// Paging rebinds the grid saved by createchart rather than rebuilding it.
		/// </summary>
		private void DataGrid1_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
		{
			this.DataGrid1.CurrentPageIndex = e.NewPageIndex;
			this.DataGrid1.DataSource = (DataTable)Session["AN_OM_viewDT"];
			this.DataGrid1.DataBind();

		}

		/// <summary>
		/// The button text is the only state that records which view is shown, so both branches
		/// swap it along with the row visibility.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			if (this.Button1.Text =="显示数据表")
			{
				this.tr_chart.Visible=false;
				this.tr_table.Visible=true;

				this.DataGrid1.DataSource = (DataTable)Session["AN_OM_viewDT"];
				this.DataGrid1.DataBind();
				this.Button1.Text = "显示折线图";
			}
			else
			{
				this.tr_chart.Visible=true;
				this.tr_table.Visible=false;

				this.RegisterStartupScript("script","<script language='JavaScript' src='../style/pie3.js'></script>");
				this.Button1.Text = "显示数据表";
			}
		}

		private void DataGrid1_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{

			ListItemType itemType = e.Item.ItemType;
			switch (itemType)
			{
				case ListItemType.Header: //表格头部
					for(int i=0;i<=e.Item.Cells.Count -1;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						// Grid column i shows the point from session row i-1, because createchart
						// added the point columns in that row order.
						if (i>=1)
							e.Item.Cells[i].Text	=((DataTable)Session["measurelisttbl"]).Rows[i-1]["measurename"].ToString();
					}

					break;
				default:
					break;
			
			}
		}
	}
}
