// Stand-in for SQL Server's client (System.Data.SqlClient.SqlParameter and
// SqlParameterCollection): holds the name, type, size, direction and value that SqlCommand hands
// on to MariaDB through MySqlConnector.
using System.Collections.Generic;

namespace System.Data.SqlClient
{
	public sealed class SqlParameter
	{
		public SqlParameter(string parameterName, object value)
		{
			ParameterName = parameterName;
			Direction = ParameterDirection.Input;
			// SqlDbType keeps its default here, unlike the real SqlParameter, which infers the
			// type from the value.
			Value = value;
		}

		internal SqlParameter(string parameterName, SqlDbType dbType, int size)
		{
			ParameterName = parameterName;
			SqlDbType = dbType;
			Direction = ParameterDirection.Input;
			Size = size;
		}

		public string ParameterName { get; set; }
		public SqlDbType SqlDbType { get; set; }
		public int Size { get; set; }
		public byte Precision { get; set; }
		public byte Scale { get; set; }
		public ParameterDirection Direction { get; set; }
		public object Value { get; set; }
	}

	public sealed class SqlParameterCollection : List<SqlParameter>
	{
		public SqlParameter Add(string parameterName, SqlDbType sqlDbType)
		{
			return Add(parameterName, sqlDbType, 0);
		}

		public SqlParameter Add(string parameterName, SqlDbType sqlDbType, int size)
		{
			SqlParameter p = new SqlParameter(parameterName, sqlDbType, size);
			Add(p);
			return p;
		}

		public SqlParameter Add(string parameterName, object value)
		{
			SqlParameter p = new SqlParameter(parameterName, value);
			Add(p);
			return p;
		}

		public new SqlParameter Add(SqlParameter value)
		{
			base.Add(value);
			return value;
		}

		public SqlParameter AddWithValue(string parameterName, object value)
		{
			return Add(parameterName, value);
		}
	}
}
