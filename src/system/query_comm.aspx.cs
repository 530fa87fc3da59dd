/*
 * Lets a user edit or delete communication-host records listed in a grid whose rows come from a
 * DataTable read from session under "Query_dt_query_Comm". Picking a row's edit command copies its
 * cells into the text boxes and enables save and delete. Save runs check_input, sends the edited
 * record to AddComm and, when it reports success, updates the matching session row and rebinds.
 * Delete refuses while is_Comm_has_Term reports terminals; otherwise it calls delCommID and
 * removes the session row. Each outcome is reported through a startup alert script.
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
	///		query_comm 的摘要说明。
	///	</summary>
	/// 

	public class query_comm : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label8;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Label Label7;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.Label Label9;
		protected System.Web.UI.WebControls.Button btSave;
		protected System.Web.UI.WebControls.Button btBack;
		protected System.Web.UI.WebControls.Label lbID;
		protected System.Web.UI.WebControls.TextBox tbName;
		protected System.Web.UI.WebControls.TextBox tbNo;
		protected System.Web.UI.WebControls.TextBox tbCom;
		protected System.Web.UI.WebControls.TextBox tbSpeed;
		protected System.Web.UI.WebControls.TextBox tbCycle;
		protected System.Web.UI.WebControls.TextBox tbNote;
		protected System.Web.UI.WebControls.Button btDel;
		protected System.Web.UI.WebControls.DataGrid dgComm;
		/// <summary>
		/// Created with the page, so each request works with its own instance.
		/// </summary>
		CommSettingEdition2 myCommdb = new CommSettingEdition2();


		private void Page_Load(object sender, System.EventArgs e)
		{
			// Only the first request binds here; save and delete rebind after changing the same
			// session table.
			if(!Page.IsPostBack)
			{
				DataTable dt=(DataTable)Session["Query_dt_query_Comm"];
				
				dgComm.DataSource=dt;
				dgComm.DataBind();
			}  
		}

		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent attaches the handlers before base.OnInit runs, so Page_Load is
		/// already subscribed when Load fires.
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
			this.btDel.Click += new System.EventHandler(this.btDel_Click);
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.btBack.Click += new System.EventHandler(this.btBack_Click);
			this.dgComm.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgComm_ItemCommand);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void dgComm_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			if(e.CommandName=="myEdit")
			{
				// Grid cell i holds table column i+1: the ID sits in cell 0 but in table column 1,
				// which save and delete match against.
				lbID.Text= e.Item.Cells[0].Text;
				// Bound cells render HTML-encoded text, so decoding turns "&amp;" back into "&"
				// before editing.
				tbName.Text=HttpUtility.HtmlDecode(e.Item.Cells[1].Text);
				tbNo.Text=HttpUtility.HtmlDecode(e.Item.Cells[2].Text);
				tbCom.Text=HttpUtility.HtmlDecode(e.Item.Cells[3].Text);
				tbSpeed.Text=HttpUtility.HtmlDecode(e.Item.Cells[4].Text);
				tbCycle.Text=HttpUtility.HtmlDecode(e.Item.Cells[5].Text);
				tbNote.Text=HttpUtility.HtmlDecode(e.Item.Cells[6].Text);
				btDel.Enabled=true;
				btSave.Enabled=true;
			}
		}

		private void btBack_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("inquery.aspx");
		}

		private void btSave_Click(object sender, System.EventArgs e)
		{
			// check_input may rewrite an empty speed or cycle box, so the conversions below read
			// the text boxes only after validation.
			if (!check_input()) return;
			// AddComm receives the record with its existing ID; only IsSaved on the first element
			// of the returned array decides success.
			structComm[] myComm = new structComm [1];
			myComm[0].CommID= lbID.Text;
			myComm[0].CommName=tbName.Text.Trim();
			myComm[0].MobileNo=tbNo.Text.Trim();
			myComm[0].ComPortID=tbCom.Text.Trim();
			myComm[0].CommSpeed = Convert.ToDecimal( tbSpeed.Text.Trim());
			myComm[0].ReceiveCycle =Convert.ToDecimal( tbCycle.Text.Trim());
			myComm[0].Note = tbNote.Text.Trim();
			myComm = myCommdb.AddComm(myComm);	//修改中
			if(myComm[0].IsSaved)//修改成功
			{
				DataTable dt=(DataTable)Session["Query_dt_query_Comm"];
				// Only the first row whose column 1 equals the ID is updated; with no match the
				// table stays as it was but is still rebound.
				for(int i=0;i<dt.Rows.Count;i++)
					if(dt.Rows[i][1].ToString()==myComm[0].CommID)
					{
						dt.Rows[i][2]=myComm[0].CommName ;
						dt.Rows[i][3]=myComm[0].MobileNo;
						dt.Rows[i][4]=myComm[0].ComPortID;
						dt.Rows[i][5]=myComm[0].CommSpeed.ToString();
						dt.Rows[i][6]=myComm[0].ReceiveCycle.ToString() ;
						dt.Rows[i][7]=myComm[0].Note;
						break;
					}
				dgComm.DataSource=dt;
				dgComm.DataBind();
				// Clearing the fields and disabling the buttons forces a new row selection before
				// another save or delete.
				clear_dgComm();
				btDel.Enabled=false;
				btSave.Enabled=false;
				Page.RegisterStartupScript("ok","<script>alert('修改成功！')</script>");
			}

		}

		private void clear_dgComm()
		{
			lbID.Text="";
			tbName.Text="";
			tbNo.Text="";
			tbCom.Text="";
			tbSpeed.Text="";
			tbCycle.Text="";
			tbNote.Text="";

		}

		private bool check_input()
		{
			// Stops at the first failing rule, after registering one alert, and returns false.
			string myCommName=tbName.Text.ToString().Trim();
			string myMobileNo=tbNo.Text.ToString().Trim();
			string myComPortID=tbCom.Text.ToString().Trim();
			string myCommSpeed=tbSpeed.Text.ToString().Trim();
			string myReceiveCycle=tbCycle.Text.ToString().Trim();
			string myNote=tbNote.Text.ToString().Trim();

			string[] arr;
			//检验ID与Name
			if (myCommdb.return_length(myCommName) > 20 || myCommdb.return_length(myCommName) == 0)
			{
				// The name must have a return_length from 1 to 20.
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机名称长度最多为20位(长度：1中文=2英文)，并且不能为空');</script>");
				return false;
			}

			//检验移动通讯号
			if (myMobileNo.Length!= 11)
			{
				// The mobile number must be exactly 11 characters and also parse as an Int64, e.g.
				// "13800000000".
				Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位');</script>");			
				return false;
				 
			}
			try
			{
				Convert.ToInt64(myMobileNo);

			}
			catch
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号输入不正确');</script>");
				return false;
			}


			//检验端口号
			if (myCommdb.return_length(myComPortID) > 10)
			{
				// The port ID has only an upper limit, so an empty value passes.
				Page.RegisterStartupScript("错误","<script>alert('错误：端口号长度最多为10位(长度：1中文=2英文)');</script>");
				return false;
			}

			
			//检验通讯速率
			if (myCommSpeed.Length > 9)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率超过限定额度');</script>");
				return false;
			}
			if (myCommSpeed.Length != 0)
			{
				//检验是否为整数和小数
				try
				{
					// Worked cases: "9600.5" splits into 9600 and 5 and passes; "1.2.3" gives
					// three parts and fails; "9600.123" fails because 123 >= 99; "9600." leaves an
					// empty fraction that ToInt32 cannot parse, so the catch rejects it.
					arr = myCommSpeed.Split('.');
					if (arr.Length > 2)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
						return false;
					}
				
					int wholeNumber;
					wholeNumber = Convert.ToInt32(arr[0]);
					// The whole part must lie from 0 to 999998.
					if (wholeNumber >= 999999 || wholeNumber < 0)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
						return false;
					}
					if (arr.Length == 2)
					{
						int fractionalDigit;
						fractionalDigit = Convert.ToInt32(arr[1]);
						if (fractionalDigit >=99 || fractionalDigit < 0)
						{
							Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
							return false;						
						}
					
					
					}

				}
				catch
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
					return false;
				}
			}
			else
				tbSpeed.Text = "0";//保证为数据库输入

			//检验扫描周期
			if (myReceiveCycle.Length > 9)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：扫描周期超过限定额度');</script>");
				return false;
			}
			if (myReceiveCycle.Length != 0)
			{
				//检验是否为整数和小数
				try
				{
			
					// Cycle is only tested for being decimal; an empty speed or cycle is saved as 0.
					decimal myReceiveCycle_de = Convert.ToDecimal(myReceiveCycle);

				}
				catch
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：扫描周期输入不正确');</script>");
					return false;
				}
			}
			else
				tbCycle.Text = "0";

				
			//检验备注
			if (myCommdb.return_length(myNote) > 100)
			{
				// The note may be empty but must have a return_length of at most 100.
				Page.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100字符(长度：1中文=2英文)');</script>");
				return false;
			}

			return true;
		}

		private void btDel_Click(object sender, System.EventArgs e)
		{
			// Any nonzero count blocks deletion; the selection and buttons stay as they were so
			// the user can retry.
			int return_term=myCommdb.is_Comm_has_Term(lbID.Text);
			if(0!=return_term)
			{
				Page.RegisterStartupScript("del errot","<script>alert('通讯主机下有终端，不能删除！删除前请先删除所有的终端！')</script>");
			
			}
			else
			{
				
				bool return_value=myCommdb.delCommID(lbID.Text);
				if (!return_value)
				{
					Page.RegisterStartupScript("del error","<script>alert('未能删除！请和管理员联系！')</script>");
				}
				//====修改更新
				else
				{
				
					// RemoveAt drops the row from the collection itself, so the rebound grid no
					// longer lists it.
					DataTable dt=(DataTable)Session["Query_dt_query_Comm"];
				
					for(int i=0;i<dt.Rows.Count;i++)
						if(dt.Rows[i][1].ToString()==lbID.Text.ToString())
						{
							dt.Rows.RemoveAt(i);
							break;
						}  
				
					dgComm.DataSource=dt;
					dgComm.DataBind();
					clear_dgComm();
					btDel.Enabled=false;
					btSave.Enabled=false;
					Page.RegisterStartupScript("del ok","<script>alert('删除成功！')</script>");
				
				}
			}
		}

	}
}
