// Stand-in for SQL Server's client (System.Data.SqlClient.SqlConnection): there is no SQL Server
// here, so the connection is handed on to MariaDB through MySqlConnector. The connection string
// (Web.config DBConn) is MySqlConnector's own.
using MySqlConnector;

namespace System.Data.SqlClient
{
	public sealed class SqlConnection
	{
		internal readonly MySqlConnection Inner;

		public SqlConnection(string connectionString)
		{
			Inner = new MySqlConnection(connectionString);
		}

		public ConnectionState State
		{
			get { return Inner.State; }
		}

		public void Open()
		{
			try { Inner.Open(); }
			catch (MySqlException e) { throw new SqlException(e); }
		}

		public void Close()
		{
			Inner.Close();
		}

		public SqlCommand CreateCommand()
		{
			return new SqlCommand(null, this);
		}
	}
}
