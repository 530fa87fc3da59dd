/*
 * Tests the statistics pages for terminal 7300 and points beginning 73, which Station rebuilds at
 * the start of each test. Readings adds measuredata rows, and each test also inserts its own alert
 * or statistic rows. Open posts a left panel and follows its window.open into the main frame. AB,
 * Stat and FR build the posts for the abnormal-data, manual-data and flow panels. Returned HTML is
 * often matched with whitespace removed, so that row cells can be checked in order.
 */
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Abnormal data, manual day data and average pressure, pass-rate statistics, flow report.</summary>
	public class StatsTests
	{
		/// <summary>Terminal 7300 with pressure point 730001, flow points 730002 (instant) and 730006 (cumulative); 730101 another pressure point.</summary>
		static void Station()
		{
			// Settings tables are cleared along with data, so each test starts from exactly the
			// rows inserted below.
			foreach (var t in new[] { "measureoutalert", "measurebreakalert", "measurevoltage", "measuredata", "avgpressure_stat", "measuresetting", "metersetting" })
				Site.Sql("delete from " + t + " where measureid like '73%'");
			Site.Sql("delete from terminalsetting where termid like '73%'");
			Site.Sql("insert into terminalsetting(termid,termname,mobileno,commid) values('7300','st东站','13900007300','73')");
			Site.Sql("insert into measuresetting(measureid,measurename) values('730001','st东站压力'),('730101','st西站压力')");
			// Only the pressure point has range 1 and limits 0.5 and 0.2; the flow points leave
			// them null. The last two digits of each id equal its datatype.
			Site.Sql("insert into metersetting(termid,measureid,measurename,datatype,portid,n_range,n_max,n_min) values"
				+ "('7300','730001','st东站压力','01','01',1,0.5,0.2),('7300','730002','st瞬时流量','02','02',null,null,null),('7300','730006','st累计流量','06','06',null,null,null)");
		}

		static void Readings(string measureid, params object[] timeValues)
		{
			// timeValues alternates time and value, so it needs an even count. The data type is
			// substring(measureid,5,2): '01' for 730001, '06' for 730006.
			for (int i = 0; i < timeValues.Length; i += 2)
				Site.Sql("insert into measuredata(measureid,measurename,i_datatype,colldatetime,n_num,i_tag) values(@p0,'st',substring(@p0,5,2),@p1,@p2,0)", measureid, timeValues[i], timeValues[i + 1]);
		}

		/// <summary>Posts the panel's button and follows the window.open it answers with into the main frame; returns that page's path.</summary>
		static string Open(Site s, string panel, params string[] values)
		{
			// Post first GETs the panel, so its hidden fields go back with the values.
			s.Post("left/" + panel, values);
			return s.FollowMain();
		}

		/// <summary>
		/// RadioButtonList1 picks the table: 0 out-of-limit readings, 1 sudden changes, 2 voltage,
		/// going by the titles the tests expect. Both dates default to 2020-11-03.
		/// </summary>
		static string AB(Site s, string measureid, string type, string from = "2020-11-03", string to = "2020-11-03") =>
			Open(s, "left_AB.aspx", "DropDownList3", measureid, "Webcalendar1", from, "Webcalendar2", to, "RadioButtonList1", type, "Button1", "查询");

		[Fact]
		public void OutOfRangeReadingsOfOnePoint()
		{
			Station();
			// Three alerts on the 3rd with tags 1, 2 and -1, and one on the 4th that the one-day
			// query must leave out.
			Site.Sql("insert into measureoutalert(measureid,measurename,colldatetime,n_num,i_tag) values"
				+ "('730001','st','2020-11-03 08:15',0.61,1),('730001','st','2020-11-03 09:15',0.11,2),('730001','st','2020-11-03 10:15',1.5,-1),('730001','st','2020-11-04 08:00',0.7,1)");
			var s = new Site().LogIn();
			AB(s, "730001", "0");
			Assert.Contains("越界数据表", s.Html);
			Assert.Contains("测压点：st东站压力", s.Html);
			// Whitespace is stripped so that cells split across lines still match. Tags 1, 2 and
			// -1 show as 越上限, 越下限 and 故障.
			Assert.Matches("0.610</td><td>越上限.*0.110</td><td>越下限.*1.500</td><td>故障", Regex.Replace(s.Html, @"\s", ""));
			Assert.DoesNotContain("0.700", s.Html);
		}

		[Fact]
		public void BreaksByEndTimeVoltageByStationAllPointsAndBadRange()
		{
			Station();
			// One change runs from the 2nd to the 3rd, the other from the 3rd to the 4th. Changes
			// are chosen by end time, so only the first falls in the day.
			Site.Sql("insert into measurebreakalert(measureid,measurename,collstarttime,n_startnum,collendtime,n_endnum,n_ratio) values"
				+ "('730001','st','2020-11-02 23:58',0.3,'2020-11-03 00:01',0.1,0.2),('730001','st','2020-11-03 23:59',0.3,'2020-11-04 00:01',0.4,0.1)");
			// A voltage row for 730005, which has no settings but begins with the station's 7300.
			Site.Sql("insert into measurevoltage(measureid,measurename,colldatetime,n_voltage,i_tag) values('730005','st电压','2020-11-03 08:00',10.2,2)");
			var s = new Site().LogIn();
			AB(s, "730001", "1");
			Assert.Contains("突变数据表", s.Html);
			Assert.Contains("2020/11/2 23:58:00", s.Html); // started the day before, ended in range
			Assert.DoesNotContain("2020/11/4", s.Html);
			AB(s, "730001", "2");
			Assert.Contains("10.200</td><td>越关机线", s.Html); // the station's 05 row
			// 'all' lists every point, including 730005.
			AB(s, "all", "2");
			Assert.Contains("测压点：所有测压点", s.Html);
			Assert.Contains("<td>730005</td><td>st电压</td>", s.Html);
			// An end date before the start date is refused on the panel, and no window is opened.
			s.Post("left/left_AB.aspx", "Webcalendar1", "2020-11-04", "Webcalendar2", "2020-11-03", "Button1", "查询");
			Assert.Contains("日期输入有误", s.Html);
			Assert.DoesNotContain("window.open", s.Html);
		}

		/// <summary>The 统计 button with the three rows' values.</summary>
		static string[] Stat(string n1, string t1, string n2, string t2, string n3, string t3) =>
			new[] { "Button1", "统计", "txt_num_1", n1, "txt_tag_1", t1, "txt_num_2", n2, "txt_tag_2", t2, "txt_num_3", n3, "txt_tag_3", t3 };

		[Fact]
		public void EditedReadingIsSavedAndAveraged()
		{
			Station();
			Readings("730001", "2020-11-03 08:00", 0.3, "2020-11-03 12:00", 0.25, "2020-11-03 16:00", 0.35);
			var s = new Site().LogIn();
			// The page lists each reading as a txt_num_n and txt_tag_n pair; 0.250 is the second
			// of the three.
			var page = Open(s, "left_AP.aspx", "DropDownList1", "730001", "WebCalendar1", "2020-11-03", "Button1", "查询");
			Assert.Contains("value=\"0.250\" name=\"txt_num_2\"", s.Html);
			// Changes the second reading to 0.1 and recalculates with 统计.
			s.Post(page, Stat("0.300", "0", "0.1", "0", "0.350", "0"));
			// From 0.3, 0.1 and 0.35, two pass. The mean is (0.3+0.1+0.35)/3 = 0.25.
			Assert.Contains("总检测数：3", s.Html);
			Assert.Contains("合格数：2", s.Html); // at or above the standard pressure 0.28
			Assert.Contains("平均压力(MPA)：0.25", s.Html);
			Assert.Contains("value=\"2\" maxlength=\"2\" name=\"txt_tag_2\"", s.Html); // saved, flagged below the lower limit
			Open(s, "left_CS.aspx", "DropDownList1", "0", "WebCalendar1", "2020-11-03", "Button1", "统计");
			// The day statistics show the saved figures: 3 readings, 2 passes, average 0.250, and
			// 2/3 as a percentage rounded to 66.67.
			Assert.Contains("<td>730001</td><td>3</td><td>2</td><td>0.250</td><td>66.670</td>", s.Html);
			s.Post(page, Stat("0.2", "0", "0.1", "2", "0.350", "0")); // the first reading below the standard pressure
			// n_max and n_min come from the saved 0.2, 0.1 and 0.35: max 0.350, min 0.100.
			Assert.Equal("0.350 0.100", Site.Sql("select concat(n_max,' ',n_min) from avgpressure_stat where measureid='730001' and colldate='2020-11-03'").ToString());
		}

		[Fact]
		public void AddDeleteAndFlagManualReadings()
		{
			Station();
			Readings("730001", "2020-11-03 08:00", 0.3, "2020-11-03 12:00", 0.25);
			var s = new Site().LogIn();
			var page = Open(s, "left_AP.aspx", "DropDownList1", "730001", "WebCalendar1", "2020-11-03", "Button1", "查询");
			// TextBox1 gives the time of a new reading row.
			s.Post(page, "TextBox1", "20:00:00", "btn_addok", "确定");
			Assert.Contains("添加成功", s.Html);
			Assert.Contains(">20:00:00</td>", s.Html);
			// The same time again is refused.
			s.Post(page, "TextBox1", "20:00:00", "btn_addok", "确定");
			Assert.Contains("已经存在", s.Html);
			// 25:00 is not a valid time and is refused.
			s.Post(page, "TextBox1", "25:00", "btn_addok", "确定");
			Assert.Contains("不正确", s.Html);
			// over the range 1 is saved as a fault (-1), over the upper limit 0.5 as 1
			s.Post(page, Stat("1.2", "0", "0.6", "0", "0.3", "0"));
			Assert.Contains("value=\"-1\" maxlength=\"2\" name=\"txt_tag_1\"", s.Html);
			Assert.Contains("value=\"1\" maxlength=\"2\" name=\"txt_tag_2\"", s.Html);
			Assert.Contains("总检测数：2", s.Html); // counted from the saved tags: the fault is left out
			// btn_del with hdn_selectid 3 deletes the third row, the 20:00:00 one added above.
			s.Post(page, "__EVENTTARGET", "btn_del", "hdn_selectid", "3");
			Assert.Contains("删除成功", s.Html);
			Assert.DoesNotContain(">20:00:00</td>", s.Html);
		}

		[Fact]
		public void DayAndMonthPassRates()
		{
			Station();
			// On the 3rd, 730001 has 10 of 10 at 0.3 and 730101 has 30 of 40 at 0.1, plus flow
			// point 730006. The 4th has no passes, and 2020-12-01 lies outside November.
			Site.Sql("insert into avgpressure_stat(measureid,colldate,n_count,n_hg,n_hgl,n_ap,n_max,n_min,i_tag) values"
				+ "('730001','2020-11-03',10,10,100,0.3,0.3,0.3,0),('730101','2020-11-03',40,30,75,0.1,0.1,0.1,0),('730006','2020-11-03',5,5,100,9,9,9,0),"
				+ "('730001','2020-11-04',8,0,0,0.1,0.1,0.1,0),('730001','2020-12-01',4,4,100,0.3,0.3,0.3,0)");
			var s = new Site().LogIn();
			Open(s, "left_CS.aspx", "DropDownList1", "0", "WebCalendar1", "2020-11-03", "Button1", "统计");
			Assert.Contains("平均压力/合格率日统计表", s.Html);
			Assert.Contains("<td>1</td><td>730001</td><td>10</td><td>10</td><td>0.300</td><td>100.000</td>", s.Html);
			Assert.Contains("<td>2</td><td>730101</td>", s.Html);
			Assert.DoesNotContain("730006", s.Html); // only pressure points (01)
			// Switching DropDownList1 to 1 by postback brings up the month selector Dropdownlist3.
			s.Post("left/left_CS.aspx", "__EVENTTARGET", "DropDownList1", "DropDownList1", "1");
			Assert.Contains("name=\"Dropdownlist3\"", s.Html);
			// Month form: year 2020, month 11.
			Open(s, "left_CS.aspx", "DropDownList1", "1", "DropDownList2", "2020", "Dropdownlist3", "11", "Button1", "统计");
			Assert.Contains("平均压力/合格率月统计表", s.Html);
			// 40 of 50 pass; the average weighs each point by its passes: (10*0.3+30*0.1)/40
			Assert.Contains("<td>2020/11/3</td><td>50</td><td>40</td><td>0.15</td><td>80</td>", s.Html);
			Assert.Contains("<td>2020/11/4</td><td>8</td><td>0</td><td>0</td><td>0</td>", s.Html); // no pass: no division
			Assert.DoesNotContain("2020/12/1", s.Html);
		}

		/// <summary>
		/// FR fixes terminal 7300. type picks totals (0) or breaks (1) and stat picks daily (0) or
		/// hourly (1), going by the titles; hours default to the whole day.
		/// </summary>
		static string FR(Site s, string type, string stat, string from, string to, string h1 = "0", string h2 = "23") =>
			Open(s, "left_FR.aspx", "DropDownList4", "7300", "RadioButtonList1", type, "Dropdownlist3", stat,
				"Webcalendar1", from, "Webcalendar2", to, "DropDownList1", h1, "DropDownList2", h2, "Button1", "查询");

		[Fact]
		public void DailyFlowTotals()
		{
			Station();
			// The 3rd sums to 10+15 = 25 and the 4th to 20. The 00:00 row on the 5th falls after
			// the range.
			Readings("730006", "2020-11-03 08:00", 10, "2020-11-03 09:00", 15, "2020-11-04 08:00", 20, "2020-11-05 00:00", 99);
			var s = new Site().LogIn();
			FR(s, "0", "0", "2020-11-03", "2020-11-04");
			Assert.Contains("流量按日累计汇总表", s.Html);
			Assert.Contains("终端站点：st东站", s.Html);
			// Each day's total is followed by a blank-dated grand total, 45.
			Assert.Matches("2020-11-03</td><td>25.000</td>.*2020-11-04</td><td>20.000</td>.*&nbsp;</td><td>45.000</td>", Regex.Replace(s.Html, @"\s", ""));
		}

		[Fact]
		public void HourlyTotalsPagingAndFlowBreaks()
		{
			Station();
			// 07:59 falls before hour 8, 08:00 and 08:50 fall inside it, and 09:00 falls after it.
			Readings("730006", "2020-11-03 07:59", 1, "2020-11-03 08:00", 10, "2020-11-03 08:50", 2.5, "2020-11-03 09:00", 7);
			// seq_0_to_29 yields 30 rows, so this adds readings every ten minutes on 2020-11-06
			// with values 0 to 29.
			Site.Sql("insert into measuredata(measureid,colldatetime,n_num) select '730006',timestampadd(minute,seq*10,'2020-11-06'),seq from seq_0_to_29");
			Readings("730002", "2020-11-03 08:00", 5, "2020-11-03 08:05", 0.5, "2020-11-03 08:10", 0, "2020-11-03 08:15", 6, "2020-11-03 09:00", 0.2);
			var s = new Site().LogIn();
			FR(s, "0", "1", "2020-11-03", "2020-11-03", "8", "8"); // hour bounds 8:00:00 to 8:59:59
			Assert.Contains("流量按时累计汇总表", s.Html);
			// Only 10 and 2.5 fall in hour 8, so the total is 12.5.
			Assert.Matches("2020/11/38:00:00</td><td>10.000.*2020/11/38:50:00</td><td>2.500.*&nbsp;</td><td>12.500</td>", Regex.Replace(s.Html, @"\s", ""));
			Assert.DoesNotContain("7:59", s.Html);

			var page = FR(s, "0", "1", "2020-11-06", "2020-11-06");
			// Thirty rows fill two pages; their values 0 to 29 sum to 435.
			Assert.Contains("共 <span id=\"FR_lab_count\">2</span> 页", s.Html);
			// The pager link's target is taken from the grid's __doPostBack call and posted as
			// __EVENTTARGET to reach page 2.
			s.Post(page, "__EVENTTARGET", Regex.Match(s.Html, @"__doPostBack\(&#39;(DataGrid1[^&]*)").Groups[1].Value);
			Assert.Contains("<td>&nbsp;</td><td>435.000</td>", s.Html); // the total row ends page 2
			Assert.Contains("id=\"FR_lab_position\">2<", s.Html);

			// readings below 1 are a break: from its first to its last low reading, with the flow before and after
			FR(s, "1", "0", "2020-11-03", "2020-11-03");
			Assert.Contains("流量中断情况汇总表", s.Html);
			// Trace: 5 at 08:00, low readings 0.5 at 08:05 and 0 at 08:10, then 6 at 08:15. The
			// row is therefore 08:05 with 5 before and 08:10 with 6 after.
			Assert.Contains("<td>2020-11-03 08:05:00</td><td>5.000</td><td>2020-11-03 08:10:00</td><td>6.000</td>", s.Html);
			Assert.Contains("<td>2020-11-03 09:00:00</td><td>6.000</td><td>2020-11-03 09:00:00</td><td>0.200</td>", s.Html); // still open at the end
		}
	}
}
