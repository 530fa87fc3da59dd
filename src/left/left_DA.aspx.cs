/*
 * Builds a query panel where the user picks one of four query types, a single measuring point or a
 * hand-built list of points, and dates, then opens an analysis page in the frame named main. The
 * hand-built list lives in ViewState["listtbl"] as a two-column DataTable (measureid,
 * measurename). The add, delete and move handlers each read that table, change it, store it back
 * and call bindlistbox to redraw ListBox1. Changing the query type empties the list. Button1 turns
 * the current choices into a query string, and for the list-based types it also copies the table
 * into Session["measurelisttbl"].
 */
namespace DataCheck.left
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Configuration;

	/// <summary>
	/// left_DA 的摘要说明。
	/// </summary>
	public class left_DA : System.Web.UI.Page
	{
		/// <summary>
		/// Its SelectedIndex (0 to 3) is the query type. The handlers below use it to choose the
		/// visible tables, which calendars are read and the type value sent in the query string.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList DropDownList6;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist5;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected Controls.Custom.WebCalendar Webcalendar2;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_1;
		protected Controls.Custom.WebCalendar Webcalendar3;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_day;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_hour;
		protected System.Web.UI.WebControls.Button btn_down;
		protected System.Web.UI.WebControls.Button btn_gadd;
		protected System.Web.UI.WebControls.Button btn_padd;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_2;
	

	
		/// <summary>
		/// Runs its setup only on the first request, so postbacks keep the user's selections. The
		/// defaults it sets match query type 0.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
			{		
				tbl_1.Visible=true;
				tbl_2.Visible=false;
				
				tbl_hour.Visible=true;
				tbl_day.Visible=false;
				DropDownList6.SelectedIndex=0;

				// DateTime.ToString gives the date followed by the time under the current culture.
				// Split() with no arguments breaks it on whitespace, and [0] keeps only the date
				// text.
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
				Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];
				Webcalendar3.Value=System.DateTime.Today.Date.ToString().Split()[0];
				//分别对应于三个时间控件

				initlist();
				bindlistbox();

				
			}
		
		}

		/// <summary>
		/// Opens a connection from the DBConn app setting and loads points whose measureid
		/// characters 5–6 equal '01' (SQL substring is 1-based). It binds them to both point
		/// dropdowns, then binds the groups to Dropdownlist3, before closing the connection.
		/// </summary>
		private void initlist()
		{
			//sql server
			string connstring = ConfigurationSettings.AppSettings["DBConn"];
			DataBase db = new DataBase();
			db.Create_Connection(connstring);
	
			//检测点
			System.Data.DataTable tbl;
			string sqlstr = "select measureid,measurename from measuresetting where substring(measureid,5,2) = '01' order by measureid";
			tbl=db.Get_Data(sqlstr);

			Dropdownlist4.DataSource = tbl;
			Dropdownlist4.DataTextField = "measurename";
			Dropdownlist4.DataValueField = "measureid";
			Dropdownlist4.DataBind();

			// Gives Dropdownlist5 its own copy of the table, so the two dropdowns are not bound to
			// the same DataTable object.
			Dropdownlist5.DataSource = tbl.Copy();
			Dropdownlist5.DataTextField = "measurename";
			Dropdownlist5.DataValueField = "measureid";
			Dropdownlist5.DataBind();

			//区域			
			sqlstr = "select groupid,groupname from measuregroup order by groupid";
			tbl=db.Get_Data(sqlstr);
					
			Dropdownlist3.DataSource=tbl;
			Dropdownlist3.DataTextField="groupname";
			Dropdownlist3.DataValueField="groupid";
			Dropdownlist3.DataBind();

			db.Close_Connection();
	

		}

		/// <summary>
		/// HttpUtility.UrlEncode leaves the apostrophe as it is, so it is replaced with %27. The
		/// encoded value can then sit inside the single-quoted JavaScript string that Button1
		/// emits.
		/// </summary>
		private static string urlparam(string value)
		{
			return HttpUtility.UrlEncode(value).Replace("'","%27");
		}

		/// <summary>
		/// Returns true only if DateTime.Parse accepts the text under the current culture. Any
		/// parse exception turns into false rather than propagating.
		/// </summary>
		private bool checkdatetime(string time)
		{
			bool flag=false;
			try
			{
				System.DateTime tmpdatetime=System.DateTime.Parse(time);
				flag=true;
			}
			catch
			{
				flag=false;
			}
			return flag;
		}

		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent runs before base.OnInit so the control handlers and Page_Load are
		/// attached before the Load event fires.
		/// </summary>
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
			this.DropDownList6.SelectedIndexChanged += new System.EventHandler(this.DropDownList6_SelectedIndexChanged);
			this.btn_gadd.Click += new System.EventHandler(this.btn_gadd_Click);
			this.btn_padd.Click += new System.EventHandler(this.btn_padd_Click);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion



		//处理数据请求
		private void DropDownList6_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Indexes 0 and 1 show tbl_1 and indexes 2 and 3 show tbl_2. Even indexes show
			// tbl_hour and odd ones show tbl_day. Every case nulls the stored list and rebinds, so
			// ListBox1 is emptied whenever the type changes.
			switch (DropDownList6.SelectedIndex)
			{
				case 0:
					tbl_1.Visible=true;
					tbl_2.Visible=false;
				
					tbl_hour.Visible=true;
					tbl_day.Visible=false;
					ViewState["listtbl"]=null;
					//清空列表
					bindlistbox();
					break;
				case 1:
					tbl_1.Visible=true;
					tbl_2.Visible=false;
				
					tbl_hour.Visible=false;
					tbl_day.Visible=true;
					ViewState["listtbl"]=null;
					//清空列表
					bindlistbox();
					break;
				case 2:
					tbl_1.Visible=false;
					tbl_2.Visible=true;
				
					tbl_hour.Visible=true;
					tbl_day.Visible=false;
					ViewState["listtbl"]=null;
					//清空列表
					bindlistbox();
					break;
				case 3:
					tbl_1.Visible=false;
					tbl_2.Visible=true;
				
					tbl_hour.Visible=false;
					tbl_day.Visible=true;
					ViewState["listtbl"]=null;
					//清空列表
					bindlistbox();
					break;
			}

		}

		//绑定列表
		private void bindlistbox()
		{
			// Falls back to an empty table with the two bound columns when nothing is stored, so
			// DataBind always finds measurename and measureid. Otherwise it binds the stored table
			// directly.
			System.Data.DataTable tbl=new DataTable();
			tbl.Columns.Add("measureid");
			tbl.Columns.Add("measurename");
			if(ViewState["listtbl"]!=null)
				tbl=(System.Data.DataTable)ViewState["listtbl"];
			ListBox1.DataSource=tbl;
			ListBox1.DataTextField="measurename";
			ListBox1.DataValueField="measureid";
			ListBox1.DataBind();
			
		}

		/// <summary>
		/// The type value is SelectedIndex + 1. Even indexes send the single date from
		/// Webcalendar3. Odd indexes send a range from Webcalendar1 and Webcalendar2, padded to
		/// 00:00:00 and 23:59:59 so both end days are covered in full.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string querystring="";

			switch(DropDownList6.SelectedIndex)
			{
				case 0:
					querystring="type=1";
					querystring+="&measureid="+urlparam(Dropdownlist5.SelectedItem.Value.ToString());
					querystring+="&date="+urlparam(Webcalendar3.Value.ToString());
	
					break;
				case 1:
					querystring="type=2";
					querystring+="&measureid="+urlparam(Dropdownlist5.SelectedItem.Value.ToString());
					querystring+="&starttime="+urlparam(Webcalendar1.Value.ToString()+" 00:00:00");
					querystring+="&endtime="+urlparam(Webcalendar2.Value.ToString()+" 23:59:59");
				
					break;
				case 2:
					querystring="type=3";
					// Types 3 and 4 need a non-empty list. A missing table or one with zero rows
					// shows an alert and returns before anything is opened.
					if(ViewState["listtbl"]==null)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}

					if(((System.Data.DataTable)ViewState["listtbl"]).Rows.Count==0)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}

					Session["measurelisttbl"]=(System.Data.DataTable)ViewState["listtbl"];
					querystring+="&date="+urlparam(Webcalendar3.Value.ToString());

					break;
				case 3:					
					querystring="type=4";
					if(ViewState["listtbl"]==null)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}

					if(((System.Data.DataTable)ViewState["listtbl"]).Rows.Count==0)
					{
						this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择检测点！\");</script>");
						return;
					}

					Session["measurelisttbl"]=(System.Data.DataTable)ViewState["listtbl"];
					querystring+="&starttime="+urlparam(Webcalendar1.Value.ToString()+" 00:00:00");
					querystring+="&endtime="+urlparam(Webcalendar2.Value.ToString()+" 23:59:59");
					break;
			}

			// Writes a waiting message into the main frame, then loads the analysis page into that
			// frame. The time parameter carries the current time, so each request URL differs.
			this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/dataanalyse.aspx?"+querystring+"&time="+urlparam(System.DateTime.Now.ToString())+"','main');</script>");

		}

		/// <summary>
		/// Appends every point of the group selected in Dropdownlist3 to the list. Apostrophes in
		/// the group id are doubled before it is placed inside the quoted SQL literal.
		/// </summary>
		private void btn_gadd_Click(object sender, System.EventArgs e)
		{
			DataBase db;
			System.Data.DataTable tbl,listtbl;
			//sql server
			string connstring = ConfigurationSettings.AppSettings["DBConn"];
			db=new DataBase();
			db.Create_Connection(connstring);

			//搜寻

			string sqlstr;
			string groupid=Dropdownlist3.SelectedItem.Value.ToString().Replace("'","''");
			if(ViewState["listtbl"]==null)
			{
				sqlstr="select distinct measureid,measurename from measuresetting where groupid='"+groupid+"' and substring(measureid,5,2) = '01' order by measureid";
				tbl=db.Get_Data(sqlstr);
				// With no list yet, a copy of the query result becomes the list.
				listtbl=tbl.Copy();
			}
			else
			{
				listtbl=(System.Data.DataTable)ViewState["listtbl"];
				string measureids="";
				for(int i=0;i<listtbl.Rows.Count;i++)
					measureids += "'"+listtbl.Rows[i][0].ToString().Replace("'","''")+"'"+",";
				measureids = measureids.TrimEnd(',');

				
				// A stored list with zero rows leaves measureids empty, and NOT IN () would not be
				// valid SQL, so the plain query is used instead.
				if(measureids=="")
					sqlstr="select distinct measureid,measurename from measuresetting where groupid='"+groupid+"' and substring(measureid,5,2) = '01' order by measureid";
				else
					sqlstr="select distinct measureid,measurename from measuresetting where groupid='"+groupid+"' and measureid not in ("+measureids+") and substring(measureid,5,2) = '01' order by measureid";

				tbl=db.Get_Data(sqlstr);

				
				// New rows are appended after the existing entries, so the user's current order is
				// kept.
				for(int i=0;i<tbl.Rows.Count;i++)
				{
					System.Data.DataRow ndr=listtbl.NewRow();
					ndr[0]=tbl.Rows[i][0].ToString();
					ndr[1]=tbl.Rows[i][1].ToString();
					listtbl.Rows.Add(ndr);
				}

			}
			db.Close_Connection();

			ViewState["listtbl"]=listtbl;

			bindlistbox();
		}

		/// <summary>
		/// Adds the point selected in Dropdownlist4, creating the table on the first add.
		/// </summary>
		private void btn_padd_Click(object sender, System.EventArgs e)
		{
			System.Data.DataTable tbl;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("measureid");
				tbl.Columns.Add("measurename");

				System.Data.DataRow ndr=tbl.NewRow();
				ndr[0]=Dropdownlist4.SelectedItem.Value.ToString();
				ndr[1]=Dropdownlist4.SelectedItem.Text.ToString();
				tbl.Rows.Add(ndr);
			}
			else
			{
				tbl=(System.Data.DataTable)ViewState["listtbl"];
				int j;
				for (j=0;j<tbl.Rows.Count;j++)
				{
					if(tbl.Rows[j][0].ToString()==Dropdownlist4.SelectedItem.Value.ToString())
						break;
				}
				// The loop stops early on a matching id. j only reaches Rows.Count when no match
				// was found, so a point already in the list is skipped.
				if(j==tbl.Rows.Count)
				{
					System.Data.DataRow ndr=tbl.NewRow();
					ndr[0]=Dropdownlist4.SelectedItem.Value.ToString();
					ndr[1]=Dropdownlist4.SelectedItem.Text.ToString();
					tbl.Rows.Add(ndr);
				}
			}

			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Removes the row at ListBox1.SelectedIndex. This works because ListBox1 was bound from
		/// this table, so item positions equal row positions. With no selection (-1), nothing is
		/// removed.
		/// </summary>
		private void btn_del_Click(object sender, System.EventArgs e)
		{
			System.Data.DataTable tbl;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("measureid");
				tbl.Columns.Add("measurename");
			}
			else
			{
				tbl=(System.Data.DataTable)ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=0)
				tbl.Rows.RemoveAt(ListBox1.SelectedIndex);				
			}
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Moves the selected entry one place up by copying its values into a new row, removing the
		/// old one and inserting the copy one index earlier. For example, selecting index 2 in
		/// [A,B,C] gives [A,C,B] with index 1 selected. Index 0 cannot move, hence the &gt;= 1
		/// check.
		/// </summary>
		private void btn_up_Click(object sender, System.EventArgs e)
		{
			System.Data.DataTable tbl;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("measureid");
				tbl.Columns.Add("measurename");
			}
			else
			{
				tbl=(System.Data.DataTable)ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=1)
				{
					System.Data.DataRow ndr=tbl.NewRow();
					ndr[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					ndr[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);	
					tbl.Rows.InsertAt(ndr,ListBox1.SelectedIndex-1);
					ListBox1.SelectedIndex=ListBox1.SelectedIndex-1;
					// Emits a script that selects the option at the new index in the browser after
					// the page reloads.
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

		/// <summary>
		/// Mirrors btn_up_Click in the other direction. The upper bound Items.Count-2 keeps the
		/// last entry from moving past the end.
		/// </summary>
		private void btn_down_Click(object sender, System.EventArgs e)
		{
			System.Data.DataTable tbl;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("measureid");
				tbl.Columns.Add("measurename");
			}
			else
			{
				tbl=(System.Data.DataTable)ViewState["listtbl"];
				if(ListBox1.SelectedIndex>=0 && ListBox1.SelectedIndex<=ListBox1.Items.Count-2)
				{
					System.Data.DataRow ndr=tbl.NewRow();
					ndr[0]=tbl.Rows[ListBox1.SelectedIndex][0].ToString();
					ndr[1]=tbl.Rows[ListBox1.SelectedIndex][1].ToString();
					tbl.Rows.RemoveAt(ListBox1.SelectedIndex);	
					tbl.Rows.InsertAt(ndr,ListBox1.SelectedIndex+1);
					ListBox1.SelectedIndex=ListBox1.SelectedIndex+1;
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

	}
}
