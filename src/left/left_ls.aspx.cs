/*
 * Drives a panel for choosing a measurement data type, terminals and a date range, then opens
 * operatereport.aspx in the main frame. Mode 0 of RadioButtonList1 uses the single terminal in
 * Dropdownlist3. Mode 1 uses a list built with Dropdownlist4, ListBox1 and the delete, up and down
 * buttons, kept as a DataTable in view state under "listtbl". Button1_Click is the shared exit: it
 * validates the range, turns the chosen terminals into meter rows via get_measure, stores them in
 * Session["or_listtbl"] and registers the script that opens the report. Page_Load, the
 * Dropdownlist3 and Dropdownlist6 handlers and the four quick-range buttons all end in
 * Button1_Click.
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
	/// left_ls 的摘要说明。
	/// </summary>
	public class left_ls : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist6;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.Button Button3;
		protected System.Web.UI.WebControls.Button Button4;
		protected System.Web.UI.WebControls.Button Button5;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_mult;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_one;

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
			this.Dropdownlist6.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist6_SelectedIndexChanged);
			this.Dropdownlist4.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist4_SelectedIndexChanged);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Dropdownlist3.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist3_SelectedIndexChanged);
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Button3.Click += new System.EventHandler(this.Button3_Click);
			this.Button4.Click += new System.EventHandler(this.Button4_Click);
			this.Button5.Click += new System.EventHandler(this.Button5_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!Page.IsPostBack)
			{
				// Without measureid in the query string the page defaults to today. With it, the
				// page takes the date and preselects terminal and data type from the request.
				if(Request["measureid"]==null)
				{
					Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
					Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
					initlist();
					this.RadioButtonList1.SelectedIndex=0;
					this.tbl_mult.Visible=false;
					this.tbl_one.Visible=true;
					// Called directly so the first view immediately opens a report for the default
					// choices.
					Button1_Click(sender,e);
				}
				else
				{
					// Both calendars get the same "date" value, giving a one-day range.
					Webcalendar1.Value=Request["date"];
					Webcalendar2.Value=Request["date"];
					initlist();
					this.RadioButtonList1.SelectedIndex=0;
					this.tbl_mult.Visible=false;
					this.tbl_one.Visible=true;
		
					// The first four characters of measureid are matched to a terminal value and
					// characters 4–5 to a data type id. Substring needs at least six characters,
					// and if nothing matches, the default selection stays.
					for(int i=0;i<=this.Dropdownlist3.Items.Count-1;i++)
						if(this.Dropdownlist3.Items[i].Value==Request["measureid"].Substring(0,4))
						{
							this.Dropdownlist3.SelectedIndex=i;
							break;
						}
					for(int i=0;i<=this.Dropdownlist6.Items.Count-1;i++)
						if(this.Dropdownlist6.Items[i].Value==Request["measureid"].Substring(4,2))
						{
							this.Dropdownlist6.SelectedIndex=i;
							break;
						}	
					Button1_Click(sender,e);
				}
					
			}
		}
	
		//初始化下拉列表
		private void initlist()
		{
			DataBase mydb=null;
			try
			{
				//连接数据库，从表中获取数据
				string tablename,strcon;
				DataTable dt;
				strcon=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
					
				mydb=new DataBase();
				mydb.Create_Connection(strcon);
				
				//监测站
				tablename="terminalsetting";
				string sql;
				sql = "select termid,termname from "+tablename+" where mobileno not in ('10000000000','20000000000') order by termid";

				dt=mydb.Get_Data(sql);
				// Dropdownlist3 is bound from a copy and lists only real terminals. The two rows
				// inserted below reach only Dropdownlist4.
				this.Dropdownlist3.DataSource = dt.Copy();
				this.Dropdownlist3.DataTextField = "termname";
				this.Dropdownlist3.DataValueField = "termid";
				this.Dropdownlist3.DataBind();
				
				// A blank row goes at index 0 and an "all" row at index 1, so real terminals in
				// Dropdownlist4 start at index 2. Dropdownlist4_SelectedIndexChanged relies on
				// that when it loops from 2.
				DataRow dr=dt.NewRow();
				dr[0]="";
				dr[1]="";
				dt.Rows.InsertAt(dr,0);
				
				dr=dt.NewRow();
				dr[0]="all";
				dr[1]="(所有终端站点)";
				dt.Rows.InsertAt(dr,1);

				this.Dropdownlist4.DataSource = dt.Copy();
				this.Dropdownlist4.DataTextField = "termname";
				this.Dropdownlist4.DataValueField = "termid";
				this.Dropdownlist4.DataBind();

				//监测项目
				tablename="datatype_config";
				// Data types with class '1'. Their ids are what Page_Load compares with characters
				// 4–5 of measureid.
				sql = "select id,name from "+tablename+" where class='1' order by id";

				dt=mydb.Get_Data(sql);
				this.Dropdownlist6.DataSource = dt;
				this.Dropdownlist6.DataTextField = "name";
				this.Dropdownlist6.DataValueField = "id";
				this.Dropdownlist6.DataBind();
			}
			catch(Exception ex)
			{
				//创建错误日志信息
				Error.ErrorProcess myerror=new Error.ErrorProcess(this.Server.MapPath(@"..\"));
				myerror.Add("DataCheck.analyse.left_RD.initlist",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			finally
			{
				if(mydb!=null)
					mydb.Close_Connection();
				mydb = null;
			}
		}
		//绑定监测站列表
		private void bindlistbox()
		{
			// Starts from an empty two-column table so the list box binds empty until a list
			// exists in view state.
			DataTable dt1=new DataTable();
			dt1.Columns.Add("termid");
			dt1.Columns.Add("termname");
			if(this.ViewState["listtbl"]!=null)
				dt1=(DataTable) this.ViewState["listtbl"];
			this.ListBox1.DataSource = dt1;
			this.ListBox1.DataTextField = "termname";
			this.ListBox1.DataValueField = "termid";
			this.ListBox1.DataBind();
		}

		//改变日期范围
		private void RadioButtonList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 0 shows the single-terminal table and index 1 the multi-terminal one.
			// AutoPostBack on Dropdownlist6 is on only in single mode, so a data type change
			// reopens the report at once there, while multi mode waits for Button1.
			switch (RadioButtonList1.SelectedIndex)
			{
				case 0:
					tbl_mult.Visible=false;
					tbl_one.Visible=true;
					this.Dropdownlist6.AutoPostBack=true;
					break;
				case 1:
					tbl_mult.Visible=true;
					tbl_one.Visible=false;
					this.Dropdownlist6.AutoPostBack=false;
					break;
			}
		}

		//监测站插入列表
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataTable dt1;
			DataRow dr1;
			// First addition: a blank choice adds nothing, a real terminal adds one row, and "all"
			// copies every terminal from index 2 on.
			if(this.ViewState["listtbl"]==null)
			{
				dt1=new DataTable();
				dt1.Columns.Add("termid");
				dt1.Columns.Add("termname");
				if(this.Dropdownlist4.SelectedItem.Value!="" && this.Dropdownlist4.SelectedItem.Value!="all")
				{
					dr1=dt1.NewRow();
					dr1[0]=this.Dropdownlist4.SelectedItem.Value.ToString();
					dr1[1]=this.Dropdownlist4.SelectedItem.Text.ToString();
					dt1.Rows.Add(dr1);
				}
				else if(this.Dropdownlist4.SelectedItem.Value=="all")
				{
					for(int i=2;i<=this.Dropdownlist4.Items.Count-1;i++)
					{
						dr1=dt1.NewRow();
						dr1[0]=this.Dropdownlist4.Items[i].Value.ToString();
						dr1[1]=this.Dropdownlist4.Items[i].Text.ToString();
						dt1.Rows.Add(dr1);
					}			
				}
			}
			else
			{
				dt1=(DataTable) this.ViewState["listtbl"];
				if(this.Dropdownlist4.SelectedItem.Value!="" && this.Dropdownlist4.SelectedItem.Value!="all")
				{
					int i;
					// Linear search for the termid. If no row matches, the loop ends with i equal
					// to Rows.Count; for example, three rows without a match leave i at 3, and the
					// row is appended.
					for(i=0;i<=dt1.Rows.Count-1;i++)
					{
						if(dt1.Rows[i][0].ToString()==this.Dropdownlist4.SelectedItem.Value.ToString())
						{
							break;
						}
					}
					if(i==dt1.Rows.Count)
					{
						dr1=dt1.NewRow();
						dr1[0]=this.Dropdownlist4.SelectedItem.Value.ToString();
						dr1[1]=this.Dropdownlist4.SelectedItem.Text.ToString();
						dt1.Rows.Add(dr1);
					}
				}
				else if(this.Dropdownlist4.SelectedItem.Value=="all")
				{
					for(int i=2;i<=this.Dropdownlist4.Items.Count-1;i++)
					{
						// Select with doubled quotes finds termids already listed, so "all"
						// appends only missing terminals and keeps the existing order.
						if(dt1.Select("termid='"+this.Dropdownlist4.Items[i].Value.Replace("'","''")+"'").Length==0)
						{
							dr1=dt1.NewRow();
							dr1[0]=this.Dropdownlist4.Items[i].Value.ToString();
							dr1[1]=this.Dropdownlist4.Items[i].Text.ToString();
							dt1.Rows.Add(dr1);
						}
					}		
				}
			}
			// Resetting to the blank entry lets the same terminal be picked again and still raise
			// the change event.
			this.Dropdownlist4.SelectedIndex=0;
			// The table goes back to view state before rebinding, because every list edit reads it
			// from there.
			this.ViewState["listtbl"]=dt1;
			bindlistbox();
		}

		private void Dropdownlist3_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			Button1_Click(sender,e);
		}
		//删除监测站
		private void btn_del_Click(object sender, System.EventArgs e)
		{
			DataTable dt1;
			if(this.ViewState["listtbl"]==null)
			{
				dt1=new DataTable();
				dt1.Columns.Add("termid");
				dt1.Columns.Add("termname");
			}
			else
			{
				dt1=(DataTable) this.ViewState["listtbl"];
				if(this.ListBox1.SelectedIndex>=0)
				{
					// The list box is bound from this table in the same order, so its index
					// addresses the matching row. With no selection, index -1, nothing is removed.
					dt1.Rows.RemoveAt(this.ListBox1.SelectedIndex);
				}

			}
			this.ViewState["listtbl"]=dt1;
			bindlistbox();
		}
		//监测站上移
		private void btn_up_Click(object sender, System.EventArgs e)
		{
			DataTable dt1;
			DataRow dr1;
			if(this.ViewState["listtbl"]==null)
			{
				dt1=new DataTable();
				dt1.Columns.Add("termid");
				dt1.Columns.Add("termname");
			}
			else
			{
				dt1=(DataTable) this.ViewState["listtbl"];
				// Needs index 1 or more. It copies the row's values into a fresh row, removes the
				// old one and inserts the copy one place higher; for example, index 2 moves to 1.
				if(this.ListBox1.SelectedIndex>=1)
				{
					dr1=dt1.NewRow();
					dr1[0]=dt1.Rows[this.ListBox1.SelectedIndex][0].ToString();
					dr1[1]=dt1.Rows[this.ListBox1.SelectedIndex][1].ToString();
					dt1.Rows.RemoveAt(this.ListBox1.SelectedIndex);
					dt1.Rows.InsertAt(dr1,this.ListBox1.SelectedIndex-1);			
					this.ListBox1.SelectedIndex=this.ListBox1.SelectedIndex-1;	
					// The script selects the moved entry again in the browser after the list is
					// rebound.
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+this.ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			this.ViewState["listtbl"]=dt1;
			bindlistbox();
		}
		//监测站下移
		private void btn_down_Click(object sender, System.EventArgs e)
		{
			DataTable dt1;
			DataRow dr1;
			if(this.ViewState["listtbl"]==null)
			{
				dt1=new DataTable();
				dt1.Columns.Add("termid");
				dt1.Columns.Add("termname");
			}
			else
			{
				dt1=(DataTable) this.ViewState["listtbl"];
				// Needs a selection that is not the last item: with four items, index 3 is
				// refused.
				if(this.ListBox1.SelectedIndex>=0 && this.ListBox1.SelectedIndex<=this.ListBox1.Items.Count-2)
				{
					dr1=dt1.NewRow();
					dr1[0]=dt1.Rows[this.ListBox1.SelectedIndex][0].ToString();
					dr1[1]=dt1.Rows[this.ListBox1.SelectedIndex][1].ToString();
					dt1.Rows.RemoveAt(this.ListBox1.SelectedIndex);
					dt1.Rows.InsertAt(dr1,this.ListBox1.SelectedIndex+1);			
					this.ListBox1.SelectedIndex=this.ListBox1.SelectedIndex+1;	
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+this.ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			this.ViewState["listtbl"]=dt1;
			bindlistbox();
		}
	
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string param;
			string starttime,endtime;
			// Ranges are whole days, from 00:00:00 on the first date to 23:59:59 on the last.
			starttime=Webcalendar1.Value.ToString()+" 00:00:00";
			endtime=Webcalendar2.Value.ToString()+" 23:59:59";
			if(!checkdatetime(starttime,endtime)) return;
			switch(this.RadioButtonList1.SelectedIndex)
			{
				case 0:
					DataTable dt_temp=new DataTable();
					dt_temp.Columns.Add("termid");
					dt_temp.Columns.Add("termname");
					// Wraps the single terminal in a one-row table with the same termid/termname
					// columns, so get_measure treats both modes alike.
					dt_temp.Rows.Add(dt_temp.NewRow());
					dt_temp.Rows[0][0]=this.Dropdownlist3.SelectedItem.Value.ToString();
					dt_temp.Rows[0][1]=this.Dropdownlist3.SelectedItem.Text.ToString();
					// The meter rows travel in session state. The URL carries only type, datatype
					// and the two times.
					Session["or_listtbl"]=get_measure(dt_temp,this.Dropdownlist6.SelectedItem.Value);
					param="type=0";
					param=param+"&datatype="+HttpUtility.UrlEncode(this.Dropdownlist6.SelectedItem.Value);
					param=param+"&starttime="+HttpUtility.UrlEncode(starttime);
					param=param+"&endtime="+HttpUtility.UrlEncode(endtime);
					this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/operatereport.aspx?"+param+"&timeid="+DateTime.Now.ToString()+"','main');</script>");
					break;

				case 1:
					param="type=1";
					param=param+"&datatype="+HttpUtility.UrlEncode(this.Dropdownlist6.SelectedItem.Value);
					
					// Multi mode needs one to seven terminals. Otherwise it alerts and returns
					// without opening a report, leaving the session value as it was.
					if(this.ViewState["listtbl"]==null)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}
					else if(((DataTable) this.ViewState["listtbl"]).Rows.Count==0)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}
					else if(((DataTable) this.ViewState["listtbl"]).Rows.Count>7)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"选择的检测点不能超过7个！\");</script>");
						return;
					}
					else
					{
						Session["or_listtbl"]=get_measure((DataTable) this.ViewState["listtbl"],this.Dropdownlist6.SelectedItem.Value);

						param=param+"&starttime="+HttpUtility.UrlEncode(starttime);
						param=param+"&endtime="+HttpUtility.UrlEncode(endtime);
						this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/operatereport.aspx?"+param+"&timeid="+DateTime.Now.ToString()+"','main');</script>");
					}
					break;
			}
			return;
		}
		//判断日期输入正确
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
					// The limit is 5 days in mode 1 and 10 otherwise, measured from the start. A
					// start of day D 00:00:00 with an end of D+4 23:59:59 is within AddDays(5),
					// but D+5 23:59:59 is rejected, so mode 1 allows five calendar days.
					if(this.RadioButtonList1.SelectedIndex==1)
					{
						if(starttime1.AddDays(5)<endtime1)
						{
							ret=false;
							this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"日期范围不能超过五天，请重新输入！\");</script>");
						}	
					}
					else
					{
						if(starttime1.AddDays(10)<endtime1)
						{
							ret=false;
							this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"日期范围不能超过十天，请重新输入！\");</script>");
						}	
					}
				}
				else
				{
					ret=false;
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"开始时间不能大于结束时间，请重新输入！\");</script>");
				}
			}
			catch
			{
				ret=false;
				// A date that fails to parse lands here and gets its own alert.
				this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"日期输入有误，请重新输入！\");</script>");
			}
			return ret;
		}

		private void Dropdownlist6_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			Button1_Click(sender,e);
		}

		/// <summary>
		/// Quick ranges all end today: Button2 covers today only, Button3 two days, Button4 three
		/// and Button5 five, which still fits the mode-1 limit. Each then runs Button1_Click.
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
			Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
			Button1_Click(sender,e);
		}

		private void Button3_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=System.DateTime.Today.Date.AddDays(-1).ToString().Split()[0];
			Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
			Button1_Click(sender,e);
		}

		private void Button4_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=System.DateTime.Today.Date.AddDays(-2).ToString().Split()[0];
			Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
			Button1_Click(sender,e);
		}

		private void Button5_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=System.DateTime.Today.Date.AddDays(-4).ToString().Split()[0];
			Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
			Button1_Click(sender,e);
		}

		//get the measures
		private DataTable get_measure(DataTable termlist,string datatype)
		{
			// Joins the termids into a quoted list with doubled quotes, so terminals A and B give
			// 'A','B'. It then selects matching metersetting rows for the data type, ordered by
			// measureid.
			DataBase mydb=null;
			string strcon;
			DataTable dt=new DataTable();
			string sql,termids;
			int i;
			try
			{
				strcon=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
					
				mydb=new DataBase();
				mydb.Create_Connection(strcon);

				termids="";
				for(i=0;i<=termlist.Rows.Count-1;i++)
					termids=termids+"'"+termlist.Rows[i]["termid"].ToString().Replace("'","''")+"',";
				termids=termids.TrimEnd(',');

				sql="select measureid,measurename,c_unit from metersetting";
				// A null datatype is compared as an empty string.
				sql+=" where datatype = '"+(datatype==null?"":datatype.Replace("'","''"))+"' and termid in ("+termids+")";
				sql+="order by measureid";
				dt=mydb.Get_Data(sql);
			}
			catch(Exception ex)
			{
				//创建错误日志信息
				Error.ErrorProcess myerror=new Error.ErrorProcess(this.Server.MapPath(@"..\"));
				myerror.Add("DataCheck.analyse.left_OR.get_measure",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			finally
			{
				if(mydb!=null)
					mydb.Close_Connection();
				mydb = null;
			}
			return dt;
		}

	}
}
