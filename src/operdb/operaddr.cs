/*
 * Returns the NORM_CHN values of Address rows whose ACRO_CHN starts with a given text, over its
 * own connection built from the DBConn app setting.
 */
using System.Configuration;
using System.Data.SqlClient;
using System.Data;

namespace DataCheck.operdb
{
	/// <summary>
	/// operaddr 的摘要说明。
	/// </summary>
	public class operaddr
	{
		public operaddr()
		{
		}

		public DataTable query_addrs(string strSR)
		{
			string strConn = ConfigurationSettings.AppSettings["DBConn"];
			SqlConnection con = new SqlConnection(strConn);
			if(con.State == System.Data.ConnectionState.Open ) con.Close();
			string strSql = "select NORM_CHN from Address where ACRO_CHN like @Prefix";
			SqlDataAdapter da = new SqlDataAdapter(strSql,con);
			// A trailing % makes this a prefix match, e.g. "bj" matches every value starting with
			// "bj".
			da.SelectCommand.Parameters.AddWithValue("@Prefix", strSR + "%");
			DataTable dt = new DataTable();
			da.Fill(dt);
			da.Dispose();
			con.Close();
			return dt;
		}
	}
}
