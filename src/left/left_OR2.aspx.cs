/*
 * This is a left-hand selection panel. The user picks a date range, a data type, and either one
 * terminal or a list of terminals. It then stores the matching measurement rows in
 * Session["or_listtbl"] and opens ../analyse/operatereport.aspx in the frame named main. On first
 * load, Page_Load fills the drop-downs through initlist, can preselect values from the measureid
 * and date query values, and calls Button1_Click so a report opens at once. In multi mode the
 * chosen terminals live in a DataTable in ViewState["listtbl"]; the add, delete, up and down
 * handlers edit that table, write it back, and rebind ListBox1 through bindlistbox.
 * RadioButtonList1 index 0 or 1 selects single or multi mode, which controls which table is
 * visible and which date limit checkdatetime applies.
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
	public class left_OR2 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.Button Button3;
		protected System.Web.UI.WebControls.Button Button4;
	
	
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{

				if(Request["measureid"]==null)
				{
					// Split() with no arguments splits on whitespace, so [0] keeps only the date
					// part of the culture-formatted DateTime text; that text is later joined with
					// " 00:00:00" and parsed back.
					Webcalendar1.Value=DateTime.Today.Date.ToString().Split()[0]; 
					Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0]; 
					initlist();
					RadioButtonList1.SelectedIndex=0;
					tbl_mult.Visible=false;
					tbl_one.Visible=true;
					Button1_Click(sender,e);
				}
				else
				{   
					// The same date is used for both ends, so a report opened from a measureid
					// link covers exactly that one day.
					Webcalendar1.Value=Request["date"];
					Webcalendar2.Value=Request["date"];
					initlist();
					RadioButtonList1.SelectedIndex=0;
					tbl_mult.Visible=false;
					tbl_one.Visible=true;

					// The first four characters of measureid are matched against terminal ids, and
					// characters 4–5 against data type ids. measureid must be at least six
					// characters long, or Substring throws. If nothing matches, the drop-down
					// keeps its first item.
					for(int i=0;i<Dropdownlist3.Items.Count;i++)
						if(Dropdownlist3.Items[i].Value==Request["measureid"].Substring(0,4))
						{
							Dropdownlist3.SelectedIndex=i;
							break;
						}
					for(int i=0;i<Dropdownlist6.Items.Count;i++)
						if(Dropdownlist6.Items[i].Value==Request["measureid"].Substring(4,2))
						{
							Dropdownlist6.SelectedIndex=i;
							break;
						}
						
					Button1_Click(sender,e);
				}


			}
		}

		/// <summary>
		/// Opens one connection and fills three drop-downs from it: terminals for Dropdownlist3 and
		/// Dropdownlist4, and data types with class '0' for Dropdownlist6. The finally block closes
		/// the connection whether the queries succeed or the catch ends the response.
		/// </summary>
		private void initlist()
		{  
			DataBase dba=null;
			try
			{
				//取得连接
				DataTable tbl;
				string conn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];//数据库连接
				dba = new DataBase();
				dba.Create_Connection(conn);
	            
				//下拉框1
				string sql;
				sql= "select termid,termname from terminalsetting where mobileno not in ('10000000000','20000000000') order by termid";
				tbl=dba.Get_Data(sql);
				Dropdownlist3.DataSource = tbl.Copy() ;
				Dropdownlist3.DataTextField="termname";
				Dropdownlist3.DataValueField="termid";
				// Dropdownlist3 is bound before the blank and "all" rows are inserted below, so it
				// lists only real terminals.
				Dropdownlist3.DataBind();

				DataRow dbrow= tbl.NewRow();
				dbrow[0]="";
				dbrow[1]="";
				// The blank row sits at index 0 and the "all" row at index 1.
				// Dropdownlist4_SelectedIndexChanged relies on real terminals starting at index 2.
				tbl.Rows.InsertAt(dbrow,0);

				dbrow= tbl.NewRow();
				dbrow[0]="all";
				dbrow[1]="(所有终端站点)";
				tbl.Rows.InsertAt(dbrow,1);

				//Dropdownlist4
				Dropdownlist4.DataSource = tbl.Copy() ;
				Dropdownlist4.DataTextField="termname";
				Dropdownlist4.DataValueField="termid";
				Dropdownlist4.DataBind();				

				sql= "select id,name from datatype_config where class='0' order by id";
				tbl=dba.Get_Data(sql);
				Dropdownlist6.DataSource =tbl;
				Dropdownlist6.DataTextField="name";
				Dropdownlist6.DataValueField="id";
				Dropdownlist6.DataBind();
			}
			catch(Exception ex)
			{
				//系统异常处理模块
				Error.ErrorProcess erp;
				// On failure the error is logged under the server folder one level up, a red
				// message is written, and Response.End stops the page.
				erp=new Error.ErrorProcess(Server.MapPath(@"..\"));
				erp.Add("DataCheck.analyse.left_RD.initlist",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();

			}
			finally
			{
				if(dba!=null)
					dba.Close_Connection();
				dba=null; 
			}
		}

		/// <summary>
		/// Rebinds ListBox1 from ViewState["listtbl"], or from an empty two-column table if none
		/// exists yet. Because of this, list item i always matches table row i, which the delete,
		/// up and down handlers depend on.
		/// </summary>
		private void bindlistbox()
		{

			DataTable tbl=new DataTable();
			tbl.Columns.Add("termid");
			tbl.Columns.Add("termname");
			if(ViewState["listtbl"]!=null)
				tbl=(DataTable)ViewState["listtbl"];
			
			ListBox1.DataSource=tbl;
			ListBox1.DataTextField="termname";
			ListBox1.DataValueField="termid";
			ListBox1.DataBind();

		}


	

		private void RadioButtonList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch(RadioButtonList1.SelectedIndex)
			{
				case 0:
					tbl_mult.Visible=false;
					tbl_one.Visible=true;
					// AutoPostBack on the type list is enabled only in single mode. In multi mode,
					// changing the type waits until Button1 is pressed.
					Dropdownlist6.AutoPostBack=true;
					break;
				case 1:
					tbl_mult.Visible=true;
					tbl_one.Visible=false;
					Dropdownlist6.AutoPostBack=false;
					break;
			}
		}

		/// <summary>
		/// Adds the Dropdownlist4 choice to the multi-terminal list. A blank choice adds nothing, a
		/// terminal is added once, and "all" adds every terminal from index 2 on that is not
		/// already present. Example: list holds A and the items are blank, all, A, B; choosing
		/// "all" adds only B.
		/// </summary>
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{  
			
			DataTable tbl;
			DataRow dr;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{
					dr=tbl.NewRow();
					dr[0]=Dropdownlist4.SelectedItem.Value.ToString();
					dr[1]=Dropdownlist4.SelectedItem.Text.ToString();
					tbl.Rows.Add(dr);

				}
				else if(Dropdownlist4.SelectedItem.Value=="all")
				{
					for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
					{
						dr=tbl.NewRow();
						dr[0]=Dropdownlist4.Items[i].Value.ToString();
						dr[1]=Dropdownlist4.Items[i].Text.ToString();
						tbl.Rows.Add(dr);
					}
				}
			}
			else
			{
				tbl=(DataTable)ViewState["listtbl"];
				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{
					int i;
					// The loop exits with i equal to Rows.Count only when no row has this termid,
					// so the row below is added only if it is absent.
					for(i=0;i<=tbl.Rows.Count-1;i++)
						if(tbl.Rows[i][0].ToString()==Dropdownlist4.SelectedItem.Value.ToString())
						{
							break;
						}
							if(i==tbl.Rows.Count)
						{
							dr=tbl.NewRow();
							dr[0]=Dropdownlist4.SelectedItem.Value.ToString();
							dr[1]=Dropdownlist4.SelectedItem.Text.ToString();
							tbl.Rows.Add(dr);
						}

				}
				else if(Dropdownlist4.SelectedItem.Value=="all")
				{
					for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
					{
						if(tbl.Select("termid='"+Dropdownlist4.Items[i].Value+"'").Length==0)
						{
							dr=tbl.NewRow();
							dr[0]=Dropdownlist4.Items[i].Value.ToString();
							dr[1]=Dropdownlist4.Items[i].Text.ToString();
							tbl.Rows.Add(dr);
						}
					}
				}
			}
             // Resetting to the blank item lets the user pick the same entry again and still raise
             // a change event.
             Dropdownlist4.SelectedIndex=0;


			ViewState["listtbl"]=tbl;
			bindlistbox();

		}

		private void Dropdownlist3_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			 Button1_Click(sender,e);		
		}

		/// <summary>
		/// Removes the table row at the selected list index; with nothing selected (index -1) the
		/// table is stored back unchanged.
		/// </summary>
		private void btn_del_Click(object sender, System.EventArgs e)
		{
			DataTable tbl=null;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=0)
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
			}
	
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		private void btn_up_Click(object sender, System.EventArgs e)
		{
			DataTable tbl=null;
			DataRow dr;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)ViewState["listtbl"];
				// Index 0 is excluded because the top item cannot move up. The row's values are
				// copied into a new row, the old row is removed, and the copy is inserted one
				// place higher.
				if(ListBox1.SelectedIndex>=1)
				{
					dr=tbl.NewRow();
					dr[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					dr[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
					tbl.Rows.InsertAt(dr,ListBox1.SelectedIndex-1);

					ListBox1.SelectedIndex=ListBox1.SelectedIndex-1;
					// bindlistbox rebinds the list after this, so the script reselects the moved
					// item on the client. Example: selected 2 becomes 1, and option 1 is selected.
					this.Page.RegisterStartupScript("focus", "<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");

				}
			}
	
			ViewState["listtbl"]=tbl;
			bindlistbox();		
		}

		private void btn_down_Click(object sender, System.EventArgs e)
		{
			DataTable tbl=null;
		
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)ViewState["listtbl"];
				// The upper bound keeps the last item from moving down past the end of the table.
				if(ListBox1.SelectedIndex>=0 && ListBox1.SelectedIndex<=ListBox1.Items.Count-2)
				{
					DataRow dr;
					dr=tbl.NewRow();
					dr[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					dr[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
					tbl.Rows.InsertAt(dr,ListBox1.SelectedIndex+1);
                    ListBox1.SelectedIndex=ListBox1.SelectedIndex+1;
					this.Page.RegisterStartupScript("focus", "<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");

				}
			}
	
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}


		#region 图形趋势分析
		/// <summary>
		/// Builds a full-day range from the two calendars, validates it, and stores the measurement
		/// table in Session before the startup script opens the report. The script first writes a
		/// waiting message into the main frame, and the timeid value makes each URL differ.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string starttime=Webcalendar1.Value.ToString()+" 00:00:00";
			string endtime=Webcalendar2.Value.ToString()+" 23:59:59";
			if(!this.checkdatetime(starttime,endtime))
				return;
			


			switch(RadioButtonList1.SelectedIndex)
			{
				case 0:
				  DataTable tbl=new DataTable();
					tbl.Columns.Add("termid");
					tbl.Columns.Add("termname");
					tbl.Rows.Add(tbl.NewRow());
					// In single mode the one terminal comes from Dropdownlist3, so the report page
					// always receives exactly one termid.
					tbl.Rows[0][0]=Dropdownlist3.SelectedItem.Value.ToString();
					tbl.Rows[0][1]=Dropdownlist3.SelectedItem.Text.ToString();

                    Session["or_listtbl"]=get_measure(tbl,Dropdownlist6.SelectedItem.Value);


					string url;
					url="type=0";
					url=url+"&datatype="+Dropdownlist6.SelectedItem.Value;
					url=url+"&starttime="+starttime;
					url=url+"&endtime="+endtime;
					this.Page.RegisterStartupScript("open", "<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/operatereport.aspx?"+url+"&timeid="+DateTime.Now.ToString()+"','main');</script>");
					break;

				case 1:
					url="type=1";
					url=url+"&datatype="+Dropdownlist6.SelectedItem.Value;

					// A missing list and an empty list get the same alert. More than seven
					// terminals are rejected before any query runs.
					if(ViewState["listtbl"]==null)
					{
						this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}
					else if(((DataTable)ViewState["listtbl"]).Rows.Count==0)
					{
						this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}
					else if(((DataTable)ViewState["listtbl"]).Rows.Count>7)
					{
						this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"选择的检测点不能超过7个！\");</script>");
						return;
					}
					else
					{
						Session["or_listtbl"]=get_measure((DataTable)ViewState["listtbl"],Dropdownlist6.SelectedItem.Value);
						url=url+"&starttime="+starttime;
						url=url+"&endtime="+endtime;
						this.Page.RegisterStartupScript("open", "<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/operatereport.aspx?"+url+"&timeid="+DateTime.Now.ToString()+"','main');</script>");
					}
					break;
			}
			
		}
		/// <summary>
		/// 对时间为做合法性判断
		/// </summary>
		/// <param name="starttime"></param>
		/// <param name="endtime"></param>
		/// <returns></returns>
		private bool checkdatetime(string starttime,string endtime)
		{
			// Returns false and queues an alert if parsing fails, the start is after the end, or
			// the span is too long. With full-day bounds, multi mode allows five calendar days:
			// start D 00:00:00 with end D+4 23:59:59 passes, because D+5 00:00:00 is not earlier
			// than it, while end D+5 23:59:59 fails. Single mode allows ten days the same way.
			bool retrue=false;
			try
			{
				DateTime starttm=DateTime.Parse(starttime);
				DateTime endtm=DateTime.Parse(endtime);
				if(starttm<=endtm)
				{
					retrue=true;
					if(RadioButtonList1.SelectedIndex==1)
					{
						if(starttm.AddDays(5)<endtm)
						{
							retrue=false;
							this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"日期范围不能超过五天，请重新输入！\");</script>");
						}
					}
					else 
						//修改成查询栏可选择10天内时段
						if(starttm.AddDays(10)<endtm)//重新设置
					{
						retrue=false;
						this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"日期范围不能超过十天，请重新输入！\");</script>");
					}
				}
				else
				{
					retrue=false;
					this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"开始时间不能大于结束时间，请重新输入！\");</script>");
				}
			}
			catch
			{
				retrue=false;
				this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"日期输入有误，请重新输入！\");</script>");
			}
			
			return retrue;
			
		}
		#endregion 



		#region 柱状图分析
		private void Dropdownlist6_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// In single mode, AutoPostBack makes a type change refresh the report immediately.
			Button1_Click(sender,e); 
		}
		#endregion




		private void Button2_Click(object sender, System.EventArgs e)
		{
			// Today only. Buttons 3, 4 and 5 cover two, three and five days ending today; five
			// days is still within the multi-mode limit.
			Webcalendar1.Value=DateTime.Today.Date.ToString().Split()[0]; 
			Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0]; 
			Button1_Click(sender,e);
			
		}

		private void Button3_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=DateTime.Today.Date.AddDays(-1).ToString().Split()[0]; 
			Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0]; 
			Button1_Click(sender,e);		
		}

		private void Button4_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=DateTime.Today.Date.AddDays(-2).ToString().Split()[0]; 
			Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0]; 
			Button1_Click(sender,e);		
		}

		private void Button5_Click(object sender, System.EventArgs e)
		{
			Webcalendar1.Value=DateTime.Today.Date.AddDays(-4).ToString().Split()[0]; 
			Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0]; 
			Button1_Click(sender,e);		
			
		}



		/// <summary>
		/// Returns the metersetting rows whose PortID equals datatype and whose termid is in
		/// termlist, ordered by measureid. Button1_Click calls it only with at least one row, so
		/// the IN list is never empty.
		/// </summary>
		private DataTable get_measure(DataTable termlist,string datatype)
		{
			//取得连接
			DataBase dba=null;
			string conn;
			//临时表
			DataTable tbl=new DataTable();
			string sql,strwhere;
			try
			{
				conn = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];//数据库连接
				dba = new DataBase();
				dba.Create_Connection(conn);


				strwhere="";
				for(int i=0;i<=termlist.Rows.Count-1;i++)
					strwhere=strwhere+"'"+termlist.Rows[i]["termid"].ToString().Replace("'","''")+"',";
				// Each termid is quoted with inner quotes doubled, and the trailing comma is
				// trimmed. Example: rows A and B give 'A','B'.
				strwhere=strwhere.TrimEnd(',');
		
 
				sql="select measureid,measurename,c_unit from metersetting";
				// A null datatype concatenates as empty text, so the filter becomes PortID = ''.
				sql=sql+" where PortID = '"+(datatype==null?null:datatype.Replace("'","''"))+"' and termid in ("+strwhere+")";
				sql=sql+"order by measureid";
				tbl=dba.Get_Data(sql);
			}
			catch(Exception ex)
			{
				//系统异常处理模块
				Error.ErrorProcess erp;
				erp=new Error.ErrorProcess(Server.MapPath(@"..\"));
				erp.Add("DataCheck.analyse.left_OR.get_measure",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			finally
			{
				if(dba!=null)
					dba.Close_Connection();
				dba=null; 
			}
			return tbl;
		}
		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
			//
			InitializeComponent();
			// InitializeComponent runs before base.OnInit, so the Load and control handlers are
			// attached before the page raises those events.
			base.OnInit(e);
		}
		
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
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

		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist6;

		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		/// <summary>
		/// The calendar values are date strings that Button1_Click joins with fixed times, so they
		/// must parse with DateTime.Parse once a time is added.
		/// </summary>
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_mult;
		protected System.Web.UI.WebControls.Button Button5;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_one;
	}
}
