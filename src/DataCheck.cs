/*
 * Wraps one SqlConnection for running commands, filling DataTables and sending T-SQL transaction
 * statements, and defines a page that sends visitors without a session account to login.aspx.
 * Create_Connection must run before any other DataBase call. The transaction methods share one
 * command object that begintrans creates and the later calls reuse.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace DataCheck
{
	public class DataBase
	{				
		/// <summary>
		/// Null until Create_Connection runs, so calling any other member first throws
		/// NullReferenceException.
		/// </summary>
		private SqlConnection Connection;
		/// <summary>
		/// begintrans creates this, so Run_transSQL, committrans and rollbacktrans need begintrans
		/// called first on the same open connection.
		/// </summary>
		private SqlCommand transcomm;
		public DataBase()
		{
			
		}

		public void Create_Connection(string connectionstring)
		{
			Connection=new SqlConnection(connectionstring);
			Connection.Open();			
			
		}

		public void Close_Connection()
		{
			Connection.Close();
		}

		public void Run_SQL(string sqlstr)
		{
			// Stops use after Close_Connection, so the caller gets a plain Exception instead of a
			// provider error.
			if (Connection.State!=ConnectionState.Open)
				throw new Exception("DatabaseConnection not connect");
			SqlCommand cmdinsert=new SqlCommand(sqlstr,Connection);		
			cmdinsert.ExecuteNonQuery();
		}

		public DataTable Get_Data(string sqlstr)
		{
			if (Connection.State!=ConnectionState.Open)
				throw new Exception("DatabaseConnection not connect");
			SqlDataAdapter dbattr=new SqlDataAdapter(sqlstr,Connection);
			DataTable tbl_ouputattr=new DataTable();
			dbattr.Fill(tbl_ouputattr);		
			return tbl_ouputattr;
		}

		public DataTable Get_Data(string sqlstr,params SqlParameter[] parameters)
		{
			if (Connection.State!=ConnectionState.Open)
				throw new Exception("DatabaseConnection not connect");
			SqlCommand cmdselect=new SqlCommand(sqlstr,Connection);
			if(parameters!=null)
				cmdselect.Parameters.AddRange(parameters);
			SqlDataAdapter dbattr=new SqlDataAdapter(cmdselect);
			DataTable tbl_ouputattr=new DataTable();
			dbattr.Fill(tbl_ouputattr);
			return tbl_ouputattr;
		}

		public void begintrans()
		{
			// Sent as plain T-SQL, so the transaction lives in this connection's session until
			// committrans or rollbacktrans sends the matching statement.
			transcomm=new SqlCommand("begin transaction",Connection);
			transcomm.ExecuteNonQuery();
		}
		public void committrans()
		{
			transcomm.CommandText="commit transaction";
			transcomm.ExecuteNonQuery();
		}
		public void Run_transSQL(string sqlstr)
		{
			if (Connection.State!=ConnectionState.Open)
				throw new Exception("DatabaseConnection no connect");
			transcomm.CommandText=sqlstr;
			transcomm.ExecuteNonQuery();
		}
		public void rollbacktrans()
		{
			transcomm.CommandText="rollback transaction";
			transcomm.ExecuteNonQuery();
		}

	}

	public class _default : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			// login.aspx sets this key on success, so a request without it is redirected before
			// the page renders.
			if(Session["account"] == null)
				this.Page.Response.Redirect("login.aspx");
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
