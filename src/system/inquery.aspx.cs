/*
 * Query form for one of three record kinds, chosen by ddpQuery values "Comm", "Term" or "Meter".
 * Each mode's *_state method shows or hides the shared input controls, and the Term and Meter
 * modes also rebind ddlType. On Query, btQuery_Click dispatches on the same value to query_*,
 * which validates the input with check_*. It then runs the matching myCommdb query, stores the
 * DataTable in Session under a mode-specific key and redirects to that mode's result page.
 * Page_Load applies the initial mode's state once, and ddpQuery_SelectedIndexChanged reapplies it
 * on each change.
 */
namespace DataCheck.system
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using DataCheck.operdb;


	/// <summary>
	///		inquery 的摘要说明。
	/// </summary>
	public class inquery : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label lbID;
		protected System.Web.UI.WebControls.TextBox tbID;
		protected System.Web.UI.WebControls.Label lbName;
		protected System.Web.UI.WebControls.TextBox tbName;
		protected System.Web.UI.WebControls.Label lbMobile;
		protected System.Web.UI.WebControls.TextBox tbMobileNo;
		protected System.Web.UI.WebControls.Label lbType;
		protected System.Web.UI.WebControls.DropDownList ddlType;
		protected System.Web.UI.WebControls.Label lbAddr;
		protected System.Web.UI.WebControls.TextBox tbAddr;
		protected System.Web.UI.WebControls.Label lbCommID;
		protected System.Web.UI.WebControls.TextBox tbCommID;
		protected System.Web.UI.WebControls.DropDownList ddpQuery;
		protected System.Web.UI.WebControls.Button btQuery;
		/// <summary>
		/// Data-access object used for the type lists and all three queries.
		/// </summary>
		CommSettingEdition2 myCommdb = new CommSettingEdition2();

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if(!Page.IsPostBack)
			{
				// Cleared on each first visit before the initial mode's state is applied.
				Session["Query_flag"] = null;
				// A value other than the three listed leaves every control's visibility unchanged.
				switch(ddpQuery.SelectedItem.Value)
				{
					case "Comm":
						query_Comm_state();
						break;
					case "Term":
						query_Term_state();
						break;
					case "Meter":
						query_Meter_state();
						break;
				}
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
			this.ddpQuery.SelectedIndexChanged += new System.EventHandler(this.ddpQuery_SelectedIndexChanged);
			this.btQuery.Click += new System.EventHandler(this.btQuery_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Comm mode shows ID, name and mobile number, and hides type, address and communication
		/// ID.
		/// </summary>
		private void query_Comm_state()
		{
			lbID.Visible=true;
			tbID.Visible=true;
			lbName.Visible=true;
			tbName.Visible=true;
			lbMobile.Visible=true;
			tbMobileNo.Visible=true;

			lbType.Visible=false;
			ddlType.Visible=false;
			lbAddr.Visible=false;
			tbAddr.Visible=false;
			lbCommID.Visible=false;
			tbCommID.Visible=false;
		}

		private void query_Term_state()
		{
			lbID.Visible=true;
			tbID.Visible=true;
			lbName.Visible=true;
			tbName.Visible=true;
			lbMobile.Visible=true;
			tbMobileNo.Visible=true;
			lbType.Visible=true;
			ddlType.Visible=true;
			lbAddr.Visible=true;
			tbAddr.Visible=true;
			lbCommID.Visible=true;
			tbCommID.Visible=true;
			// ddlType is rebound every time Term mode is chosen, so any earlier selection is lost.
			this.query_Term_type();
		}

		private void query_Meter_state()
		{
			lbID.Visible=true;
			tbID.Visible=true;
			lbName.Visible=true;
			tbName.Visible=true;
			lbMobile.Visible=false;
			tbMobileNo.Visible=false;
			lbType.Visible=true;
			ddlType.Visible=true;
			lbAddr.Visible=true;
			tbAddr.Visible=true;
			lbCommID.Visible=false;
			tbCommID.Visible=false;
			this.query_Meter_DataType();
		}

		private void query_Term_type()
		{
			DataTable dt = myCommdb.Query_Log_Type();
			ddlType.DataSource = dt;
			// The table's first column serves as both text and value. A blank item is inserted
			// ahead of the bound items and selected, so the list starts empty.
			ddlType.DataTextField = dt.Columns[0].ToString();
			ddlType.DataValueField = dt.Columns[0].ToString();
			ddlType.DataBind();
			ddlType.Items.Insert(0,"");
			ddlType.SelectedIndex = 0;
		}

		private void query_Meter_DataType()
		{
			DataTable dt = myCommdb.Query_Meter_DataType();
			ddlType.DataSource = dt;
			// Binds on the "DataType" column by name, unlike the Term list, which binds on column
			// 0.
			ddlType.DataTextField = dt.Columns["DataType"].ToString();
			ddlType.DataValueField = dt.Columns["DataType"].ToString();
			ddlType.DataBind();
			ddlType.Items.Insert(0,"");
			ddlType.SelectedIndex = 0;
		}

		/// <summary>
		/// Dispatches on the same dropdown values as Page_Load; unknown values do nothing.
		/// </summary>
		private void btQuery_Click(object sender, System.EventArgs e)
		{
			switch(ddpQuery.SelectedItem.Value)
			{
				case "Comm":
					query_Comm();
					break;
				case "Term":
					query_Term();
					break;
				case "Meter":
					query_Meter();
					break;
			}
		}

		private void query_Comm()
		{
			
			if(!check_Comm())return;
			// Raw, untrimmed text is passed. Response.Redirect ends the request, so the table
			// reaches query_comm.aspx only through Session.
			DataTable dt=myCommdb.Query_Comm(tbID.Text,tbName.Text,tbMobileNo.Text);
			Session["Query_dt_query_Comm"] = dt;
			Response.Redirect("query_comm.aspx") ;
		}

		private void query_Term()
		{
			if(!check_Term())return;
			DataTable dt=myCommdb.Query_Term(tbID.Text,tbName.Text,tbMobileNo.Text,
				ddlType.SelectedItem.Text,tbAddr.Text,tbCommID.Text);
			Session["Query_dt_query_Term"] = dt;
			Response.Redirect("query_term.aspx") ;
		}

		private void query_Meter()
		{
			if(!check_Meter())return;
			DataTable dt = myCommdb.Query_Meter(tbID.Text,tbName.Text,ddlType.SelectedItem.Value,tbAddr.Text);
			Session["Query_dtMeter"] = dt;
			Response.Redirect("query_meter.aspx") ;
		}

		#region 检查输入是否有效
		/// <summary>
		/// 检查检测量输入是否有效
		/// </summary>
		/// <returns></returns>
		private bool check_Meter()
		{
			string MeasureName = tbName.Text;
			string InstallAddr = tbAddr.Text;
			string MeasureID = tbID.Text;
			//检查检测量编码
			int lenMeaID = MeasureID.Length;
			// The ID must be empty or exactly 6 characters.
			if(lenMeaID == 6 || lenMeaID == 0)
			{
				if(lenMeaID == 6)
				{
					// "abcdef" becomes "%abcdef", then "%ab%cdef", then "%ab%cd%ef".
					// Uri.IsHexEncoding then checks for a "%hh" escape at indices 0, 3 and 6, so
					// each pair must be two hex digits.
					string MeaID = "%"+MeasureID;
					string MeaID1 = MeaID.Insert(3,"%");
					string MeaID2 = MeaID1.Insert(6,"%");
					if(Uri.IsHexEncoding(MeaID2,0) == false || Uri.IsHexEncoding(MeaID2,3) == false || Uri.IsHexEncoding(MeaID2,6) == false)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：检测量编号长度为6位16进制数值');</script>");
						return false;
					}
				}
			}
			else
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：检测量的编码长度为6位');</script>");
				return false;
			}
			
			//检查安装地址
			if(InstallAddr.Length > 100)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：安装地址长度最多为50位');</script>");
				return false;
			}
			//检查检测量名称
			int len = MeasureName.Length;
			// Only the name length is left to check; a length of 20 or less ends validation with
			// success.
			if(len <= 20)
			{
				return true;
			}
			else
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：检测量名称长度最多为20位');</script>");
				return false;
			}
		}
		
		/// <summary>
		/// 检查终端输入是否有效
		/// </summary>
		/// <returns></returns>
		private bool check_Term()
		{
			string TermID = tbID.Text;
			string TermName = tbName.Text;
			string TermTel = tbMobileNo.Text;
			string CommSvrID = tbCommID.Text;
			string InstallAddr = tbAddr.Text;

			//检查安装地址
			if(InstallAddr.Length > 100)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：安装地址长度最多为20位');</script>");
				return false;
			}
			//检查终端编码
			int lenTer = TermID.Length;
			// The ID must be empty or 4 characters. "1a2b" becomes "%1a%2b" and is checked as two
			// hex escapes at indices 0 and 3.
			if(lenTer == 4 || lenTer == 0)
			{
				if(lenTer == 4)
				{
					string TerID = "%"+TermID;
					string TerID1 = TerID.Insert(3,"%");
					if(Uri.IsHexEncoding(TerID1,0) == false || Uri.IsHexEncoding(TerID1,3) == false)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：终端编号长度为4位16进制数值');</script>");
						return false;
					}
				}
			}
			else
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：终端编号长度为2位16进制数值');</script>");
				return false;
			}
			
			//检查终端名称
			int len = TermName.Length;
			if(len > 20)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：终端名称长度最多为20位');</script>");
				return false;
			}
			// Numbers longer than 11 characters are rejected. Exactly 11 must parse as Int64, and
			// shorter numbers are not checked further.
			if(TermTel.Length > 11)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");
				return false;
			}
			//检查移动通讯电话
			if(TermTel.Length == 11)
			{
				try
				{
					Convert.ToInt64(TermTel);
				}
				catch
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
					return false;
				}
			}
			int lenCom = CommSvrID.Length;
			// The communication ID must be empty or 2 characters; "1f" becomes "%1f", which must
			// be one hex escape.
			if(lenCom == 2 || lenCom == 0)
			{
				if(lenCom == 2)
				{
					string CommID = "%"+CommSvrID;
					if(Uri.IsHexEncoding(CommID,0) == false)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机编号长度为2位16进制数值');</script>");
						return false;
					}
				}
			}
			else
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机编号长度为2位16进制数值');</script>");
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// 检查通信机输入是否有效
		/// </summary>
		/// <returns></returns>
		private bool check_Comm()
		{
			string CommSvrID = tbID.Text;
			string CommSvrName = tbName.Text;
			string CommTel = tbMobileNo.Text;
			
			//检查终端编码
			int lenCom = CommSvrID.Length;
			// Same 2-character hex rule as in check_Term, applied here to the ID box.
			if(lenCom == 2 || lenCom == 0)
			{
				if(lenCom == 2)
				{
					string CommID = "%"+CommSvrID;
					if(Uri.IsHexEncoding(CommID,0) == false)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机编号长度为2位16进制数值');</script>");
						return false;
					}
				}
			}
			else
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机编号长度为2位16进制数值');</script>");
				return false;
			}	
			//检查终端名称
			int len = CommSvrName.Length;
			if(len > 20)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机名称长度最多为20位');</script>");
				return false;
			}
			// The mobile rules match check_Term: more than 11 characters fails, and exactly 11
			// must parse as Int64.
			if(CommTel.Length > 11)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");
				return false;
			}
			//检查移动通讯电话
			if(CommTel.Length == 11)
			{
				try
				{
					Convert.ToInt64(CommTel);
				}
				catch
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
					return false;
				}
			}
			return true;
		}
		#endregion

		/// <summary>
		/// Reapplies the visibility of the newly chosen mode; for Term and Meter this also rebinds
		/// ddlType and resets its selection to the blank item.
		/// </summary>
		private void ddpQuery_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch(ddpQuery.SelectedItem.Value)
			{
				case "Comm":
					query_Comm_state();
					break;
				case "Term":
					query_Term_state();
					break;
				case "Meter":
					query_Meter_state();
					break;
			}
		}
	}
}
