/*
 * Static helpers that run SQL against the CommSetting table over the shared Global.myConnection,
 * opening it before each command and closing it afterwards, so the connection must be closed when
 * a call begins. execute returns a status string, the two checks return a count or -1 on a
 * database error, and DisplayAll returns every row with display-caption column names.
 */
using System.Data;
using System.Data.SqlClient;

namespace DataCheck.operdb
{
	/// <summary>
	/// 通讯设置
	/// </summary>
	public class commdb
	{
		public commdb()
		{
		}

		/// <summary>
		/// 执行指定的通讯设置SQL脚本命令
		/// </summary>
		/// <param name="strCmd">SQL脚本命令</param>
		/// <returns>操作状态</returns>
		public static string execute(string strCmd)
		{
			SqlCommand cmd = new SqlCommand(strCmd, Global.myConnection);
			cmd.Connection.Open();
			string status;
			try
			{
				cmd.ExecuteNonQuery();
				status="ok";
			}
			catch(SqlException e)
			{
				// 2627 is SQL Server's unique-key violation, reported as a duplicate host number;
				// any other SqlException gives the generic failure text.
				if(e.Number == 2627)
					status="错误：已存在具有相同通讯主机编号的记录";
				else
					status="错误，未能修改记录";
			}
			cmd.Connection.Close();
			return status;
		}

		/// <summary>
		/// 判断通讯记录是否已存在
		/// </summary>
		/// <param name="commID">通讯主机编号</param>
		/// <returns>通讯记录是否已存在</returns>
		public static int IsExisted(string commID)
		{
			string strCmd="select Count(*) from CommSetting where CommID=@CommID";
			SqlCommand cmd = new SqlCommand(strCmd, Global.myConnection);
			// A null commID is sent as an empty string, so the count is of rows whose CommID is
			// empty.
			cmd.Parameters.Add(new SqlParameter("@CommID", commID == null ? "" : commID));
			cmd.Connection.Open();
			int count;
			try
			{
				count=(int)cmd.ExecuteScalar();
			}
			catch(SqlException)
			{
				count=-1;
				cmd.Connection.Close();
				return count;
			}
			cmd.Connection.Close();
			return count;
		}

		/// <summary>
		/// 判断通讯主机编号是否已存在
		/// </summary>
		/// <param name="strCmd">操作命令</param>
		/// <returns>通讯主机编号是否已存在</returns>
		public static int IsCommIDExisted(string strCmd)
		{
			SqlCommand cmd = new SqlCommand(strCmd, Global.myConnection);
			cmd.Connection.Open();
			int count;
			try
			{
				// The caller's command must yield an int as its first value, such as a Count(*),
				// or the cast fails.
				count=(int)cmd.ExecuteScalar();
			}
			catch(SqlException)
			{
				count=-1;
				cmd.Connection.Close();
				return count;
			}
			cmd.Connection.Close();
			return count;
		}

		/// <summary>
		/// 显示通讯主机设置表所有记录
		/// </summary>
		/// <returns>结果集</returns>
		public static DataTable DisplayAll()
		{
			string strCmd="SELECT CommID as 通讯主机编号, CommName as 通讯主机名称, MobileNo as 移动通讯号, COMPortID as 串行口, CommSpeed as 通讯速率, ReceiveCycle as 接收扫描周期, Note as 备注 FROM CommSetting";
			SqlDataAdapter da=new SqlDataAdapter(strCmd, Global.myConnection);
			DataTable dt=new DataTable();
			// Fill opens and closes a closed connection by itself.
			da.Fill(dt);
			return dt;
		}
		
	}
}
