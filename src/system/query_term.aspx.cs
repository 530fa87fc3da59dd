/*
 * Shows the terminals of one communication record in a grid and lets the user delete a terminal,
 * queue it for sending, or open its port settings. Page_Load fills the grid from the database when
 * a CommID arrives in the query string. Otherwise it uses the DataTable cached in Session under
 * Query_dt_query_Term by an earlier request, and the delete handler edits that same cached table.
 * Session keys Query_flag and Setting_port_from record how the page was reached. Sending goes
 * through a direct SQL connection to the terminal_send table rather than through myCommdb.
 */
namespace DataCheck.system
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Configuration;

	public class query_term : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button btBack;
		protected System.Web.UI.WebControls.Button btAdd;
		protected System.Web.UI.WebControls.DataGrid dgTerm;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.DropDownList ddlLogType;
		protected System.Web.UI.WebControls.Button btBackComm;
 
		private DataCheck.operdb.CommSettingEdition2 myCommdb = new DataCheck.operdb.CommSettingEdition2();

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Data is only loaded on the first request; postbacks go straight to the event
			// handlers without re-querying.
			if (!Page.IsPostBack)
				if (Request.QueryString["CommID"] != null)
				{
					DataTable dt=myCommdb.get_Term_Detail_select(Request.QueryString["CommID"].ToString());
					// The table is cached so the delete handler can remove rows by grid index and
					// later visits without a CommID can rebind it.
					Session["Query_dt_query_Term"]=dt;
					this.dgTerm.DataSource=dt;
					this.dgTerm.DataBind();

					Session["Query_flag"]="Query_Term_details";
					query_comm_term_state();
					Session["Setting_port_from"]="CommID="+Request.QueryString["CommID"];

				}
				else
				{
					Session["Setting_port_from"]="no_CommID";
					if(Session["Query_flag"]!=null)
					{
						// Arriving from a meter query with a CommID switches to the
						// add/back-to-comm layout; without one the flag becomes the no-CommID
						// state and the default layout stays.
						switch ((string)Session["Query_flag"])
						{
							case "Query_meter_have_Term_Comm":
								Session["Query_flag"]="Query_Term_details";
								query_comm_term_state();
								break;
							case "Query_meter_have_Term_no_Comm":
								Session["Query_flag"]="Query_Term_details_no_CommID";
								break;
							case "Query_Term_details_no_CommID":
								break;
							default:break;
						}
					}
					else Session["Query_flag"]="Query_Term_details_no_CommID";

					DataTable dt=(DataTable)Session["Query_dt_query_Term"];
					this.dgTerm.DataSource=dt;
					this.dgTerm.DataBind();
					
				}
		}

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			// CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
			InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.btBack.Click += new System.EventHandler(this.btBack_Click);
			this.btBackComm.Click += new System.EventHandler(this.btBackComm_Click);
			this.btAdd.Click += new System.EventHandler(this.btAdd_Click);
			this.dgTerm.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgTerm_ItemCreated);
			this.dgTerm.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgTerm_ItemCommand);
			this.dgTerm.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgTerm_DeleteCommand);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		/// <summary>
		/// Shows the Add and back-to-comm buttons and hides the log type label and list.
		/// </summary>
		private void query_comm_term_state()
		{
			btAdd.Visible=true;
			Label1.Visible=false;
			ddlLogType.Visible=false;
			btBackComm.Visible=true;

			DataTable typedt=myCommdb.Query_Log_Type();
			
			this.ddlLogType.DataSource=typedt;
			// The first column of the log type table serves as both display text and value.
			this.ddlLogType.DataTextField=typedt.Columns[0].ToString();
			this.ddlLogType.DataValueField=typedt.Columns[0].ToString();
			this.ddlLogType.DataBind ();
		}

		private void btBack_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("inquery.aspx");
		}

		private void dgTerm_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			DataTable dt=(DataTable)Session["Query_dt_query_Term"];
			
			// Cells[0] holds the TermID; the cached table is only changed after the database
			// delete reports success.
			if( ! (  myCommdb.del_TermID( e.Item.Cells[0].Text) ) )
			{ 
				this.Page.RegisterStartupScript("err", "<script>alert('未能删除！请联系管理员！')</script>");
			}
			else
			{
				// The grid index is used directly as the row index, e.g. deleting the third grid
				// row removes dt.Rows[2], so grid order must match the cached table.
				dt.Rows.RemoveAt(e.Item.ItemIndex);
				Session["Query_dt_query_Term"]=dt;
				this.dgTerm.DataSource=dt;
				this.dgTerm.DataBind();
			}
		}

		private void btAdd_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("add_term.aspx?CommID="+Request.QueryString["CommID"]);
		}

		private void btBackComm_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("query_comm.aspx");
		}

		private void dgTerm_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			if(e.CommandName == "Send")
			{
				string termid = e.Item.Cells[0].Text;
				termsend(termid);
			}
			if(e.CommandName == "setting")
			{
				Response.Redirect("config_port.aspx?TermID=" + e.Item.Cells[0].Text);
			}
		}

		private static string SqlText(string value)
		{
			// Doubles single quotes for string literals, e.g. a'b becomes a''b; null is returned
			// unchanged.
			return value == null ? value : value.Replace("'", "''");
		}

		private void termsend(string termid)
		{
			try
			{
				string sqlstr;
				DataBase db;
				DataTable dt;

				string strDataBase = ConfigurationSettings.AppSettings["DBConn"];
				db=new DataBase();
				db.Create_Connection(strDataBase);
				// A terminal can be sent only if terminalsetting has a row for it whose mobileno
				// is not one of the two listed values.
				sqlstr = "select termid from terminalsetting where mobileno not in ('10000000000','20000000000') and termid='" + SqlText(termid)  + "'";
				dt=db.Get_Data(sqlstr);
				if(dt.Rows.Count==0)
				{
					this.Page.RegisterStartupScript("err", "<script>alert('该终端站点的信息不全，不能发送！')</script>");
				}
				else
				{
					sqlstr = "select * from terminal_send where termid='" + SqlText(termid) + "'";
					dt=db.Get_Data(sqlstr);
					// The insert only happens when no row exists yet, so repeated sends add
					// nothing, yet the success alert still appears.
					if(dt.Rows.Count==0)
					{
						sqlstr = "insert into terminal_send values('" + SqlText(termid)  + "')";
						db.Run_SQL(sqlstr);
					}
					this.Page.RegisterStartupScript("ok", "<script>alert('发送成功！')</script>");
				}
				db.Close_Connection();
				db = null;

			}catch(Exception e)
			{
				// Any failure is logged under the method's name, then the response is cut short
				// with a fixed error message.
				Error.ErrorProcess errpro=new Error.ErrorProcess(Server.MapPath("..\\"));
				
				errpro.Add("DataCheck.system.query_term.termsend",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();  
			}
		}

		private void dgTerm_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Runs for every created item, header included, turning off wrapping in each cell.
			for(int i=0;i<e.Item.Cells.Count;i++)
			{
				e.Item.Cells[i].Wrap=false;
			}
		}
	}
}
