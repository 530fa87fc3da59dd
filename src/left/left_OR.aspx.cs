/*
 * Lets the user build a set of terminal sites and pick a monitoring data type and date range in a
 * left-hand frame, then opens a report page in the parent's "main" frame. Three tables kept in
 * ViewState carry the state between postbacks: "allmeasure" holds every metersetting row,
 * "termlist" holds the chosen terminals shown in ListBox1, and "listtbl" holds the measures of
 * those terminals for the current data type. initlist must run first on the initial request
 * because it creates all three tables, and the add, delete and data-type handlers read them
 * without null checks. Showing a report copies listtbl into Session["or_listtbl"] and passes the
 * type, data type and time range in the query string.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;

namespace DataCheck.left
{
	public class left_OR : System.Web.UI.Page
	{
		/// <summary>
		/// Terminal picker; after binding, index 0 is a blank entry and index 1 is the "all
		/// terminals" entry, so real terminals start at index 2.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		/// <summary>
		/// Shows the rows of termlist, so its indexes line up with termlist row indexes.
		/// </summary>
		protected System.Web.UI.WebControls.ListBox ListBox1;
		/// <summary>
		/// Start date of the report range; Webcalendar2 holds the end date.
		/// </summary>
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		/// <summary>
		/// Data-type picker; its value is used as the datatype filter against metersetting rows.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList Dropdownlist6;
		/// <summary>
		/// Button2, Button3 and Button4 set preset date ranges ending today and then show the
		/// report.
		/// </summary>
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.Button Button3;
		protected System.Web.UI.WebControls.Button Button4;
		protected System.Web.UI.WebControls.Button Button1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if(!this.IsPostBack)
			{
                // With no "measureid" in the request, the page opens on today's date with the
                // first real terminal and the first data type.
                if (Request["measureid"] == null)
                {
                    //日期初始化
                    Webcalendar1.Value = System.DateTime.Today.Date.ToString().Split()[0];
                    Webcalendar2.Value = System.DateTime.Today.Date.ToString().Split()[0];

                    //初始化
                    initlist();
                    // Index 2 skips the blank and "all" rows inserted by initlist; Dropdownlist6
                    // is set before the handler call because addmeasure reads its selected value.
                    Dropdownlist4.SelectedIndex = 2;
                    Dropdownlist6.SelectedIndex = 0;
                    Dropdownlist4_SelectedIndexChanged(sender, e);
                    Button1_Click(sender, e);
                }
                else
                {
                    //传参数
                    Webcalendar1.Value = Request["date"];
                    Webcalendar2.Value = Request["date"];

                    //初始化
                    initlist();
                    // The first four characters of measureid are matched against terminal ids; if
                    // nothing matches, the blank entry stays selected and the handler adds no
                    // terminal.
                    for (int i = 0; i <= Dropdownlist4.Items.Count - 1; i++)
                        if (Dropdownlist4.Items[i].Value == Request["measureid"].Substring(0, 4))
                        {
                            Dropdownlist4.SelectedIndex = i;
                            break;
                        }
                    // Characters 4 and 5 of measureid are matched against data type ids, so
                    // measureid must be at least six characters long.
                    for (int i = 0; i <= Dropdownlist6.Items.Count - 1; i++)
                        if (Dropdownlist6.Items[i].Value == Request["measureid"].Substring(4, 2))
                        {
                            Dropdownlist6.SelectedIndex = i;
                            break;
                        }
                    Dropdownlist4_SelectedIndexChanged(sender, e);
                    Button1_Click(sender, e);
                }
			}
		}

		//初始化（终端站点列表、指标列表）
		private void initlist()
		{
			DataBase mydb;
			DataTable tbl;
			string connstr;
			string strsql;
			try
			{
				//数据库连接
				connstr=ConfigurationSettings.AppSettings["DBConn"];
				mydb=new DataBase();
				mydb.Create_Connection(connstr);
			
				//终端站点
				strsql="select termid,termname from terminalsetting where mobileno not in ('10000000000','20000000000') order by termid";
				// The two mobile numbers in the query are left out of the terminal list.
				tbl=mydb.Get_Data(strsql);
				DataRow dr=tbl.NewRow();
				dr[0]="";
				dr[1]="";
				// A blank row at index 0 and an "all" row at index 1 are placed ahead of the real
				// terminals; other handlers skip these two rows by starting at index 2.
				tbl.Rows.InsertAt(dr,0);
				dr=tbl.NewRow();
				dr[0]="all";
				dr[1]="(所有终端站点)";
				tbl.Rows.InsertAt(dr,1);

				Dropdownlist4.DataSource=tbl.Copy();
				Dropdownlist4.DataTextField="termname";
				Dropdownlist4.DataValueField="termid";
				Dropdownlist4.DataBind();

				//监测数据类型
				strsql="select id,name from datatype_config where class='0' order by id";
				tbl=mydb.Get_Data(strsql);
				Dropdownlist6.DataSource=tbl;
				Dropdownlist6.DataTextField="name";
				Dropdownlist6.DataValueField="id";
				Dropdownlist6.DataBind();

				mydb.Close_Connection();
				mydb=null;

				//准备工作表（指标列表）
			
				DataTable allmeasure=get_measure();//全部指标列表
				this.ViewState["allmeasure"]=allmeasure;//全部
				DataTable termlist = new DataTable();
				DataTable listtbl = new DataTable();
				termlist.Columns.Add("termid");
				termlist.Columns.Add("termname");
				listtbl.Columns.Add("measureid");
				listtbl.Columns.Add("measurename");
				// The empty termlist and listtbl tables are the starting selection that addmeasure
				// and changedatatype later fill.
				this.ViewState["termlist"]=termlist;
				this.ViewState["listtbl"]=listtbl;

			}
			catch(Exception ex)
			{
				// On any failure the error is logged, a message is written, and the response ends,
				// so the page is not rendered.
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath("..\\"));
				ep.Add("DataCheck.analyse.left_OR.initlist",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();	
			}
			
		}

		//绑定数据
		private void bindlistbox()
		{
			// Falls back to an empty two-column table when ViewState holds no termlist.
			DataTable tbl=new DataTable();
			tbl.Columns.Add("termid");
			tbl.Columns.Add("termname");
			if(this.ViewState["termlist"]!=null)
				tbl=(DataTable)this.ViewState["termlist"];
			ListBox1.DataSource=tbl;
			ListBox1.DataTextField="termname";
			ListBox1.DataValueField="termid";		
			ListBox1.DataBind();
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
			this.Dropdownlist6.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist6_SelectedIndexChanged);
			this.Dropdownlist4.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist4_SelectedIndexChanged);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Button3.Click += new System.EventHandler(this.Button3_Click);
			this.Button4.Click += new System.EventHandler(this.Button4_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	
		//终端站点
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The blank entry adds nothing; "all" adds every real terminal; any other value adds
			// that single terminal with the current data type.
			if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
			{
				//单一站点
				addmeasure(Dropdownlist4.SelectedItem.Value,Dropdownlist4.SelectedItem.Text,Dropdownlist6.SelectedItem.Value);
			}
			else if(Dropdownlist4.SelectedItem.Value=="all")
			{
				//所有站点
				for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
				{
					addmeasure(Dropdownlist4.Items[i].Value,Dropdownlist4.Items[i].Text,Dropdownlist6.SelectedItem.Value);
				}
			}
			// Resetting to the blank entry lets the same terminal fire SelectedIndexChanged again
			// if it is picked a second time.
			Dropdownlist4.SelectedIndex=0;
			bindlistbox();
		}

		//指标删除
		private void btn_del_Click(object sender, System.EventArgs e)
		{
			if(ListBox1.SelectedIndex>=0)
				delterm(ListBox1.SelectedItem.Value);//删站点时要把向下所有指标一起删掉
			bindlistbox();
		}
	    
		//上移
		private void btn_up_Click(object sender, System.EventArgs e)
		{
			DataTable termlist;
			if(this.ViewState["termlist"]==null)
			{
				termlist = new DataTable();
				termlist.Columns.Add("termid");
				termlist.Columns.Add("termname");
			}
			else
			{
				// Rows are moved by the list box index: termlist is the table ListBox1 shows.
				termlist=(DataTable)this.ViewState["termlist"];
				if(ListBox1.SelectedIndex>=1)
				{
					// The values are copied into a new row before RemoveAt so the row can be
					// re-inserted one place higher; for example, the item at index 2 moves to
					// index 1.
					DataRow tblrow=termlist.NewRow();
					tblrow[0]=termlist.Rows[ListBox1.SelectedIndex][0].ToString();
					tblrow[1]=termlist.Rows[ListBox1.SelectedIndex][1].ToString();
					termlist.Rows.RemoveAt(ListBox1.SelectedIndex);
					termlist.Rows.InsertAt(tblrow,ListBox1.SelectedIndex-1);

					//当前的指标选中
					ListBox1.SelectedIndex=ListBox1.SelectedIndex-1;
					// The startup script reselects the moved option in the browser after the list
					// is rebound.
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			this.ViewState["termlist"]=termlist;
			
			bindlistbox();
		}

		//下移
		private void btn_down_Click(object sender, System.EventArgs e)
		{
			DataTable termlist;
			if(this.ViewState["termlist"]==null)
			{
				termlist = new DataTable();
				termlist.Columns.Add("termid");
				termlist.Columns.Add("termname");
			}
			else
			{
				termlist=(DataTable)this.ViewState["termlist"];
				// Only an item that has another item below it can move; with three items, only
				// indexes 0 and 1 qualify.
				if(ListBox1.SelectedIndex>=0 && ListBox1.SelectedIndex<=ListBox1.Items.Count-2)
				{
					DataRow tblrow=termlist.NewRow();
					tblrow[0]=termlist.Rows[ListBox1.SelectedIndex][0].ToString();
					tblrow[1]=termlist.Rows[ListBox1.SelectedIndex][1].ToString();
					termlist.Rows.RemoveAt(ListBox1.SelectedIndex);
					termlist.Rows.InsertAt(tblrow,ListBox1.SelectedIndex+1);	

					//当前的指标选中
					ListBox1.SelectedIndex=ListBox1.SelectedIndex+1;
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			this.ViewState["termlist"]=termlist;
			bindlistbox();
		}

		//显示报表
		private void Button1_Click(object sender, System.EventArgs e)
		{
            string paraval;
            string starttime;
            string endtime;
			// One terminal in the list gives report type 0. More than one gives type 1, which
			// needs between 1 and 7 measures. An empty list does nothing.
			if(ListBox1.Items.Count==1)
			{
				//日数据报表
                starttime = Webcalendar1.Value.ToString() + " 00:00:00";
                endtime = Webcalendar2.Value.ToString() + " 23:59:59";
                if (!checkdatetime(starttime, endtime))
                    return;

                // The measure table goes to the report page through Session because only the type,
                // data type and times are passed in the URL.
                Session["or_listtbl"] = (DataTable)this.ViewState["listtbl"];
                paraval = "type=0";
                paraval = paraval + "&datatype=" + Dropdownlist6.SelectedItem.Value;
				paraval=paraval+"&starttime="+starttime;
                paraval = paraval + "&endtime=" + endtime;
				// The main frame is cleared and shows a waiting message before the report loads;
				// the current time added as timeid makes each request URL differ.
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/localestate.aspx?"+paraval+"&timeid="+System.DateTime.Now.ToString()+"','main');</script>");
			}
            else if(ListBox1.Items.Count>1)
			{
				//单指标报表
				paraval="type=1";
                paraval = paraval + "&datatype=" + Dropdownlist6.SelectedItem.Value;
				if(this.ViewState["listtbl"]==null)
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
                else if (((DataTable)this.ViewState["listtbl"]).Rows.Count == 0)
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
                else if (((DataTable)this.ViewState["listtbl"]).Rows.Count > 7)//允许最多7个
                    this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"选择的检测点不能超过7个！\");</script>");
				else
				{
                    // Session is updated before the date check, so a rejected range still replaces
                    // Session["or_listtbl"].
                    Session["or_listtbl"] = (DataTable)this.ViewState["listtbl"];
                    starttime = Webcalendar1.Value.ToString() + " 00:00:00";
                    endtime = Webcalendar2.Value.ToString() + " 23:59:59";
                    if (!checkdatetime(starttime, endtime))
                        return;
                    paraval = paraval + "&starttime=" + starttime;
                    paraval = paraval + "&endtime=" + endtime;
					this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.clear();window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/localestate.aspx?"+paraval+"&timeid="+System.DateTime.Now.ToString()+"','main');</script>");
				}
			}
		}

        /// <summary>
        /// Returns true only when the start parses, the end parses, start is not after end, and end
        /// is no more than five days after start. Start day D at 00:00:00 with end D+4 at 23:59:59
        /// passes; end D+5 at 23:59:59 is later than D+5 at 00:00 and fails, so at most five
        /// calendar days are allowed. Each failure registers its own alert.
        /// </summary>
        private bool checkdatetime(string starttime, string endtime)
        {
            bool bret = false;
            try
            {
                DateTime dt1 = DateTime.Parse(starttime);
                DateTime dt2 = DateTime.Parse(endtime);
                if (dt1 <= dt2)
                {
                    bret = true;
                    if (dt1.AddDays(5) < dt2)
                    {
                        bret = false;
                        this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"日期范围不能超过五天，请重新输入！\");</script>");
                    }  
                }
                else
                {
                    bret = false;
                    this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"开始时间不能大于结束时间，请重新输入！\");</script>");
                }
            }
            catch
            {
                bret = false;
                this.Page.RegisterStartupScript("error", "<script language=javascript>alert(\"日期输入有误，请重新输入！\");</script>");
            }
            return bret;
        }
        //切换指标类型
        private void Dropdownlist6_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Rebuilds listtbl for the new data type while keeping the chosen terminals.
            changedatatype(Dropdownlist6.SelectedItem.Value);
            bindlistbox();
        }

        private void Button2_Click(object sender, EventArgs e)
        {
            Webcalendar1.Value = System.DateTime.Today.Date.ToString().Split()[0];
            Webcalendar2.Value = System.DateTime.Today.Date.ToString().Split()[0];
            Button1_Click(sender, e);
        }

        private void Button3_Click(object sender, EventArgs e)
        {
            // Yesterday through today; Button4 covers three days; both stay inside the five-day
            // limit of checkdatetime.
            Webcalendar1.Value = System.DateTime.Today.Date.AddDays(-1).ToString().Split()[0];
            Webcalendar2.Value = System.DateTime.Today.Date.ToString().Split()[0];
            Button1_Click(sender, e);
        }

        private void Button4_Click(object sender, EventArgs e)
        {
            Webcalendar1.Value = System.DateTime.Today.Date.AddDays(-2).ToString().Split()[0];
            Webcalendar2.Value = System.DateTime.Today.Date.ToString().Split()[0];
            Button1_Click(sender, e);
        }

		//获取指标列表(全部)
		private DataTable get_measure()
		{
			DataBase mydb;
			string connstr;
			DataTable tbl=new DataTable();
			try
			{
				//数据库连接
				connstr=ConfigurationSettings.AppSettings["DBConn"];
				mydb=new DataBase();
				mydb.Create_Connection(connstr);
			
				//查询
				string strsql="select measureid,measurename,datatype,termid from metersetting order by termid,datatype";
				tbl=mydb.Get_Data(strsql);
				mydb.Close_Connection();
				mydb=null;
			}
			catch(Exception ex)
			{
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath("..\\"));
				ep.Add("DataCheck.analyse.left_OR.get_measure",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();	
			}
			// If the query throws, an empty table with no columns is returned after the response
			// is ended.
			return tbl;
		}

		//添加指标
		private void addmeasure(string termid,string termname,string datatype)
		{
			DataTable listtbl;
			DataTable allmeasure=(DataTable)this.ViewState["allmeasure"];//全部
			listtbl = (DataTable)this.ViewState["listtbl"];
			DataTable termlist =(DataTable)this.ViewState["termlist"];
			DataRow dr;

			//加终端站点
			DataRow[] drs=termlist.Select("termid='"+termid+"'");
			if(drs.Length==0)
			{
				dr=termlist.NewRow();
				dr["termid"]=termid;
				dr["termname"]=termname;
				termlist.Rows.Add(dr);
			}

			//查符合条件的所有指标
			string datafilter="termid='"+termid+"' and datatype='"+datatype+"'";
			DataRow[] drarr1=allmeasure.Select(datafilter);
			// Returns before updating listtbl when the terminal has no measure of the given data
			// type.
			if(drarr1.Length==0)
				return;
			for(int i=0;i<=drarr1.Length-1;i++)
			{
				datafilter="measureid='"+drarr1[i]["measureid"].ToString()+"'";
				//查重
				DataRow[] drarr2=listtbl.Select(datafilter);
				if(drarr2.Length==0)
				{
					dr=listtbl.NewRow();
					dr["measureid"]=drarr1[i]["measureid"].ToString();
					dr["measurename"]=drarr1[i]["measurename"].ToString();
					listtbl.Rows.Add(dr);
				}
			}
			this.ViewState["listtbl"]=listtbl;//加指标之后
			this.ViewState["termlist"]=termlist;
		}

		//删去指标
		private void delmeasure(string measureid)
		{
			DataTable listtbl;
			DataTable allmeasure=(DataTable)this.ViewState["allmeasure"];//全部
			listtbl = (DataTable)this.ViewState["listtbl"];
			DataTable termlist =(DataTable)this.ViewState["termlist"];
			DataRow dr;
			
			//删去指标
			string termid=measureid.Substring(0,4);
			DataRow[] drarr=listtbl.Select("measureid='"+measureid+"'");
			// The measure must already be in listtbl, or indexing the empty result throws.
			dr=drarr[0];
			listtbl.Rows.Remove(dr);

			//删站点		
			string datafilter="termid='"+termid+"' and measureid <> '"+measureid+"'";
			// Looks for the terminal's other measures of any data type; with none, the terminal is
			// removed straight away.
			DataRow[] drarr1=allmeasure.Select(datafilter);
			if(drarr1.Length==0)
			{
				//该终端站点找不到适合条件的指标，要删终端站点
				dr=termlist.Select("termid='"+termid+"'")[0];
				termlist.Rows.Remove(dr);
			}
			else
			{
				string mstr="";
				for(int i=0;i<=drarr1.Length-1;i++)
					mstr=mstr+"'"+drarr1[i]["measureid"].ToString()+"',";
				mstr=mstr.TrimEnd(',');
				DataRow[] drarr2=listtbl.Select("measureid in ("+mstr+")");
				// The terminal stays only while at least one of its other measures is still in
				// listtbl.
				if(drarr2.Length==0)
				{
					//没找到共有这个站点的其他指标
					dr=termlist.Select("termid='"+termid+"'")[0];
					termlist.Rows.Remove(dr);
				}
			}
			this.ViewState["listtbl"]=listtbl;
			this.ViewState["termlist"]=termlist;
		}

		//删站点
		private void delterm(string termid)
		{
			DataTable listtbl;
			DataTable allmeasure=(DataTable)this.ViewState["allmeasure"];//全部
			listtbl = (DataTable)this.ViewState["listtbl"];
			DataTable termlist =(DataTable)this.ViewState["termlist"];
			DataRow dr;

			//删站点
			dr=termlist.Select("termid='"+termid+"'")[0];
			termlist.Rows.Remove(dr);
			
			//看该站点有没有指标：删该终端站点相关的指标
			DataRow[] drarr=allmeasure.Select("termid='"+termid+"'");
			if(drarr.Length>0)
			{
				string mstr="";
				for(int i=0;i<=drarr.Length-1;i++)
					mstr=mstr+"'"+drarr[i]["measureid"].ToString()+"',";
				mstr=mstr.TrimEnd(',');
				// Uses the terminal's measures of every data type, so any measure of that terminal
				// in listtbl is removed.
				DataRow[] drarr1=listtbl.Select("measureid in ("+mstr+")");
				if(drarr1.Length>0)
				{
					//删去相关的指标
					for(int i=drarr1.Length-1;i>=0;i--)
					{
						dr=drarr1[i];
						listtbl.Rows.Remove(dr);
					}
				}
			}
			this.ViewState["listtbl"]=listtbl;
			this.ViewState["termlist"]=termlist;			
		}

		//切换数据类型
		private void changedatatype(string datatype)
		{

			DataTable listtbl;
			DataTable allmeasure=(DataTable)this.ViewState["allmeasure"];//全部
			listtbl = (DataTable)this.ViewState["listtbl"];
			DataTable termlist =(DataTable)this.ViewState["termlist"];
			
			// listtbl is rebuilt from scratch, so measures of the old data type do not remain.
			listtbl.Clear();
			DataRow[] drs;
			DataRow dr;
			
			//获取终端站点列表
			string tstr="";
			for(int i=0;i<=termlist.Rows.Count-1;i++)
				tstr=tstr+"'"+termlist.Rows[i]["termid"].ToString()+"',";
			tstr=tstr.TrimEnd(',');
			// With no terminals chosen, the list stays empty and listtbl is left with no rows.
			if(tstr!="")
			{
				//找到符合条件的所有指标
				drs=allmeasure.Select("termid in ("+tstr+") and datatype='"+datatype+"'");
				for(int j=0;j<=drs.Length-1;j++)
				{
					dr=listtbl.NewRow();
					dr["measureid"]=drs[j]["measureid"].ToString();
					dr["measurename"]=drs[j]["measurename"].ToString();
					listtbl.Rows.Add(dr);
				}
			}
			this.ViewState["listtbl"]=listtbl;
			this.ViewState["termlist"]=termlist;
		}
	}
}
