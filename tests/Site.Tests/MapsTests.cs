/*
 * Drives the map pages of the running site through a logged-in Site session, then checks the
 * returned HTML with string and regex matches. Every test first calls Rows, which deletes and
 * reinserts the region-74 data, so each one starts from two terminals, three points and one
 * unconfirmed alert. MapFrame reads the maprefresh address out of the live-map page, and the tests
 * load or post that address to see the points. All tests share one database, which is why the
 * assembly runs tests one at a time.
 */
using System.Net;
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Live map and alert confirmation, point map layout, point groups.</summary>
	public class MapsTests
	{
		/// <summary>
		/// Path of the point-group page, shared by the group tests; Site.Post puts the site root in
		/// front of it.
		/// </summary>
		const string Group = "analyseset/groupset.aspx";

		// Region 74: terminal 7401 with pressure point 740101 (0.35) and flow point 740102 (0.5),
		// terminal 7402 with pressure point 740201 whose latest row is an unconfirmed out-of-limit
		// alert (0.1).
		static void Rows()
		{
			// Clears each table the seed writes to for points beginning 74, so reruns never pile
			// up duplicate readings or alerts.
			foreach (var t in new[] { "measuresetting", "metersetting", "measuredata", "measureoutalert", "measurebreakalert", "avgpressure_stat" })
				Site.Sql("delete from " + t + " where measureid like '74%'");
			Site.Sql("delete from terminalsetting where termid like '74%'");
			// The range 74..79 also removes region 79, so only 74 is reinserted below.
			Site.Sql("delete from region where id between 74 and 79");
			// Group names beginning 'mp' belong to these tests, so clearing them lets mp组A and
			// mp组B be created afresh.
			Site.Sql("delete from measuregroup where groupname like 'mp%'");
			Site.Sql("insert into region(ID,Name,SRC) values(74,'mp区','shmap.gif')");
			Site.Sql("insert into terminalsetting(TermID,RegionID) values('7401',74),('7402',74)");
			Site.Sql("insert into metersetting(MeasureID,TermID,C_Unit,PortID) values('740101','7401','MPa','01'),('740102','7401','m3/h','02'),('740201','7402','MPa','01')");
			Site.Sql("insert into measuresetting(MeasureID,MeasureName,GPS_X,GPS_Y) values('740101','测点一',100,100),('740102','流量一',200,150),('740201','测点二',300,220)");
			// Times are relative to now(), so the live map finds the readings recent whenever the
			// test runs.
			Site.Sql("insert into measuredata(MeasureID,CollDateTime,N_Num,I_Tag) values('740101',now()-interval 10 minute,0.35,0),('740102',now()-interval 10 minute,0.5,0),('740201',now()-interval 30 minute,0.3,0)");
			Site.Sql("insert into measureoutalert(MeasureID,CollDateTime,N_Num,I_Tag) values('740201',now()-interval 5 minute,0.1,2)");
		}

		// The map of region 74 as the live map page frames it (type 0 live, 1 one day).
		static string MapFrame(Site s, string query)
		{
			s.Get("analyse/realtimemap.aspx?" + query);
			// The frame's src is HTML-decoded because an encoded & between query parameters would
			// otherwise be sent literally. With no match the result is just "analyse/".
			return "analyse/" + WebUtility.HtmlDecode(Regex.Match(s.Html, "src=\"(maprefresh[^\"]*)\"").Groups[1].Value);
		}

		[Fact]
		public void LiveMapShowsThePointsAndTheAlertIsConfirmed()
		{
			Rows();
			var s = new Site().LogIn();
			// Choosing area1 makes the menu script click that area; the region panel is used only
			// after this answer.
			s.Post("left/left_ms.aspx", "ddl_Area", "area1", "btn_Submit", "进入");
			Assert.Contains("execScript('area1.click();')", s.Html);
			s.Post("left/left_AR.aspx?regionid=74", "Button1", "查看");
			// The 查看 button answers with a window.open of realtimemap.aspx; only its query, after
			// the '?', goes to MapFrame.
			var map = Regex.Match(s.Html, @"window\.open\('\.\./analyse/(realtimemap\.aspx\?[^']*)'").Groups[1].Value;
			var frame = MapFrame(s, map.Substring(map.IndexOf('?') + 1));
			s.Get(frame);
			// 740101's reading of 0.35 shows green, formatted with three decimals as 0.350.
			Assert.Contains("point_green.gif' width='9' height='9'>&nbsp;&nbsp;测点一  0.350 MPa", s.Html);
			// For admin hdn_allow is true; the limited account in a later test gets false.
			Assert.Contains("value=\"true\"", Regex.Match(s.Html, "<input name=\"hdn_allow\"[^>]*>").Value);
			// The alert's time is scraped so that the confirm post below names that exact alert;
			// alertrecords='1' is the one seeded row.
			var time = Regex.Match(s.Html, "index='740201' time='([^']*)' alertrecords='1'").Groups[1].Value;
			Assert.NotEqual("", time);

			// Posting the point and time in the hidden fields confirms the alert, after which the
			// same element reports zero records.
			s.Post(frame, "hdn_opindex", "740201", "hdn_time", time);
			Assert.Contains("index='740201' time='" + time + "' alertrecords='0'", s.Html);

			s.Post("analyse/maprefresh.aspx?type=0&regionid=74"); // opened without a timeid, then refreshed
			Assert.Contains("测点一  0.350 MPa", s.Html);
		}

		[Fact]
		public void PointsDraggedOnTheMapAreSaved()
		{
			Rows();
			var s = new Site().LogIn();
			// The 选择区域 button opens mapselect in the main frame, whose links lead to mapset.aspx
			// for each region.
			s.Post("left/left_as_ms.aspx", "btn_Submit", "选择区域");
			Assert.Contains("window.open('../analyseset/mapselect.aspx','main')", s.Html);
			s.Get("analyseset/mapselect.aspx");
			Assert.Contains("mapset.aspx?regionid=1", s.Html);

			// hdn_info holds point,x,y entries split by ';'. 740101 moves to 120,130, 740102 gets
			// 0,0 and 740201 keeps its seeded 300,220.
			s.Post("analyseset/mapset.aspx?regionid=74", "hdn_save", "save", "hdn_info", "740101,120,130;740102,0,0;740201,300,220");
			Assert.Contains("alert('保存成功！')", s.Html);
			// A placed point is drawn at its pixel position as left and top.
			Assert.Contains("index=\"740101\" id=\"set_0\" style=\"left:120px;top:130px;", s.Html);
			Assert.Matches("id=\"list_1\"[^>]*style=\"display:inline;\"", s.Html); // 0,0: back in the list

			s.Post("analyseset/mapset.aspx?regionid=74", "hdn_save", "save", "hdn_info", "740101,140,150;"); // an entry ending in ';', as the format shows
			Assert.Contains("index=\"740101\" id=\"set_0\" style=\"left:140px;top:150px;", s.Html);
		}

		[Fact]
		public void GroupIsMadeFilledInOrderAndDeleted()
		{
			Rows();
			var s = new Site().LogIn();
			// hdn_status 'add' puts the form in add mode, so 保存 creates the group mp组A.
			s.Post(Group, "hdn_status", "add", "txt_name", "mp组A", "txt_note", "mp", "btn_groupsave", "保存");
			Assert.Contains("alert('保存成功!')", s.Html);
			// The new group's id is read from its option, since the database assigns it.
			var g = Regex.Match(s.Html, "value=\"(\\d+)\">mp组A<").Groups[1].Value;

			// Added 740201 first, then 740101, each by its own post, so the list order shows
			// joining order rather than id order.
			foreach (var m in new[] { "740201", "740101" })
				s.Post(Group, "ddl_group", g, "lb_nogroup", m, "btn_add", "加入 >>");
			var inGroup = Regex.Match(s.Html, "<select name=\"lb_group\".*?</select>", RegexOptions.Singleline).Value;
			Assert.Matches("740201.*740101", inGroup.Replace("\n", "")); // each one joins at the end

			s.Post(Group, "ddl_group", g, "hdn_status", "delgroup");
			Assert.Contains("alert('删除成功!')", s.Html);
			Assert.DoesNotContain("mp组A", s.Html);
			// Deleting the group frees its members: 740201 is back among the ungrouped points.
			Assert.Contains("value=\"740201\"", Regex.Match(s.Html, "<select name=\"lb_nogroup\".*?</select>", RegexOptions.Singleline).Value);
		}

		[Fact]
		public void PointColourFollowsPressureFlowAndMissingReadings()
		{
			Rows();
			// A point with no readings, to show the colour used for missing data.
			Site.Sql("insert into measuresetting(MeasureID,MeasureName,GPS_X,GPS_Y) values('740202','mp无数据',50,50)");
			// Today's averages, 0.32 for 740101 and 0.2 for 740201, which the one-day map (type 1)
			// shows instead of the latest readings.
			Site.Sql("insert into avgpressure_stat(MeasureID,CollDate,N_Count,N_AP) values('740101',curdate(),10,0.32),('740201',curdate(),10,0.2)");
			var s = new Site().LogIn();
			s.Get(MapFrame(s, "type=0&regionid=74"));
			Assert.Contains("point_blue.gif' width='9' height='9' style='display:none;'>&nbsp;&nbsp;测点二  0.100", s.Html); // below standard pressure
			Assert.Contains("point_red.gif' width='9' height='9'>&nbsp;&nbsp;流量一  0.500", s.Html); // flow under 1
			Assert.Contains("point_red.gif' width='9' height='9'>&nbsp;&nbsp;mp无数据", s.Html);

			var day = System.DateTime.Today.ToString("yyyy-MM-dd");
			// The one-day query spans today from 00:00:00 to 23:59:59, matching the curdate() rows
			// above.
			s.Get(MapFrame(s, "regionid=74&type=1&starttime=" + day + " 00:00:00&endtime=" + day + " 23:59:59"));
			// The day map colours by the averages: 0.32 green and 0.2 blue.
			Assert.Contains("point_green.gif' width='9' height='9'>&nbsp;&nbsp;测点一  0.32", s.Html);
			Assert.Contains("point_blue.gif' width='9' height='9'>&nbsp;&nbsp;测点二  0.2", s.Html);
		}

		[Fact]
		public void AlertsAreListedForAllButConfirmOnlyWithTheRight()
		{
			Rows();
			// Recreates mp_view with a single dc_mapping row, so it can log in with rights other
			// than admin's.
			Site.Sql("delete from dc_mapping where account='mp_view'");
			Site.Sql("delete from dc_userinfo where account='mp_view'");
			Site.Sql("insert into dc_userinfo(account,pws) values('mp_view','pw')");
			Site.Sql("insert into dc_mapping(account,ID) values('mp_view',12)");
			var s = new Site().LogIn("mp_view", "pw");
			s.Get(MapFrame(s, "type=0&regionid=74"));
			Assert.Contains("index='740201'", s.Html);
			Assert.Contains("alertrecords='1'", s.Html);
			// The alert is still listed, but this account is not allowed to confirm it.
			Assert.Contains("value=\"false\"", Regex.Match(s.Html, "<input name=\"hdn_allow\"[^>]*>").Value);
		}

		[Fact]
		public void MapLayoutOfARegionWithoutPointsSaysSo()
		{
			Rows();
			var s = new Site().LogIn();
			// Region 79 was removed by Rows and no point lies in it.
			s.Get("analyseset/mapset.aspx?regionid=79");
			Assert.Contains("没有检测量！", s.Html);
		}

		[Fact]
		public void GroupNameTakenTwiceIsRefusedAndTheFormStaysInAddMode()
		{
			Rows();
			// The name is inserted directly, so the page's add meets an existing name.
			Site.Sql("insert into measuregroup(GroupName,Note) values('mp组B','')");
			var s = new Site().LogIn();
			s.Post(Group, "hdn_status", "add", "txt_name", "mp组B", "txt_note", "", "btn_groupsave", "保存");
			Assert.Contains("分组名称已存在", s.Html);
			// After the refusal the hidden status stays add, so a corrected name saved next still
			// creates a group.
			Assert.Contains("id=\"hdn_status\" type=\"hidden\" value=\"add\"", s.Html);
			// Exactly one mp组B option: the refused add wrote no second row.
			Assert.Single(Regex.Matches(s.Html, ">mp组B<"));
		}
	}
}
