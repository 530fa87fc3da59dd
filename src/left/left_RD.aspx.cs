/*
 * Builds the left-hand selection panel that picks terminals and a time range, then opens
 * RealData.aspx in the frame named main. On first load it fills hour lists and terminal lists from
 * the terminalsetting table and runs a single-terminal query at once. In single mode one terminal
 * from Dropdownlist3 is stored in Session under rd_termlisttbl. In multiple mode the user builds
 * an ordered list that lives in ViewState under listtbl: Dropdownlist4 adds entries, and the
 * delete, up and down buttons edit them. When that list is non-empty, Button1 copies it to the
 * same Session key before opening the report.
 */
namespace DataCheck.left
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Controls.Custom;
	using System.Configuration;

	public class left_RD : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected WebCalendar Webcalendar1;
		protected WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected WebCalendar Webcalendar3;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist5;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_mult;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_one;
		protected System.Web.UI.WebControls.Button Button1;

		/// <summary>
		/// On the first request the calendars and lists must be filled before Button1_Click runs,
		/// because it reads their selected values. Single mode is forced at index 0 so the initial
		/// query uses Dropdownlist3's first terminal, from hour 0 to the current hour.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{				
				// Keeps only the text before the first whitespace of today's date string, which
				// drops the time-of-day part.
				Webcalendar1.Value=DateTime.Today.Date.ToString().Split()[0];
				Webcalendar2.Value=DateTime.Today.Date.ToString().Split()[0];
				Webcalendar3.Value=DateTime.Today.Date.ToString().Split()[0];
				
				initlist();

				RadioButtonList1.SelectedIndex=0;
				tbl_mult.Visible=false;
				tbl_one.Visible=true;
				
				Button1_Click(sender,e);
			}
		}

		private void initlist()
		{
			// Adds 24 items, "0" to "23", so an item's index equals its hour.
			for(int i=0;i<=23;i++)
			{
				DropDownList1.Items.Add(i.ToString());
				DropDownList2.Items.Add(i.ToString());
				Dropdownlist5.Items.Add(i.ToString());
			}

			DropDownList1.SelectedIndex=0;
			// Works because index equals hour: at 14:xx index 14 selects "14".
			DropDownList2.SelectedIndex=DateTime.Now.Hour;	
			Dropdownlist5.SelectedIndex=DateTime.Now.Hour;


			try
			{							
				// DataBase, Create_Connection and Get_Data are used only as the calls here show:
				// open, query into a DataTable, close.
				string conn=ConfigurationSettings.AppSettings["DBConn"];
				DataBase pdb=new DataBase();
				pdb.Create_Connection(conn);
				// Terminals whose mobileno equals either listed value are left out; the rest are
				// ordered by termid.
				string sql="select termid,termname from terminalsetting where mobileno not in ('10000000000','20000000000') order by termid";
				DataTable tbl=pdb.Get_Data(sql);
				// Binds a copy taken before the blank and "all" rows are inserted, so
				// Dropdownlist3 lists real terminals only.
				Dropdownlist3.DataSource=tbl.Copy();
				Dropdownlist3.DataTextField="termname";
				Dropdownlist3.DataValueField="termid";
				Dropdownlist3.DataBind();

				// Row 0 is a blank entry and row 1 the "all" entry.
				// Dropdownlist4_SelectedIndexChanged relies on this layout and starts its loops at
				// index 2.
				DataRow newrow=tbl.NewRow();
				newrow[0]="";
				newrow[1]="";
				tbl.Rows.InsertAt(newrow,0);

				newrow=tbl.NewRow();								
				newrow[0]="all";
				newrow[1]="(所有终端站点)";
				tbl.Rows.InsertAt(newrow,1);

				Dropdownlist4.DataSource=tbl.Copy();
				Dropdownlist4.DataTextField="termname";
				Dropdownlist4.DataValueField="termid";
				Dropdownlist4.DataBind();			

				pdb.Close_Connection();
				pdb=null;
			}
			catch(Exception exp)
			{
				// On any failure the exception is logged, a red error message is written, and
				// Response.End stops the page, so nothing below runs for this request.
				Error.ErrorProcess ep=new Error.ErrorProcess(Server.MapPath(@"..\"));
				ep.Add("DataCheck.analyse.left_RD.initlist",exp.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
		}

		/// <summary>
		/// Rebinds ListBox1 from the ViewState list, or from an empty two-column table when none
		/// exists yet, so the listbox always mirrors listtbl.
		/// </summary>
		private void bindlistbox()
		{
			DataTable tbl=new DataTable();
			tbl.Columns.Add("termid");
			tbl.Columns.Add("termname");
			if(this.ViewState["listtbl"]!=null)
				tbl=(DataTable)this.ViewState["listtbl"];
			ListBox1.DataSource=tbl;
			ListBox1.DataTextField="termname";
			ListBox1.DataValueField="termid";
			ListBox1.DataBind();
		}

		/// <summary>
		/// Returns true only when both strings parse and start is not later than end. A parse
		/// exception gives false. For example, the same date with "5:00:00" to "4:59:59" gives
		/// false.
		/// </summary>
		private bool checkdatetime(string starttime,string endtime)
		{
			bool flag=false;
			try
			{
				DateTime dt1=DateTime.Parse(starttime);
				DateTime dt2=DateTime.Parse(endtime);
				if(dt1<= dt2)
					flag=true;
			}
			catch{
				flag=false;
			}
			return flag;
		}

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN：该调用是 ASP.NET Web 窗体设计器所必需的。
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
			this.RadioButtonList1.SelectedIndexChanged += new System.EventHandler(this.RadioButtonList1_SelectedIndexChanged);
			this.Dropdownlist4.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist4_SelectedIndexChanged);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Dropdownlist3.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist3_SelectedIndexChanged);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Index 0 shows the single-terminal table and index 1 the multi-terminal table. Any other
		/// index leaves visibility unchanged.
		/// </summary>
		private void RadioButtonList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch(this.RadioButtonList1.SelectedIndex)
			{
				case 0:
					tbl_mult.Visible=false;
					tbl_one.Visible=true;
					break;
				case 1:
					tbl_mult.Visible=true;
					tbl_one.Visible=false;
					break;
			}
		}

		/// <summary>
		/// Adds the chosen Dropdownlist4 entry, or every terminal when "all" is chosen, to the
		/// ViewState list. Terminals already in the list are skipped. The blank entry adds nothing.
		/// </summary>
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataTable tbl=new DataTable();
			DataRow newrow;
			
			if(this.ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");

				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{
					newrow=tbl.NewRow();
					newrow[0]=Dropdownlist4.SelectedItem.Value.ToString();
					newrow[1]=Dropdownlist4.SelectedItem.Text.ToString();
					tbl.Rows.Add(newrow);				
				}
				else if(Dropdownlist4.SelectedItem.Value=="all")
				{
					// Starts at 2 to skip the blank row and the "all" row inserted by initlist.
					for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
					{
						newrow=tbl.NewRow();
						newrow[0]=Dropdownlist4.Items[i].Value.ToString();
						newrow[1]=Dropdownlist4.Items[i].Text.ToString();
						tbl.Rows.Add(newrow);
					}
				}
			}
			else
			{
				tbl=(DataTable)this.ViewState["listtbl"];
				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{					
					int j=0;
					for(j=0;j<=tbl.Rows.Count-1;j++)
					{
						// If the loop finishes without a match, j ends equal to Rows.Count. That
						// case alone adds the row, so repeated picks do not duplicate.
						if(tbl.Rows[j][0].ToString()==Dropdownlist4.SelectedItem.Value.ToString())
						{
							break;
						}
					}
					if(j==tbl.Rows.Count)
					{
						newrow=tbl.NewRow();
						newrow[0]=Dropdownlist4.SelectedItem.Value.ToString();
						newrow[1]=Dropdownlist4.SelectedItem.Text.ToString();
						tbl.Rows.Add(newrow);				
					}
				}
				else if(Dropdownlist4.SelectedItem.Value=="all")
				{
					for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
					{
						// Single quotes in the id are doubled so the filter expression still
						// parses. A match count of zero means the terminal is not yet listed.
						if(tbl.Select("termid='"+Dropdownlist4.Items[i].Value.Replace("'","''")+"'").Length==0)
						{
							newrow=tbl.NewRow();
							newrow[0]=Dropdownlist4.Items[i].Value.ToString();
							newrow[1]=Dropdownlist4.Items[i].Text.ToString();
							tbl.Rows.Add(newrow);
						}
					}
				}
			}
			// Resets to the blank entry so picking the same terminal again still raises the change
			// event.
			Dropdownlist4.SelectedIndex=0;
			this.ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Runs the same single-terminal query as Button1_Click case 0, triggered by choosing a
		/// terminal in Dropdownlist3. The hour boundaries give a range such as 0:00:00 to 14:59:59.
		/// </summary>
		private void Dropdownlist3_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			string starttime=this.Webcalendar1.Value.ToString()+" "+this.DropDownList1.SelectedItem.Text.ToString()+":00:00";
			string endtime=this.Webcalendar2.Value.ToString()+" "+this.DropDownList2.SelectedItem.Text.ToString()+":59:59";
			if(!checkdatetime(starttime,endtime))				
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			else
			{				
				DataTable tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
				tbl.Rows.Add(tbl.NewRow());
				tbl.Rows[0][0]=Dropdownlist3.SelectedItem.Value.ToString();
				tbl.Rows[0][1]=Dropdownlist3.SelectedItem.Text.ToString();
				// RealData.aspx is opened with only the time range in its URL, so the terminal
				// travels through this Session entry.
				Session["rd_termlisttbl"]=tbl;
				
				string parameter="type=0";
				parameter=parameter+"&starttime="+starttime;
				parameter=parameter+"&endtime="+endtime;

				// The timeid value makes each URL differ between requests. A waiting message is
				// written into the main frame before it is replaced.
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/RealData.aspx?"+parameter+"&timeid="+System.DateTime.Now.ToString()+"','main');</script>");
			}
		}

		/// <summary>
		/// Removes the selected listbox row by position. This works because ListBox1 is bound in
		/// the same order as listtbl.
		/// </summary>
		private void btn_del_Click(object sender, System.EventArgs e)
		{
			DataTable tbl;
			if(this.ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)this.ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=0)
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
			}
			this.ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Moves the selected row up one place by copying it, removing it and reinserting it one
		/// index earlier. Index 0 is excluded because the top row cannot move up. Example: selected
		/// 2 goes to 1.
		/// </summary>
		private void btn_up_Click(object sender, System.EventArgs e)
		{
			DataTable tbl;
			DataRow newrow;
			if(this.ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)this.ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=1)
				{
					newrow=tbl.NewRow();
					newrow[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					newrow[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
					tbl.Rows.InsertAt(newrow,ListBox1.SelectedIndex-1);

					ListBox1.SelectedIndex=ListBox1.SelectedIndex-1;
					// The startup script marks the moved option as selected in the browser after
					// the list is rebound.
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");

				}				
			}
			this.ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Mirrors btn_up_Click. The range check excludes the last row, which cannot move down.
		/// Example: with 4 items, indexes 0 to 2 qualify.
		/// </summary>
		private void btn_down_Click(object sender, System.EventArgs e)
		{
			DataTable tbl;
			DataRow newrow;
			if(this.ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("termid");
				tbl.Columns.Add("termname");
			}
			else
			{
				tbl=(DataTable)this.ViewState["listtbl"];
				
				if(ListBox1.SelectedIndex>=0 && ListBox1.SelectedIndex<=ListBox1.Items.Count-2)
				{
					newrow=tbl.NewRow();
					newrow[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					newrow[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);
					tbl.Rows.InsertAt(newrow,ListBox1.SelectedIndex+1);

					ListBox1.SelectedIndex=ListBox1.SelectedIndex+1;					
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");

				}				
			}
			this.ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Dispatches on the radio mode. Mode 0 queries one terminal over a date-hour range. Mode 1
		/// needs a non-empty ViewState list and a parseable single date-hour.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string parameter;
			switch(this.RadioButtonList1.SelectedIndex)
			{
				case 0:				
					
					string starttime=this.Webcalendar1.Value.ToString()+" "+this.DropDownList1.SelectedItem.Text.ToString()+":00:00";
					string endtime=this.Webcalendar2.Value.ToString()+" "+this.DropDownList2.SelectedItem.Text.ToString()+":59:59";
					if(!checkdatetime(starttime,endtime))				
						this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
					else
					{				
						DataTable tbl=new DataTable();
						tbl.Columns.Add("termid");
						tbl.Columns.Add("termname");
						tbl.Rows.Add(tbl.NewRow());
						tbl.Rows[0][0]=Dropdownlist3.SelectedItem.Value.ToString();
						tbl.Rows[0][1]=Dropdownlist3.SelectedItem.Text.ToString();
						Session["rd_termlisttbl"]=tbl;
				
						parameter="type=0";
						parameter=parameter+"&starttime="+starttime;
						parameter=parameter+"&endtime="+endtime;
						
						this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/RealData.aspx?"+parameter+"&timeid="+System.DateTime.Now.ToString()+"','main');</script>");
					}
					break;
				case 1:
					string rangestart=this.Webcalendar1.Value.ToString()+" "+this.DropDownList1.SelectedItem.Text.ToString()+":00:00";
					string rangeend=this.Webcalendar2.Value.ToString()+" "+this.DropDownList2.SelectedItem.Text.ToString()+":59:59";
					// Mode 1 checks the range calendars before checking its own single time from
					// Webcalendar3 and Dropdownlist5.
					if(!checkdatetime(rangestart,rangeend))				
						this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
					else
					{
						parameter="type=1";
						if(this.ViewState["listtbl"]==null)
							this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						else if(((DataTable)this.ViewState["listtbl"]).Rows.Count==0)
							this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						else
						{
							string datetime=this.Webcalendar3.Value.ToString()+" "+this.Dropdownlist5.SelectedItem.Text.ToString()+":00:00";
							if(!checkdatetime(datetime))
								this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
							else
							{
								// Hands the ordered terminal list to RealData.aspx. Only type and
								// datetime go into the URL.
								Session["rd_termlisttbl"]=(DataTable)this.ViewState["listtbl"];
								parameter=parameter+"&datetime="+datetime;

								this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/RealData.aspx?"+parameter+"&timeid="+System.DateTime.Now.ToString()+"','main');</script>");
							}
						}
					}
					break;
			}
		}
		/// <summary>
		/// Overload that only checks that the string parses as a DateTime. No ordering is involved.
		/// </summary>
		private bool checkdatetime(string time)
		{
			bool flag=false;
			try
			{
				DateTime dt1=DateTime.Parse(time);
				flag=true;
			}
			catch{
				flag=false;
			}
			return flag;
		}

	}
}
