// Stand-in for SQL Server's client (System.Data.SqlClient.SqlException): carries a MariaDB error
// (from MySqlConnector) with the SQL Server error number the site's code tests for.
using MySqlConnector;

namespace System.Data.SqlClient
{
	public sealed class SqlException : Exception
	{
		private readonly int number;

		internal SqlException(MySqlException inner) : base(inner.Message, inner)
		{
			// MariaDB's duplicate key (1062) is SQL Server's 2627; other numbers pass as they are.
			number = inner.Number == 1062 ? 2627 : inner.Number;
		}

		public int Number
		{
			get { return number; }
		}
	}
}
