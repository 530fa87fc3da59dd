/*
 * Works on terminalsetting through Global.myConnection. execute runs caller SQL and reports "ok"
 * or one of two fixed Chinese error messages. The IsExisted overloads count rows by host and
 * terminal ID or by mobile number. The remaining methods run caller-supplied queries for lists,
 * counts and tables.
 */
using System;

namespace DataCheck.operdb
{
	/// <summary>
	/// termdb 的摘要说明。
	/// </summary>
	public class termdb
	{
		public termdb()
		{
		}

		public static string execute(string strCmd)
		{
			System.Data.SqlClient.SqlCommand SqlComm = new System.Data.SqlClient.SqlCommand(
				strCmd , Global.myConnection);
			SqlComm.Connection.Open();
			string sRetr;
			try{
				SqlComm.ExecuteNonQuery();
				sRetr = "ok";
			}
			catch(System.Data.SqlClient.SqlException e){			
				// 2627 marks a primary-key or unique violation; any other SqlException gets a
				// general could-not-modify message instead of the server's text.
				if (e.Number == 2627)
					sRetr = "错误：已存在具有相同主键的记录";
				else
					sRetr = "错误，未能修改记录";
				SqlComm.Connection.Close();
			}
			SqlComm.Connection.Close();
			return sRetr;
		}

		public static string ListCommID(string CommIDQuery)
		{			
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				CommIDQuery,Global.myConnection);
			cmd.Connection.Open();
			System.Data.SqlClient.SqlDataReader sqlRdr = cmd.ExecuteReader();
			string CommIDList = "";
			// Trimmed first-column values are joined with commas and the trailing comma removed;
			// no rows give "".
			while(sqlRdr.Read())
				CommIDList += sqlRdr.GetString(0).Trim() + ",";
			sqlRdr.Close();
			cmd.Connection.Close();
			if(CommIDList.Length > 0)
				CommIDList = CommIDList.Remove(CommIDList.Length-1,1);
			return CommIDList;
		}

		public static int IsExisted(string comm,string term)
		{
			string sqlSentence;
			sqlSentence = "select Count(*) from terminalsetting where CommID=@CommID and TermID=@TermID";
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				sqlSentence,Global.myConnection);
			// A null ID is sent as an empty string, so it counts rows whose ID is empty instead of
			// failing.
			cmd.Parameters.AddWithValue("@CommID", comm ?? "");
			cmd.Parameters.AddWithValue("@TermID", term ?? "");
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

		public static int IsExisted(String str)
		{
			string sqlSentence;
			sqlSentence = "select Count(*) from terminalsetting where MobileNo=@MobileNo";
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				sqlSentence , Global.myConnection);
			cmd.Parameters.AddWithValue("@MobileNo", str ?? "");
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

		/// <summary>
		/// The result is cast straight to int, so the caller's SQL must return an int first value;
		/// a SqlException yields -1.
		/// </summary>
		public static int IsCommIDTermIDExisted(string strCmd)
		{
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				strCmd , Global.myConnection);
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

		/// <summary>
		/// Fill opens and closes the connection itself when it starts closed.
		/// </summary>
		public static System.Data.DataTable DisplayQuery(string strList)
		{
			System.Data.SqlClient.SqlDataAdapter SqlAdpt = new System.Data.SqlClient.SqlDataAdapter(
				strList , Global.myConnection);
			System.Data.DataTable dt = new System.Data.DataTable();
			SqlAdpt.Fill(dt);
			SqlAdpt.Dispose();
			return dt;
		}


	}
}
