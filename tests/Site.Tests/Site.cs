using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using MySqlConnector;
using Xunit;

// One site and one database: tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DataCheck.Tests
{
	/// <summary>A browser session on the running site, and the site's database.</summary>
	public class Site
	{
		public static readonly string Root = "http://127.0.0.1:" + (Environment.GetEnvironmentVariable("PORT") ?? "8080") + "/";
		public const string DBConn = "server=127.0.0.1;port=3316;database=datacheck;uid=datacheck;pwd=datacheck;charset=utf8mb4";
		readonly HttpClient http = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false, CookieContainer = new CookieContainer() });
		public HttpResponseMessage Last;
		public string Html;

		public string Get(string path)
		{
			Last = http.GetAsync(Root + path).Result;
			return Html = Last.Content.ReadAsStringAsync().Result;
		}

		/// <summary>GETs the page, then posts its form back with its hidden fields and the given values.</summary>
		public string Post(string path, params string[] nameValues)
		{
			Get(path);
			return PostBack(path, nameValues);
		}

		/// <summary>Posts the page now shown back to itself, as the browser does: its hidden and text fields plus the given values.</summary>
		public string PostBack(string path, params string[] nameValues)
		{
			var form = new Dictionary<string, string>();
			foreach (Match m in Regex.Matches(Html, "<input([^>]*)>"))
				if (Attr(m.Value, "type") == "hidden" || Attr(m.Value, "type") == "text")
					form[Attr(m.Value, "name")] = WebUtility.HtmlDecode(Attr(m.Value, "value") ?? "");
			for (int i = 0; i < nameValues.Length; i += 2)
				form[nameValues[i]] = nameValues[i + 1];
			Last = http.PostAsync(Root + path, new FormUrlEncodedContent(form)).Result;
			return Html = Last.Content.ReadAsStringAsync().Result;
		}

		/// <summary>Follows the window.open of a panel's answer into the main frame; returns the address opened, relative to the site root.</summary>
		public string FollowMain()
		{
			var m = Regex.Match(Html, @"window\.open\('\.\./([^']*)','main'\)");
			Assert.True(m.Success, Html);
			Get(m.Groups[1].Value);
			return m.Groups[1].Value;
		}

		public static string Attr(string tag, string name)
		{
			Match m = Regex.Match(tag, " " + name + "=\"([^\"]*)\"");
			return m.Success ? m.Groups[1].Value : null;
		}

		public string Location => Last.Headers.Location?.ToString() ?? "";

		public Site LogIn(string account = "admin", string pwd = "admin")
		{
			Post("login.aspx", "account", account, "pwd", pwd);
			return this;
		}

		/// <summary>Runs the SQL; returns the first value it selects, if any.</summary>
		public static object Sql(string sql, params object[] args)
		{
			using var c = new MySqlConnection(DBConn);
			c.Open();
			using var cmd = new MySqlCommand(sql, c);
			for (int i = 0; i < args.Length; i++)
				cmd.Parameters.AddWithValue("@p" + i, args[i]);
			return cmd.ExecuteScalar();
		}
	}
}
