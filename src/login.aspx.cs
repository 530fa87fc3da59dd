/*
 * Logs a user in from query or form values on first load, or from the account and pwd inputs on
 * postback. On success it stores the account in session and redirects to default.aspx. usercheck
 * opens a DataBase, records alert flags in session, checks the password and closes the connection
 * in a finally block. Errors are written to the XML error log and end the response with a message.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;

namespace DataCheck
{
	public class login : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlInputText account;
		protected System.Web.UI.HtmlControls.HtmlInputText pwd;
		private void Page_Load(object sender, System.EventArgs e)
		{
			string ac="";
			string pw="";
			bool isright;
			if(!this.IsPostBack)
			{
				// Request[] also searches the query string, so a link such as
				// login.aspx?account=x&pwd=y logs in without the form.
				if(Request["account"]==null || Request["pwd"]==null)
					isright=false;
				else
				{
					ac=Request["account"];
					pw=Request["pwd"];
					isright=usercheck(ac,pw);
					// entertype is set only on this first-load path. top.aspx opens the third menu
					// row first when its value is 2.
					Session["entertype"]=Request["type"];
				}
			
			}
			else
			{
				if(account.Value==null || pwd.Value==null)
					isright=false;
				else
				{
					ac=account.Value;
					pw=pwd.Value;
					isright=usercheck(ac,pw);
				}
			}
			// On failure nothing is written, so the login form simply renders again.
			if(isright == true)
			{
				Session["account"]=ac;
				this.Page.Response.Redirect("default.aspx");
			}
			
			
		}

		private bool usercheck(string account,string pwd)
		{
			string db_cnstr;
			Error.ErrorProcess errpro;
			DataBase db=new DataBase();
			bool isright=false;
			try
			{
				db_cnstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
				db.Create_Connection(db_cnstr);
							
			}
			catch(Exception err)
			{
				// The log goes to the parent folder of this page.
				errpro=new Error.ErrorProcess(Server.MapPath(@"..\"));
				errpro.Add("DataCheck.login.usercheck()",err.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				// Response.End aborts the request here, so the second try never runs after a
				// failed connection.
				Response.End();
			}
			try
			{
				UserCheck uc=new UserCheck();
				uc.DB=db;
				// This is stored before the password check, so it is set even for a failed login.
				Session["UseAlert"]=uc.IsUseAlert();
				isright=uc.IsUser(account,pwd);				
				if(isright)
					Session["IsAlertCurrent"]=uc.IsAlertCurrent(account);
			
			}
			catch(Exception err)
			{
				errpro=new Error.ErrorProcess(Server.MapPath(@"..\"));
				errpro.Add("DataCheck.login.usercheck()",err.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
			finally
			{
				// Runs even when Response.End in the catch aborts the thread.
				db.Close_Connection();
				db=null;
			}
			return isright;
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
