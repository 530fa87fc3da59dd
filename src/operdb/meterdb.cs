/*
 * Runs caller-built SQL over Global.myConnection for meter and terminal data. DisplayQuery fills a
 * DataTable. ListCommID and ListTermID flatten rows into comma-separated strings. execute reports
 * "ok" or an error text, and IsExisted returns an int scalar or -1.
 */
using System;
using System.Data.SqlClient;

namespace DataCheck.operdb
{
	/// <summary>
	/// meterdb 的摘要说明。
	/// </summary>
	public class meterdb
	{
		public meterdb()
		{
		}

		public static System.Data.DataTable DisplayQuery(string strList)
		{
			System.Data.SqlClient.SqlDataAdapter SqlAdpt = new System.Data.SqlClient.SqlDataAdapter(
				strList , Global.myConnection);
			System.Data.DataTable dt = new System.Data.DataTable();
			SqlAdpt.Fill(dt);
			SqlAdpt.Dispose();
			return dt;
		}

		public static string ListCommID(string CommIDQuery)
		{			
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				CommIDQuery,Global.myConnection);
			// Closing an already open connection first lets the Open below succeed instead of
			// throwing.
			if(cmd.Connection.State ==System.Data.ConnectionState.Open)
				cmd.Connection.Close();
			cmd.Connection.Open();
			System.Data.SqlClient.SqlDataReader sqlRdr = null;
			string CommIDList = "";
			try{
				sqlRdr = cmd.ExecuteReader();
				// Trimmed first-column values are joined by commas, and the trailing comma is
				// removed after the loop.
				while(sqlRdr.Read())
					CommIDList += sqlRdr.GetString(0).Trim() + ",";
			}
			finally{
				if(sqlRdr != null)
					sqlRdr.Close();
				cmd.Connection.Close();
			}
			if(CommIDList.Length > 0)
				CommIDList = CommIDList.Remove(CommIDList.Length-1,1);
			return CommIDList;
		}

		public static string ListTermID(string TermIDQuery)
		{			
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				TermIDQuery,Global.myConnection);
			if(cmd.Connection.State ==System.Data.ConnectionState.Open)
				cmd.Connection.Close();
			cmd.Connection.Open();
			System.Data.SqlClient.SqlDataReader sqlRdr = null;
			string TermIDList = "";
			try{
				sqlRdr = cmd.ExecuteReader();
				// Each row adds column 1, a hyphen, then column 0, e.g. a row ("T05", "C1") adds
				// "C1-T05,".
				while(sqlRdr.Read())
				{
					TermIDList += sqlRdr.GetString(1).Trim();
					TermIDList += "-";
					TermIDList += sqlRdr.GetString(0).Trim();
					TermIDList += ",";
				}
			}
			finally{
				if(sqlRdr != null)
					sqlRdr.Close();
				cmd.Connection.Close();
			}
			if(TermIDList.Length > 0)
				TermIDList = TermIDList.Remove(TermIDList.Length-1,1);
			return TermIDList;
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
				// 2627 is SQL Server's primary-key or unique-constraint violation and maps to a
				// fixed duplicate-key message; other errors return the server's own message.
				if (e.Number == 2627)
					sRetr = "错误：已存在具有相同主键的记录";
				else
					sRetr = e.Message;
				SqlComm.Connection.Close();
			}
			// On the catch path the connection was already closed; a second Close on a closed
			// SqlConnection does nothing.
			SqlComm.Connection.Close();
			return sRetr;
		}

		public static int IsExisted(string str)
		{
			System.Data.SqlClient.SqlCommand SqlComm = new System.Data.SqlClient.SqlCommand(
				str , Global.myConnection);
			if(SqlComm.Connection.State ==System.Data.ConnectionState.Open)
				SqlComm.Connection.Close();
			SqlComm.Connection.Open();
			int num;
			try{
				num = (int)SqlComm.ExecuteScalar();
			}
			catch(System.Data.SqlClient.SqlException){
				num = -1;
				SqlComm.Connection.Close();
				return num;
			}
			SqlComm.Connection.Close();
			return num;
		}
	}
}
