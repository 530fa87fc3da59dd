/*
 * Maintains user accounts in DC_UserInfo and their module rights in DC_Mapping, where each mapping
 * pairs an account with an App_Module_Config ID. Writes go through execute one statement at a
 * time, each committing on its own. A false result after the first statement leaves earlier ones
 * applied. ListItem, MyRightNum and MyRight read module names and a user's rights.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Collections;
using DataCheck.maintainclass;

namespace DataCheck.operdb
{
	/// <summary>
	/// sysmtdb 的摘要说明。
	/// </summary>
	public class sysmtdb
	{
		public sysmtdb()
		{
		}

		/// <summary>
		/// Returns false only for a SqlException and closes the connection on both paths; Open is
		/// unconditional, so the connection must be closed on entry.
		/// </summary>
		private static bool execute(string strCmd, params SqlParameter[] parms)
		{
			System.Data.SqlClient.SqlCommand SqlComm = new System.Data.SqlClient.SqlCommand(
				strCmd , Global.myConnection);
			SqlComm.Parameters.AddRange(parms);
			SqlComm.Connection.Open();
			try{
				SqlComm.ExecuteNonQuery();
			}
			catch(System.Data.SqlClient.SqlException){
				SqlComm.Connection.Close();
				return false;
			}
			SqlComm.Connection.Close();
			return true;
		}

		/// <summary>
		/// Values go as strings, with null as empty, so an integer ID such as 7 is passed as "7".
		/// </summary>
		private static SqlParameter Param(string name, object value)
		{
			return new SqlParameter(name, value == null ? "" : value.ToString());
		}

		/// <summary>
		/// Updates the user row found by the old account, deletes all mappings of the old account,
		/// then inserts one mapping per numRight entry under the new account. Rights are replaced
		/// wholesale, and an empty numRight leaves no mappings.
		/// </summary>
		public static bool Modify(mtclass argOld, mtclass argNew, int[] numRight)
		{
			string strSQL1,strSQL2,strtemp;
			int i;
			strSQL1="update DC_UserInfo set username=@UserName, account=@Account, " +
				"pws=@Pws where account=@OldAccount";
			strSQL2="delete From DC_Mapping where account=@OldAccount";
			if(!execute(strSQL1, Param("@UserName",argNew.username), Param("@Account",argNew.account),
				Param("@Pws",argNew.pws), Param("@OldAccount",argOld.account))) return false;
			if(!execute(strSQL2, Param("@OldAccount",argOld.account))) return false;
			
			for (i=0;i<numRight.Length;i++)
			{
				strtemp = "insert into DC_Mapping (account, ID) Values(@Account, @ID)";
				if(!execute(strtemp, Param("@Account",argNew.account), Param("@ID",numRight[i]))) return false;
			}
			return true;
		}

		/// <summary>
		/// The user row goes only when name and account both match, but once that statement
		/// succeeds, mappings are deleted by account alone, even if no user row matched.
		/// </summary>
		public static bool Delete(mtclass argNew)
		{
			string strSQL1,strSQL2;
			strSQL1 = "Delete from DC_userinfo where username=@UserName and account=@Account";
			strSQL2 = "Delete from DC_Mapping where account=@Account";
			if(!execute(strSQL1, Param("@UserName",argNew.username), Param("@Account",argNew.account))) return false;
			if(!execute(strSQL2, Param("@Account",argNew.account))) return false;
			return true;
		}

		/// <summary>
		/// Maps each trimmed C_Name with I_Tag=1 to its ID as a string; a repeated name makes
		/// Hashtable.Add throw, and the finally block still closes the connection.
		/// </summary>
		public static Hashtable ListItem()
		{			
			string strListItem = "SELECT C_Name, ID FROM App_Module_Config Where I_Tag=1";
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				strListItem,Global.myConnection);
			cmd.Connection.Open();
			Hashtable hashTable = new Hashtable();
			try{
				System.Data.SqlClient.SqlDataReader sqlRdr = cmd.ExecuteReader();
				while(sqlRdr.Read())
					hashTable.Add(sqlRdr.GetString(0).Trim(),sqlRdr.GetInt32(1).ToString().Trim());
				sqlRdr.Close();
			}
			finally{
				cmd.Connection.Close();
			}
			return hashTable;
		}

		public static ArrayList MyRightNum(string account)
		{			
			string str = "select ID from DC_Mapping where account=@Account";
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				str,Global.myConnection);
			cmd.Parameters.Add(Param("@Account", account));
			cmd.Connection.Open();
			System.Data.SqlClient.SqlDataReader sqlRdr = cmd.ExecuteReader();
			ArrayList arrayList = new ArrayList();
			while(sqlRdr.Read())
				arrayList.Add(sqlRdr.GetInt32(0));
			sqlRdr.Close();
			cmd.Connection.Close();
			return arrayList;
		}

		public static DataTable MyRight(ArrayList myArray)
		{			
			if(myArray.Count != 0)
			{
				string strSql = "select C_Name from App_Module_Config where ID in (";

				for(int i=0; i < myArray.Count; i++)
					strSql = strSql + "@ID" + i.ToString() + ",";
				
				strSql = strSql.Remove(strSql.Length-1,1);
				strSql = strSql + ")";
				SqlDataAdapter adpt = new SqlDataAdapter(strSql,Global.myConnection);
				for(int i=0; i < myArray.Count; i++)
					adpt.SelectCommand.Parameters.AddWithValue("@ID" + i.ToString(), myArray[i]);
				DataTable dt = new DataTable();
				adpt.Fill(dt);
				adpt.Dispose();
				return dt;
			}
			else
			{	
				DataTable dt =new DataTable();
				return dt;
			}
			
		}

		/// <summary>
		/// Values are trimmed for the user row and the account also for its mappings. A null name,
		/// account or password throws at Trim.
		/// </summary>
		public static bool AddNew(mtclass argNew, Int32[] numRight)
		{
			string strSQL, strtemp;
			int i;
			strSQL = "insert into DC_userinfo (username, account, pws) Values (@UserName, @Account, @Pws)";
			if(!execute(strSQL, Param("@UserName",argNew.username.Trim()), Param("@Account",argNew.account.Trim()),
				Param("@Pws",argNew.pws.Trim()))) return false;
			for (i=0;i<numRight.Length;i++)
			{
				strtemp = "insert into DC_Mapping (account, ID) Values(@Account, @ID)";
				if(!execute(strtemp, Param("@Account",argNew.account.Trim()), Param("@ID",numRight[i]))) return false;
			}
			return true;
		}

		/// <summary>
		/// Returns all users with name, account and password aliased to Chinese captions; Fill
		/// opens and closes the connection.
		/// </summary>
		public static DataTable AllUser()
		{
			SqlDataAdapter adpt = new SqlDataAdapter("SELECT UserName AS 用户名, Account " +
				"AS 用户账号, PWS AS 用户密码 FROM DC_UserInfo",Global.myConnection);
			DataTable dt = new DataTable();
			adpt.Fill(dt);			
			return dt;
		}

		/// <summary>
		/// Counts rows with this account, so 0 means unused and 1 or more means taken; a
		/// SqlException yields -1.
		/// </summary>
		public static int IsExisted(string Account)
		{
			string strSql;
			strSql = "select Count(*) from DC_UserInfo where Account=@Account";
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				strSql , Global.myConnection);
			cmd.Parameters.Add(Param("@Account", Account));
			cmd.Connection.Open();
			int i;
			try{
				i = (int)cmd.ExecuteScalar();
			}
			catch(System.Data.SqlClient.SqlException){
				i = -1;
				cmd.Connection.Close();
				return i;
			}
			cmd.Connection.Close();
			return i;
		}

	}
}
