/*
 * Reads and writes MeasureSetting rows over the shared Global.myConnection. Listing and search
 * methods return DataTables with Chinese display aliases. Modify, Delete and AddNew bind values
 * through Param and run through execute, which turns a SqlException into false. ListMeasureID and
 * IsExisted run whatever SQL text the caller passes. Methods that call Open expect the connection
 * to be closed on entry.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using DataCheck.maintainclass;

namespace DataCheck.operdb
{
	/// <summary>
	/// measuredb 的摘要说明。
	/// </summary>
	public class measuredb
	{
		public measuredb()
		{
		}
		
		/// <summary>
		/// Returns every MeasureSetting row with its six columns renamed to Chinese captions; Query
		/// is called with no parameters.
		/// </summary>
		public static DataTable DisplayAll()
		{
			string sqlSentence;
			sqlSentence = "SELECT MeasureID AS 检测量编号, MeasureName AS 检测量名称,GroupID " +
				"AS 分组编号,Address AS 地址, GPS_X AS GPS坐标X, GPS_Y AS GPS坐标Y FROM MeasureSetting";
			DataTable dt = Query(sqlSentence);
			return dt;
		}

		public static DataTable DisplayQuery(string meaID, string meaName)
		{					
			string sqlSentence;
			sqlSentence = "SELECT MeasureID AS 检测量编号, MeasureName AS " + 
				"检测量名称,GroupID AS 分组编号,Address AS 地址, GPS_X AS GPS坐标X, " + 
				"GPS_Y AS GPS坐标Y FROM MeasureSetting Where ";
			DataTable dt;
			SqlParameter[] parms;
			// The empty checks come before the null checks; in the else branch a null name counts
			// as empty, so the query filters by the ID.
			if(meaID != "" && meaName !="" && meaID != null && meaName !=null)
			{
				sqlSentence = sqlSentence + "measureID = @MeasureID and " + 
					"measureName = @MeasureName";
				parms = new SqlParameter[] { Param("@MeasureID", meaID.Trim()), Param("@MeasureName", meaName.Trim()) };
			}
			else
			{
				if(meaName =="" || meaName==null)
				{
					sqlSentence = sqlSentence + "measureID = @MeasureID";
					parms = new SqlParameter[] { Param("@MeasureID", meaID) };
				}
				else
				{
					sqlSentence = sqlSentence + "measureName = @MeasureName";
					parms = new SqlParameter[] { Param("@MeasureName", meaName) };
				}
			}
			dt = Query(sqlSentence, parms);
			return dt;
		}


		/// <summary>
		/// Fill opens a closed connection and closes it again, so this helper needs no Open or
		/// Close; an empty parms array adds nothing.
		/// </summary>
		private static DataTable Query(string sqlCom, params SqlParameter[] parms)
		{
			SqlDataAdapter adpt = new SqlDataAdapter(sqlCom,Global.myConnection);
			adpt.SelectCommand.Parameters.AddRange(parms);
			DataTable dt = new DataTable();
			adpt.Fill(dt);
			return dt;
		}

		/// <summary>
		/// Every value is sent as a string, with null becoming an empty string.
		/// </summary>
		private static SqlParameter Param(string name, object value)
		{
			return new SqlParameter(name, value == null ? "" : value.ToString());
		}

		/// <summary>
		/// The row is found by the old ID and all six columns are overwritten, so the ID itself can
		/// change; false comes only from a SqlException.
		/// </summary>
		public static bool Modify(measureclass oldmea, measureclass newmea)
		{
			string strSQL;
			strSQL = "update MeasureSetting set MeasureID = @NewMeasureID" +
				", MeasureName = @MeasureName, " +
				"GroupID = @GroupID, " + 
				"address = @Address, " + 
				"GPS_X = @GPS_X, " + 
				"GPS_Y = @GPS_Y " + 
				"where MeasureID = @OldMeasureID";
			if(!execute(strSQL, Param("@NewMeasureID", newmea.MeasureID), Param("@MeasureName", newmea.MeasureName),
				Param("@GroupID", newmea.GroupID), Param("@Address", newmea.Address),
				Param("@GPS_X", newmea.GPS_X), Param("@GPS_Y", newmea.GPS_Y),
				Param("@OldMeasureID", oldmea.MeasureID)))
				return false;
			else
				return true;
		}

		/// <summary>
		/// The connection is closed on both the success and SqlException paths; the result ignores
		/// row counts, so matching no rows still returns true.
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
		public static bool Delete(measureclass oldmea)
		{
			string strSQL;
			strSQL = "Delete from MeasureSetting where MeasureID = @MeasureID";
			if(!execute(strSQL, Param("@MeasureID", oldmea.MeasureID)))
				return false;
			else
				return true;
		}

		public static bool AddNew(measureclass newmea)
		{
			string strSQL;
			strSQL = "insert into measuresetting (MeasureID,MeasureName,GroupID,address,GPS_X," + 
				"GPS_Y) Values (@MeasureID, @MeasureName, @GroupID, @Address, @GPS_X, @GPS_Y)";
			if(!execute(strSQL, Param("@MeasureID", newmea.MeasureID), Param("@MeasureName", newmea.MeasureName),
				Param("@GroupID", newmea.GroupID), Param("@Address", newmea.Address),
				Param("@GPS_X", newmea.GPS_X), Param("@GPS_Y", newmea.GPS_Y)))
				return false;
			else
				return true;
		}

		/// <summary>
		/// Joins each row's trimmed first column with commas and drops the trailing comma, e.g.
		/// rows "A1 " and "B2" give "A1,B2"; no rows give "". The finally block closes the
		/// connection even if reading throws.
		/// </summary>
		public static string ListMeasureID(string TermIDQuery)
		{			
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				TermIDQuery,Global.myConnection);
			cmd.Connection.Open();
			string MeaIDList = "";
			try{
				System.Data.SqlClient.SqlDataReader sqlRdr = cmd.ExecuteReader();
				while(sqlRdr.Read())
					MeaIDList += sqlRdr.GetString(0).Trim() + ",";
				sqlRdr.Close();
			}
			finally{
				cmd.Connection.Close();
			}
			if(MeaIDList.Length > 0)
				MeaIDList = MeaIDList.Remove(MeaIDList.Length-1,1);
			return MeaIDList;
		}

		/// <summary>
		/// The scalar is cast to int, so the caller's query must return an int such as COUNT(*); a
		/// SqlException yields -1.
		/// </summary>
		public static int IsExisted(string str)
		{
			System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(
				str , Global.myConnection);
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
