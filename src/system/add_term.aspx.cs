/*
 * Web page for adding terminals to the communication host named by the CommID query string.
 * btAddLog_Click fetches terminal IDs from myCommdb and keeps them as DataTable rows in
 * Session["Add_dtTerm"]. The grid shows name, address and mobile textboxes for each row. Handlers
 * copy those textbox edits into the table before rebinding, and dgBinder writes them back
 * afterwards. btSaveLog_Click validates the rows and passes the table to save_Term_meter.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using DataCheck.operdb;

namespace DataCheck.system
{
	/// <summary>
	/// add_term 的摘要说明。
	/// </summary>
	public class add_term : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button btBacktoComm;
		protected System.Web.UI.WebControls.Button btSaveLog;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.DropDownList ddlLogType;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.ValidationSummary vsLogNum;
		protected System.Web.UI.WebControls.Button btAddLog;
		protected System.Web.UI.WebControls.TextBox tbLogNum;
		protected System.Web.UI.WebControls.RangeValidator rvLogNum;
		protected System.Web.UI.WebControls.DataGrid dgTerm;
		protected System.Web.UI.WebControls.RequiredFieldValidator rfvLogNum;

		/// <summary>
		/// The first request clears the session table and binds the type list with its first column
		/// as both text and value.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!this.IsPostBack)
			{
				Session["Add_dtTerm"] = null;
				DataTable dtLog = myCommdb.Query_Log_Type();
				ddlLogType.DataSource = dtLog;
				ddlLogType.DataTextField = dtLog.Columns[0].ToString();
				ddlLogType.DataValueField = dtLog.Columns[0].ToString();
				ddlLogType.DataBind();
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
			this.dgTerm.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgTerm_DeleteCommand);
			this.btBacktoComm.Click += new System.EventHandler(this.btBacktoComm_Click);
			this.btSaveLog.Click += new System.EventHandler(this.btSaveLog_Click);
			this.btAddLog.Click += new System.EventHandler(this.btAddLog_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		#region button state
		//savebutton, datagrid, commandcolumn
		void bt_term_confirm_state()
		{
			// Grid column 5 shows only in the unsaved view; the three methods set the unsaved,
			// emptied and saved views.
			btSaveLog.Visible = true;
			dgTerm.Visible = true;
			dgTerm.Columns[5].Visible = true;
		}
		void ln_del_all_Term_state()
		{
			btSaveLog.Visible = false;
			dgTerm.Visible = false;
			dgTerm.Columns[5].Visible = false;
		}
		void bt_term_saved_state()
		{
			btSaveLog.Visible = false;
			dgTerm.Visible = true;
			dgTerm.Columns[5].Visible = false;
		}
		#endregion

		#region control handler
		private void btAddLog_Click(object sender, System.EventArgs e)
		{	//add logger
			string strTermNum = tbLogNum.Text.ToString().Trim();
			try
			{
				// The count must lie within intMin..intMax (1..10); out-of-range input returns
				// silently, while unparsable text reaches the catch and its generic alert.
				int intTermNum = int.Parse(strTermNum);
				if(intTermNum > intMax || intTermNum < intMin) return;
				// The ID list must end with a comma, e.g. "T1,T2,T3," for 3; that comma is removed
				// and the rest split into one ID per row.
				string strTerm = myCommdb.get_TermID(intTermNum);
				if(!strTerm.EndsWith(","))
				{
					Page.RegisterStartupScript("ID err","<script>alert('从服务器端返回的TermID错误，请联系管理员！')</script>");
					return;
				}
				strTerm = strTerm.Remove(strTerm.Length-1,1);
				String[] arrayTerm = strTerm.Split(',');

				// A non-empty table is extended so earlier rows and edits survive; otherwise a
				// fresh table replaces it.
				if(Session["Add_dtTerm"] != null)
				{
					DataTable dt = (DataTable)Session["Add_dtTerm"];
					if(dt.Rows.Count==0)
						AddingTermTable(arrayTerm);
					else
						Adding_Term(arrayTerm);
				}
				else
					AddingTermTable(arrayTerm);

				bt_term_confirm_state();
			}
			catch
			{
				Page.RegisterStartupScript("error","<script>alert('有错！请和管理员联系！')</script>");
			}
		}

		private void Adding_Term(String[] nowTermNum)
		{
			//将存在的值及新增加的终端添加到Session["Add_dtTerm"]中
			DataTable dt = (DataTable)Session["Add_dtTerm"];
			
			// Grid items and table rows align by index, so edits in columns 2-4 are saved before
			// new rows are appended.
			for(int i=0; i<dgTerm.Items.Count; i++)
			{
				// set 2,3,4 col
				for(int j=2;j<=4;j++)
					dt.Rows[i][j] = ((TextBox)dgTerm.Items[i].Cells[j].Controls[1]).Text;
			}
			for(int i=0; i<nowTermNum.Length; i++)
			{
				DataRow dr = dt.NewRow();
				dr[0] = nowTermNum[i];
				dr[1] = ddlLogType.SelectedItem.Value.ToString();
				dr[2] = "";
				dr[3] = "";
				dr[4] = "";
				dt.Rows.Add(dr);
			}
			Session["Add_dtTerm"] = dt;
			dgTerm.DataSource = dt;
			dgTerm.DataBind();
			dgBinder();
		}

		private void AddingTermTable(String[] nowTermNum)
		{
			// Handlers address these columns by index: 0 terminal ID, 1 type, 2 name, 3 address, 4
			// mobile number.
			DataTable dt = new DataTable();
			dt.Columns.Add ("终端编号");
			dt.Columns.Add ("型号");
			dt.Columns.Add ("终端名称");
			dt.Columns.Add ("安装地址");
			dt.Columns.Add ("移动通讯号");
			for(int i=0; i<nowTermNum.Length; i++)
			{
				DataRow dr = dt.NewRow();
				dr[0] = nowTermNum[i];
				dr[1] = ddlLogType.SelectedItem.Value.ToString();
				dr[2] = "";
				dr[3] = "";
				dr[4] = "";
				dt.Rows.Add(dr);
			}
			Session["Add_dtTerm"] = dt;
			dgTerm.DataSource = dt;
			dgTerm.DataBind();
		}

		private void dgTerm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// Edits are copied back first; the row leaves the table only after del_TermID
			// succeeds, so a failure keeps it.
			DataTable dtTerm = (DataTable)Session["Add_dtTerm"];
			if(dtTerm.Rows.Count > 0)
			{
				for(int j=0; j<dgTerm.Items.Count; j++)
				{	//get old value
					for(int k=2; k<=4; k++)
						dtTerm.Rows[j][k] = ((TextBox)dgTerm.Items[j].Cells[k].Controls[1]).Text.ToString();
				}//end old value get  
				string strDelTermID = dtTerm.Rows[e.Item.ItemIndex][0].ToString();
				if(!myCommdb. del_TermID(strDelTermID))
				{
					Page.RegisterStartupScript("Error",
						"<script language=javascript>alert('有错误，程序停止，请与管理员联系！')</script>");
					return;
				}
				dtTerm.Rows.RemoveAt(e.Item.ItemIndex);
				Session["Setting_dtTerm"] = dtTerm;
				dgTerm.DataSource = dtTerm ;
				dgTerm. DataBind();
				dgBinder();
			}//end if(dtTerm.Rows.Count > 0)
			// Once the last row is gone, the grid and save button are hidden.
			if(dtTerm.Rows.Count==0)
				ln_del_all_Term_state();
		}

		/// <summary>
		/// Writes columns 2-4 of each row into the matching textbox, assuming the grid was just
		/// bound to this table so row counts agree.
		/// </summary>
		private void dgBinder()
		{
			DataTable dt = (DataTable)Session["Add_dtTerm"];
			for(int i=0; i<dt.Rows.Count; i++)
			{
				// set 2,3,4 col
				for(int j=2;j<=4;j++)
					((TextBox)dgTerm.Items[i].Cells[j].Controls[1]).Text=dt.Rows[i][j].ToString();
			}
		}

		/// <summary>
		/// Stops at the first failing row with an alert. Name length must be 1-20 and address
		/// length 1-100 by return_length. The mobile number needs exactly 11 characters that
		/// Convert.ToInt64 accepts, e.g. "13800000000" passes and "1380000000a" fails.
		/// </summary>
		private bool TermValid()
		{
			for(int i=0; i<dgTerm.Items.Count; i++)
			{
				string strTermName = ((TextBox)dgTerm.Items[i].Cells[2].Controls[1]).Text.ToString();
				string strAddress = ((TextBox)dgTerm.Items[i].Cells[3].Controls[1]).Text.ToString();
				string strMobileNo = ((TextBox)dgTerm.Items[i].Cells[4].Controls[1]).Text.ToString();
				if(myCommdb.return_length(strTermName) > 20 || myCommdb.return_length(strTermName)==0)
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机名称长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
					return false;
				}
				if(strMobileNo.Length != 11)
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");
					return false;
				}
				try{
					Convert.ToInt64(strMobileNo);
				}
				catch{
					Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
					return false;}
				if(myCommdb.return_length(strAddress) > 100 || myCommdb.return_length(strAddress)==0)
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：地址长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
					return false;
				}
			}
			return true;
		}

		private void btSaveLog_Click(object sender, System.EventArgs e)
		{
			// Validation reads the textboxes directly, so it runs before their values are copied
			// into the table.
			if(!TermValid())return ;

			DataTable dtTerm = (DataTable)Session["Add_dtTerm"];
			for(int j=0; j<dgTerm.Items.Count; j++)
			{	//get old value
				for(int k=2; k<=4; k++)
					dtTerm.Rows[j][k] = ((TextBox)dgTerm.Items[j].Cells[k].Controls[1]).Text;
			}
			Session["Add_dtTerm"] = dtTerm;
			string strCommID = Request.QueryString["CommID"];

			if(myCommdb.save_Term_meter(dtTerm, strCommID))
			{
				bt_term_saved_state();
				dgTerm.DataSource = dtTerm;
				dgTerm.DataBind();
				dgBinder();
				// The boxes are set read-only and the alert is shown; after it the host's terminal
				// list opens.
				for(int q=0; q<dgTerm.Items.Count; q++)
				{	for(int k=2; k<=4; k++)
					((TextBox)dgTerm.Items[q].Cells[k].Controls[1]).ReadOnly = true;
				}
				Page.RegisterStartupScript("saved","<script>alert('已保存！');location.href='query_term.aspx?CommID="+Server.UrlEncode(Request.QueryString["CommID"])+"'</script>");
			}
			else
				Page.RegisterStartupScript("errer",
					"<script language=javascript>alert('保存终端时出错，请于管理员联系！')</script>");
		}

		private void btBacktoComm_Click(object sender, System.EventArgs e)
		{	Response.Redirect("query_term.aspx?CommID="+Request.QueryString["CommID"].ToString());	}
		#endregion

		/// <summary>
		/// intMax and intMin bound the count accepted by btAddLog_Click.
		/// </summary>
		private DataCheck.operdb.CommSettingEdition2 myCommdb = new DataCheck.operdb.CommSettingEdition2();
		protected int intMax=10;
		protected int intMin=1;

	}
}
