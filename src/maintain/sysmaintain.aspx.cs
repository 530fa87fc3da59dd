/*
 * Maintains login accounts and their rights in a paged DataGrid with two list boxes. lbAllItem
 * holds every right, with the name as text and the ID as value; lbselected holds the rights of the
 * account being viewed, edited or added. The loaded user table is cached in Session["mydt"] and
 * its view in Session["dv"], and the string flag Session["IsNew"] ("true"/"false") marks that
 * btnew has appended a blank row in edit mode. While that flag is "true", the other grid actions
 * first call InterrupterAdd to remove the blank row. DataGrid1_Update validates the edited cells,
 * collects right IDs from lbselected and calls sysmtdb.AddNew or Modify, and init then reloads
 * everything from the database.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using DataCheck.operdb;
using DataCheck.maintainclass;

	namespace DataCheck.maintain
{
	/// <summary>
	/// sysmaintain 的摘要说明。
	/// </summary>
	public class sysmaintain : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.ListBox lbAllItem;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.ListBox lbselected;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Button tbAdd;
		protected System.Web.UI.WebControls.Button tbDel;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Button btnew;
		protected string IsNew="false";

		/// <summary>
		/// init replaces this with the table from sysmtdb.AllUser. Other handlers use the copy in
		/// Session["mydt"], because this field starts empty on every request.
		/// </summary>
		System.Data.DataTable mydt=new System.Data.DataTable();
		/// <summary>
		/// Backed by session so postbacks can rebind the grid without rereading the database.
		/// </summary>
		private DataView dv
		{
			get{return (DataView)Session["dv"];}
			set{Session["dv"]=value;}
		}
		/// <summary>
		/// Maps right names to IDs; AllItemList fills it from ViewState or from sysmtdb.ListItem.
		/// </summary>
		private Hashtable ht;
		//用来保存Hashtable
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if(!this.IsPostBack)
			{
				init();
			}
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
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.DataGrid1.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_ItemCommand);
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.DataGrid1.CancelCommand+=new System.Web.UI.WebControls.DataGridCommandEventHandler(DataGrid1_Cancel);
			this.DataGrid1.EditCommand+=new System.Web.UI.WebControls.DataGridCommandEventHandler(DataGrid1_Edit);
			this.DataGrid1.UpdateCommand+=new System.Web.UI.WebControls.DataGridCommandEventHandler(DataGrid1_Update);
			this.DataGrid1.DeleteCommand+=new System.Web.UI.WebControls.DataGridCommandEventHandler(DataGrid1_Delete);
			this.btnew.Click += new System.EventHandler(this.btnew_Click);
			this.tbAdd.Click += new System.EventHandler(this.tbAdd_Click);
			this.tbDel.Click += new System.EventHandler(this.tbDel_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		//界面加载初始化方法
		private void init()
		{//初始化
		 
			// Reloads the users and resets the page to browse mode: no row in edit, rights box
			// empty and disabled, only btnew enabled, and IsNew set to "false". Update and Delete
			// rely on this reset afterwards.
			mydt=sysmtdb.AllUser();
			Session["mydt"]=mydt;
			dv=new System.Data.DataView(mydt);
			DataGrid1.DataSource=dv;
			DataGrid1.EditItemIndex=-1;
			DataGrid1.DataBind();
			lbAllItem.Items.Clear();
			AllItemList();//初始化AllItemList框
			lbselected.Items.Clear();
			lbselected.Enabled=false;
			Label1.Text="";
			lbAllItem.SelectedIndex=-1;
			btnew.Enabled=true;
			tbAdd.Enabled=false;
			tbDel.Enabled=false;
			Session["IsNew"]="false";
		}

		//数据库的更新方法
		public void DataGrid1_Update(Object sender, DataGridCommandEventArgs e)
		{
			mtclass mtclass=new mtclass();
			// In edit mode, cells 2, 3 and 4 hold text boxes for user name, account and password.
			mtclass.username=((System.Web.UI.WebControls.TextBox)e.Item.Cells[2].Controls[0]).Text.Trim().ToString();
			mtclass.account=((System.Web.UI.WebControls.TextBox)e.Item.Cells[3].Controls[0]).Text.Trim().ToString();
			mtclass.pws=((System.Web.UI.WebControls.TextBox)e.Item.Cells[4].Controls[0]).Text.Trim().ToString();
			if(!IsInputValid(mtclass))
				this.RegisterStartupScript("错误","<script>alert('输入值格式错误');</script>");
			else
			{
				// Each lbselected value is expected to be a numeric right ID, as set by
				// DisplayRights or carried over from an lbAllItem item.
				int[] myright=new int[lbselected.Items.Count];
				for(int i=0;i<lbselected.Items.Count;i++)
				{
					myright[i]=Convert.ToInt32(lbselected.Items[i].Value.ToString());
				}

				// When editing an existing row, Modify receives the old record that DataGrid1_Edit
				// captured, together with the new values and the right IDs.
				if((string)Session["IsNew"]=="false")
				{//更改还是新增
					mtclass oldmtclass=(mtclass)Session["oldmtclass"];
					if(!sysmtdb.Modify(oldmtclass,mtclass,myright))
						this.RegisterStartupScript("错误","<script>alert('数据库操作失败');</script>");
			
				}
				else
				{//判断是否在提交的时候有新的账户名重合
					// The flag is cleared before AddNew, so a failed insert also leaves add mode;
					// init below resets it again.
					Session["IsNew"]="false";
					if(!sysmtdb.AddNew(mtclass,myright))
						this.RegisterStartupScript("错误","<script>alert('数据库操作失败');</script>");
				}
				// Reloading from the database discards the blank row that btnew added, since that
				// row existed only in the cached table.
				init();
			}
					
		}
 
  //采用取消方式
		public void DataGrid1_Cancel(Object sender, DataGridCommandEventArgs e)
		{//http://support.microsoft.com/default.aspx?scid=627167&ln=EN-US里面提供了另外一种方法
		 //更新数据
			if((string)Session["IsNew"]=="true")
				InterrupterAdd();
			else
			{
				// No add is pending on this branch, so the grid is rebound from the cached table
				// without a database read.
				Session["IsNew"]="false";
				DataGrid1.EditItemIndex=-1;
				System.Data.DataTable table=(System.Data.DataTable)Session["mydt"];
				dv=new System.Data.DataView(table);
				DataGrid1.DataSource=dv;
				DataGrid1.DataBind();
			}
			lbselected.Items.Clear();
			Label1.Text="";
			CelControl();
		}
 
		//取消后的控件值
		public void CelControl()
		{
			tbAdd.Enabled=false;
			tbDel.Enabled=false;
			lbselected.Enabled=false;
			btnew.Enabled=true;
		}

		//转变成编辑状态
		public void DataGrid1_Edit(Object sender, DataGridCommandEventArgs e)
		{
			//转变一下正在新增的状态
			if((string)Session["IsNew"]=="true")
				InterrupterAdd();
			// The clicked row goes into edit mode. e.Item still refers to the item from before the
			// rebind, so its display-mode cell text is read below as the old values.
			DataGrid1.EditItemIndex=e.Item.ItemIndex;
			DataGrid1.DataSource=dv;
			DataGrid1.DataBind();
			mtclass mtclass=new mtclass();//需要先取得以前的值
			mtclass.username=e.Item.Cells[2].Text.Trim().ToString();
			mtclass.account=e.Item.Cells[3].Text.Trim().ToString();
			mtclass.pws=e.Item.Cells[4].Text.Trim().ToString();
			DisplayRights(mtclass.account);
			// Kept for DataGrid1_Update, which passes it to Modify; IsInputValid also compares its
			// account.
			Session["oldmtclass"]=mtclass;//保存所选择的账户状态
			Label1.Text=mtclass.username;
			EditControl();
		}
		
		//编辑后的控件值
		public void EditControl()
		{
			tbAdd.Enabled=true;
			tbDel.Enabled=true;
			btnew.Enabled=false;
			lbselected.Enabled=true;
		}
		
		//删除操作的方法
		public void DataGrid1_Delete(Object sender, DataGridCommandEventArgs e)
		{	//先判断状态
			// If a delete arrives during an add, the blank row is removed first and the user is
			// told that the new entry was dropped.
			if((string)Session["IsNew"]=="true")
			{
				InterrupterAdd();
				this.RegisterStartupScript("错误","<script>alert('取消了新增的数据');</script>");
			}
			mtclass mtclass=new mtclass();//需要先取得以前的值
			mtclass.username=e.Item.Cells[2].Text.Trim().ToString();
			mtclass.account=e.Item.Cells[3].Text.Trim().ToString();
			mtclass.pws=e.Item.Cells[4].Text.Trim().ToString();
			if(!sysmtdb.Delete(mtclass))
				this.RegisterStartupScript("错误","<script>alert('数据库操作失败');</script>");
			else
			{
				// If the only row on a later page is deleted, the grid steps back one page so that
				// init does not bind an empty page. For example, with 6 users and page size 5,
				// deleting the sixth moves from page 1 to page 0.
				if(e.Item.ItemIndex==0&&DataGrid1.CurrentPageIndex>0&&DataGrid1.Items.Count==1)
				{
					//该页唯一的一行被删除,对于当前页应该调整
					DataGrid1.CurrentPageIndex-=1;
				}
				init();
			}
		}

		//控制翻页
		public void DataGrid1_PageIndexChanged(Object source, DataGridPageChangedEventArgs e)
		{
			if((string)Session["IsNew"]=="true")
			{
				InterrupterAdd();
				this.RegisterStartupScript("错误","<script>alert('取消了新增的数据');</script>");
			}
			DataGrid1.CurrentPageIndex=e.NewPageIndex;
			// Changing the page also closes any open edit row.
			DataGrid1.EditItemIndex=-1;

			DataGrid1.DataSource=dv;
			DataGrid1.DataBind();
			PageChangedControl();
		}

		//界面操作后的控件值
		public void PageChangedControl()
		{
			tbAdd.Enabled=false;
			tbDel.Enabled=false;
			lbselected.Items.Clear();
			Label1.Text=" ";
		}
		//读取所有权限编号和值
		public void AllItemList()
		{	if(this.ViewState["ht"]==null)
				{	ht=sysmtdb.ListItem();
					// Caching in ViewState means sysmtdb.ListItem is called once and later
					// postbacks reuse the table; the list box is refilled from it after init
					// clears it.
					this.ViewState["ht"]=ht;	
			}
			else
				ht=(Hashtable)this.ViewState["ht"];	
			foreach(System.Collections.DictionaryEntry var in ht)
			{
				lbAllItem.Items.Add(var.Key.ToString());
				// The item just added is looked up by its text so that its value can be set to the
				// right ID.
				lbAllItem.Items.FindByText(var.Key.ToString()).Value=var.Value.ToString();
			}
		}
		//转变一下正在新增的状态
		private void  InterrupterAdd()
		{
			if((string)Session["IsNew"]=="true")
			{
				Session["IsNew"]="false";
				btnew.Enabled=true;
				tbAdd.Enabled=false;
				tbDel.Enabled=false;
				lbselected.Enabled=false;
				//设定删除行
				System.Data.DataTable table=new DataTable();
				table=(DataTable)Session["mydt"];
				// btnew appends the blank row at the end of the cached table, so removing the
				// final row undoes the add.
				table.Rows.RemoveAt(table.Rows.Count-1);
				dv=new DataView(table);
				// Uses integer division for the page of the last remaining row at 5 rows per page:
				// with 7 rows, (7-1)/5 gives page 1.
				DataGrid1.CurrentPageIndex=(table.Rows.Count-1)/5;
				DataGrid1.PageSize=5;
				DataGrid1.EditItemIndex=-1;
				DataGrid1.DataSource=dv;
				DataGrid1.DataBind();
			}
		}

		//选择权限监听器
		private void DataGrid1_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// "See" shows an account's rights without editing; the edit and add buttons stay
			// disabled.
			if(e.CommandName.ToString()=="See")
			{//权限状态
				if((string)Session["IsNew"]=="true")
					InterrupterAdd();
				State();
				Label1.Text=e.Item.Cells[2].Text.Trim().ToString();
				string value=e.Item.Cells[3].Text.Trim().ToString();
				// Cell 3 has no text while its row is in edit mode, because the value is then
				// inside a text box, so in that case the account and the name are read from the
				// text boxes.
				if(value=="")
				{
					value=((TextBox)e.Item.Cells[3].Controls[0]).Text.ToString();
					Label1.Text=((TextBox)e.Item.Cells[2].Controls[0]).Text.Trim().ToString();
				}
				DisplayRights(value);//权限状态，显示用户对应的权限
				SeeControl();
			}
		}
		//权限状态的控件设置
		private void SeeControl()
		{
			lbselected.Enabled=true;
			tbDel.Enabled=false;
			tbAdd.Enabled=false;
		}

		//显示权限，及对应的权限值
		private void DisplayRights(string account)
		{
			lbselected.Items.Clear();
			// Returns the account's right IDs, or null, in which case the box stays empty. The
			// list is also kept in Session["myrightnum"].
			ArrayList arrItem=sysmtdb.MyRightNum(account);
			Session["myrightnum"]=arrItem;
			if(arrItem!=null)
			{
				arrItem.Sort();//MyRight lists the names in ID order
				DataTable dt=sysmtdb.MyRight(arrItem);
				if(dt.Rows.Count!=0)
				{
					for(int i=0;i<dt.Rows.Count;i++)
					{
						lbselected.Items.Add(dt.Rows[i].ItemArray.GetValue(0).ToString());
						// Pairs row i of the name table with element i of the sorted ID list, so
						// both have to share the same ID order and the same length.
						lbselected.Items[i].Value=arrItem[i].ToString();
					}	
				}
			}
		}
		private void State()
		{
			// Rebinds the cached view with no row in edit mode.
			DataGrid1.DataSource=dv;
			DataGrid1.EditItemIndex=-1;
			DataGrid1.DataBind();
		}

		//权限值splector操作
		private void tbAdd_Click(object sender, System.EventArgs e)
		{
			//5.1权限增加
			if(lbAllItem.SelectedIndex==-1||!lbselected.Enabled)
				this.RegisterStartupScript("error","<script>alert('请选择权限');</script>");
			else
			{
				if(lbselected.Items.Count==0)
				{ lbselected.Items.Add(lbAllItem.SelectedItem);
					lbAllItem.SelectedIndex=-1;
				}
				else
				{
					bool exists=false;
					int count=lbselected.Items.Count;
					for(int i=0;i<count;i++)
					{
						// The comparison uses the trimmed display text, so a right already listed
						// under the same name is refused.
						if(lbAllItem.SelectedItem.Text.Trim().ToString()==lbselected.Items[i].Text.Trim().ToString())
							exists=true;
						if(exists)
						{
							this.RegisterStartupScript("error","<script>alert('该权限已存在');</script>");
							break;
						}
					}
					if(!exists)
					{
						lbselected.Items.Add(lbAllItem.SelectedItem);
						lbAllItem.SelectedIndex=-1;
					}
				}
			}
		}

		private void tbDel_Click(object sender, System.EventArgs e)
		{//删除权限
			// An item is removed only while the list is enabled and an item is selected.
			if(lbselected.Enabled&&lbselected.SelectedIndex!=-1)
				lbselected.Items.RemoveAt(lbselected.SelectedIndex);
			else
				this.RegisterStartupScript("error","<script>alert('请选定要删除的权限');</script>");
		}

		//新增操作	
		private void btnew_Click(object sender, System.EventArgs e)
		{
			// Starts add mode: a blank row is appended to the cached table and its page is shown
			// with that row in edit mode. Update or any interrupting action ends add mode.
			Session["IsNew"]="true";
			btnew.Enabled=false;
			tbAdd.Enabled=true;//确保用户有一些权限
			tbDel.Enabled=true;
			lbselected.Enabled=true;
			lbselected.Items.Clear();		
			System.Data.DataTable table=new DataTable();
			table=(DataTable)Session["mydt"];
			DataRow row=table.NewRow();
			table.Rows.Add(row);
			dv=new DataView(table);
			// The page size is fixed at 5 here and in InterrupterAdd so that the page and row
			// calculations match.
			DataGrid1.PageSize=5;
			// With 11 users before the add the table has 12 rows, so the page is (12-1)/5 = 2 and
			// the edit index is (12-1)%5 = 1, the second row of the third page.
			DataGrid1.CurrentPageIndex=(table.Rows.Count-1)/DataGrid1.PageSize;
			DataGrid1.EditItemIndex=(table.Rows.Count-1)%DataGrid1.PageSize;
			DataGrid1.DataSource=dv;
			DataGrid1.DataBind();	
		}
		
		//设置文本框大小也可以通过css设置控制大小
		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{	
			System.Web.UI.WebControls.ListItemType itemType= e.Item.ItemType;
			switch(itemType)//控制文本框大小
			{
				// Edit-row text boxes in cells 2 to 4 get width 80 and have
				// measuresetting.EmptyBox attached to their DataBinding.
				case System.Web.UI.WebControls.ListItemType.EditItem:
					for(int i=2;i<5;i++)
					{
						((TextBox)e.Item.Cells[i].Controls[0]).Width=80;
						((TextBox)e.Item.Cells[i].Controls[0]).DataBinding+=new EventHandler(measuresetting.EmptyBox);
					}
					break;
				case System.Web.UI.WebControls.ListItemType.Item:
				// On display rows, the password cell gets HidePws attached to its DataBinding.
				case System.Web.UI.WebControls.ListItemType.AlternatingItem:
					//列表中不显示密码，只在编辑框中显示
					e.Item.Cells[4].DataBinding+=new EventHandler(HidePws);
					break;
			}
		}

		/// <summary>
		/// Replaces the password cell's text with a fixed mask during binding.
		/// </summary>
		private void HidePws(object sender, System.EventArgs e)
		{
			((TableCell)sender).Text="******";
		}

		//判断输入的合理性	
		private bool IsInputValid(mtclass newmtclass)
		{
			//2.4判断新增账号和已有账号中是否重合---
			//2.3用户名小于20位
			//2.4检查代码是否重复（包含编辑修改和新增修改,具体做法是如果在修改时候根据账户名查询到旧的纪录还存在，不影响执行，否则影响执行）
			//2.5密码长度
			
			if(newmtclass.username.Length>20||newmtclass.username.Length==0)
			{
				this.RegisterStartupScript("错误","<script>alert('错误：用户名输入不正确');</script>");
				return false;
			}
			// The account must have 1 to 20 characters. When editing with the account unchanged,
			// the method returns true at once and the password check below is not applied;
			// otherwise IsExisted must report zero matches. Session["oldmtclass"] is read only
			// when IsNew is not "true", because && short-circuits.
			if(newmtclass.account.Length<=20&&newmtclass.account.Length>0)
			{	
				mtclass oldmtclass=(mtclass)Session["oldmtclass"];
				if((string)Session["IsNew"]!="true"&&oldmtclass.account==newmtclass.account)
					return true;	
				int count=sysmtdb.IsExisted(newmtclass.account);
				if(count!=0)
				{
					this.RegisterStartupScript("错误","<script>alert('错误：登入系统用户账户名已存在');</script>");
					return false;
				}
			}
			else
			{
				this.RegisterStartupScript("错误","<script>alert('错误：登入系统用户账户名输入不正确');</script>");
				return false;
			}
			// The password must have 1 to 10 characters.
			if(newmtclass.pws.Length>10||newmtclass.pws.Length==0)
			{
				this.RegisterStartupScript("错误","<script>alert('错误：密码长度为0--20个字符');</script>");
				return false;
			}
			return true;
		}
	}
}
