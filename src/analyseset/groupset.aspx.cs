/*
 * Manages measure groups: a dropdown lists measuregroup rows, one list box shows measures that
 * have no group or no order, and the other shows the selected group's measures in orderid order.
 * Every data method opens its own connection from the DBConn app setting, runs SQL built by string
 * concatenation, and closes the connection again; if a connection fails, the method writes a red
 * error message and ends the response. The hidden field hdn_status carries the page mode across
 * postbacks, while setpage switches the controls between display and edit states. Handlers change
 * the database first and then rebind from fresh data through initpage and initmeasureList.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;
using System.Globalization;

namespace DataCheck.analyseset
{
	/// <summary>
	/// groupset 的摘要说明。
	/// </summary>
	public class groupset : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList ddl_group;
		protected System.Web.UI.WebControls.Button btn_groupadd;
		protected System.Web.UI.WebControls.TextBox txt_name;
		protected System.Web.UI.WebControls.TextBox txt_note;
		protected System.Web.UI.WebControls.Button btn_groupsave;
		protected System.Web.UI.WebControls.Button btn_groupcancel;
		protected System.Web.UI.WebControls.Button btn_add;
		protected System.Web.UI.WebControls.Button btn_delete;
		protected System.Web.UI.WebControls.Button btn_up;
		protected System.Web.UI.WebControls.Button btn_down;
		protected System.Web.UI.WebControls.Button btn_groupedit;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_groupname;
		protected System.Web.UI.WebControls.ListBox lb_nogroup;
		protected System.Web.UI.WebControls.ListBox lb_group;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_measure;
		/// <summary>
		/// Holds the page mode between postbacks: "add" or "edit" while a group is being edited,
		/// "delgroup" to request deletion on the next postback, and empty otherwise.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_status;
		/// <summary>
		/// No server click handler is wired for this button; deletion runs from Page_Load when
		/// hdn_status reads "delgroup".
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputButton btn_groupdel;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_add;
	

		private void Page_Load(object sender, System.EventArgs e)
		{
			// On first load, data is bound once and the page starts in display mode; on later
			// postbacks the controls keep their values from view state and the button handlers do
			// the rebinding.
			if(!IsPostBack)
			{
				initpage();
				setpage(1);
			}
			else if(hdn_status.Value=="delgroup")
				delgroup();
		}

		/// <summary>
		/// 初始化页面。
		/// </summary>
		private void initpage()
		{
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			business=new Business();
			//Business连接数据库
			business.DB=db;
			string strsql="select groupid,groupname from measuregroup order by groupid";
			DataTable dt=db.Get_Data(strsql);
			// Ungrouped means the group or the order is null or empty; only measures whose id has
			// "01" as characters 5 and 6 are offered, the same filter that initmeasureList uses.
			strsql="select measureid,measurename from measuresetting where (groupid is null or groupid ='' or orderid is null or orderid ='' ) and substring(measureid,5,2) = '01' order by measureid";
			DataTable dt_nogroup=db.Get_Data(strsql);
			ddl_group.DataSource=dt;
			ddl_group.DataTextField="groupname";
			ddl_group.DataValueField="groupid";
			ddl_group.DataBind();

			lb_nogroup.DataSource=dt_nogroup;
			lb_nogroup.DataTextField="measurename";
			lb_nogroup.DataValueField="measureid";
			lb_nogroup.DataBind();

			// Binding an empty table clears the group list until a group is selected below.
			lb_group.DataSource=new DataTable();
			lb_group.DataBind();

			// initpage always resets the dropdown to its first group, so callers that must keep
			// the current group save and restore SelectedIndex around it.
			if(dt.Rows.Count>0)
			{
				ddl_group.SelectedIndex=0;
				initmeasureList();
				txt_name.Text=ddl_group.SelectedItem.Text;
				txt_note.Text=get_note();
			}
			//关闭数据库连接
			db.Close_Connection();
			db=null;
			business=null;
		}

		/// <summary>
		/// 加载列表数据
		/// </summary>
		private void initmeasureList()
		{
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			business=new Business();
			//Business连接数据库
			business.DB=db;
			// Ordering by orderid keeps list positions in the same order as the stored orderid
			// values, which moveup and movedown rely on when they swap with the neighbouring item.
			string strsql="select measureid,measurename from measuresetting where groupid="+sqlnumber(ddl_group.SelectedItem.Value)+" and orderid is not null and substring(measureid,5,2) = '01' order by orderid";
			DataTable dt=db.Get_Data(strsql);
			lb_group.DataSource=dt;
			lb_group.DataTextField="measurename";
			lb_group.DataValueField="measureid";
			lb_group.DataBind();
			//关闭数据库连接
			db.Close_Connection();
			db=null;
			business=null;
		}

		/// <summary>
		/// 设置页面控件状态
		/// </summary>
		private void setpage(int type)
		{
			// Case 1 is display mode and case 2 is edit mode, where only the name and note boxes
			// and the save/cancel buttons are active; any other value leaves every control
			// unchanged.
			switch(type)
			{
				case 1:	//显示状态
					txt_name.Text="";
					txt_note.Text="";
					btn_groupedit.Enabled=true;
					btn_groupadd.Enabled=true;
					btn_groupsave.Enabled=false;
					btn_groupcancel.Enabled=false;
					btn_add.Enabled=true;
					btn_delete.Enabled=true;
					btn_up.Enabled=true;
					btn_down.Enabled=true;
					txt_name.Enabled=false;
					txt_note.Enabled=false;
					lb_nogroup.Enabled=true;
					lb_group.Enabled=true;
					ddl_group.Enabled=true;
				break;
				case 2:	//编辑状态
					btn_groupedit.Enabled=false;
					btn_groupadd.Enabled=false;
					btn_groupsave.Enabled=true;
					btn_groupcancel.Enabled=true;
					btn_add.Enabled=false;
					btn_delete.Enabled=false;
					btn_up.Enabled=false;
					btn_down.Enabled=false;
					txt_name.Enabled=true;
					txt_note.Enabled=true;
					lb_nogroup.Enabled=false;
					lb_group.Enabled=false;
					ddl_group.Enabled=false;
				break;
			}
		}

		/// <summary>
		/// 校验编号为数值文本
		/// </summary>
		private string sqlnumber(string value)
		{
			// decimal.Parse throws FormatException unless the text is a signed number with an
			// optional decimal point, so the method returns the value unchanged only when it is
			// numeric. For example, "12" passes and "12 or 1=1" throws.
			decimal.Parse(value,NumberStyles.AllowLeadingSign|NumberStyles.AllowDecimalPoint,CultureInfo.InvariantCulture);
			return value;
		}

		/// <summary>
		/// 获取分组的备注信息
		/// </summary>
		private string get_note()
		{
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			business=new Business();
			//Business连接数据库
			business.DB=db;
			string strsql="select note from measuregroup where groupid="+sqlnumber(ddl_group.SelectedItem.Value);
			DataTable dt=db.Get_Data(strsql);
			//关闭数据库连接
			db.Close_Connection();
			db=null;
			business=null;
			// A null note gives an empty string, so the text box is cleared rather than left
			// showing the previous group's note.
			if(dt!=null&&!dt.Rows[0].IsNull(0)) return dt.Rows[0][0].ToString();
			else return "";
		}

		/// <summary>
		/// 删除分组，将分组中指标分组置为空
		/// </summary>
		private void delgroup()
		{
			// The status is cleared first so that a later postback does not trigger another
			// deletion.
			hdn_status.Value="";
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				//设置分组中的指标分组为空
				string strsql="update measuresetting set groupid=null,orderid=null where groupid="+sqlnumber(ddl_group.SelectedItem.Value);
				db.Run_SQL(strsql);
				//删除分组
				strsql="delete from measuregroup where groupid="+sqlnumber(ddl_group.SelectedItem.Value);
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('删除成功!');</script>");
			}
			catch(Exception)
			{
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('删除失败!');</script>");
				// On failure the method returns without calling initpage, so the lists keep their
				// previous bindings.
				return ;
			}
			initpage();
		}

		/// <summary>
		/// 新增分组
		/// </summary>
		private bool addgroup()
		{	
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				//增加分组
				string strsql="select count(*) from measuregroup where groupname='"+txt_name.Text.Replace("'","''").Replace("--","")+"'";
				DataTable dt=db.Get_Data(strsql);
				// A non-zero count means another group already has this name. In that case false
				// is returned, so the save handler leaves the page in edit mode for the name to be
				// corrected.
				if(dt!=null&&dt.Rows[0][0].ToString()!="0")
				{
					Page.RegisterStartupScript("error","<script language=javascript>alert('分组名称已存在,请重新输入!');</script>");
					db.Close_Connection();
					return false;
				}
				
				// No column list is given, so the name and note fill the table's columns in their
				// declared order.
				strsql="insert into measuregroup values('"+txt_name.Text.Replace("'","''").Replace("--","")+"',";
				strsql+="'"+txt_note.Text.Replace("'","''").Replace("--","")+"')";
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('保存成功!');</script>");
			}
			catch(Exception)
			{
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('保存失败!');</script>");
				return false;
			}
			return true;
		}

		/// <summary>
		/// 更新分组
		/// </summary>
		private bool updategroup()
		{
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				//更新分组
				string strsql="select count(*) from measuregroup where groupname='"+txt_name.Text.Replace("'","''").Replace("--","")+"' and groupid <>"+sqlnumber(ddl_group.SelectedItem.Value);
				DataTable dt=db.Get_Data(strsql);
				if(dt!=null&&dt.Rows[0][0].ToString()!="0")
				{
					Page.RegisterStartupScript("error","<script language=javascript>alert('分组名称已存在,请重新输入!');</script>");
					db.Close_Connection();
					return false;
				}
				strsql="update measuregroup set groupname ='"+txt_name.Text.Replace("'","''").Replace("--","")+"',";
				strsql+="note='"+txt_note.Text.Replace("'","''").Replace("--","")+"'";
				strsql+=" where groupid="+sqlnumber(ddl_group.SelectedItem.Value);
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('保存成功!');</script>");
			}
			catch(Exception)
			{
				db=null;
				business=null;
				Page.RegisterStartupScript("error","<script language=javascript>alert('保存失败!');</script>");
				return false;
			}
			return true;
		}

		/// <summary>
		/// 增加指标
		/// </summary>
		private void addmeasure()
		{
			// With no ungrouped measure selected there is nothing to add, so no connection is
			// opened.
			if(lb_nogroup.SelectedIndex<0) return;
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				string strsql="update measuresetting set groupid ="+sqlnumber(ddl_group.SelectedItem.Value)+",";
				// The new measure goes to the end of the group: max(orderid)+1, or 1 when the
				// group has no ordered measures. For example, orders 1, 2, 3 give the new measure
				// 4.
				strsql+="orderid=(select case when max(orderid) is null then 1 else max(orderid)+1 end from measuresetting where groupid="+sqlnumber(ddl_group.SelectedItem.Value)+")";
				strsql+=" where measureid="+sqlnumber(lb_nogroup.SelectedItem.Value);
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
			}
			catch(Exception)
			{
				db=null;
				business=null;
			}
		}
		/// <summary>
		/// 删除指标
		/// </summary>
		private void delmeasure()
		{
			if(lb_group.SelectedIndex<0) return;
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				// Both columns are cleared so the measure matches the ungrouped filter in initpage
				// again. The remaining orderids keep any gap (for example 1, 3), which swapping
				// tolerates.
				string strsql="update measuresetting set groupid = null,";
				strsql+="orderid=null";
				strsql+=" where measureid="+sqlnumber(lb_group.SelectedItem.Value);
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
			}
			catch(Exception)
			{
				db=null;
				business=null;
			}
		}

		/// <summary>
		///	上移指标
		/// </summary>
		private void moveup()
		{
			
			// Index 0 is already at the top, and -1 means nothing is selected; in both cases there
			// is nothing to swap.
			if(lb_group.SelectedIndex<=0) return;
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				string s_cur=sqlnumber(lb_group.SelectedItem.Value);
				string s_other=sqlnumber(lb_group.Items[lb_group.SelectedIndex-1].Value);
				string strsql="select measureid,orderid from measuresetting where measureid='"+s_cur+"' or measureid='"+s_other+"'";
				// Both orderids are read before either update, so the second update writes the
				// original value of the current item. For example, if the current item has 5 and
				// the item above has 3, the current item gets 3 and the other gets 5.
				DataTable dt=db.Get_Data(strsql);
				strsql="update measuresetting set orderid =";
				strsql+=dt.Select("measureid='"+s_other+"'")[0][1].ToString();
				strsql+=" where measureid="+s_cur;
				db.Run_SQL(strsql);
				strsql="update measuresetting set orderid =";
				strsql+=dt.Select("measureid='"+s_cur+"'")[0][1].ToString();
				strsql+=" where measureid="+s_other;
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
				// The list is rebound after this handler returns, so this client script reselects
				// the moved item at its new position, one row up.
				Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('lb_group').options["+(lb_group.SelectedIndex-1).ToString()+"].selected=true;</script>");
			}
			catch(Exception)
			{
				db=null;
				business=null;
			}
		}
		/// <summary>
		///	下移指标
		/// </summary>
		private void movedown()
		{
			// Returns when nothing is selected or when the last item is selected, since the last
			// item has no neighbour below to swap with.
			if(lb_group.SelectedIndex<0||lb_group.SelectedIndex>=lb_group.Items.Count-1) return;
			DataBase db=new DataBase();
			Business business;
			//获取配置文件中数据库连接字符串
			string s_conn=ConfigurationSettings.AppSettings["DBConn"];
			//创建数据库连接
			try
			{db.Create_Connection(s_conn);}
			catch 
			{Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");Response.End();}
			try
			{
				business=new Business();
				//Business连接数据库
				business.DB=db;
				string s_cur=sqlnumber(lb_group.SelectedItem.Value);
				string s_other=sqlnumber(lb_group.Items[lb_group.SelectedIndex+1].Value);
				string strsql="select measureid,orderid from measuresetting where measureid='"+s_cur+"' or measureid='"+s_other+"'";
				DataTable dt=db.Get_Data(strsql);
				strsql="update measuresetting set orderid =";
				strsql+=dt.Select("measureid='"+s_other+"'")[0][1].ToString();
				strsql+=" where measureid="+s_cur;
				db.Run_SQL(strsql);
				strsql="update measuresetting set orderid =";
				strsql+=dt.Select("measureid='"+s_cur+"'")[0][1].ToString();
				strsql+=" where measureid="+s_other;
				db.Run_SQL(strsql);
				//关闭数据库连接
				db.Close_Connection();
				db=null;
				business=null;
				// Reselects the moved item one row down on the client, after the list has been
				// rebound.
				Page.RegisterStartupScript("focus","<script language=javascript>document.all.item('lb_group').options["+(lb_group.SelectedIndex+1).ToString()+"].selected=true;</script>");
			}
			catch(Exception)
			{
				db=null;
				business=null;
			}
		}
		#region Web Form 设计器生成的代码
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
			this.ddl_group.SelectedIndexChanged += new System.EventHandler(this.ddl_group_SelectedIndexChanged);
			this.btn_groupedit.Click += new System.EventHandler(this.btn_groupedit_Click);
			this.btn_groupadd.Click += new System.EventHandler(this.btn_groupadd_Click);
			this.btn_groupsave.Click += new System.EventHandler(this.btn_groupsave_Click);
			this.btn_groupcancel.Click += new System.EventHandler(this.btn_groupcancel_Click);
			this.btn_add.Click += new System.EventHandler(this.btn_add_Click);
			this.btn_delete.Click += new System.EventHandler(this.btn_delete_Click);
			this.btn_up.Click += new System.EventHandler(this.btn_up_Click);
			this.btn_down.Click += new System.EventHandler(this.btn_down_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		#region Web 按钮事件
		
		private void btn_groupedit_Click(object sender, System.EventArgs e)
		{
			setpage(2);
			hdn_status.Value="edit";
			txt_name.Text=ddl_group.SelectedItem.Text;
			txt_note.Text=get_note();
		}

		private void btn_groupadd_Click(object sender, System.EventArgs e)
		{
			setpage(2);
			// Enables the table row used only for adding; edit mode leaves it as it is.
			tr_add.Disabled=false;
			hdn_status.Value="add";
			txt_name.Text="";
			txt_note.Text="";
		}

		/// <summary>
		/// The mode saved in hdn_status decides between insert and update. On success the page
		/// reloads in display mode; on failure it stays in edit mode with the entered text kept.
		/// </summary>
		private void btn_groupsave_Click(object sender, System.EventArgs e)
		{
			//save
			if(hdn_status.Value=="add")
			{
				if(addgroup())
				{
					hdn_status.Value="";
					initpage();
					setpage(1);
				}
			}
			else if(hdn_status.Value=="edit")
			{
				if(updategroup())
				{
					hdn_status.Value="";
					initpage();
					setpage(1);
				}
			}
		}

		/// <summary>
		/// Cancelling discards the edits by reloading from the database and returning to display
		/// mode.
		/// </summary>
		private void btn_groupcancel_Click(object sender, System.EventArgs e)
		{
			hdn_status.Value="";
			initpage();
			setpage(1);
		}

		private void btn_add_Click(object sender, System.EventArgs e)
		{
			// initpage resets the dropdown to index 0, so the index is saved first. For example,
			// if group index 2 was selected, it is restored to 2 after the reload.
			int index = ddl_group.SelectedIndex;
			addmeasure();
			initpage();
			ddl_group.SelectedIndex = index;
			initmeasureList();
			txt_name.Text=ddl_group.SelectedItem.Text;
			txt_note.Text=get_note();
		}

		private void btn_delete_Click(object sender, System.EventArgs e)
		{
			int index = ddl_group.SelectedIndex;
			delmeasure();
			initpage();
			ddl_group.SelectedIndex = index;
			initmeasureList();
			txt_name.Text=ddl_group.SelectedItem.Text;
			txt_note.Text=get_note();
		}

		private void btn_up_Click(object sender, System.EventArgs e)
		{
			// The group list is rebound so the swapped orderids show in their new order.
			moveup();
			initmeasureList();
		}

		private void btn_down_Click(object sender, System.EventArgs e)
		{
			movedown();
			initmeasureList();
		}

		/// <summary>
		/// Changing the group refreshes that group's measures and reloads its name and note from
		/// the database.
		/// </summary>
		private void ddl_group_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			initmeasureList();
			txt_name.Text=ddl_group.SelectedItem.Text;
			txt_note.Text=get_note();
		}
		#endregion
	}
}
