/*
 * Builds a daily or monthly table of average pressure and pass rate from the avgpressure_stat
 * table and binds it to DataGrid1. Page_Load picks the report from the "type" query value. Each
 * report method opens its own DataBase connection, reads the standard pressure label from
 * app_data_config, fills statDT, binds it and sets the title and date labels. Any failure is
 * logged through Error.ErrorProcess and the request ends with a red message in place of the grid.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;
using DataCheck;

namespace DataCheck.analyse
{
	/// <summary>
	/// CollectStat 的摘要说明。
	/// </summary>
	public class CollectStat : System.Web.UI.Page 
	{
    #region 属性
		protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_title;
		protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_date;
		protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_sp;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		/// <summary>
		/// Built fresh by whichever report method runs, then used as the grid's data source.
		/// </summary>
		protected System.Data.DataTable statDT;
    #endregion 

		#region 在试图初始化或加载时执行的事件
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Any value other than "0" or "1", or no value, binds nothing, so the grid and labels
			// stay empty.
			string statType = Request["type"];
			switch (statType)
			{ 
				case "0":
					stat_day();
					break;
				case "1":
					stat_month();
					break;
			}
		}

		/// <summary>
		/// 按日统计
		/// </summary>
		private void stat_day()
		{
			DataBase db = new DataBase();
			string DBConn = ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(DBConn);
			}
			catch(Exception ex)
			{
				// Response.End below stops the request, so the query block never runs on a dead
				// connection.
				Error.ErrorProcess err = new Error.ErrorProcess(Server.MapPath("..\\"));
				err.Add("DataCheck.analyse.CollectStat.stat_day",ex.ToString());

				this.Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				this.Response.End();
			}
			try
			{
				string strDate = Request["date"];
				string SQL = "select c_value,c_cname from app_data_config where c_ename='StandardPressure'";
				DataTable dt = db.Get_Data(SQL);
				// Row 0 is expected to exist; if the config row is missing, the index throws and
				// the second catch handles it.
				float SPressure = Convert.ToSingle(dt.Rows[0][0].ToString());
				this.lbl_sp.InnerText = dt.Rows[0][1].ToString() + "：" + dt.Rows[0][0].ToString();

				SQL = "select c_value,c_cname from app_data_config where c_ename='PressureUnit'";
				dt = db.Get_Data(SQL);
				this.lbl_sp.InnerText += " (" + dt.Rows[0][0].ToString() + ")";

				// A missing date becomes an empty string in the WHERE clause rather than a parse
				// error.
				string sqlDate = strDate == null ? "" : DateTime.Parse(strDate).ToString();
				SQL = "select id,measureid,n_count,n_hg,n_ap,n_hgl from avgpressure_stat where colldate='"+
					sqlDate +"' and substring(measureid,5,2) = '01' order by measureid";
				dt = db.Get_Data(SQL);
				
				// Works on a copy so that renaming columns and overwriting the id column leave dt
				// untouched.
				statDT = dt.Copy();
				statDT.Columns[0].ColumnName = "No";
				statDT.Columns[1].ColumnName = "测压点";
				statDT.Columns[2].ColumnName = "检测数";
				statDT.Columns[3].ColumnName = "合格数";
				statDT.Columns[4].ColumnName = "平均压力";
				statDT.Columns[5].ColumnName = "合格率(%)";

				// Replaces the database id with a running number, 1 for the first row through
				// Rows.Count for the last.
				for (int i = 1; i <= statDT.Rows.Count; i++)
				{
					statDT.Rows[i-1][0] = i.ToString();
				}

				DataGrid1.DataSource = statDT;
				DataGrid1.DataBind();

				this.lbl_title.InnerText = "平均压力/合格率日统计表";
				this.lbl_date.InnerText = "日期："+strDate;
				db.Close_Connection();
				db = null;
			}
			catch(Exception ex)
			{
				db.Close_Connection();
				db = null;
				Error.ErrorProcess err = new Error.ErrorProcess(Server.MapPath("..\\"));
				err.Add("DataCheck.analyse.CollectStat.stat_day",ex.ToString());
				this.Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				this.Response.End();
			}
		}

		private void stat_month()
		{
			DataBase db = new DataBase();
			string DBConn = ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(DBConn);
			}
			catch(Exception ex)
			{
				Error.ErrorProcess err = new Error.ErrorProcess(Server.MapPath("..\\"));
				err.Add("DataCheck.analyse.CollectStat.stat_month",ex.ToString());

				this.Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				this.Response.End();
			}
			try
			{
				string strDate = Request["date"];
				string SQL = "select c_value,c_cname from app_data_config where c_ename='StandardPressure'";
				DataTable dt = db.Get_Data(SQL);
				float SPressure = Convert.ToSingle(dt.Rows[0][0].ToString());
				this.lbl_sp.InnerText = dt.Rows[0][1].ToString() + "：" + dt.Rows[0][0].ToString();
        
				// Covers the month that starts at the given date, from that moment to one second
				// before the same moment a month later. The third sum weights each average
				// pressure by its pass count, so the average can be recovered per day.
				SQL = "select colldate,sum(n_count),sum(n_hg),sum(n_hg*n_ap) from avgpressure_stat where colldate between '"+
						DateTime.Parse(strDate).ToString() +"' and '"+DateTime.Parse(strDate).AddMonths(1).AddSeconds(-1).ToString()+"' and substring(measureid,5,2) = '01' group by colldate order by colldate";
				dt = db.Get_Data(SQL);
				statDT = new DataTable();

				statDT.Columns.Add("日期");
				statDT.Columns.Add("检测数");
				statDT.Columns.Add("合格数");
				statDT.Columns.Add("平均压力");
				statDT.Columns.Add("合格率(%)");

				for (int i = 0; i <= dt.Rows.Count-1; i++)
				{
					DataRow dr = statDT.NewRow();
          // Sums come back as database values, so each is turned into text and then into an int.
          int n_count = Convert.ToInt32(dt.Rows[i][1].ToString());
          int n_hg = Convert.ToInt32(dt.Rows[i][2].ToString());

          double n_hgl;
					// A day with no checks gets a 0 rate instead of dividing by zero.
					if(n_count == 0)
					{
           n_hgl = 0;
          }
          else
          {
						// Example: 8 passed out of 10 checked gives 8*100/10 = 80.
						n_hgl = Math.Round((double.Parse(n_hg.ToString())*100/double.Parse(n_count.ToString())),2);
          }
          double n_ap;
					if(n_hg == 0)
          {
            n_ap = 0;
          }
          else
          {
            // Weighted mean. If the summed n_hg*n_ap is 2.4 and n_hg is 8, the average is 0.3.
            n_ap = Math.Round((Convert.ToDouble(dt.Rows[i][3].ToString()) / n_hg ),2);
          }
  					// Keeps the text before the first whitespace, which drops the time part of the
  					// date.
  					dr[0] = dt.Rows[i][0].ToString().Split()[0];
					dr[1] = dt.Rows[i][1].ToString();
					dr[2] = dt.Rows[i][2].ToString();
					dr[3] = n_ap.ToString();
					dr[4] = n_hgl.ToString();
					
					statDT.Rows.Add(dr);
				}

				DataGrid1.DataSource = statDT;
				DataGrid1.DataBind();

				this.lbl_title.InnerText = "平均压力/合格率月统计表";
				// The month report shows today's date as the date the table was made, not the
				// requested month.
				this.lbl_date.InnerText = "制表日期："+System.DateTime.Today.Date.ToString("yyyy-MM-dd");

				db.Close_Connection();
				db = null;
			}
			catch(Exception ex)
			{
				db.Close_Connection();
				db = null;
				Error.ErrorProcess err = new Error.ErrorProcess(Server.MapPath("..\\"));
				err.Add("DataCheck.analyse.CollectStat.stat_month",ex.ToString());
				this.Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				this.Response.End();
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
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Gives every header cell the td_top CSS class as the grid creates it.
		/// </summary>
		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			switch(e.Item.ItemType)
			{
				case ListItemType.Header:	//页头
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
					}
					break;
			}
		}
	}
}
