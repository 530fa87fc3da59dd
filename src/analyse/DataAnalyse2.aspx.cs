/*
 * Shows a paged grid of pressure-analysis results for the monitoring points held in session
 * "measurelisttbl", filtered by the query-string time range, "class" and "num". On first load,
 * search() opens a connection and gets the rows from Business.Get_DA_Pressure. It caches them in
 * session "AN_DA2_viewDT" and fills the heading cells and page labels. Paging and row rendering
 * read that cached table instead of querying again, so search() must have run first. Connection
 * and query failures are logged through ErrorProcess, and the response then ends with a red
 * message.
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
	/// DataAnalyse2 的摘要说明。
	/// </summary>
	public class DataAnalyse2 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measure;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		protected System.Web.UI.WebControls.Label DA_lab_position;
		protected System.Web.UI.WebControls.Label DA_lab_count;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_condition;

		/// <summary>
		/// Two guards end the response. A missing point list ends any request, and on first load a
		/// missing starttime or endtime also ends it. Only a first load that passes both guards
		/// runs search().
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			//验证控件
			if (this.Session["measurelisttbl"] == null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请选择必要信息后重新查询！</span>");
				Response.End();
			}

			if (!this.IsPostBack)
			{
				if(this.Session["measurelisttbl"] == null || Request["starttime"] == null || Request["endtime"] == null)
				{
					//验证控件
					if (this.Session["measurelisttbl"] == null)
					{
						Response.Write("<span style='font-size:9pt;color:red'>请选择必要信息后重新查询！</span>");
						Response.End();
					}

					Response.End();
				}

				search();
			}
		}
		#region 数据搜索
		/// <summary>
		/// Every heading cell is built from request values, so starttime, endtime and num must
		/// parse; otherwise the second catch logs the error and ends the response.
		/// </summary>
		private void search()
		{
			//创建新的数据操作实例
			DataBase db=new DataBase();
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
				the_ep.Add("DataCheck.analyse.CollectStat.stat_month",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			try
			{
				//获取检测点ID

				DataTable measurelist = (DataTable)this.Session["measurelisttbl"];

				// Copies the "measureid" column of the session table into an array; an empty table
				// gives an empty array.
				string[] measureids = new string[measurelist.Rows.Count];
				for (int i = 0; i <= measurelist.Rows.Count-1; i++)
					measureids[i] = measurelist.Rows[i]["measureid"].ToString();

				//运行查询
				Business business=new Business();
				business.DB =db;
				
				//检索异常检测点
				DataTable theDataTable_view = business.Get_DA_Pressure(measureids,DateTime.Parse(Request["starttime"]),DateTime.Parse(Request["endtime"]),Request["class"],decimal.Parse(Request["num"]));

				//绑定显示控件
				this.Session["AN_DA2_viewDT"] = theDataTable_view;
				this.DataGrid1.DataSource = theDataTable_view;
				this.DataGrid1.DataBind();
				
				//设置显示控件
				this.DA_lab_count.Text = Math.Max(Math.Ceiling(theDataTable_view.Rows.Count / 25.0),1).ToString();
				// Position restarts at page 1 after each search. The count label above it is
				// rows/25 rounded up, with a floor of 1: 51 rows give 3 pages and 0 rows give 1.
				this.DA_lab_position.Text = "1";

				//创建标题
				string strSql = "select c_value from app_data_config where c_ename='PressureUnit'";
				// The condition text reads Rows[0][0] of this unit lookup, so the query must
				// return at least one row.
				DataTable thedt = db.Get_Data(strSql);

				// "class" picks the statistic: 0 is maximum above num, 1 is minimum below num, 2
				// is average above num. Any other value leaves only the number and unit in the
				// cell.
				switch(Request["class"])
				{
					case "0":
						this.td_condition.InnerText = "最大值 > ";
						break;
					case "1":
						this.td_condition.InnerText = "最小值 < ";
						break;
					case "2":
						this.td_condition.InnerText = "平均值 > ";
						break;
					default:
						break;
				}

				this.td_condition.InnerText += Request["num"] + thedt.Rows[0][0].ToString();
				this.td_datetime.InnerText = "日期：" + Request["starttime"] + " -- " + Request["endtime"];
				
				// The heading depends on how many points were chosen: none, one (named by its
				// "measurename"), or several.
				if(measurelist.Rows.Count == 0)
					this.td_measure.InnerText = "所有检测点";
				else if (measurelist.Rows.Count == 1)
					this.td_measure.InnerText = "检测点：" + measurelist.Rows[0]["measurename"].ToString();
				else
					this.td_measure.InnerText = "相关检测点";


				//关闭连接
				db.Close_Connection();
				db = null;
			}
			catch (Exception ex) //发生异常
			{
				db.Close_Connection();
				db = null;

				ErrorProcess the_ep = new ErrorProcess(Server.MapPath("..\\"));
				the_ep.Add("DataCheck.analyse.DataAnalyse2.search",ex.ToString());

				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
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
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.DataGrid1.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		#region datagrid设计
		/// <summary>
		/// Header cells get class "td_top". Header and data rows both colour red the column
		/// matching "class": cell 4 for 0, cell 5 for 1, cell 3 for 2.
		/// </summary>
		private void DataGrid1_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			ListItemType itemType = e.Item.ItemType;

			switch(itemType)
			{
				case(ListItemType.Header):
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
						e.Item.Cells[i].Attributes.Add("class","td_top");

					switch(Request["class"])
					{
						case "0":
							e.Item.Cells[4].Style.Add("color","red");
							break;
						case "1":
							e.Item.Cells[5].Style.Add("color","red");
							break;
						case "2":
							e.Item.Cells[3].Style.Add("color","red");
							break;
						default:
							break;
					}
					break;
				case (ListItemType.Item) : 
				case (ListItemType.AlternatingItem) :
				case (ListItemType.SelectedItem) :
					// ItemIndex counts from the top of the current page, so the page offset is
					// added to reach the row in the cached table; page index 2, PageSize 25 and
					// ItemIndex 3 give row 53.
					int pagerow = e.Item.ItemIndex + this.DataGrid1.CurrentPageIndex * this.DataGrid1.PageSize;
					// Row values are quoted into the script call with backslashes and single quotes
					// escaped.
					string onclickstr = "'" + ((DataTable)Session["AN_DA2_viewDT"]).Rows[pagerow][0].ToString().Replace("\\","\\\\").Replace("'","\\'") + "'" 
						+ ",'" + ((DataTable)Session["AN_DA2_viewDT"]).Rows[pagerow][2].ToString().Replace("\\","\\\\").Replace("'","\\'") + "'";
					// Clicking a row passes columns 0 and 2 of that row to the client function
					// measure_click.
					e.Item.Attributes.Add("onclick","javascript: measure_click(" + onclickstr + ")");
					e.Item.Attributes.Add("onmouseover","javascript: Handle_MouseOver(this)");
					e.Item.Attributes.Add("onmouseout","javascript: Handle_MouseOut(this)");					
					e.Item.Style.Add("cursor","hand");					

					switch(Request["class"])
					{
						case "0":
							e.Item.Cells[4].Style.Add("color","red");
							break;
						case "1":
							e.Item.Cells[5].Style.Add("color","red");
							break;
						case "2":
							e.Item.Cells[3].Style.Add("color","red");
							break;
						default:
							break;
					}
					break;

			}
		}

		private void DataGrid1_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			// Rebinds from the session copy instead of querying again; if the session entry is
			// gone, nothing changes. The label shows a 1-based page number.
			if(this.Session["AN_DA2_viewDT"] != null)
			{
				this.DataGrid1.CurrentPageIndex = e.NewPageIndex;
				this.DataGrid1.DataSource = (DataTable)this.Session["AN_DA2_viewDT"];
				this.DataGrid1.DataBind();
				this.DA_lab_position.Text = (this.DataGrid1.CurrentPageIndex+1).ToString();
			}
		}
		#endregion
	}
}
