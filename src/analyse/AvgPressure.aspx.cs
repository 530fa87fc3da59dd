/*
 * Shows one measuring point's readings for one day and lets a user edit, add, delete and total
 * them. inittable loads the point's range and limits, the standard pressure and the day's rows,
 * and splits the rows into two HTML tables of text boxes. It caches the rows as measureDT and the
 * limits in ViewState. The generated text boxes are not rebuilt on postback, so saverecord and
 * stat read posted values straight from Request.Form by their "txt_num_i" and "txt_tag_i" names.
 * They find the row through hdn_selectid, a 1-based index into measureDT. Each button handler ends
 * by calling inittable again, so the tables reflect what is now stored.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Configuration;

namespace DataCheck.analyse
{
	/// <summary>
	/// AvgPressure 的摘要说明。
	/// </summary>
	public class AvgPressure : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlTable tbl_left;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_right;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measure;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_date;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_count;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_pressure;
		protected System.Web.UI.HtmlControls.HtmlInputButton btn_add;
		protected System.Web.UI.HtmlControls.HtmlInputButton btn_del;
		protected System.Web.UI.HtmlControls.HtmlButton btn_save;
		protected System.Web.UI.WebControls.TextBox TextBox1;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_add;
		protected System.Web.UI.WebControls.Button btn_addok;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_p;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_selectid;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_hgcount;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_ap;
		/// <summary>
		/// This is the day's rows as last loaded by inittable, in time order. Column 0 is the time,
		/// 1 the value and 2 the tag. It is restored from ViewState on postback, so row i-1 matches
		/// the generated controls numbered i.
		/// </summary>
		protected System.Data.DataTable measureDT;
		/// <summary>
		/// A request without measureid ends with an empty page. The add panel is hidden on every
		/// request, and only the add handlers or an empty day show it again.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{			
			if(Request["measureid"]==null)//无参数通过
			{
				Response.End();
			}
			else
			{
				tbl_add.Visible = false;
				if(!IsPostBack)
					inittable();
				else
				{
					// Postbacks skip the database and take the row cache from ViewState, which the
					// save, delete and statistics methods need to map indexes to times.
					measureDT = (DataTable)ViewState["measureDT"];
				}
			}		
		}

		/// <summary>
		/// The add-time box is cleared after every request's handlers have run, so a typed time is
		/// never shown again.
		/// </summary>
		private void Page_PreRender(object sender, System.EventArgs e)
		{
			TextBox1.Text = "";
		}

		/// <summary>
		/// 转义SQL字符串中的单引号
		/// </summary>
		private static string sqltext(string value)
		{
			// Doubles each single quote so the value can sit inside a quoted SQL literal; null
			// passes through and concatenates as empty.
			if(value == null)
				return null;
			return value.Replace("'","''");
		}

		/// <summary>
		/// 转换为JavaScript字符串常量内容
		/// </summary>
		private static string jsstring(string value)
		{
			if(value == null)
				return "";
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach(char c in value)
			{
				if(char.IsLetterOrDigit(c) || c == ' ' || c == ':' || c == '-' || c == '.')
					sb.Append(c);
				else
					sb.Append("\\u" + ((int)c).ToString("x4"));
			}
			return sb.ToString();
		}

		private void inittable()
		{
			DataBase dbobj = new DataBase();
			string strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.inittable",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				string strsql;
				string measureid = Request["measureid"];
				string date = Request["date"];
				
				td_measure.InnerText = "测压点：" + measureid;
				td_date.InnerText = "检测日期：" + date;
				
				// This uses the first metersetting row only. If no row exists, Rows[0] throws into
				// the catch and the page shows the generic error.
				strsql = "select N_Range,N_max,N_min from metersetting where measureid='" + sqltext(measureid) + "'" ;
				DataTable ndt = dbobj.Get_Data(strsql);
				// Range, max and min are stored as doubles because checkdata casts them back with
				// (double).
				ViewState["range"] =  double.Parse(ndt.Rows[0][0].ToString());
				ViewState["max"] = double.Parse(ndt.Rows[0][1].ToString());
				ViewState["min"] = double.Parse(ndt.Rows[0][2].ToString());
				
				strsql = "select c_value,c_cname from app_data_config where c_ename='StandardPressure'";
				ndt =  dbobj.Get_Data(strsql);
				double p =  System.Convert.ToDouble(ndt.Rows[0][0].ToString());
				// The standard pressure is kept as a string and reparsed by stat.
				ViewState["pressure"] = p.ToString();
				td_pressure.InnerText = ndt.Rows[0][1].ToString() + "：" + ndt.Rows[0][0].ToString();

				// The day runs from 00:00:00 to 23:59:59 of the date parameter, ordered by time so
				// row positions stay stable between this load and the next postback.
				strsql = "select colldatetime,n_num,i_tag from measuredata where measureid='" + sqltext(measureid) + "'";
				strsql = strsql + " and colldatetime between '" + sqltext(date) + " 00:00:00' and '" + sqltext(date) + " 23:59:59'";
				strsql = strsql + " order by colldatetime";
				ndt = dbobj.Get_Data(strsql);
				measureDT = ndt;
				ViewState["measureDT"] = measureDT;
				int n = ndt.Rows.Count;
				if(ndt.Rows.Count>0)
				{
					// Rows are numbered from 1. The first (n+1)/2 go to the left table and the
					// rest to the right. With n = 5 the split is 3, so rows 1 to 3 go left and
					// rows 4 and 5 go right.
					for(int i=1;i<=n;i++)
					{
						HtmlTableRow c_row = new HtmlTableRow();
						
						// Alternation counts within each column, so each column starts with a
						// normal row. With n = 5, rows 2 and 5 are alternating.
						if(i<=(n+1)/2 && i%2==0 || i>(n+1)/2 && ((i-(n+1)/2)%2==0))
						{
							c_row.Attributes.Add("itemtype","alternating");
							c_row.Attributes.Add("class","td_center");
						}
						else
						{
							c_row.Attributes.Add("itemtype","normal");
							c_row.Attributes.Add("class","td_center");
						}
						c_row.ID = "tr_" + i.ToString();
						// The row number passed to displaymenu is the same 1-based index the
						// server later reads from hdn_selectid.
						c_row.Attributes.Add("oncontextmenu","javascript:displaymenu(" + i.ToString() + ");");
						//tr1
						HtmlTableCell c_cell = new HtmlTableCell();
						c_cell.InnerText = get_time(DateTime.Parse(ndt.Rows[i-1][0].ToString()));
						c_cell.Align = "center";
						c_row.Controls.Add(c_cell);

						//tr2---num
						c_cell = new HtmlTableCell();
						c_cell.Align = "center";
						TextBox c_textbox = new TextBox();
						c_textbox.ID = "txt_num_" + i.ToString();
						c_textbox.CssClass = "textinput";
						c_textbox.Attributes.Add("onkeypress","txt_onkeypress('" + c_textbox.ID + "')");
						c_cell.Controls.Add(c_textbox);
						c_row.Controls.Add(c_cell);
						
						//tr3---tag
						c_cell = new HtmlTableCell();
						c_cell.Align = "center";
						c_textbox = new TextBox();
						c_textbox.ID = "txt_tag_" + i.ToString();
						c_textbox.CssClass = "textinput";
						// The tag box takes at most two characters.
						c_textbox.MaxLength = 2;
						c_textbox.Attributes.Add("onkeypress","txt_onkeypress2('" + c_textbox.ID + "')");
						c_cell.Controls.Add(c_textbox);
						c_row.Controls.Add(c_cell);
                        
						if(i<=(n+1)/2)
							tbl_left.Controls.Add(c_row);
						else
							tbl_right.Controls.Add(c_row);
						
					}
				}
				else
				{
					// With no readings for the day, the add panel is shown so a first time can be
					// entered.
					tbl_add.Visible = true;
				}

				if(ndt.Rows.Count>0)
				{
					for(int i=0;i<ndt.Rows.Count;i++)
					{						
						int j = i+1;
						if(j<=(n+1)/2)
						{
							// Controls[j] is used rather than j-1, which expects one control to
							// sit ahead of the generated rows in each table. Cell 1 holds the
							// value box and cell 2 the tag box.
							TextBox temptextbox = (TextBox)tbl_left.Controls[j].Controls[1].Controls[0];
							temptextbox.Text = ndt.Rows[i][1].ToString();
							temptextbox = (TextBox)tbl_left.Controls[j].Controls[2].Controls[0];
							temptextbox.Text = ndt.Rows[i][2].ToString();
						}
						else
						{
							// This converts the overall row number to its position in the right
							// table. With n = 5, row 4 becomes 1.
							j = j - (n+1)/2;
							TextBox temptextbox = (TextBox)tbl_right.Controls[j].Controls[1].Controls[0];
							temptextbox.Text = ndt.Rows[i][1].ToString();
							temptextbox = (TextBox)tbl_right.Controls[j].Controls[2].Controls[0];
							temptextbox.Text = ndt.Rows[i][2].ToString();
						}
					}
				}
				dbobj.Close_Connection();
				dbobj = null;
			}
			catch(Exception ex) 
			{
				dbobj.Close_Connection();
				dbobj = null;
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.initable",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
		}
		/// <summary>
		/// Formats the time of day as zero-padded 24-hour HH:mm:ss, so 9:05:30 becomes "09:05:30".
		/// </summary>
		private string get_time(DateTime datetime)
		{
			
			int hour =  datetime.Hour;
			int minute = datetime.Minute;
			int second = datetime.Second;

			string c_time;

			if(hour<10)
				c_time = "0" + hour.ToString();
			else
				c_time = hour.ToString();
			
			if(minute<10)
				c_time = c_time + ":0" + minute.ToString();
			else
				c_time = c_time + ":" + minute.ToString();

			if(second<10)
				c_time = c_time + ":0" + second.ToString();
			else
				c_time =c_time + ":" + second.ToString();

			return c_time;
		}
		/// <summary>
		/// 检查数据库读入数据范围
		/// </summary>
		/// <param name="num"></param>
		/// <param name="tag"></param>
		/// <returns>1超上限；2超下限；0正常；-1超量程</returns>
		private int checkdata(string num,string tag)
		{
			// The limits come from ViewState, so inittable must have run earlier for this page's
			// state. The incoming tag counts only for its sign; the return value replaces it.
			try
			{
				double range = (double)ViewState["range"];
				double max = (double)ViewState["max"];
				double min = (double)ViewState["min"];

				double v_num = double.Parse(num);
				int v_tag = int.Parse(tag);
				if(v_tag<0)
					return -1;
				// The range check comes before max, so with range 1.0, max 0.5 and min 0.2 a value
				// of 1.2 gives -1, 0.6 gives 1 and 0.1 gives 2.
				if(v_num>range || v_num<0)
					return -1;
				if(v_num>max)
					return 1;
				if(v_num<min)
					return 2;
				return 0;
			}
			catch (Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.checkdata",ex.ToString());
				// A value or tag that will not parse is logged and classed as -1, the same as out
				// of range.
				return -1;
			}
		}
		/// <summary>
		/// 添加记录
		/// </summary>
		/// <returns></returns>
		private bool addrecord()
		{
			DataBase dbobj;
			string strconn;
			string strsql;
			// The new time is the date query parameter plus the typed time, and it must form a
			// whole timestamp that DateTime.Parse accepts.
			string colldatetime = Request["date"] + " " + TextBox1.Text;
			
			dbobj = new DataBase();
			strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch
			{
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				DateTime.Parse(colldatetime);
			}
			catch
			{
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('添加失败！您输入的时间：" +  jsstring(TextBox1.Text) + " 不正确，请重新输入！');</script>"); 
				dbobj.Close_Connection();
				dbobj = null;
				return false;
			}
			try
			{
				// An exact match on point and timestamp counts as a duplicate and is refused with
				// an alert.
				strsql = "select * from measuredata where measureid='" + sqltext(Request["measureid"]) + "' and colldatetime='" + sqltext(colldatetime) + "'";
				DataTable ndt = dbobj.Get_Data(strsql);

				if(ndt.Rows.Count>0)
				{
					this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('添加失败！您输入的时间：" +  jsstring(TextBox1.Text) + " 已经存在，请重新输入！');</script>"); 
					dbobj.Close_Connection();
					dbobj = null;
					return false;
				}
				else
				{
					strsql = "select measurename,datatype from metersetting where measureid='" + sqltext(Request["measureid"].ToString()) + "'"; 
					ndt = dbobj.Get_Data(strsql);
					string measurename = ndt.Rows[0][0].ToString();
					string datatype = ndt.Rows[0][1].ToString();
						 
					// The new row copies the point's name and data type from metersetting and
					// starts with value 0 and tag 0.
					strsql = "insert into measuredata" 
						+ "(measureid,measurename,I_DataType,colldatetime,n_num,i_tag) " 
						+ "values('" + sqltext(Request["measureid"].ToString()) +"'"
						+ ",'" + sqltext(measurename)
						+ "','" + sqltext(datatype)
						+ "','" + sqltext(colldatetime)
						+ "',0,0)";
					dbobj.Run_SQL(strsql);
				}
			}
			catch
			{
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('添加失败！');</script>"); 
				dbobj.Close_Connection();
				dbobj = null;
				return false;
			}
			dbobj.Close_Connection();
			dbobj = null;
			return true;
		}
		/// <summary>
		/// 删除记录
		/// </summary>
		/// <returns></returns>
		private bool delrecord()
		{
			DataBase dbobj = new DataBase();
			string strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch
			{
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			string strsql;
			try
			{
				// The row to delete is found by the cached time of measureDT row hdn_selectid-1.
				// Exceptions are not caught here and reach the caller after the connection closes.
				strsql = "delete from measuredata where measureid = '" + sqltext(Request["measureid"]) + "' and colldatetime='" + measureDT.Rows[int.Parse(hdn_selectid.Value)-1][0] + "'";
				dbobj.Run_SQL(strsql);
			}
			finally
			{
				dbobj.Close_Connection();
			}
			dbobj = null;
			return true;
		}
		/// <summary>
		/// 保存记录
		/// </summary>
		/// <returns></returns>
		private bool saverecord()
		{
			DataBase dbobj = new DataBase();
			string strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.saverecord",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			try
			{
				string strsql;
				int n = measureDT.Rows.Count;
				// Only the one row named by hdn_selectid is saved, using the values posted under
				// that row's text box names.
				int i = int.Parse(hdn_selectid.Value);

				string num = Request.Form["txt_num_" + i.ToString()].ToString();
				string tag = Request.Form["txt_tag_" + i.ToString()].ToString();
				//检测数据正确性
				tag = checkdata(num,tag).ToString();
				// Parsing and reprinting normalises the value before it enters the SQL text; a
				// value that will not parse throws into the catch and the method returns false.
				num = double.Parse(num).ToString();
				
				// Saved rows are marked with i_sign=1 and matched by the cached timestamp of the
				// selected row.
				strsql = "update measuredata set "
					+ "n_num=" + num
					+ ",i_tag=" + tag
					+ ",i_sign=1"
					+ " where measureid = '" + sqltext(Request["measureid"]) + "' and colldatetime='" + measureDT.Rows[int.Parse(hdn_selectid.Value)-1][0] + "'";
				dbobj.Run_SQL(strsql);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.saverecord",ex.ToString());
				dbobj.Close_Connection();
				return false;
			}
			dbobj.Close_Connection();
			dbobj = null;
			return true;
		}
		/// <summary>
		/// 统计
		/// </summary>
		/// <returns></returns>
		private bool stat()
		{	
			DataBase dbobj;
			string strconn;
			string strsql;
			double pressure;
			double avgpressure;
			double hgl;
			// tempvalue, n_count and n_hg build the average and pass count. max and min are seeded
			// by the first counted row rather than by these zeros.
			double tempvalue = 0;
			double max = 0;
			double min = 0;
			int n_count = 0;
			int n_hg = 0;
			dbobj = new DataBase();
			strconn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				dbobj.Create_Connection(strconn);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.stat",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}

			try
			{
				// The standard pressure string was stored by inittable and is parsed again here.
				pressure = System.Convert.ToDouble(ViewState["pressure"].ToString());
				for(int i=1;i<=measureDT.Rows.Count;i++)
				{
					string num = Request.Form["txt_num_"+i.ToString()].ToString();
					string tag = Request.Form["txt_tag_"+i.ToString()].ToString();
					// A row whose posted value or tag differs from the cache is saved first,
					// through saverecord and its own connection. A failed save aborts the whole
					// calculation.
					if((num!=measureDT.Rows[i-1][1].ToString()) || (tag!=measureDT.Rows[i-1][2].ToString()))
					{
						hdn_selectid.Value = i.ToString();
						if(!this.saverecord())
						{
							throw new Exception("save record '" + i.ToString() + "' failed!"); 
						}
						// For a changed row, the tag used below is the recomputed classification,
						// not the typed text.
						tag = checkdata(num,tag).ToString();
					}
					// Rows tagged -1 are left out. Tags 0, 1 and 2 are all counted, including
					// readings above or below the limits.
					if(int.Parse(tag)>=0)
					{
						n_count = n_count + 1;
						tempvalue = tempvalue + System.Convert.ToDouble(num);
						if(System.Convert.ToDouble(num)>max || n_count==1)
							max = System.Convert.ToDouble(num);
						if(System.Convert.ToDouble(num)<min || n_count==1)
							min = System.Convert.ToDouble(num);
						// A reading passes when it is at least the standard pressure. With values
						// 0.30, 0.35 and 0.40 and a standard of 0.35, the count is 3, passes are
						// 2, the average is 0.35, max is 0.40 and min is 0.30.
						if(System.Convert.ToDouble(num)>=pressure)
						{	
							n_hg = n_hg + 1;
						}
					}
				}
				
				if(n_count==0)
					avgpressure = 0;
				else
					avgpressure = Math.Round(tempvalue / n_count, 3);
				// The pass rate is a percentage rounded to two places, so 2 of 3 gives 66.67; with
				// no counted rows it is 0 rather than a division by zero.
				if(n_count==0)
					hgl = 0;
				else
					hgl = Math.Round((double.Parse(n_hg.ToString())*100)/ n_count, 2);
				td_count.InnerText = "总检测数：" + n_count.ToString();
				td_hgcount.InnerText = "合格数：" + n_hg.ToString();
				td_ap.InnerText = "平均压力(MPA)：" + avgpressure.ToString();

				strsql = "select * from avgpressure_stat where measureid='" + sqltext(Request["measureid"]) + "' and colldate='" + sqltext(Request["date"]) + "'";
				DataTable ndt = dbobj.Get_Data(strsql);
				// The statistics row for the point and date is inserted the first time and updated
				// after that. The insert relies on the table's column order and always resets
				// i_tag to 0.
				if(ndt.Rows.Count==0)
				{
					strsql = "insert into avgpressure_stat "
						+ "values('" + sqltext(Request["measureid"]) + "'"
						+ ",'" + sqltext(Request["date"]) + "'"
						+ "," + n_count.ToString()
						+ "," + n_hg.ToString()
						+ "," + hgl.ToString()
						+ "," + avgpressure.ToString()
						+ "," + max.ToString()
						+ "," + min.ToString()
						+ ",0)";
				}
				else
				{
					strsql = "update avgpressure_stat "
						+ "set n_count=" + n_count.ToString()
						+ ",n_hg=" + n_hg.ToString()
						+ ",n_hgl=" + hgl.ToString()
						+ ",n_ap=" + avgpressure.ToString()
						+ ",n_max=" + max.ToString()
						+ ",n_min=" + min.ToString()
						+ ",i_tag=0"
						+ " where measureid='" + sqltext(Request["measureid"]) + "' and colldate='" + sqltext(Request["date"]) + "'";
				}
				dbobj.Run_SQL(strsql);
			}
			catch(Exception ex) 
			{
				Error.ErrorProcess errorprocess = new Error.ErrorProcess(Server.MapPath("..\\"));
				errorprocess.Add("DataCheck.analyse.AvgPressure.stat",ex.ToString());
				dbobj.Close_Connection();
				dbobj = null;
				return false;
			}
			dbobj.Close_Connection();
			dbobj = null;
			return true;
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
			this.btn_addok.Click += new System.EventHandler(this.btn_addok_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.btn_add.ServerClick += new System.EventHandler(this.btn_add_ServerClick);
			this.btn_del.ServerClick += new System.EventHandler(this.btn_del_ServerClick);
			this.btn_save.ServerClick += new System.EventHandler(this.btn_save_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);

		}
		#endregion

		#region 按钮事件代码
		private void btn_addok_Click(object sender, System.EventArgs e)
		{
			// The add panel is hidden on success and kept visible on failure so the user can
			// retry. Both paths rebuild the tables afterwards.
			if(addrecord())
			{
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('添加成功！');</script>"); 
				tbl_add.Visible = false;
			}
			else
			{
				tbl_add.Visible = true;
			}
			inittable();
		}

		private void btn_save_ServerClick(object sender, System.EventArgs e)
		{
			if(saverecord())
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('保存成功！');</script>"); 
			else
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('保存失败！');</script>"); 
			inittable();
		}

		/// <summary>
		/// The tables are rebuilt because the generated rows are not recreated by postback on their
		/// own.
		/// </summary>
		private void btn_add_ServerClick(object sender, System.EventArgs e)
		{
			tbl_add.Visible = true;
			inittable();
		}

		private void btn_del_ServerClick(object sender, System.EventArgs e)
		{
			if(delrecord())
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('删除成功！');</script>"); 
			else
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('删除失败！');</script>"); 
			inittable();
		}

		/// <summary>
		/// The statistics are computed from the posted boxes, changed rows are saved along the way,
		/// and the tables are then rebuilt from the database.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			if(!this.stat())
				this.Page.RegisterStartupScript("onclick","<script language=javascript>alert('计算失败！');</script>"); 
			inittable();
		}

		#endregion
	}
}
