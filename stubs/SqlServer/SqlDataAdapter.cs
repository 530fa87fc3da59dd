// Stand-in for SQL Server's client (System.Data.SqlClient.SqlDataAdapter): fills a DataTable from
// MariaDB through SqlCommand, opening and closing the connection itself when it is closed.
namespace System.Data.SqlClient
{
	public sealed class SqlDataAdapter
	{
		public SqlDataAdapter(SqlCommand selectCommand)
		{
			SelectCommand = selectCommand;
		}

		public SqlDataAdapter(string selectCommandText, SqlConnection selectConnection)
			: this(new SqlCommand(selectCommandText, selectConnection))
		{
		}

		public SqlCommand SelectCommand { get; set; }

		public int Fill(DataTable dataTable)
		{
			SqlConnection c = SelectCommand.Connection;
			bool open = c.State == ConnectionState.Open;
			if (!open)
				c.Open();
			try
			{
				DataTable t = SelectCommand.Fill();
				dataTable.Load(t.CreateDataReader());
				return t.Rows.Count;
			}
			finally
			{
				if (!open)
					c.Close();
			}
		}

		public void Dispose()
		{
		}
	}
}
