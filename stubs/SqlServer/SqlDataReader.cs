// Stand-in for SQL Server's client (System.Data.SqlClient.SqlDataReader): reads forward through
// the rows SqlCommand.ExecuteReader fetched from MariaDB.
namespace System.Data.SqlClient
{
	public sealed class SqlDataReader
	{
		private readonly DataTable rows;
		private int index = -1;

		internal SqlDataReader(DataTable rows)
		{
			this.rows = rows;
		}

		public bool Read()
		{
			return ++index < rows.Rows.Count;
		}

		public object this[int i]
		{
			get { return rows.Rows[index][i]; }
		}

		public string GetString(int i)
		{
			return (string)this[i];
		}

		public int GetInt32(int i)
		{
			return (int)this[i];
		}

		public void Close()
		{
		}
	}
}
