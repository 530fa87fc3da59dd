/*
 * Checks the report pages for terminals 7100 and 7101 on one fixed day, so every expected value is
 * known in advance. Seed first deletes all rows whose ids begin 71, which keeps the tests
 * independent of one another's inserts. Each test posts a left panel with Site.Post, then
 * Site.FollowMain loads the page named by the panel's window.open. The HTML is then searched for
 * table cells, SVG polylines and the classes that mark alert points.
 */
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Readings table, operation report, one point's day (terminals 7100/7101, points 710001/710101).</summary>
	public class ReportsTests
	{
		/// <summary>
		/// A fixed past day, so readings inserted with literal times never depend on the clock.
		/// </summary>
		const string Day = "2024-03-05";

		/// <summary>Two stations with hourly samples; point 710001 (limits 0.2..0.5 of range 1) has readings 00:00..05:00, one out-of-limit alert and one sudden change.</summary>
		static void Seed(double range = 1)
		{
			foreach (var t in new[] { "measuredata", "measureoutalert", "measurebreakalert", "metersetting", "terminalsetting" })
				Site.Sql("delete from " + t + " where " + (t.StartsWith("measure") ? "measureid" : "termid") + " like '71%'");
			Site.Sql("insert into terminalsetting(TermID,TermName,MobileNo,SaveCycle) values('7100','ra测站甲','13900007101',3600),('7101','ra测站乙','13900007102',3600)");
			// range goes in as @p0 for point 710001 only, while 710101 keeps range 1. With range 0
			// the report picks its own axis end, as EmptyDayPointWithoutRangeOrNoPoint checks.
			Site.Sql("insert into metersetting(TermID,MeasureID,MeasureName,DataType,PortID,C_Unit,N_Range,N_Max,N_Min) values"
				+ "('7100','710001','ra甲压力','01','01','MPa',@p0,0.5,0.2),('7101','710101','ra乙压力','01','01','MPa',1,0.5,0.2)", range);
			// 0.62 at 02:00 is above the 0.5 limit and 0.10 at 04:00 is below 0.2. The 0.40 to
			// 0.10 step from 03:00 to 04:00 is the change stored in measurebreakalert.
			double[] v = { 0.30, 0.35, 0.62, 0.40, 0.10, 0.33 };
			for (int h = 0; h < v.Length; h++)
				Site.Sql("insert into measuredata(MeasureID,I_DataType,CollDateTime,N_Num,I_Tag) values('710001','01',@p0,@p1,0)", Day + " 0" + h + ":00:00", v[h]);
			Site.Sql("insert into measuredata(MeasureID,I_DataType,CollDateTime,N_Num,I_Tag) values('710101','01',@p0,0.27,0)", Day + " 01:00:00");
			Site.Sql("insert into measureoutalert(MeasureID,CollDateTime,N_Num,I_Tag) values('710001',@p0,0.62,1)", Day + " 02:00:00");
			Site.Sql("insert into measurebreakalert(MeasureID,CollStartTime,N_StartNum,CollEndTime,N_EndNum) values('710001',@p0,0.4,@p1,0.1)", Day + " 03:00:00", Day + " 04:00:00");
		}

		[Fact]
		public void StationHoursShowTheirReadings()
		{
			Seed();
			var s = new Site().LogIn();
			// DropDownList1 and DropDownList2 are the first and last hour, 1 and 2, so only the
			// 01:00 and 02:00 rows show.
			s.Post("left/left_RD.aspx", "Button1", "查询", "Dropdownlist3", "7100",
				"Webcalendar1", Day, "Webcalendar2", Day, "DropDownList1", "1", "DropDownList2", "2");
			s.FollowMain();
			Assert.Contains("终端站点：ra测站甲", s.Html);
			Assert.Contains("<td>01:00:00</td><td>0.350</td>", s.Html);
			Assert.Contains("<td>02:00:00</td><td>0.620</td>", s.Html);
			Assert.DoesNotContain("0.400", s.Html); // 03:00 is past the last hour chosen

			// list mode checks the start and end chosen above: a start hour later than the end hour on a later end day is valid
			s.Post("left/left_RD.aspx", "Webcalendar1", Day, "Webcalendar2", "2024-03-06", "DropDownList1", "5", "DropDownList2", "2");
			// RadioButtonList1 1 selects list mode. Each step is a PostBack of the page now shown,
			// so that page's hidden and text fields carry from one step to the next.
			s.PostBack("left/left_RD.aspx", "RadioButtonList1", "1");
			s.PostBack("left/left_RD.aspx", "RadioButtonList1", "1", "Dropdownlist4", "7100");
			s.PostBack("left/left_RD.aspx", "RadioButtonList1", "1", "Webcalendar3", Day, "Dropdownlist5", "1", "Button1", "查询");
			Assert.Contains("type=1", s.FollowMain());
		}

		[Fact]
		public void PanelsOpenTheReportChartAndItsTable()
		{
			Seed();
			var s = new Site().LogIn();
			// Dropdownlist6 '01' matches the DataType of the seeded points.
			s.Post("left/left_OR2.aspx", "Button1", "查询", "Dropdownlist3", "7100", "Dropdownlist6", "01", "Webcalendar1", Day, "Webcalendar2", Day);
			// The report's address is kept so that its 显示数据表 button can be posted on the same
			// page.
			string report = s.FollowMain();
			Assert.Contains("单位: MPa", s.Html);
			Assert.Contains("<polyline", s.Html);
			s.Post(report, "Button1", "显示数据表");
			Assert.Contains("<td>2024-03-05 01:00:00</td><td>0.350</td>", s.Html);

			s.Get("left/left_OR.aspx?measureid=710001&date=" + Day); // 运行报表 opens localestate
			s.FollowMain();
			Assert.Contains("检测量: ra甲压力", s.Html);
			Assert.Contains("<polyline", s.Html);
			Assert.Contains("class='break'", s.Html); // the one sudden change
			s.Get("analyse/localestate.aspx?type=0&datatype=01&starttime=" + Day + " 00:00:00&endtime=" + Day + " 05:59:59&timeid=1"); // less than a day
			Assert.Contains("<polyline", s.Html);

			// 上移/下移 move the stations of the list
			s.Get("left/left_OR.aspx?measureid=710001&date=" + Day);
			// After this postback ListBox1 holds both stations, 甲 before 乙. Moving 7100 down
			// reverses them and moving it up restores the order; (?s) lets the match span the
			// options' lines.
			s.PostBack("left/left_OR.aspx", "Dropdownlist4", "7101");
			s.PostBack("left/left_OR.aspx", "ListBox1", "7100", "btn_down", "下移");
			Assert.Matches("(?s)乙.*甲", Regex.Match(s.Html, "(?s)name=\"ListBox1\".*?</select>").Value);
			s.PostBack("left/left_OR.aspx", "ListBox1", "7100", "btn_up", "上移");
			Assert.Matches("(?s)甲.*乙", Regex.Match(s.Html, "(?s)name=\"ListBox1\".*?</select>").Value);
		}

		[Fact]
		public void PointsDayWithItsAlerts()
		{
			Seed();
			var s = new Site().LogIn();
			// The page shows the point's name and day, its line, and both kinds of alert mark from
			// the seeded rows.
			s.Get("analyse/PolinReport.aspx?measureid=710001&date=" + Day);
			Assert.Contains("ra甲压力 " + Day, s.Html);
			Assert.Contains("<polyline", s.Html);
			Assert.Contains("class='out'", s.Html);
			Assert.Contains("class='break'", s.Html);
		}

		[Fact]
		public void NoStationOrTooMuchDataIsRefused()
		{
			Seed();
			var s = new Site().LogIn();
			// Opened directly with no point chosen, RealData refuses.
			s.Get("analyse/RealData.aspx?type=0&starttime=" + Day + " 0:00:00&endtime=" + Day + " 1:59:59&timeid=1");
			Assert.Contains("请先选择检测点！", s.Html);

			Site.Sql("update terminalsetting set SaveCycle=1 where termid='7100'"); // 86400 slots a day
			// Hours 0 to 23 with a one-second cycle ask for every slot of the day, more than the
			// page accepts.
			s.Post("left/left_RD.aspx", "Button1", "查询", "Dropdownlist3", "7100",
				"Webcalendar1", Day, "Webcalendar2", Day, "DropDownList1", "0", "DropDownList2", "23");
			s.FollowMain();
			Assert.Contains("选择的数据量过大", s.Html);
		}

		[Fact]
		public void OnlyASinglePointReportDrawsLimitsAndAlerts()
		{
			Seed();
			var s = new Site().LogIn();
			// No Dropdownlist6 value here; this is the single-point form.
			s.Post("left/left_OR2.aspx", "Button1", "查询", "Dropdownlist3", "7100", "Webcalendar1", Day, "Webcalendar2", Day);
			s.FollowMain();
			// The limit lines come from N_Max 0.5 and N_Min 0.2 of point 710001.
			Assert.Contains("上限 0.5", s.Html);
			Assert.Contains("下限 0.2", s.Html);
			Assert.Contains("class='out'", s.Html);
			Assert.Contains("class='break'", s.Html); // the one sudden change

			// several-point form (here with one station added): no limit lines, no alerts
			s.Post("left/left_OR2.aspx", "Button1", "查询", "RadioButtonList1", "1", "Dropdownlist4", "7100", "Webcalendar1", Day, "Webcalendar2", Day);
			s.FollowMain();
			// s.Last is the report's response, so its query shows that the several-point type=1
			// form was opened.
			Assert.Contains("type=1", s.Last.RequestMessage.RequestUri.Query);
			Assert.Contains("<polyline", s.Html);
			Assert.DoesNotContain("上限", s.Html);
			Assert.DoesNotContain("class='out'", s.Html);
		}

		[Fact]
		public void EmptyDayPointWithoutRangeOrNoPoint()
		{
			Seed(range: 0);
			// 2.4 becomes the day's highest reading, so with no range the axis rounds it up to 3.
			Site.Sql("insert into measuredata(MeasureID,I_DataType,CollDateTime,N_Num,I_Tag) values('710001','01',@p0,2.4,0)", Day + " 06:00:00");
			var s = new Site().LogIn();
			s.Get("analyse/PolinReport.aspx?measureid=710001&date=" + Day);
			Assert.Contains(">3</text>", s.Html); // without a range the axis ends at the highest reading, rounded up

			// The next day has no rows for the point.
			s.Get("analyse/PolinReport.aspx?measureid=710001&date=2024-03-06");
			Assert.Contains("无数据", s.Html);
			Assert.DoesNotContain("<polyline", s.Html);

			// Without a measureid the page asks for a point, as RealData does.
			s.Get("analyse/PolinReport.aspx?date=" + Day);
			Assert.Contains("请先选择检测点！", s.Html);
		}
	}
}
