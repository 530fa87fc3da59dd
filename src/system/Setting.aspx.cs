/*
 * Drives a two-stage settings page: the user asks for 1 to 10 new communication hosts, edits and
 * saves them through the myCommdb helper, then picks one saved host and adds, edits, deletes and
 * saves terminals linked to it. Page state lives in the session: Setting_dtComm holds the host
 * rows, Setting_dtLogComm the one selected host, Setting_dtTerm the terminal rows, and the string
 * Setting_flagAddingComm names the current stage. The *_state methods set control visibility and,
 * in most cases, that flag. The ItemCreated handlers read the flag to decide whether grid cells
 * get textboxes, labels or plain text, so the flag must be set before each DataBind. Edited
 * textbox values are copied back into the session tables before any rebind or save.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.system
{
	/// <summary>
	/// 名称：Setting.cs
	/// 功能：通讯参数设置模块
	/// 函数：Page_Load（Sub）、
	///	 btAddComm_Click（Sub）、back_to_term_state（Sub）、init_state（Sub）、	
	//	 bt_comm_confirm_state（Sub）、bt_term_confirm_state（Sub）、bt_comm_saved_state（Sub）、
	//	 ln_term_add_state（Sub）、ln_del_all_Term_state（Sub）、bt_term_saved_state（Sub）、
	//	 back_to_comm_state（Sub）、AddingCommTable（Sub）、SavedCommTable（Sub）、
	//	 AddDefaultData（Sub）、btSaveComm_Click（Sub）、DisplayDataGrid（Sub）、
	//	 dgComm_DeleteCommand（Sub）、dgComm_ItemCreated（Sub）、AddData（Sub）
	//	 IsNewCommsValid（Sub）、dgComm_ItemCommand（Sub）、btAddLog_Click（Sub）、
	//	 Adding_Term（Sub）、AddingTermTable（Sub）、dgTerm_DeleteCommand（Sub）、
	//	 dgTerm_ItemCreated（Sub）、TermValid（Sub）、btSaveLog_Click（Sub）、
	//	 btBacktoComm_Click（Sub）
	/// </summary>
	public class Setting : System.Web.UI.Page
	{
        /// <summary>
		/// 配置终端连接信息：通讯编号配置--TEXTBOX
		/// </summary>
		protected System.Web.UI.WebControls.TextBox tbCommNum;	 
	
		/// <summary>
		/// 通讯编号配置--确认增加按钮
		/// </summary>
		protected System.Web.UI.WebControls.Button btAddComm;
		
		/// <summary>
		/// 请填入正整数　
		/// </summary>
		protected System.Web.UI.WebControls.RequiredFieldValidator rfvCommNum;

		/// <summary>
		/// 通讯编号配置--可增加的数据范围（1-10）---
		/// </summary>
		protected System.Web.UI.WebControls.RangeValidator rvCommNum;
		
		/// <summary>
		/// Shown and hidden together with tbCommNum and the other host-count controls in
		/// init_state, bt_comm_confirm_state, bt_comm_saved_state, ln_term_add_state and
		/// back_to_comm_state.
		/// </summary>
		protected System.Web.UI.WebControls.ValidationSummary vsCommNum;

		/// <summary>
		/// Toggled in step with tbCommNum by every state method that touches the host-count entry.
		/// </summary>
		protected System.Web.UI.WebControls.Label Label1;

		/// <summary>
		/// 配置终端连接信息--所显示的待增数据列表
		/// </summary>
		protected System.Web.UI.WebControls.DataGrid dgComm;
		
		/// <summary>
		/// 通讯编号配置--确认保存按钮
		/// </summary>
		protected System.Web.UI.WebControls.Button btSaveComm;
		
		/// <summary>
		/// 配置终端连接信息--返回的配置结果数量
		/// </summary>
		protected System.Web.UI.WebControls.Label lbAddResult;
		
		/// <summary>
		/// 终端配置--编号配置TEXTBOX（LABEL）
		/// </summary>
		protected System.Web.UI.WebControls.Label Label2;

		/// <summary>
		/// 终端配置--编号配置TEXTBOX
		/// </summary>
		protected System.Web.UI.WebControls.TextBox tbLogNum;
		
		/// <summary>
		/// 终端类型label
		/// </summary>
		protected System.Web.UI.WebControls.Label Label3;

		/// <summary>
		/// 终端类型配置--下拉框
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList ddlLogType;

		/// <summary>
		/// 终端配置--确认增加按钮
		/// </summary>
		protected System.Web.UI.WebControls.Button btAddLog;

		/// <summary>
		/// 终端配置--确认保存按钮
		/// </summary>
		protected System.Web.UI.WebControls.Button btSaveLog;

		/// <summary>
		/// 请填入正整数　
		/// </summary>
		protected System.Web.UI.WebControls.RequiredFieldValidator rfvLogNum;

		/// <summary>
		/// Toggled in step with tbLogNum in ln_term_add_state, bt_term_saved_state and
		/// back_to_comm_state.
		/// </summary>
		protected System.Web.UI.WebControls.RangeValidator rvLogNum;
		
		///<summary>
		/// 终端配置--可增加的数据范围（1-10）
		/// </summary>
		protected System.Web.UI.WebControls.ValidationSummary vsLogNum;

		/// <summary>
		/// 终端配置--所显示的待增数据列表
		/// </summary>
		protected System.Web.UI.WebControls.DataGrid dgTerm;
	
		/// <summary>
		/// 前一步骤为终端配置
		/// </summary>
		protected System.Web.UI.WebControls.Button btBacktoComm;
		
		//调用通讯编号处理模块
		private DataCheck.operdb.CommSettingEdition2 myCommdb = new DataCheck.operdb.CommSettingEdition2();
		
		//定义可输入的最大配置数量
		protected int intMax=0X0A;
		
		//定义可输入的最小配置数量
		protected int intMin=0X01;

		//定义增加状态--false:未增加状态 true:已增加状态
		protected bool flagAddingComm = false;

		//定义生成列表的行数
		private int intCreatingRow=0;
	
		//为通讯编号配置，按钮state状态管理模块
		private void Page_Load(object sender, System.EventArgs e)
		{	
			//是否第一次初始化
			if (! Page.IsPostBack)
			{
				// A request with type=top discards any terminal table left from an earlier visit
				// before the stage is chosen.
				if(Request["type"]== "top")
					Session["Setting_dtTerm"] = null;
				Session["Query_flag"] = null;
				// The "back" stage redisplays the selected host and its terminals as read-only;
				// any other value, including no value at all, starts over at the host-count entry.
				if((string)Session["Setting_flagAddingComm"] == "back")
				{
					// back_to_term_state switches the flag to "saved_dgTerm" before either grid
					// binds, so both ItemCreated handlers render plain text rather than textboxes.
					back_to_term_state();
					//dgComm
					DataTable dtAddComm_back = (DataTable) Session["Setting_dtLogComm"];
					// In this stage dgComm shows the selected host from Setting_dtLogComm rather
					// than the full host table.
					dgComm.DataSource = dtAddComm_back;
					dgComm.DataBind();
					//dgTerm
					dgTerm.Visible = true;
					// dgTerm_ItemCreated indexes this same session table row by row as items are
					// created, so it must hold the terminals of the selected host.
					DataTable dt_back_term = (DataTable) Session["Setting_dtTerm"];
					dgTerm.DataSource = dt_back_term;
					dgTerm.DataBind();
				}
				else init_state();
			}//if (! Page.IsPostBack)
		}//Page_Load(object sender, System.EventArgs e)
		
		#region Web 窗体设计器生成的代码
		/// <summary>
		/// Handlers are wired in InitializeComponent before base.OnInit, so they are attached
		/// before the Load event fires Page_Load.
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
			this.btAddComm.Click += new System.EventHandler(this.btAddComm_Click);
			this.btSaveComm.Click += new System.EventHandler(this.btSaveComm_Click);
			this.btAddLog.Click += new System.EventHandler(this.btAddLog_Click);
			this.btSaveLog.Click += new System.EventHandler(this.btSaveLog_Click);
			this.btBacktoComm.Click += new System.EventHandler(this.btBacktoComm_Click);
			this.dgComm.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgComm_ItemCreated);
			this.dgComm.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgComm_ItemCommand);
			this.dgComm.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgComm_DeleteCommand);
			this.dgTerm.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgTerm_ItemCreated);
			this.dgTerm.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgTerm_DeleteCommand);	
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		
		/// <summary>
		/// 通讯编号配置--确认增加过程
		/// </summary>
		private void btAddComm_Click(object sender, System.EventArgs e)
		{
			//开放参数配置页面--dgTermAddFalg为设置值
			string nowCommNum = tbCommNum.Text.ToString().Trim();
			// int.Parse throws on empty or non-numeric text; the empty catch below turns that, and
			// any other failure in this block, into a silent no-op.
			try
			{
				int intCommNum = int.Parse(nowCommNum);//防止出现数字类型不符错误
				// Counts outside intMin..intMax (1..10) are ignored without a message; for example
				// 0 or 11 leaves the page unchanged.
				if(intCommNum>intMax || intCommNum<intMin)return;//小于1或者大于10之数据不予处理
				// getCommNum returns a comma-terminated id list on success; a result without the
				// trailing comma is treated as error text.
				string getCommNum = myCommdb.getCommNum(intCommNum);
				//未出错情况下程序继续运行,否则返回错误代号
				if(!getCommNum.EndsWith(","))
				{
					// The returned text is shown as is and the page stays in the count entry
					// stage.
					lbAddResult.Text = getCommNum;
					return ;
				}
				//生成可配置终端列表
				string strCommNum = getCommNum.Remove(getCommNum.Length-1, 1);//去除","
				string[] arrCommNum = strCommNum.Split(','); //计算得到能添加的Comm编号
				// The flag must read "true" before AddingCommTable binds dgComm, so
				// dgComm_ItemCreated builds textboxes for each new row.
				bt_comm_confirm_state();
				AddingCommTable(arrCommNum);
			}
			catch{}
		}//private void btAddComm_Click(object sender, System.EventArgs e)

		/// <summary>
		///从终端配置返回到通讯设置
		/// </summary>
		private void back_to_term_state()
		{
			// Columns 7 and 8 of dgComm and column 5 of dgTerm are the ones the other state
			// methods switch per stage; all three stay hidden in this read-only stage.
			this.dgComm.Visible = true;
			this.dgComm.Columns[7].Visible = false;
			this.dgComm.Columns[8].Visible = false;
			this.btBacktoComm.Visible = true;	
			this.dgTerm.Visible = true;
			this.dgTerm.Columns[5].Visible = false;
			// Sets the flag that makes both ItemCreated handlers render host and terminal rows as
			// encoded text.
			Session["Setting_flagAddingComm"] = "saved_dgTerm"; 
		}

		/// <summary>
		/// 初始操作状态各控件状态设置
		/// </summary>
		private void init_state()
		{
			// Shows only the host-count entry controls and hides the host grid and its save
			// button; dgComm_DeleteCommand also returns here once the last host row is deleted.
			this.Label1.Visible = true;
			this.tbCommNum.Visible = true;
			this.rvCommNum.Visible = true;
			this.rfvCommNum.Visible = true;
			this.btAddComm.Visible = true;
			this.vsCommNum.Visible = true;
			this.lbAddResult.Visible = true;
			this.dgComm.Visible = false;
			this.btSaveComm.Visible = false;
			//保存处于增加状态--false:未增加状态 true:已增加状态
			Session["Setting_flagAddingComm"] = "init"; 
		}
	
		/// <summary>
		/// 配置terminal链接操作状态各控件状态设置
		/// </summary>
		private void bt_comm_confirm_state()
		{
			// Hides the count entry and shows dgComm with its save button; the "true" flag makes
			// dgComm_ItemCreated put a textbox in cells 1 to 6 of each row.
			this.Label1.Visible = false;
			this.tbCommNum.Visible = false;
			this.rvCommNum.Visible = false;
			this.rfvCommNum.Visible = false;
			this.btAddComm.Visible = false;
			this.vsCommNum.Visible = false;
			this.lbAddResult.Visible = false;
			this.dgComm.Visible = true;
			this.btSaveComm.Visible = true;
			//保存处于增加状态--false:未增加状态 true:已增加状态
			Session["Setting_flagAddingComm"] = "true";
			// Column 7 is shown only in this editing stage and column 8 only after saving, as set
			// in bt_comm_saved_state.
			this.dgComm.Columns[7].Visible = true;
			this.dgComm.Columns[8].Visible = false;
		}
	
		/// <summary>
		/// 配置port链接操作状态各控件状态设置
		/// </summary>
		private void bt_term_confirm_state()
		{
			// Called after the terminal grid is bound; it leaves the flag at "dtLogComm", so
			// terminal rows stay editable, and shows column 5 while hiding 6 and 7, the reverse of
			// bt_term_saved_state.
			this.btSaveLog.Visible = true;
			this.dgTerm.Visible = true;
			this.dgTerm.Columns[5].Visible = true;
			this.dgTerm.Columns[6].Visible = false;
			this.dgTerm.Columns[7].Visible = false;
		}
	
		/// <summary>
		/// 配置Comm链接保存按钮操作状态各控件状态设置
		/// </summary>
		private void bt_comm_saved_state()
		{
			// Brings back the count entry so more hosts can be requested, and sets the flag to
			// "false" so the next bind of dgComm renders cells as labels filled by AddData; it
			// must run before SavedCommTable binds.
			this.btSaveComm.Visible = false;
			this.Label1.Visible = true;
			this.tbCommNum.Visible = true;
			this.rvCommNum.Visible = true;
			this.rfvCommNum.Visible = true;
			this.btAddComm.Visible = true;
			this.vsCommNum.Visible = true;
			this.lbAddResult.Visible = true;
			Session["Setting_flagAddingComm"] = "false";
			this.dgComm.Columns[8].Visible = true;
			this.dgComm.Columns[7].Visible = false;

		}
	
		/// <summary>
		/// 增加了终端设置链接操作状态各控件状态设置
		/// </summary>
		private void ln_term_add_state()
		{
			// Swaps the host-count controls for the terminal-count controls and the back button;
			// the "dtLogComm" flag makes dgComm show only the chosen host and dgTerm use
			// textboxes.
			this.Label1.Visible = false;
			this.tbCommNum.Visible = false;
			this.rvCommNum.Visible = false;
			this.rfvCommNum.Visible = false;
			this.btAddComm.Visible = false;
			this.vsCommNum.Visible = false;
			this.lbAddResult.Visible = false;
			this.Label2.Visible = true;
			this.Label3.Visible = true;
			this.tbLogNum.Visible = true;
			this.ddlLogType.Visible = true;
			this.btAddLog.Visible = true;
			this.vsLogNum.Visible = true;
			this.rfvLogNum.Visible = true;
			this.rvLogNum.Visible = true;
			this.btBacktoComm.Visible = true;
			Session["Setting_flagAddingComm"] = "dtLogComm"; 
		}

		/// <summary>
		/// 删除所有的终端之后，链接操作状态各控件状态设置
		/// </summary>
		private void ln_del_all_Term_state()
		{
			// Used when the last terminal row is deleted: the terminal entry controls stay
			// available while the empty grid and its save button are hidden.
			ln_term_add_state();
			this.btSaveLog.Visible = false;
			this.dgTerm.Visible = false;
		}
	
		/// <summary>
		/// 保存终端后，链接操作状态各控件状态设置
		/// </summary>
		private void bt_term_saved_state()
		{
			// After a successful terminal save the entry controls and save button are hidden, and
			// the "saved_dgTerm" flag makes the next bind of dgTerm render text.
			this.Label2.Visible = false;
			this.Label3.Visible = false;
			this.tbLogNum.Visible = false;
			this.ddlLogType.Visible = false;
			this.btAddLog.Visible = false;
			this.vsLogNum.Visible = false;
			this.rfvLogNum.Visible = false;
			this.rvLogNum.Visible = false;
			this.btSaveLog.Visible = false;
			Session["Setting_flagAddingComm"] = "saved_dgTerm";
			this.dgTerm.Columns[5].Visible = false;
			this.dgTerm.Columns[6].Visible = true;
			this.dgTerm.Columns[7].Visible = true;
		}
	
		/// <summary>
		/// 返回通讯配置
		/// </summary>
		private void back_to_comm_state()
		{	
			// Restores the host-count entry and hides every terminal control; btBacktoComm_Click
			// sets the flag to "false" and rebinds dgComm before calling this, and column 8 is
			// shown again for the saved hosts.
			this.Label1.Visible = true;
			this.tbCommNum.Visible = true;
			this.rvCommNum.Visible = true;
			this.rfvCommNum.Visible = true;
			this.btAddComm.Visible = true;
			this.vsCommNum.Visible = true;
			this.lbAddResult.Visible = true;
			this.Label2.Visible = false;
			this.Label3.Visible = false;
			this.tbLogNum.Visible = false;
			this.ddlLogType.Visible = false;
			this.btAddLog.Visible = false;
			this.vsLogNum.Visible = false;
			this.rfvLogNum.Visible = false;
			this.rvLogNum.Visible = false;
			this.btBacktoComm.Visible = false;	
			this.dgTerm.Visible = false;
			this.btSaveLog.Visible = false;
			this.dgComm.Columns[8].Visible = true;
		}

		/// <summary>
		/// 把配置数据放入dgComm
		/// </summary>
		/// <param name="nowCommNum">通讯增加配置数量</param>
		private void AddingCommTable(string[] nowCommNum)
		{
			// A new table gets the seven host columns that the rest of the page indexes by number
			// (0 id through 6 note); an existing session table is reused with its rows cleared, so
			// earlier unsaved rows are dropped.
			DataTable dtComm = new DataTable();
			if(Session["Setting_dtComm"] == null)
			{
				dtComm.Columns.Add("通讯主机编号");
				dtComm.Columns.Add("通讯主机名称");
				dtComm.Columns.Add("移动通讯号");
				dtComm.Columns.Add("串行口");
				dtComm.Columns.Add("通讯速率");
				dtComm.Columns.Add("接收扫描周期");
				dtComm.Columns.Add("备注");
			}
			else
			{
				dtComm = (DataTable)Session["Setting_dtComm"];
				dtComm.Rows.Clear();
			}	
			for(int i=0;i<nowCommNum.Length;i++)
			{	
				// Each id gets an empty row, with speed and receive cycle defaulting to "0" so
				// they still convert to decimal on save.
				DataRow dr = dtComm.NewRow();
				dr[0] = nowCommNum[i];
				dr[1] = "";
				dr[2] = "";
				dr[3] = "";
				dr[4] = "0";
				dr[5] = "0";
				dr[6] = "";
				dtComm.Rows.Add(dr);
			}
			// The table goes into the session before DataBind because dgComm_ItemCreated reads
			// Setting_dtComm while the rows are created.
			Session["Setting_dtComm"] = dtComm;
			this.dgComm.DataSource = dtComm;
			this.dgComm.DataBind();
		}//private void AddingCommTable(string[] nowCommNum)

		/// <summary>
		/// 把配置保存数据放入dgComm
		/// </summary>
		/// <param name="arrComm">成功保存到数据库中的创建Comm数量</param>
		private void SavedCommTable(DataCheck.operdb.structComm[] arrComm)
		{
			// Overwrites rows by position with the values returned by AddComm, so row i of
			// Setting_dtComm must correspond to arrComm[i].
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];
			for(int i=0;i<arrComm.Length;i++)
			{					
				dtComm.Rows[i][0] = arrComm[i].CommID;
				dtComm.Rows[i][1] = arrComm[i].CommName;
				dtComm.Rows[i][2] = arrComm[i].MobileNo;
				dtComm.Rows[i][3] = arrComm[i].ComPortID;
				dtComm.Rows[i][4] = arrComm[i].CommSpeed;
				dtComm.Rows[i][5] = arrComm[i].ReceiveCycle;
				dtComm.Rows[i][6] = arrComm[i].Note;
			}//for(int i=0;i<arrComm.Length;i++)
			Session["Setting_dtComm"] = dtComm;
			this.dgComm.DataSource = dtComm;
			this.dgComm.DataBind();
		}//private void SavedCommTable(DataCheck.operdb.structComm[] arrComm)

		/// <summary>
		/// Fills one editable dgComm row from Setting_dtComm row intCreatingRow: cell 0 gets the id
		/// as text and cells 1 to 6 get their values in the textboxes dgComm_ItemCreated has just
		/// added, so it must be called after those controls exist.
		/// </summary>
		private void AddDefaultData(DataGridItemEventArgs e,int intCreatingRow)
		{
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];
			e.Item.Cells[0].Text = dtComm.Rows[intCreatingRow][0].ToString();
			((TextBox)e.Item.Cells[1].Controls[0]).Text = dtComm.Rows[intCreatingRow][1].ToString();
			((TextBox)e.Item.Cells[2].Controls[0]).Text = dtComm.Rows[intCreatingRow][2].ToString();
			((TextBox)e.Item.Cells[3].Controls[0]).Text = dtComm.Rows[intCreatingRow][3].ToString();
			((TextBox)e.Item.Cells[4].Controls[0]).Text = dtComm.Rows[intCreatingRow][4].ToString();
			((TextBox)e.Item.Cells[5].Controls[0]).Text = dtComm.Rows[intCreatingRow][5].ToString();
			((TextBox)e.Item.Cells[6].Controls[0]).Text = dtComm.Rows[intCreatingRow][6].ToString();

		}//private void AddDefaultData(System.Web.UI.WebControls.DataGridItemEventArgs e,int intCreatingRow)

		/// <summary>
		/// dgComm保存按钮处理函数
		/// </summary>
		private void btSaveComm_Click(object sender, System.EventArgs e)
		{
			// Nothing is sent to the database unless every row passes IsNewCommsValid, which also
			// rewrites empty speed and cycle textboxes to "0".
			if(!IsNewCommsValid())return;
			DataCheck.operdb.structComm[] arrComm = new DataCheck.operdb.structComm[this.dgComm.Items.Count];
			for(int i = 0;i<this.dgComm.Items.Count;i++)
			{
				// Cell 0 holds the id as plain text; cells 1 to 6 are read from the textboxes
				// added by dgComm_ItemCreated, and speed and cycle are converted to decimal.
				arrComm[i].CommID = this.dgComm.Items[i].Cells[0].Text;
				arrComm[i].CommName = ((TextBox)this.dgComm.Items[i].Cells[1].Controls[0]).Text.ToString().Trim();
				arrComm[i].MobileNo = ((TextBox)this.dgComm.Items[i].Cells[2].Controls[0]).Text.ToString().Trim();
				arrComm[i].ComPortID = ((TextBox)this.dgComm.Items[i].Cells[3].Controls[0]).Text.ToString().Trim();
				arrComm[i].CommSpeed = Convert.ToDecimal(((TextBox)this.dgComm.Items[i].Cells[4].Controls[0]).Text.ToString().Trim());
				arrComm[i].ReceiveCycle = Convert.ToDecimal(((TextBox)this.dgComm.Items[i].Cells[5].Controls[0]).Text.ToString().Trim());
				arrComm[i].Note = ((TextBox)this.dgComm.Items[i].Cells[6].Controls[0]).Text.ToString().Trim();
			}//for(int i = 0;i<this.dgComm.Items.Count;i++)
			// AddComm returns the array with IsSaved set per entry; one unsaved entry stops the
			// handler with an alert and leaves the grid in its editing stage.
			arrComm = myCommdb.AddComm(arrComm);
			for(int i = 0;i<this.dgComm.Items.Count;i++)
			{
				//若不是已存储状态表示此次的是失败了
				if(!arrComm[i].IsSaved)
				{	
					Page.RegisterStartupScript("Error","<script language=javascript>alert('有错误，程序停止，请与管理员联系！')</script>");
					return;
				}
			}//for(int i = 0;i<this.dgComm.Items.Count;i++)
			// Only when all rows report saved does the grid switch to read-only labels.
			DisplayDataGrid(arrComm);
		}//private void btSaveComm_Click(object sender, System.EventArgs e)
	
		/// <summary>
		/// 把存储在数据中的数据再次显示在dgComm中
		/// </summary>
		/// <param name="arrComm">成功保存到数据库中的创建Comm数量</param>
		private void DisplayDataGrid(DataCheck.operdb.structComm[] arrComm)
		{
			// The state change comes first so the flag is "false" when SavedCommTable binds the
			// grid.
			bt_comm_saved_state();
			SavedCommTable(arrComm);
		}//private void DisplayDataGrid(DataCheck.operdb.structComm[] arrComm)

		/// <summary>
		/// dgComm的delete part
		/// </summary>
		private void dgComm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// Before removing the row, the current textbox contents of every row are written back
			// into Setting_dtComm so unsaved edits in the other rows survive the rebind.
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];

			//存储已修改的数据
			if(dtComm.Rows.Count > 0 )
			{
				for(int i =0;i<this.dgComm.Items.Count;i++)
				{
					//0:通讯编号 
					//1.CommName 2.MobileNo 3.ComPortID 
					//4.CommSpeed 5.ReceiveCycle 6.Note
					for(int j = 1;j<=6;j++)
					{
						//把textbox中的数据存储到相应字段中
						dtComm.Rows[i][j] = ((TextBox)this.dgComm.Items[i].Cells[j].Controls[0]).Text.ToString();
					}//for(int j = 1;j<=6;j++)
				}//for(int i =0;i<this.dgComm.Items.Count;i++)
				
				//去掉数据库中存储的数据
				string commID = dtComm.Rows[e.Item.ItemIndex][0].ToString();
				//若不能删除
				if(!myCommdb.delCommID(commID))
				{
					// If the database delete fails the row is kept; the edits already copied stay
					// in the session table.
					Page.RegisterStartupScript("Error","<script language=javascript>alert('有错误，程序停止，请与管理员联系！')</script>");
					return;
				} 

				//删除后的存储和显示				
				dtComm.Rows.RemoveAt(e.Item.ItemIndex);
				// Later rows shift up by one, and the rebind recreates the grid items from the
				// shorter table.
				Session["Setting_dtComm"] = dtComm;
				this.dgComm.DataSource = dtComm;
				this.dgComm.DataBind();
			}//if(dtComm.Rows.Count > 0 )
			// Deleting the last host returns the page to the count entry stage.
			if(dtComm.Rows.Count == 0)init_state();
		}//private void dgComm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)

		/// <summary>
		/// dgComm：生成所有列时期初始化列
		/// </summary>
		private void dgComm_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			//初始化
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];
			//处于增加状态时的label与textbox的显示情况
			if((string)Session["Setting_flagAddingComm"] == "true")
			{	
				// intCreatingRow is a page field that counts data items as they are created; it
				// restarts at the header, which DataGrid creates before any item, so grid item n
				// reads session row n.
				ListItemType itemType = e.Item.ItemType;
				//首行创建LISTITEMTYPE.HEADER
				if(itemType == ListItemType.Header)intCreatingRow=0;
				//增加处于edit
				if (itemType == ListItemType.EditItem || itemType == ListItemType.Item || itemType == ListItemType.AlternatingItem)
				{		
					// Cells 1 to 6 are emptied and given a fresh 85-pixel TextBox; this runs on
					// every creation, including postback rebuilds, so the textboxes exist when
					// click handlers read them.
					for (int i = 1; i <= 6; i++)
					{
						e.Item.Cells[i].Controls.Clear();
						TextBox text = new TextBox();
						text.Width = Unit.Pixel(85);
						e.Item.Cells[i].Controls.Add(text);
					}
					// The guard skips filling when the grid has more items than the session table,
					// leaving blank textboxes instead of throwing.
					if( intCreatingRow < dtComm.Rows.Count )
						AddDefaultData(e,intCreatingRow);
					intCreatingRow++;
				}//if (itemType == ListItemType.EditItem || itemType == ListItemType.Item)
			}//if((string)Session["Setting_flagAddingComm"] == "true")
			//保存完毕后，各textbox数据变成label
			if((string)Session["Setting_flagAddingComm"] == "false")
			{
				//首行创建LISTITEMTYPE.HEADER
				ListItemType itemType = e.Item.ItemType;
				// Same counting as in the editing branch, but cells get labels and AddData writes
				// the saved values as HTML-encoded cell text.
				if(itemType == ListItemType.Header)intCreatingRow=0;
				if (itemType == ListItemType.EditItem || itemType == ListItemType.Item || itemType == ListItemType.AlternatingItem)
				{		
					for (int i = 1; i <= 6; i++)
					{
						e.Item.Cells[i].Controls.Clear();
						Label label = new Label();
						label.Width = Unit.Pixel(85);
						e.Item.Cells[i].Controls.Add(label);
					}//for (int i = 1; i <= 6; i++)
					// There is no row-count guard in this branch, so the grid and Setting_dtComm
					// must have the same number of rows.
					AddData(e,intCreatingRow);
					intCreatingRow++;
				}//if (itemType == ListItemType.EditItem || itemType == ListItemType.Item)
			}//if((string)Session["Setting_flagAddingComm"] == "false")
			//增加终端链接按钮所对应的创建状态的命令
			if((string)Session["Setting_flagAddingComm"] == "dtLogComm")
			{
				DataTable dtLogComm = (DataTable)Session["Setting_dtLogComm"];
				ListItemType itemType = e.Item.ItemType;
				if(itemType == ListItemType.EditItem || itemType == ListItemType.Item)//增加处于edit
				{		
					// In "dtLogComm" mode the grid holds only the selected host, so row 0 is
					// always the source.
					for (int i = 0; i < 7; i++)
					{	
						// All seven cells, the id included, are HTML-encoded because cell Text is
						// written out as markup.
						e.Item.Cells[i].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[0][i].ToString());
					}//for (int i = 0; i < 7; i++)
				}//if (itemType == ListItemType.EditItem)
			}// if((string)Session["Setting_flagAddingComm"] == "dtLogComm")
			//从终端配置返回后，dgComm所对应的创建状态的命令
			if((string)Session["Setting_flagAddingComm"] == "saved_dgTerm")
			{
				// In the read-only stage dgComm lists rows of Setting_dtLogComm, indexed by the
				// same shared counter.
				ListItemType itemType = e.Item.ItemType;//首行创建LISTITEMTYPE.HEADER
				if(itemType == ListItemType.Header)intCreatingRow=0;
				if (itemType == ListItemType.EditItem || itemType == ListItemType.Item || itemType == ListItemType.AlternatingItem)//增加处于edit
				{
					DataTable dtLogComm = (DataTable)Session["Setting_dtLogComm"];
					// Cell 0 is copied as is while cells 1 to 6 are HTML-encoded.
					e.Item.Cells[0].Text = dtLogComm.Rows[intCreatingRow][0].ToString();
					e.Item.Cells[1].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][1].ToString());
					e.Item.Cells[2].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][2].ToString());
					e.Item.Cells[3].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][3].ToString());			
					e.Item.Cells[4].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][4].ToString());			
					e.Item.Cells[5].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][5].ToString());			
					e.Item.Cells[6].Text = HttpUtility.HtmlEncode(dtLogComm.Rows[intCreatingRow][6].ToString());			
				}
			}//if((string)Session["Setting_flagAddingComm"] == "saved_dgTerm")
			
		}//private void dgComm_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)		

		/// <summary>
		/// 配置dgComm的数据域
		/// </summary>
		private void AddData(DataGridItemEventArgs e,int intCreatingRow)
		{
			// Called from the "false" branch of dgComm_ItemCreated with the row counter;
			// HtmlEncode keeps user text such as "<b>" from being rendered as markup.
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];
			e.Item.Cells[0].Text = dtComm.Rows[intCreatingRow][0].ToString();
			e.Item.Cells[1].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][1].ToString());
			e.Item.Cells[2].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][2].ToString());
			e.Item.Cells[3].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][3].ToString());
			e.Item.Cells[4].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][4].ToString());
			e.Item.Cells[5].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][5].ToString());
			e.Item.Cells[6].Text = HttpUtility.HtmlEncode(dtComm.Rows[intCreatingRow][6].ToString());
		}//private void AddData(System.Web.UI.WebControls.DataGridItemEventArgs e,int intCreatingRow)

		/// <summary>
		/// dgComm保存参数之前数据合法性验证
		/// </summary>
		private bool IsNewCommsValid()
		{
			// Checks rows in order and stops at the first bad field with one alert, so only the
			// first error is reported.
			for(int i = 0;i<this.dgComm.Items.Count;i++)
			{
				string strCommName = ((TextBox)this.dgComm.Items[i].Cells[1].Controls[0]).Text.ToString();
				string strMobileNo = ((TextBox)this.dgComm.Items[i].Cells[2].Controls[0]).Text.ToString();
				string strComPortID = ((TextBox)this.dgComm.Items[i].Cells[3].Controls[0]).Text.ToString();
				string strCommSpeed = ((TextBox)this.dgComm.Items[i].Cells[4].Controls[0]).Text.ToString();
				string strReceiveCycle = ((TextBox)this.dgComm.Items[i].Cells[5].Controls[0]).Text.ToString();
				string strNote = ((TextBox)this.dgComm.Items[i].Cells[6].Controls[0]).Text.ToString();
				// return_length is myCommdb's length measure; per the alert text a Chinese
				// character counts as two, so a name of 10 Chinese characters is at the limit of
				// 20.
				if(myCommdb.return_length(strCommName) > 20 || myCommdb.return_length(strCommName) == 0)
				{
					this.Page.RegisterStartupScript("错误","<script language=javascript>alert('错误：通讯主机名称长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
					return false;
				}//if(myCommdb.return_length(strCommName) > 20 || myCommdb.return_length(strCommName) == 0)
				// The mobile number must be exactly 11 characters and parse as a 64-bit integer;
				// for example 12345678901 passes, while a 10-digit number fails here.
				if(strMobileNo.Length!=11)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");
					return false;
				}//if(strMobileNo.Length!=11)
				try 
				{
					Convert.ToInt64(strMobileNo);
				}
				catch
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
					return false;
				}//判断是否是整数
				// The port may be empty; only its return_length is capped at 10.
				if(myCommdb.return_length(strComPortID)>10)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：端口号长度最多为10位(长度：1中文=2英文)');</script>");
					return false;
				}//if(myCommdb.return_length(strComPortID)>10)
				// Speed is optional; an empty value is replaced by "0" in the textbox below so
				// Convert.ToDecimal in btSaveComm_Click succeeds.
				if(strCommSpeed.Length != 0 )
				{
					//判断是否是要求格式
					try
					{	//若输入带小数点
						// For example "9600.5" splits into "9600" and "5": the whole part must be
						// 0 to 999998 and the fraction part 0 to 98; "1.2.3" has three parts and
						// is rejected, and "9600." leaves an empty part that throws into the
						// catch.
						string[] strArray = strCommSpeed.Split('.');
						if(strArray.Length > 2)
						{
							this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
							return false;
						}
						int intCommSpeed = Convert.ToInt32(strArray[0]);				
						if(intCommSpeed >= 999999 || intCommSpeed < 0)
						{
							this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
							return false;
						}//if(intCommSpeed >= 999999 || intCommSpeed < 0)
						//若输入带小数点
						if(strArray.Length == 2)
						{
							int intCommDecimale = Convert.ToInt32(strArray[1]);
							if(intCommDecimale >= 99 || intCommDecimale < 0)
							{
								this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
								return false;
							}//if(intCommDecimale >= 99 || intCommDecimale < 0 )
						}//if(strArray.Length == 2)
					}//try
					catch
					{
						this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
						return false;
					}//catch
				}
				else
					((TextBox)this.dgComm.Items[i].Cells[4].Controls[0]).Text = "0";//保证为数据库输入
				// The receive cycle must parse as a 32-bit integer when given; empty becomes "0"
				// for the same reason as speed.
				if(strReceiveCycle.Length != 0 )
				{
					//判断是否是要求格式
					try
					{
						int intReceiveCycle = Convert.ToInt32(strReceiveCycle);
					}
					catch
					{
						this.Page.RegisterStartupScript("错误","<script>alert('错误：扫描周期输入不正确');</script>");
						return false;
					}//判断是否是整数
				}
				else
					((TextBox)this.dgComm.Items[i].Cells[5].Controls[0]).Text = "0";
				// The note may be empty, but its return_length is capped at 100.
				if(myCommdb.return_length(strNote) > 100)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100字符(长度：1中文=2英文)');</script>");
					return false;
				}//if(myCommdb.return_length(strNote) > 100)

			}
			return true;
		}//private bool IsNewCommsValid()

		/// <summary>
		/// 新加入事件
		/// </summary>
		private void dgComm_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{	
			//增加终端连接
			if(e.CommandName == "AddDataLog")
			{
				// The clicked row's id cell is compared with Setting_dtComm at the same index;
				// only on a match is that row copied into the one-row table dtLog, otherwise dtLog
				// stays empty.
				string strSelectCommID = e.Item.Cells[0].Text;
				DataTable dtLog = new DataTable();
				dtLog.Columns.Add("通讯主机编号");
				dtLog.Columns.Add("通讯主机名称");
				dtLog.Columns.Add("移动通讯号");
				dtLog.Columns.Add("串行口");
				dtLog.Columns.Add("通讯速率");
				dtLog.Columns.Add("接收扫描周期");
				dtLog.Columns.Add("备注");
				DataTable dtComm = (DataTable)Session["Setting_dtComm"];
				DataRow DataRow = dtComm.Rows[e.Item.ItemIndex];
				DataRow drLog = dtLog.NewRow();
				if(strSelectCommID == DataRow[0].ToString())
				{
					for( int i = 0;  i<DataRow.ItemArray.Length;i++)
						drLog[i] = DataRow[i];
					dtLog.Rows.Add(drLog);
				}
				
				// The flag becomes "dtLogComm" and Setting_dtLogComm is stored before DataBind,
				// because dgComm_ItemCreated reads both while creating the row.
				ln_term_add_state();

				this.dgComm.DataSource = dtLog ;
				Session["Setting_dtLogComm"] = dtLog;
				this.dgComm.DataBind();
				// The terminal type list is filled from the first column of Query_Log_Type, used
				// as both display text and value; new terminal rows store the selected value in
				// column 1.
				DataTable dtTypeOfLog = myCommdb.Query_Log_Type();
				ddlLogType.DataSource = dtTypeOfLog;
				ddlLogType.DataTextField = dtTypeOfLog.Columns[0].ToString();
				ddlLogType.DataValueField = dtTypeOfLog.Columns[0].ToString();
				ddlLogType.DataBind();
			}//if(e.CommandName == "AddDataLog")
		}//private void dgComm_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)

		/// <summary>
		/// 终端设置之增加终端链接操作
		///（1）获取终端ID(如有错误直接返回，如无错误继续)
		///（2）对获取的数据进行截取，生成终端阵列，并转化终端阵列为数据表dtTerm方便下面的链接
		///（3）dtTerm方便下面的链接生成具有特定字段名的存储在session["Setting_dtTerm"]中
		///</summary>
		private void btAddLog_Click(object sender, System.EventArgs e)
		{
			// The same 1..10 range as for hosts applies; an out-of-range count returns silently,
			// while a non-numeric entry throws and ends in the catch below.
			string strTerm = tbLogNum.Text.ToString().Trim();
			try
			{
				int intLogNum = int.Parse(strTerm);//防止出现数字类型不符错误
				if(intLogNum>intMax || intLogNum<intMin)return;//小于1或者大于10之数据不予处理
				// get_TermID follows the same comma-terminated contract as getCommNum, but a
				// failure here is reported with an alert instead of a label.
				string getTermID = myCommdb.get_TermID(intLogNum);
				//未出错情况下程序继续运行,否则返回错误代号
				if(!getTermID.EndsWith(","))		
				{
					Page.RegisterStartupScript("ID err","<script>alert('从服务器端返回的TermID错误，请联系管理员！')</script>");
					return;
				}
				//生成可配置终端列表
				string strTermID = getTermID.Remove(getTermID.Length-1, 1);//去除","
				string[] arrTermID = strTermID.Split(',');//计算得到可添加的终端编号
				// New ids are appended when a non-empty terminal table is already in the session;
				// otherwise a fresh table replaces it.
				if(Session["Setting_dtTerm"] != null)
				{
					DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];
					if(dtTerm.Rows.Count == 0)AddingTermTable(arrTermID);
					else Adding_Term(arrTermID);
				}
				else AddingTermTable(arrTermID);
				// Runs after binding; the flag is still "dtLogComm", so the new rows were created
				// with textboxes.
				bt_term_confirm_state();
			}
			catch(Exception ee)
			{
				// Any exception, including one from int.Parse or the database helper, ends the
				// click with its message shown in an alert.
				this.Page.RegisterStartupScript("error","<script language=javascript>alert('"+ee.Message.ToString()+"')</script>");
			}//catch(Exception ee)
		}//private void btAddLog_Click(object sender, System.EventArgs e)
		
		/// <summary>
		/// 把配置增加的终端数据放入dgTerm
		/// </summary>
		/// <param name="nowTermNum">通讯增加终端数量</param>
		private void Adding_Term(string[] nowTermNum)
		{
			//先存储原来的数据
			DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];
			// Edits in the existing rows' textboxes (cells 2 to 4) are copied into the table
			// first, since the rebind below recreates the textboxes from the table.
			for(int i =0;i<this.dgTerm.Items.Count;i++)
			{
				//0:终端编号 1.型号 
				//2.终端名称 3.安装地址 4.移动通讯号
				for(int j = 2;j<5;j++)
				{
					//把textbox中的数据存储到相应字段中
					dtTerm.Rows[i][j] = ((TextBox)this.dgTerm.Items[i].Cells[j].Controls[0]).Text.ToString();
				}//for(int j = 2;j<5;j++)
			}//for(int i =0;i<this.dgTerm.Items.Count;i++)

			for(int i=0;i<nowTermNum.Length;i++)
			{	
				DataRow dr = dtTerm.NewRow();
				dr[0]=nowTermNum[i];
				// Every terminal added by this click takes the type currently selected in
				// ddlLogType; rows added earlier keep their own type.
				dr[1]=this.ddlLogType.SelectedItem.Value.ToString();
				dr[2]="";
				dr[3]="";
				dr[4]="";
				dtTerm.Rows.Add(dr);
			}
			Session["Setting_dtTerm"] = dtTerm;
			this.dgTerm.DataSource = dtTerm;
			this.dgTerm.DataBind();
		}//private void Adding_Term(string[] nowTermNum)
		
		/// <summary>
		/// 把配置增加的终端数据放入dgTerm
		/// </summary>
		/// <param name="nowTermNum">通讯增加终端数量</param>
		private void AddingTermTable(string[] nowTermNum)
		{
			// Builds the five terminal columns (0 id, 1 type, 2 name, 3 address, 4 mobile number)
			// that dgTerm and the save code index by position; any terminal table already in the
			// session is replaced.
			DataTable dtTerm = new DataTable();
			dtTerm.Columns.Add("终端编号");
			dtTerm.Columns.Add("型号");
			dtTerm.Columns.Add("终端名称");
			dtTerm.Columns.Add("安装地址");
			dtTerm.Columns.Add("移动通讯号");

			for(int i=0;i<nowTermNum.Length;i++)
			{	
				DataRow dr = dtTerm.NewRow();
				dr[0]=nowTermNum[i];
                dr[1]=this.ddlLogType.SelectedItem.Value.ToString();
				dr[2]="";
				dr[3]="";
				dr[4]="";
				dtTerm.Rows.Add(dr);
			}
			// Stored before DataBind because dgTerm_ItemCreated reads Setting_dtTerm during item
			// creation.
			Session["Setting_dtTerm"] = dtTerm;
			this.dgTerm.DataSource = dtTerm;
			this.dgTerm.DataBind();
		}//private void AddingTermTable(string[] nowTermNum)

		/// <summary>
		/// 实现删除功能
		/// </summary>
		private void dgTerm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// Like the host delete: edited name, address and number are copied from every row
			// first, the terminal is deleted in the database by id, and the grid row is removed
			// only if that succeeds.
			DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];

			//存储已修改的数据
			if(dtTerm.Rows.Count > 0 )
			{
				for(int i =0;i<this.dgTerm.Items.Count;i++)
				{
					//0:终端编号 1.型号 
					//2.终端名称 3.安装地址 4.移动通讯号
					for(int j = 2;j<5;j++)
					{
						//把textbox中的数据存储到相应字段中
						dtTerm.Rows[i][j] = ((TextBox)this.dgTerm.Items[i].Cells[j].Controls[0]).Text.ToString();
					}//for(int j = 2;j<5;j++)
				}//for(int i =0;i<this.dgTerm.Items.Count;i++)

				//去掉数据库中存储的数据
				string TermID = dtTerm.Rows[e.Item.ItemIndex][0].ToString();
				//若不能删除
				if(!myCommdb.del_TermID(TermID))
				{
					Page.RegisterStartupScript("Error","<script language=javascript>alert('有错误，程序停止，请与管理员联系！')</script>");
					return;
				} 

				//删除后的存储和显示
				
				dtTerm.Rows.RemoveAt(e.Item.ItemIndex);
				Session["Setting_dtTerm"] = dtTerm;
				this.dgTerm.DataSource = dtTerm;
				this.dgTerm.DataBind();
			}//if(dtTerm.Rows.Count > 0 )
			// Deleting the last terminal hides the empty grid and its save button but keeps the
			// terminal entry controls.
			if(dtTerm.Rows.Count == 0)ln_del_all_Term_state();
		}//private void dgTerm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)

		/// <summary>
		/// dgTerm：生成所有列时期初始化列
		/// </summary>
		private void dgTerm_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			//所有的列名不允许换行
			for(int i =0;i<e.Item.Cells.Count;i++)e.Item.Cells[i].Wrap = false;
			
			// In the editing stage only cells 2 to 4 become textboxes; id and type in cells 0 and
			// 1 stay as encoded text.
			if((string)Session["Setting_flagAddingComm"] == "dtLogComm")
			{
				//Initial 
				ListItemType itemType = e.Item.ItemType;
				// Resetting the shared intCreatingRow at the header makes grid item n read row n
				// of Setting_dtTerm.
				if(itemType == ListItemType.Header)intCreatingRow=0;
				DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];
				//终端链接处信息安排结束之后的创建状态
				if (itemType == ListItemType.EditItem || itemType == ListItemType.Item || itemType == ListItemType.AlternatingItem)
				{					
					for (int i = 2; i <= 4; i++)//从1开始则删除列1被终结
					{
						e.Item.Cells[i].Controls.Clear();
						TextBox text = new TextBox();
						text.Width = Unit.Pixel(85);
						e.Item.Cells[i].Controls.Add(text);
					}
					// Items beyond the session table get blank textboxes rather than an exception.
					if( intCreatingRow < dtTerm.Rows.Count )
					{
						e.Item.Cells[0].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][0].ToString());
						e.Item.Cells[1].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][1].ToString());
						((TextBox)e.Item.Cells[2].Controls[0]).Text = dtTerm.Rows[intCreatingRow][2].ToString();
						((TextBox)e.Item.Cells[3].Controls[0]).Text = dtTerm.Rows[intCreatingRow][3].ToString();
						((TextBox)e.Item.Cells[4].Controls[0]).Text = dtTerm.Rows[intCreatingRow][4].ToString();
					}//if( intCreatingRow < dtTerm.Rows.Count ) 
					intCreatingRow++;
				}//if (itemType == ListItemType.EditItem || itemType == ListItemType.Item)
			}//if((string)Session["Setting_flagAddingComm"] == "dtLogComm")
					
			//各textbox数据变成label 保存后创建状态
			if((string)Session["Setting_flagAddingComm"] == "saved_dgTerm")
			{
				// After saving, cells 2 to 4 hold labels and every cell shows the encoded value of
				// the matching Setting_dtTerm row; with no row-count guard, the table must have a
				// row for each item.
				ListItemType itemType = e.Item.ItemType;
				if(itemType == ListItemType.Header)intCreatingRow=0;
				//增加终端链接处各textbox数据变成label
				if (itemType == ListItemType.EditItem || itemType == ListItemType.Item || itemType == ListItemType.AlternatingItem)
				{
					for (int i = 2; i <= 4; i++)
					{
						e.Item.Cells[i].Controls.Clear();
						Label label = new Label();
						label.Width = Unit.Pixel(85);
						e.Item.Cells[i].Controls.Add(label);
					}//for (int i = 2; i <= 4; i++)
					DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];
					e.Item.Cells[0].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][0].ToString());
					e.Item.Cells[1].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][1].ToString());
					e.Item.Cells[2].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][2].ToString());
					e.Item.Cells[3].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][3].ToString());
					e.Item.Cells[4].Text = HttpUtility.HtmlEncode(dtTerm.Rows[intCreatingRow][4].ToString());
					intCreatingRow++;
				}//if (itemType == ListItemType.EditItem || itemType == ListItemType.Item)
			}//if((string)Session["Setting_flagAddingComm"] == "saved_dgTerm")
		}//private void dgTerm_ItemCreated(object sender, DataGridItemEventArgs e)

		/// <summary>
		///检查terminal链接配置的合法性 
		/// </summary>
		private bool TermValid()
		{
			// Validates terminal rows in order and stops at the first failure with one alert;
			// name, address and number come from the textboxes in cells 2 to 4.
			for(int i = 0;i<this.dgTerm.Items.Count;i++)
			{
				string strTermName = ((TextBox)this.dgTerm.Items[i].Cells[2].Controls[0]).Text.ToString();
				string strAddress = ((TextBox)this.dgTerm.Items[i].Cells[3].Controls[0]).Text.ToString();
				string strNo = ((TextBox)this.dgTerm.Items[i].Cells[4].Controls[0]).Text.ToString();

				// The terminal name must be 1 to 20 by return_length, the same rule as host names.
				if(myCommdb.return_length(strTermName) > 20 || myCommdb.return_length(strTermName) == 0)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机名称长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
					return false;
				}//if(myCommdb.return_length(strTermName) > 20 || myCommdb.return_length(strTermName) == 0)
				// The number must be 11 characters that parse as a 64-bit integer, as for hosts.
				if(strNo.Length!=11)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");
					return false;
				}
				try 
				{
					Convert.ToInt64(strNo);
				}
				catch
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
					return false;
				}//判断是否是整数
				// The address must be non-empty and at most 100 by return_length.
				if(myCommdb.return_length(strAddress) > 100 || myCommdb.return_length(strAddress) == 0)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：地址长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
					return false;
				}//if(myCommdb.return_length(strAddress) > 100 || myCommdb.return_length(strAddress) == 0)
			}//for(int i = 0;i<this.dgTerm.Items.Count;i++)
			return true;
		}//private bool TermValid()

		/// <summary>
		/// 保存终端信息--->这个函数已改结构
		/// </summary>
		private void btSaveLog_Click(object sender, System.EventArgs e)
		{
			// Invalid input returns before anything is copied, so the session table keeps its
			// previous values.
			if(!TermValid())return;//数据合法性检查
			//把当前数据保存起来
			DataTable dtTerm = (DataTable)Session["Setting_dtTerm"];
			for(int i =0;i<this.dgTerm.Items.Count;i++)
			{
				//0:终端编号 1.型号	2.终端名称 3.安装地址 4.移动通讯号
				for(int j = 2;j<5;j++)
				{
					//把textbox中的数据存储到相应字段中
					dtTerm.Rows[i][j] =
						((TextBox)this.dgTerm.Items[i].Cells[j].Controls[0]).Text.ToString();
				}//for(int j = 2;j<5;j++)
			}//for(int i =0;i<this.dgTerm.Items.Count;i++)
			Session["Setting_dtTerm"] = dtTerm;	
			
			//功能：（1）修改dt_Log_meter 
			//功能：（2）删除T_Log_Meter
			DataTable dtLogComm = (DataTable)Session["Setting_dtLogComm"];
			// save_Term_meter receives all terminal rows and the selected host's id from row 0 of
			// Setting_dtLogComm; on success the flag becomes "saved_dgTerm" before the rebind so
			// rows render read-only.
			if(myCommdb.save_Term_meter(dtTerm,dtLogComm.Rows[0][0].ToString()))
			{
				bt_term_saved_state();
				this.dgTerm.DataSource = dtTerm;
				this.dgTerm.DataBind();
			}
			else Page.RegisterStartupScript("errer","<script language=javascript>alert('保存终端时出错，请于管理员联系！')</script>");
		}

		/// <summary>
		/// 返回到dgComm链接
		/// </summary>
		private void btBacktoComm_Click(object sender, System.EventArgs e)
		{	
			//只有一中情况删除掉dt_Log_meter表格中的，dgTerm中不要的数据（T_Term_Meter中数据不能没有删除）
			if((string)Session["Setting_flagAddingComm"] != "saved_dgTerm")
			{
				//若第一次保存终端便返回通讯配置界面，应当删除终端中保存的数据
				DataTable dtTerm = (DataTable) Session["Setting_dtTerm"];
				// Each listed terminal id is deleted in the database in turn; the first failure
				// stops with an alert and leaves the flag, table and stage unchanged.
				if(dtTerm != null)
				{
					for(int i=0 ;i<dtTerm.Rows.Count;i++)
					{
						if(!myCommdb.del_TermID(dtTerm.Rows[i][0].ToString()))
						{
							Page.RegisterStartupScript("Error","<script language=javascript>alert('有错误，程序停止，请与管理员联系！')</script>");
							return;
						} 	
					}
					// Clearing the rows instead of dropping the table lets the next btAddLog_Click
					// see an empty table and build a fresh one.
					dtTerm.Rows.Clear();
					Session["Setting_dtTerm"] = dtTerm;
				}
			}//if((string)Session["Setting_flagAddingComm"] != "saved_dgTerm")
			else
			{	
				// Terminals already saved stay in the database; only the session rows are cleared,
				// and if no table exists, null is stored back.
				DataTable dtTerm = (DataTable) Session["Setting_dtTerm"];
				if(dtTerm != null)dtTerm.Rows.Clear();
				Session["Setting_dtTerm"] = dtTerm;
			}
			//保存处于增加状态--false:未增加状态 true:已增加状态
			Session["Setting_flagAddingComm"] = "false";
			//  处理dgComm
			DataTable dtComm = (DataTable)Session["Setting_dtComm"];
			// The flag was just set to "false", so this bind renders the saved host rows as labels
			// through AddData.
			this.dgComm.DataSource = dtComm;
			this.dgComm.DataBind();
			//对界面面部处理
			back_to_comm_state();
		}//private void btBacktoComm_Click(object sender, System.EventArgs e)
		
	}//public class Setting : System.Web.UI.Page
}//namespace DataCheck.system
