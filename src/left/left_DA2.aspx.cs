/*
 * Builds a second query panel where the user assembles a list of measuring points, picks a date
 * range, a choice in Dropdownlist1 and a numeric value in TextBox1, then opens dataanalyse2.aspx
 * in the main frame. The list lives in ViewState["listtbl"] as a measureid/measurename DataTable,
 * edited by the handlers and redrawn by bindlistbox. Picking an entry in Dropdownlist4 adds it to
 * the list at once and then resets the dropdown to its blank first entry. initlist also fills
 * TextBox1 and td_unit from two configuration rows.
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
	/// left_DA2 的摘要说明。
	/// </summary>
	public class left_DA2 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList Dropdownlist4;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.Button btn_del;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		protected System.Web.UI.WebControls.Button Button1;
		protected Controls.Custom.WebCalendar Webcalendar1;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist1;
		protected System.Web.UI.WebControls.TextBox TextBox1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_unit;
		protected Controls.Custom.WebCalendar Webcalendar2;

		/// <summary>
		/// Setup runs only on the first request. Passing an empty id means the preselection loop
		/// normally finds no match, which leaves the blank entry selected.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
			{		
				Webcalendar1.Value=System.DateTime.Today.Date.ToString().Split()[0];
				Webcalendar2.Value=System.DateTime.Today.Date.ToString().Split()[0];

				initlist("");
			}
		
		}

		//初始化列表
		private void initlist(string measureid)
		{
			//sql server
			string connstring = ConfigurationSettings.AppSettings["DBConn"];
			DataBase db = new DataBase();
			db.Create_Connection(connstring);
	
			//检测点
			System.Data.DataTable tbl;
			string sqlstr = "select distinct measureid,measurename from measuresetting where substring(measureid,5,2) = '01' order by measureid";
			tbl=db.Get_Data(sqlstr);
			// Inserts two rows at the top: index 0 is blank and index 1 has the value "all". The
			// preselection loop and Dropdownlist4_SelectedIndexChanged start at index 2 to skip
			// these two rows.
			tbl.Rows.InsertAt(tbl.NewRow(),0);
			tbl.Rows[0][0]="";
			tbl.Rows[0][1]="";
			tbl.Rows.InsertAt(tbl.NewRow(),1);
			tbl.Rows[1][0]="all";
			tbl.Rows[1][1]="(所有测压点)";

			Dropdownlist4.DataSource = tbl;
			Dropdownlist4.DataTextField = "measurename";
			Dropdownlist4.DataValueField = "measureid";
			Dropdownlist4.DataBind();

			for(int i=2;i<=tbl.Rows.Count-1;i++)
				if(	tbl.Rows[i]["measureid"].ToString()==measureid)
				{
					Dropdownlist4.SelectedIndex=i;
					break;
				}


			//配置参数
			sqlstr="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
			tbl=db.Get_Data(sqlstr);
			if(tbl.Rows[0][1].ToString()=="标准压力")
			{
				TextBox1.Text=tbl.Rows[0][0].ToString();
				// The += appends the unit after any text already in the cell.
				td_unit.InnerText+=tbl.Rows[1][0].ToString();
			}
			else
			{
				TextBox1.Text=tbl.Rows[1][0].ToString();
				td_unit.InnerText+=tbl.Rows[0][0].ToString();
			}

			db.Close_Connection();
		}

		//绑定列表
		private void bindlistbox()
		{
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
			this.Dropdownlist4.SelectedIndexChanged += new System.EventHandler(this.Dropdownlist4_SelectedIndexChanged);
			this.btn_del.Click += new System.EventHandler(this.btn_del_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion


		

		/// <summary>
		/// 描述：检查日期时间的合法性
		/// </summary>
		/// <param name="starttime">时间1</param>
		/// <param name="endtime">时间2</param>
		/// <returns>如果时间2－时间1<=0表示false</returns>
		private bool checkdatetime(string starttime,string endtime)
		{
			// Simply delegates to checkdatetimerange.
			return checkdatetimerange(starttime,endtime);
		}

		private static string urlparam(string value)
		{
			return HttpUtility.UrlEncode(value).Replace("'","%27");
		}

		/// <summary>
		/// Returns true only when both strings parse and the start is not after the end. For
		/// example, the same day with 00:00:00 and 23:59:59 passes. A parse failure on either
		/// string returns false.
		/// </summary>
		private bool checkdatetimerange(string starttime,string endtime)
		{
			bool flag=false;
			try
			{
				System.DateTime tmpstartdatetime=System.DateTime.Parse(starttime);
				System.DateTime tmpenddatetime=System.DateTime.Parse(endtime);
				if(tmpstartdatetime<=tmpenddatetime)
					flag=true;
			}
			catch
			{
				flag=false;
			}
			return flag;
		}

		/// <summary>
		/// Removes the selected row, relying on ListBox1 items being in the same order as the table
		/// rows.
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
		/// Moves the selected entry up one place, using the same copy, remove and insert approach
		/// and the same client-side reselect script.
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
					this.Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('ListBox1').options["+ListBox1.SelectedIndex.ToString()+"].selected=true;</script>");
				}
			}
			ViewState["listtbl"]=tbl;
			bindlistbox();
		
		}

		/// <summary>
		/// Moves the selected entry down one place. Entries at index Items.Count-1 or with no
		/// selection are left as they are.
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

		/// <summary>
		/// The checks run in this order: valid date range, non-empty value, numeric value,
		/// non-empty list. Each failure shows a message and stops before anything is opened.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			string starttime;
			starttime=Webcalendar1.Value.ToString()+" 00:00:00";
			string endtime=Webcalendar2.Value.ToString()+" 23:59:59";

			if(!checkdatetime(starttime,endtime))
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			//开始日期必须小于等于结束日期
			else
			{
				if(TextBox1.Text.Trim()=="")
				{
					TextBox1.Text="";
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"压力数值必填！\");</script>");
					return;
				}

				try
				{
					// The result is discarded. The call only tests whether the text converts to
					// decimal, and a failure clears the box.
					System.Convert.ToDecimal(TextBox1.Text);
				}
				catch
				{
					TextBox1.Text="";
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"压力数值必须填数字！\");</script>");
					return;
				}

				
				// Stores an empty table when none exists, so the cast and the row-count check
				// below always have a table to work on.
				if(ViewState["listtbl"]==null)
				{
					System.Data.DataTable tbl=new DataTable();
					tbl.Columns.Add("measureid");
					tbl.Columns.Add("measurename");
					ViewState["listtbl"]=tbl;
				}

				if(((System.Data.DataTable)ViewState["listtbl"]).Rows.Count==0)
				{
					this.Page.RegisterStartupScript("error","<script language=javascript>alert(\"请先选择测压点！\");</script>");
					return;
				}

				Session["measurelisttbl"]=(System.Data.DataTable)ViewState["listtbl"];
				// The query string carries the raw calendar dates, not the padded times used for
				// the range check.
				string querystring="starttime="+urlparam(Webcalendar1.Value.ToString());
				querystring+="&endtime="+urlparam(Webcalendar2.Value.ToString());
				// Sends the position chosen in Dropdownlist1, not its value. Being plain digits,
				// it needs no encoding.
				querystring+="&class="+Dropdownlist1.SelectedIndex.ToString();
				querystring+="&num="+urlparam(TextBox1.Text);
			
				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/dataanalyse2.aspx?"+querystring+"&time="+urlparam(System.DateTime.Now.ToString())+"','main');</script>");
			}
		}


		/// <summary>
		/// An ordinary point is appended unless its id is already present. "all" appends every real
		/// point from index 2 onward that the list lacks. The blank entry adds nothing.
		/// </summary>
		private void Dropdownlist4_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			System.Data.DataTable tbl;
			if(ViewState["listtbl"]==null)
			{
				tbl=new DataTable();
				tbl.Columns.Add("measureid");
				tbl.Columns.Add("measurename");
				if((Dropdownlist4.SelectedItem.Value!="")&&(Dropdownlist4.SelectedItem.Value!="all"))
				{
					System.Data.DataRow ndr=tbl.NewRow();
					ndr[0]=Dropdownlist4.SelectedItem.Value.ToString();
					ndr[1]=Dropdownlist4.SelectedItem.Text.ToString();
					tbl.Rows.Add(ndr);
				}
				else
				{
					if(Dropdownlist4.SelectedItem.Value=="all")
					{
						for(int i=2;i<= Dropdownlist4.Items.Count-1;i++)
						{
							System.Data.DataRow ndr=tbl.NewRow();
							ndr[0]=Dropdownlist4.Items[i].Value.ToString();
							ndr[1]=Dropdownlist4.Items[i].Text.ToString();
							tbl.Rows.Add(ndr);
						}
					}
				}
			}
			else
			{
				tbl=(System.Data.DataTable)ViewState["listtbl"];
				if((Dropdownlist4.SelectedItem.Value!="")&&(Dropdownlist4.SelectedItem.Value!="all"))
				{
					int j;
					for (j=0;j<tbl.Rows.Count;j++)
					{
						if(tbl.Rows[j][0].ToString()==Dropdownlist4.SelectedItem.Value.ToString())
							break;
					}
					if(j==tbl.Rows.Count)
					{
						System.Data.DataRow ndr=tbl.NewRow();
						ndr[0]=Dropdownlist4.SelectedItem.Value.ToString();
						ndr[1]=Dropdownlist4.SelectedItem.Text.ToString();
						tbl.Rows.Add(ndr);
					}
				}
				else
				{
					if(Dropdownlist4.SelectedItem.Value=="all")
					{
						for(int i=2;i<= Dropdownlist4.Items.Count-1;i++)
							if(tbl.Select("measureid='"+Dropdownlist4.Items[i].Value+"'").Length==0)
							{
								System.Data.DataRow ndr=tbl.NewRow();
								ndr[0]=Dropdownlist4.Items[i].Value.ToString();
								ndr[1]=Dropdownlist4.Items[i].Text.ToString();
								tbl.Rows.Add(ndr);
							}
					}
				}
			}
			// Resets the dropdown to the blank entry, so a later pick of any point, including the
			// same one, registers as a change.
			Dropdownlist4.SelectedIndex=0;
			ViewState["listtbl"]=tbl;
			bindlistbox();
		}

	

	}
}
