/*
 * Lets the user build an ordered list of at most ten measuring points and a start/end time, then
 * opens the analysis page for them in the main frame. The chosen points live in a two-column
 * DataTable (measureid, measurename) kept in ViewState["listtbl"]. Selecting from Dropdownlist4
 * adds rows, the delete, up and down buttons edit the table, and each handler writes the table
 * back and rebinds ListBox1 from it. Button1 validates the time range and list size, copies the
 * table to Session["measurelisttbl"], and passes the times in the query string of
 * relameasures.aspx.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;

namespace DataCheck.left
{
	public class left_RM : System.Web.UI.Page
	{
		/// <summary>
		/// Shows the chosen points; its item order and indexes match the rows of
		/// ViewState["listtbl"], which the up, down and delete handlers rely on.
		/// </summary>
		protected System.Web.UI.WebControls.ListBox ListBox1;
		/// <summary>
		/// Start date; combined with the hour from DropDownList1 and ":00:00".
		/// </summary>
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		/// <summary>
		/// End date; combined with the hour from DropDownList2 and ":59:59", so the end hour is
		/// included in full.
		/// </summary>
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		/// <summary>
		/// Source list of points; item 0 is blank, item 1 is "all", and real points start at index
		/// 2.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if(!IsPostBack)
			{
				// Split with no separator splits on whitespace, so only the date part of the
				// DateTime string is kept; the format follows the server culture.
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
				Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
				initlist();
			}
		}

		/// <summary>
		/// Fills both hour lists with 0 to 23, defaulting to the whole day, then binds the point
		/// list from the database.
		/// </summary>
		private void initlist()
		{
			//初始化下拉列表
			for(int i=0;i<=23;i++)
			{
				DropDownList1.Items.Add(i.ToString());
				DropDownList2.Items.Add(i.ToString());
			}
			DropDownList1.SelectedIndex=0;
			DropDownList2.SelectedIndex=23;

			DataBase database=new DataBase();
			string dsn=ConfigurationSettings.AppSettings["DBConn"];
			database.Create_Connection(dsn);
			// Keeps only rows whose measureid has "01" as its fifth and sixth characters.
			string strquery="select distinct measureid,measurename from measuresetting where substring(measureid,5,2) = '01' order by measureid";
			DataTable measurelisttb=database.Get_Data(strquery);
			// The blank row at 0 lets the list rest on no selection, and the "all" row at 1 adds
			// every point; the selection handler skips both by starting at index 2.
			measurelisttb.Rows.InsertAt(measurelisttb.NewRow(),0);
			measurelisttb.Rows[0][0]="";
			measurelisttb.Rows[0][1]="";
			measurelisttb.Rows.InsertAt(measurelisttb.NewRow(),1);
			measurelisttb.Rows[1][0]="all";
			measurelisttb.Rows[1][1]="(所有测压点)";

			Dropdownlist4.DataSource=measurelisttb;
			Dropdownlist4.DataTextField="measurename";
			Dropdownlist4.DataValueField="measureid";
			Dropdownlist4.DataBind();

			database.Close_Connection();
		}

		/// <summary>
		/// Binds ListBox1 to the ViewState table, or to an empty table with the same columns when
		/// none exists yet.
		/// </summary>
		private void bindlistbox()
		{
			DataTable listtbl=new DataTable();
			listtbl.Columns.Add("measureid");
			listtbl.Columns.Add("measurename");
			if(this.ViewState["listtbl"]!=null)
				listtbl=(DataTable)this.ViewState["listtbl"];
			ListBox1.DataSource=listtbl;
			
			ListBox1.DataTextField="measurename";
			ListBox1.DataValueField="measureid";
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.Dropdownlist4.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist4_SelectedIndexChanged);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		/// <summary>
		/// Returns true only when both strings parse and start is not after end. For example, the
		/// same day with hours 10 and 9 gives 10:00:00 against 9:59:59, so the result is false. Any
		/// parse exception also yields false.
		/// </summary>
		private bool checkdatetime(string starttime,string endtime)
		{
			//判断正确日期格式 starttime 格式 4月 21 2005 9:00:00
			bool iscorrect=false;//是否日期格式正确
			try 
			{
				DateTime dt_start=DateTime.Parse(starttime);
				DateTime dt_end=DateTime.Parse(endtime); 
				if(dt_start<=dt_end)
					iscorrect=true;
			} 
			catch   
			{ 
				iscorrect=false; 
			} 			
			return iscorrect;
		} 

		private void btn_del_Click(object sender, System.EventArgs e)
		{
			//删除保留时长
			DataTable listtable;
			// With no table yet, an empty one is stored so that later handlers always find one in
			// ViewState.
			if(this.ViewState["listtbl"]==null)
			{
				listtable=new DataTable();
				listtable.Columns.Add("measureid");
				listtable.Columns.Add("measurename");
			}
			else
			{	
				listtable=(DataTable)this.ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=0)
				{
					listtable.Rows.RemoveAt(ListBox1.SelectedIndex);
				}
			}
			this.ViewState["listtbl"]=listtable;
			bindlistbox();
		}

		/// <summary>
		/// Moves the selected row one place up. A selection at index 0 or none leaves the table
		/// unchanged.
		/// </summary>
		private void btn_up_Click(object sender, System.EventArgs e)
		{
			//上移
			DataTable listtable;
			DataRow thisrow;
			if(this.ViewState["listtbl"]==null)
			{
				listtable=new DataTable();
				listtable.Columns.Add("measureid");
				listtable.Columns.Add("measurename");
			}
			else
			{
				listtable=(DataTable)this.ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=1)
				{
					// The values are copied into a new row, the original is removed, and the copy
					// is inserted one index higher. For example, selection 2 is removed and
					// reinserted at 1.
					thisrow=listtable.NewRow();
					thisrow[0]=listtable.Rows[ListBox1.SelectedIndex][0].ToString();
					thisrow[1]=listtable.Rows[ListBox1.SelectedIndex][1].ToString();
					listtable.Rows.RemoveAt(ListBox1.SelectedIndex);
					listtable.Rows.InsertAt(thisrow,ListBox1.SelectedIndex-1);
					ListBox1.SelectedIndex=ListBox1.SelectedIndex-1;
					// After rebinding, this script marks the moved item as selected again in the
					// browser.
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex+"].selected=true;</script>");
				}
			}
			this.ViewState["listtbl"]=listtable;
			bindlistbox();

		}

		private void btn_down_Click(object sender, System.EventArgs e)
		{
			//下移
			DataTable listtable;
			if(this.ViewState["listtbl"]==null)
			{
				listtable=new DataTable();
				listtable.Columns.Add("measureid");
				listtable.Columns.Add("measurename");
			}
			else
			{
				listtable=(DataTable)this.ViewState["listtbl"];
				// Only rows before the last can move down. With 3 items, indexes 0 and 1 qualify
				// and index 2 does not.
				if(ListBox1.SelectedIndex>=0 && ListBox1.SelectedIndex<=ListBox1.Items.Count-2)
				{
					DataRow thisrow=listtable.NewRow();
					thisrow[0]=listtable.Rows[ListBox1.SelectedIndex][0].ToString();
					thisrow[1]=listtable.Rows[ListBox1.SelectedIndex][1].ToString();
					listtable.Rows.RemoveAt(ListBox1.SelectedIndex);
					listtable.Rows.InsertAt(thisrow,ListBox1.SelectedIndex+1);
					ListBox1.SelectedIndex=ListBox1.SelectedIndex+1;
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex+"].selected=true;</script>");
				}
			}
			this.ViewState["listtbl"]=listtable;
			bindlistbox();

		}

		/// <summary>
		/// Checks run in order: the time range, then the list being present, non-empty and at most
		/// ten rows. Each failure registers a message and stops.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string starttime=Webcalendar1.Value.ToString()+" "+DropDownList1.SelectedItem.Text.ToString()+":00:00";
			string endtime=Webcalendar2.Value.ToString()+" "+DropDownList2.SelectedItem.Text.ToString()+":59:59";
			if(!checkdatetime(starttime,endtime))
			{
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
				return;
			}
			if(this.ViewState["listtbl"]==null)
			{
				this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择测压点！\");</script>");
				return;
			}
			if(((DataTable)this.ViewState["listtbl"]).Rows.Count==0)
			{
				this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择测压点！\");</script>");
				return;
			}
			if(((DataTable)this.ViewState["listtbl"]).Rows.Count>10)
			{
				this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"选择的测压点不能超过十个！\");</script>");
				return;
			}
			// Hands the chosen points to the analysis page through Session, since only the times
			// travel in the URL.
			Session["measurelisttbl"]=(DataTable)this.ViewState["listtbl"];
			string querystring;
			querystring="starttime="+Webcalendar1.Value.ToString()+" "+DropDownList1.SelectedItem.Text.ToString()+":00:00"+"&endtime="+Webcalendar2.Value.ToString()+" "+DropDownList2.SelectedItem.Text.ToString()+":59:59";
			// Writes a waiting notice into the main frame and then loads the analysis page there.
			// The current time appended as "time" makes each request URL differ.
			this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/relameasures.aspx?"+querystring+"&time="+DateTime.Now.ToString()+"','main');</script>");

		}

		/// <summary>
		/// Adds the chosen point, or all points for "all", to the ViewState table, skipping ones
		/// already present; the blank entry adds nothing.
		/// </summary>
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			//选择测压点
			DataTable listtable;
			DataRow thisrow;
			if(this.ViewState["listtbl"]==null)
			{
				listtable=new DataTable();
				listtable.Columns.Add("measureid");
				listtable.Columns.Add("measurename");

				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{
					thisrow=listtable.NewRow();
					thisrow[0]=Dropdownlist4.SelectedItem.Value.ToString();
					thisrow[1]=Dropdownlist4.SelectedItem.Text.ToString();
					listtable.Rows.Add(thisrow);
				}
				else
				{
					if(Dropdownlist4.SelectedItem.Value=="all")
					{
						// Index 2 onward skips the blank and "all" entries inserted in initlist.
						for(int i=2;i<=Dropdownlist4.Items.Count-1;i++)
						{
							thisrow=listtable.NewRow();
							thisrow[0]=Dropdownlist4.Items[i].Value.ToString();
							thisrow[1]=Dropdownlist4.Items[i].Text.ToString();
							listtable.Rows.Add(thisrow);
						}
					}
				}
			}
			else
			{
				listtable=(DataTable)this.ViewState["listtbl"];
				if(Dropdownlist4.SelectedItem.Value!="" && Dropdownlist4.SelectedItem.Value!="all")
				{
					int j;
					// A linear search for the id; j ends equal to Rows.Count only when no row
					// matched, and only then is the row added.
					for(j=0;j<=listtable.Rows.Count-1;j++)
						if(listtable.Rows[j][0].ToString()==Dropdownlist4.SelectedItem.Value.ToString())
							break;
					if(j==listtable.Rows.Count)
					{
						thisrow=listtable.NewRow();
						thisrow[0]=Dropdownlist4.SelectedItem.Value.ToString();
						thisrow[1]=Dropdownlist4.SelectedItem.Text.ToString();
						listtable.Rows.Add(thisrow);
					}
				}
				else
				{
					if(Dropdownlist4.SelectedItem.Value=="all")
					{
						for(int k=2;k<=Dropdownlist4.Items.Count-1;k++)
						{
							// For "all", each point is added only if no row with its measureid is
							// already in the table.
							if(listtable.Select("measureid='"+Dropdownlist4.Items[k].Value+"'").Length==0)
							{
								thisrow=listtable.NewRow();
								thisrow[0]=Dropdownlist4.Items[k].Value.ToString();
								thisrow[1]=Dropdownlist4.Items[k].Text.ToString();
								listtable.Rows.Add(thisrow);
							}
						}
					}
				}
			}
			// Returning to the blank entry means picking the same point again still counts as a
			// change of selection.
			Dropdownlist4.SelectedIndex=0;
			this.ViewState["listtbl"]=listtable;
			bindlistbox();
		}
	}
}
