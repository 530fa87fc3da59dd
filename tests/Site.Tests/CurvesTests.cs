/*
 * Checks the curve, threshold and related-point pages against the fixed rows that Points lays
 * down: two points in group 72 on terminals 7200 and 7201, with hour, day and raw rows for 720001
 * and day rows for both. Each test logs in, posts a left panel, and uses Follow to load the
 * main-frame page the panel points to. Val then reads the chart data from hidden inputs, and
 * Series builds the expected comma list of one series, padding missing slots with empty entries.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Pressure curves, threshold search, related points.</summary>
	public class CurvesTests
	{
		const string DA = "left/left_DA.aspx", DA2 = "left/left_DA2.aspx", RM = "left/LeftMeasure.aspx";

		/// <summary>Points 720001 and 720101 (terminals 7200, 7201, group 72): hourly rows of 720001 at 0, 1 and 3 o'clock of
		/// 2026-03-01, day rows of both for 03-01 and 03-02, and two readings of 720001.</summary>
		static void Points()
		{
			// The old rows of every table are deleted before inserting, so each test starts from
			// the same data.
			foreach (var t in new[] { "measureoutalert", "measuredata", "hour_analyse", "avgpressure_stat", "measuresetting", "metersetting" })
				Site.Sql("delete from " + t + " where measureid like '72%'");
			Site.Sql("delete from terminalsetting where termid like '72%'");
			Site.Sql("delete from measuregroup where groupid=72");
			Site.Sql("insert into measuregroup(groupid,groupname) values(72,'cu组')");
			// savecycle 900 seconds gives 96 slots in a day, which is the length of the
			// related-points curve.
			Site.Sql("insert into terminalsetting(termid,termname,savecycle) values('7200','cu1',900),('7201','cu2',900)");
			Site.Sql("insert into measuresetting(measureid,measurename,groupid) values('720001','cu点1','72'),('720101','cu点2','72')");
			// A range of 0.6 with alarm lines at 0.45 and 0.15; these values appear in the hour
			// curve's script.
			Site.Sql("insert into metersetting(termid,measureid,measurename,portid,n_range,n_max,n_min) values('7200','720001','cu点1','01',0.6,0.45,0.15),('7201','720101','cu点2','01',0.6,0.45,0.15)");
			// Hours 0, 1 and 3 only, so hour 2 is a gap in every hour series.
			Site.Sql("insert into hour_analyse values('720001','2026-03-01 00:00',0.3,0.35,0.25,'01'),('720001','2026-03-01 01:00',0.31,0.36,0.26,'01'),('720001','2026-03-01 03:00',0.33,0.38,0.28,'01')");
			// On the second day the minimum of 720001 is 0.26, below 0.27; both minimums of
			// 720101, 0.28 and 0.31, are above it.
			Site.Sql("insert into avgpressure_stat(measureid,colldate,n_count,n_ap,n_max,n_min) values('720001','2026-03-01',96,0.33,0.53,0.23),('720001','2026-03-02',96,0.36,0.56,0.26),"
				+ "('720101','2026-03-01',96,0.38,0.58,0.28),('720101','2026-03-02',96,0.41,0.61,0.31)");
			// Two readings 20 minutes apart, which fall into the first and second 15-minute slots.
			Site.Sql("insert into measuredata(measureid,colldatetime,n_num) values('720001','2026-03-01 00:00',0.3),('720001','2026-03-01 00:20',0.31)");
		}

		/// <summary>Picks points in the panel's auto-postback list, one postback each.</summary>
		static void Pick(Site s, string panel, params string[] ids)
		{
			s.Get(panel);
			// The list posts back on each change, so every id is posted as an event of its own.
			foreach (var id in ids)
				s.PostBack(panel, "__EVENTTARGET", "Dropdownlist4", "Dropdownlist4", id);
		}

		/// <summary>Follows the panel's answer into the main frame; returns that page's query.</summary>
		static string Follow(Site s) => s.FollowMain().Split('?')[1];

		/// <summary>
		/// Reads and HTML-decodes the value attribute, which must come after the id in the same
		/// tag; an absent element gives an empty string.
		/// </summary>
		static string Val(string html, string id) => WebUtility.HtmlDecode(Regex.Match(html, "id=\"" + id + "\"[^>]*value=\"([^\"]*)\"").Groups[1].Value);

		/// <summary>
		/// Series(5, "a") gives "a,,,,": the values given, then empty entries up to n. More than n
		/// values makes Repeat throw.
		/// </summary>
		static string Series(int n, params string[] v) => string.Join(",", v.Concat(Enumerable.Repeat("", n - v.Length)));

		[Fact]
		public void HourCurveOfOnePoint()
		{
			Points();
			var s = new Site().LogIn();
			s.Post(DA, "Dropdownlist5", "720001", "Webcalendar3", "2026-03-01", "Button1", "查询");
			Follow(s);
			Assert.Contains("测压点：cu点1", s.Html);
			// Three 24-hour series (average, maximum, minimum) with hour 2 left empty, formatted
			// to three decimals.
			Assert.Equal(Series(24, "0.300", "0.310", "", "0.330") + "," + Series(24, "0.350", "0.360", "", "0.380") + "," + Series(24, "0.250", "0.260", "", "0.280"), Val(s.Html, "hdn_data"));
			Assert.Equal("平均值,最大值,最小值", Val(s.Html, "hdn_dataname"));
			Assert.Contains("var max=0.6;var min =0; var up=0.45;var down=0.15;", s.Html);
			Assert.Contains("src=\"../style/pie3.js\"", s.Html);
		}

		[Fact]
		public void CompareModesTakeTheGroupOnceAndMarkMissingValues()
		{
			Points();
			var s = new Site().LogIn();
			s.Post(DA, "__EVENTTARGET", "DropDownList6", "DropDownList6", "时对比曲线");
			s.PostBack(DA, "Dropdownlist3", "72", "btn_gadd", "添加");
			// The group is added twice; its points must still appear only once in the chosen list.
			s.PostBack(DA, "Dropdownlist3", "72", "btn_gadd", "添加");
			Assert.Equal(2, Regex.Matches(s.Html, ">cu点1<").Count); // in the point list and once in the chosen list
			s.PostBack(DA, "Webcalendar3", "2026-03-01", "Button1", "查询");
			Assert.Contains("type=3&date=2026-03-01", Follow(s));
			Assert.Equal("cu点1,cu点2", Val(s.Html, "hdn_dataname"));
			// Compare mode shows raw values, and cu点2, which has no hour rows, gets an all-empty
			// series.
			Assert.Equal(Series(24, "0.3", "0.31", "", "0.33") + "," + Series(24), Val(s.Html, "hdn_data"));
			// In the table, the missing hour 2 shows as --.
			Assert.Contains("<td>720001</td><td>cu点1</td><td>0.3</td><td>0.31</td><td>--</td><td>0.33</td>", s.Html);
			s.Post(DA, "__EVENTTARGET", "DropDownList6", "DropDownList6", "日对比曲线");
			s.PostBack(DA, "Button1", "查询");
			Assert.Contains("alert(\"请先选择检测点！\")", s.Html); // the list is dropped with the mode
		}

		[Fact]
		public void DaysBelowAThreshold()
		{
			Points();
			var s = new Site().LogIn();
			Pick(s, DA2, "720001", "720101");
			// The minimum below 0.27 matches 0.23 and 0.26 of 720001 on its two days; 720101, at
			// 0.28 and 0.31, matches neither.
			s.PostBack(DA2, "Webcalendar1", "2026-03-01", "Webcalendar2", "2026-03-02", "Dropdownlist1", "最小值小于", "TextBox1", "0.27", "Button1", "查询");
			Assert.Contains("class=1&num=0.27", Follow(s));
			Assert.Contains("最小值 &lt; 0.27MPa", s.Html);
			Assert.Contains("<td>720001</td><td>cu点1</td><td>2026-3-1</td><td>0.330</td><td>0.530</td><td style=\"color:red;\">0.230</td>", s.Html);
			Assert.Contains("measure_click('720001','2026-3-2')", WebUtility.HtmlDecode(s.Html));
			Assert.DoesNotContain("<td>720101</td>", s.Html);
		}

		[Fact]
		public void Panels_RefuseTextAsThresholdAndARangeEndingBeforeItStarts()
		{
			var s = new Site().LogIn();
			s.Post(DA2, "TextBox1", "abc", "Button1", "查询");
			Assert.Contains("alert(\"压力数值必须填数字！\")", s.Html);
			// An end hour of 11 before a start hour of 12 on the same day is refused.
			s.Post(RM, "Webcalendar1", "2026-03-01", "DropDownList1", "12", "Webcalendar2", "2026-03-01", "DropDownList2", "11", "Button1", "查询");
			Assert.Contains("日期输入有误", s.Html);
		}

		[Fact]
		public void RelatedPointsAverageAndCurves()
		{
			Points();
			var s = new Site().LogIn();
			Pick(s, RM, "720001", "720101");
			s.PostBack(RM, "Webcalendar1", "2026-03-01", "DropDownList1", "0", "Webcalendar2", "2026-03-01", "DropDownList2", "23", "Button1", "查询");
			var query = Follow(s);
			// Hours 0 to 23 of one day use the day rows' n_ap values, 0.33 and 0.38.
			Assert.Contains("var dataStr=\"0.33,0.38\";", s.Html); // a whole day: the day rows
			Assert.Contains("OneMeasure.aspx'+location.search", s.Html);
			s.Get("analyse/OneMeasure.aspx?" + query);
			Assert.Equal("cu点1,cu点2", Val(s.Html, "hdn_dataname"));
			// 96 slots per point: 720001's readings fill slots 0 and 1, and 720101 has none.
			Assert.Equal(Series(96, "0.300", "0.310") + "," + Series(96), Val(s.Html, "hdn_data"));
			Assert.Contains("src='../style/pie3.js'", s.Html);
		}

		[Fact]
		public void PartOfADayAveragesHourRowsAndTooManySlotsAreRefused()
		{
			Points();
			var s = new Site().LogIn();
			Pick(s, RM, "720001", "720101");
			s.PostBack(RM, "Webcalendar1", "2026-03-01", "DropDownList1", "0", "Webcalendar2", "2026-03-01", "DropDownList2", "1", "Button1", "查询");
			Follow(s);
			// Hours 0 to 1 average the hour rows 0.3 and 0.31 into 0.305; 720101 has no hour rows
			// and gives 0.
			Assert.Contains("var dataStr=\"0.305,0\";", s.Html);
			Assert.Contains("<td>720101</td><td>cu点2</td><td>--</td>", s.Html);
			// A savecycle of 1 second makes a whole day 86400 slots, and the page refuses that.
			Site.Sql("update terminalsetting set savecycle=1 where termid in ('7200','7201')");
			s.Get("analyse/OneMeasure.aspx?starttime=2026-03-01 0:00:00&endtime=2026-03-01 23:59:59");
			Assert.Contains("选择的数据量过大", s.Html);
		}
	}
}
