// Stand-in for SQL Server's client (System.Data.SqlClient.SqlCommand): rewrites the T-SQL forms the
// site uses (see TSql.cs) and hands the command on to MariaDB through MySqlConnector. A
// CommandType.StoredProcedure command goes on as MySqlConnector's CALL, which reads the OUT
// parameters back; results come back with SQL Server's types (TSql.Load).
using MySqlConnector;

namespace System.Data.SqlClient
{
	public sealed class SqlCommand
	{
		private readonly SqlParameterCollection parameters = new SqlParameterCollection();

		public SqlCommand(string cmdText, SqlConnection connection)
		{
			CommandText = cmdText;
			Connection = connection;
			CommandType = CommandType.Text;
		}

		public string CommandText { get; set; }
		public CommandType CommandType { get; set; }
		public SqlConnection Connection { get; set; }

		public SqlParameterCollection Parameters
		{
			get { return parameters; }
		}

		public int ExecuteNonQuery()
		{
			return Run(c => c.ExecuteNonQuery());
		}

		public object ExecuteScalar()
		{
			DataTable t = Fill();
			return t.Rows.Count == 0 || t.Columns.Count == 0 ? null : t.Rows[0][0];
		}

		public SqlDataReader ExecuteReader()
		{
			return new SqlDataReader(Fill());
		}

		internal DataTable Fill()
		{
			return Run(c =>
			{
				using (MySqlDataReader r = c.ExecuteReader())
					return TSql.Load(r);
			});
		}

		// A parameter the procedure declares and the caller leaves out goes as NULL, which the
		// procedure takes as its default (as a SQL Server procedure's declared default).
		private void Defaults(MySqlCommand c)
		{
			using (MySqlCommand q = new MySqlCommand("select parameter_name from information_schema.parameters"
				+ " where specific_schema = database() and specific_name = @name and parameter_mode is not null", c.Connection))
			{
				q.Parameters.AddWithValue("@name", CommandText);
				using (MySqlDataReader r = q.ExecuteReader())
					while (r.Read())
						if (parameters.FindIndex(p => string.Equals(p.ParameterName.TrimStart('@'), r.GetString(0), StringComparison.OrdinalIgnoreCase)) < 0)
							c.Parameters.AddWithValue("@" + r.GetString(0), DBNull.Value);
			}
		}

		private T Run<T>(Func<MySqlCommand, T> execute)
		{
			using (MySqlCommand c = new MySqlCommand())
			{
				c.Connection = Connection == null ? null : Connection.Inner;
				c.CommandType = CommandType;
				c.CommandText = CommandType == CommandType.StoredProcedure ? CommandText : TSql.Rewrite(CommandText);
				foreach (SqlParameter p in parameters)
				{
					MySqlParameter m = new MySqlParameter(p.ParameterName, p.Value ?? DBNull.Value);
					m.Direction = p.Direction;
					c.Parameters.Add(m);
				}
				if (CommandType == CommandType.StoredProcedure)
					Defaults(c);
				T result;
				try { result = execute(c); }
				catch (MySqlException e) { throw new SqlException(e); }
				for (int i = 0; i < parameters.Count; i++)
					if (parameters[i].Direction != ParameterDirection.Input)
						parameters[i].Value = c.Parameters[i].Value is long ? System.Convert.ToInt32(c.Parameters[i].Value) : c.Parameters[i].Value;
				return result;
			}
		}
	}
}
