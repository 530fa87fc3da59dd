// Part of the stand-in for SQL Server's client (System.Data.SqlClient): rewrites the T-SQL forms
// the site's SQL uses into MariaDB's, and reads MariaDB's results back with the types SQL Server
// gives (COUNT, SUM and integer arithmetic as Int32).
using System.Text.RegularExpressions;
using MySqlConnector;

namespace System.Data.SqlClient
{
	internal static class TSql
	{
		// Text with balanced parentheses (string literals may hold any).
		private const string Nest = @"(?>[^()']+|'(?:[^']|'')*'|\((?<d>)|\)(?<-d>))*(?(d)(?!))";
		private const string Operand = @"(?:'(?:[^']|'')*'|@\w+|\b[\w.]+(?:\s*\(" + Nest + @"\))?|\(" + Nest + @"\))";
		private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;

		private static readonly Regex Convert = new Regex(@"\bconvert\s*\(\s*(varchar|datetime)\b\s*(?:\(\s*\d+\s*\))?\s*,(" + Nest + @")\)", Options);
		private static readonly Regex DatePart = new Regex(@"\bdatepart\s*\(\s*(?:(year|yyyy)|(month|mm)|(day|dd))\s*,", Options);
		private static readonly Regex Join = new Regex(@"(?<chain>" + Operand + @"(?:\s*\+\s*" + Operand + @")+)|'(?:[^']|'')*'", Options);
		private static readonly Regex JoinOperand = new Regex(@"\G\s*\+?\s*(" + Operand + ")", Options);
		private static readonly Regex Top = new Regex(@"^(\s*select\s+)top\s+(\d+)\s+(.*)$", Options);
		private static readonly Regex Transaction = new Regex(@"^\s*(begin|commit|rollback)\s+tran(saction)?\s*$", Options);
		private static readonly Regex Procedure = new Regex(@"^\s*(\w+)\s*$", Options);

		internal static string Rewrite(string sql)
		{
			Match m = Transaction.Match(sql);
			if (m.Success)
				return m.Groups[1].Value.ToLowerInvariant() == "begin" ? "start transaction" : m.Groups[1].Value;
			m = Procedure.Match(sql);
			if (m.Success)
				return "call " + m.Groups[1].Value;
			sql = Conversions(sql);
			for (string joined = JoinStrings(sql); joined != sql; joined = JoinStrings(sql))
				sql = joined;
			m = Top.Match(sql);
			if (m.Success)
				sql = m.Groups[1].Value + m.Groups[3].Value + " limit " + m.Groups[2].Value;
			return sql;
		}

		// convert(varchar, x) -> cast(x as char), convert(datetime, x) -> cast(x as datetime),
		// datepart(year, x) -> year(x) and so on.
		private static string Conversions(string sql)
		{
			sql = DatePart.Replace(sql, d => d.Groups[1].Success ? "year(" : d.Groups[2].Success ? "month(" : "day(");
			return Convert.Replace(sql, c => "cast(" + Conversions(c.Groups[2].Value) + " as "
				+ (c.Groups[1].Value.ToLowerInvariant() == "varchar" ? "char" : "datetime") + ")");
		}

		// a + 'b' + c -> concat(a, 'b', c) where a term is a string: a literal or a cast to char.
		// Sums of numbers stay as they are.
		private static string JoinStrings(string sql)
		{
			return Join.Replace(sql, j =>
			{
				if (!j.Groups["chain"].Success)
					return j.Value;
				Collections.Generic.List<string> terms = new Collections.Generic.List<string>();
				bool text = false;
				for (Match t = JoinOperand.Match(j.Value); t.Success && t.Length > 0; t = t.NextMatch())
				{
					string term = t.Groups[1].Value;
					text |= term.StartsWith("'") || Regex.IsMatch(term, @"^cast\(.* as char\)$", Options);
					terms.Add(term);
				}
				return text ? "concat(" + string.Join(",", terms.ToArray()) + ")" : j.Value;
			});
		}

		// One result set as a DataTable; integers that MariaDB widens (COUNT, SUM of integers,
		// integer arithmetic) come back as Int32, as SQL Server gives them.
		internal static DataTable Load(MySqlDataReader r)
		{
			DataTable t = new DataTable();
			Collections.ObjectModel.ReadOnlyCollection<Common.DbColumn> schema = r.GetColumnSchema();
			bool[] narrow = new bool[r.FieldCount];
			for (int i = 0; i < r.FieldCount; i++)
			{
				Type type = r.GetFieldType(i);
				narrow[i] = type == typeof(long) || type == typeof(decimal) && schema[i].NumericScale == 0;
				string name = r.GetName(i);
				string unique = name;
				for (int k = 1; t.Columns.Contains(unique); k++)
					unique = name + k;
				t.Columns.Add(unique, narrow[i] ? typeof(int) : type);
			}
			object[] values = new object[r.FieldCount];
			while (r.Read())
			{
				r.GetValues(values);
				for (int i = 0; i < values.Length; i++)
					if (narrow[i] && !(values[i] is DBNull))
						values[i] = System.Convert.ToInt32(values[i]);
				t.Rows.Add(values);
			}
			return t;
		}
	}
}
