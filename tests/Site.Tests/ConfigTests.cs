/*
 * Drives the config_system frames and the older system pages through Site requests, then checks
 * the returned HTML and, through Site.Sql, the rows left in the database. Clean deletes the rows
 * these tests create in metersetting, terminal_send, terminalsetting, commsetting and meterinfo,
 * matching ids starting with 76, names starting with cf and the two reserved mobile numbers. Rows
 * calls Clean and then seeds host 76 with terminals 7600 and 7601 and two meters on 7600. Every
 * test starts with Clean or Rows, so rows left by an earlier failed run are removed before
 * seeding. Val and Cells pull values and plain cells out of a page for the assertions.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Hosts, terminals and meters (config_system frames) and the older pages (system/).</summary>
	public class ConfigTests
	{
		/// <summary>
		/// Each of these paths is used both as the page fetched with Get and as the target of the
		/// postbacks made from it.
		/// </summary>
		const string L = "config_system/left_frame_comm.aspx", D = "config_system/left_frame_comm_details.aspx",
			T = "config_system/right_frame_term.aspx", M = "config_system/right_frame_meter.aspx";

		/// <summary>Rows of this area: ids 76/76xx, names cf..., and the ids the pages reserve (marked 10000000000/20000000000).</summary>
		static void Clean()
		{
			// Picks out the test terminals and is reused as a subquery, so that rows depending on
			// a terminal can be found while it still exists.
			const string terms = "(TermName like 'cf%' or MobileNo in ('10000000000','20000000000') or TermID like '76%')";
			// Meters are deleted first, because once the terminals are gone the subquery can no
			// longer find the TermIDs their meters hang on.
			Site.Sql("delete from metersetting where MeasureID like '76%' or MeterID like 'cf%' or TermID in (select TermID from terminalsetting where " + terms + ")");
			// Send rows are deleted for the same reason, while the terminals they name are still
			// there to match.
			Site.Sql("delete from terminal_send where TermID in (select TermID from terminalsetting where " + terms + ")");
			// Terminals are deleted only after the meters and send rows, so the subqueries above
			// still matched them.
			Site.Sql("delete from terminalsetting where " + terms);
			// Hosts are deleted by name, by the reserved numbers or by the fixed id 76 that Rows
			// uses.
			Site.Sql("delete from commsetting where CommName like 'cf%' or MobileNo in ('10000000000','20000000000') or CommID = '76'");
			Site.Sql("delete from meterinfo where MeterID like 'cf%'");
		}

		/// <summary>The text of a label or the value of an input.</summary>
		static string Val(Site s, string id)
		{
			// Captures the tag name and the text up to the next tag of the first element with this
			// id; a space must come before id=. The id goes into the pattern unescaped, so it must
			// hold no regex metacharacters. With no match both groups are empty, and the result is
			// an empty string.
			Match m = Regex.Match(s.Html, "<(\\w+)[^>]* id=\"" + id + "\"[^>]*>([^<]*)");
			// An input carries its value in an attribute, so the whole matched tag goes to
			// Site.Attr; any other element, such as a label, gives its inner text.
			return m.Groups[1].Value == "input" ? Site.Attr(m.Value, "value") : m.Groups[2].Value;
		}

		/// <summary>The page with its table cells' attributes left out.</summary>
		static string Cells(Site s)
		{
			// Only td tags that carry attributes match, since a space is required after td, so
			// every cell ends up as a bare <td> that assertions can match.
			return Regex.Replace(s.Html, "<td [^>]*>", "<td>");
		}

		[Fact]
		public void HostTerminalAndMeterAddedThroughTheFrames()
		{
			Clean();
			// The meter type cf_p with a value for every column of meterinfo in order; the meter
			// frame offers it in ddlallmeter further down.
			Site.Sql("insert into meterinfo values('cf_p','压力计','PT','','4-20mA','01','MPa',1.6,1,3,1,0,0.6,0.1,0.05)");
			var s = new Site();
			s.Get(D);
			// The new host's id is read back from lbCommID instead of being assumed, and it is
			// reused for the list and terminal frames.
			s.PostBack(D, "__EVENTTARGET", "btAdd");
			string comm = Val(s, "lbCommID");
			s.PostBack(D, "__EVENTTARGET", "btEdit");
			// Edit mode must come before save; a successful save answers with a script that calls
			// saved().
			s.PostBack(D, "__EVENTTARGET", "btsave", "tbCommName", "cf主机", "tbMobileNo", "13900007600", "tbSpeed", "9600", "tbCycle", "30");
			Assert.Contains("saved()", s.Html);
			s.Get(L);
			// The saved event, with the new id in hidden_comm, has the list frame redraw its
			// table, which must now show the new host.
			s.PostBack(L, "__EVENTTARGET", "saved", "hidden_comm", comm);
			Assert.Contains("<td>" + comm + "</td><td>cf主机</td>", s.Html);

			s.Get(T);
			// The terminal frame works on the host chosen through Hidden_comm, and the new DL01
			// terminal's id appears in lbtermid.
			s.PostBack(T, "__EVENTTARGET", "btbycommid", "Hidden_comm", comm);
			s.PostBack(T, "__EVENTTARGET", "is_add_back", "ddltermtype", "DL01");
			string term = Val(s, "lbtermid");
			s.PostBack(T, "__EVENTTARGET", "is_edit");
			s.PostBack(T, "__EVENTTARGET", "bt_is_save", "tbtermname", "cf测站", "tbmobileno", "13900007601", "tbaddr", "东路1号", "tbcoll", "60");
			Assert.Contains("<td>" + term + "</td><td>cf测站</td>", s.Html);

			s.Get(M);
			s.PostBack(M, "__EVENTTARGET", "btbytermid", "hidden_term", term);
			// The add button followed by the is_add_back event, both with meter type cf_p, creates
			// the meter that is then edited and renamed.
			s.PostBack(M, "btAdd", "新增", "ddlallmeter", "cf_p");
			s.PostBack(M, "__EVENTTARGET", "is_add_back", "ddlallmeter", "cf_p");
			s.PostBack(M, "__EVENTTARGET", "is_edit");
			s.PostBack(M, "__EVENTTARGET", "bt_is_save", "tbmeasurename", "cf东路压力");
			s.PostBack(M, "__EVENTTARGET", "btbytermid");
			// The new point must appear under the terminal id followed by 01.
			Assert.Contains("<td>" + term + "01</td><td>cf东路压力</td>", s.Html);
			Clean();
		}

		/// <summary>Host 76 with terminal 7600 (meters 760001 on port 01, 760002 on 02) and terminal 7601.</summary>
		static void Rows()
		{
			Clean();
			Site.Sql("insert into commsetting(CommID,CommName,MobileNo) values('76','cf主机','13900007600')");
			// Both terminals belong to host 76, and 7600 shares the host's mobile number, which a
			// later test tries to give to 7601.
			Site.Sql("insert into terminalsetting(TermID,TermName,Type,CommID,MobileNo,ServiceCentre,InstallDate,InstallAddr,I_Anol,I_Digi,"
				+ "CollCycle,SaveCycle,SendCycle,N_VoltAlert,N_VoltClose,TransType,RegionID) values"
				+ "('7600','cf甲','DL01','76','13900007600','13800100500',now(),'东路',4,4,60,15,60,11.5,10.5,0,1),"
				+ "('7601','cf乙','DL01','76','13900007601','13800100500',now(),'西路',4,4,60,15,60,11.5,10.5,0,1)");
			// Both meters are on 7600, on ports 01 and 02, so the port test can swap them and the
			// delete test can check that they go with their terminal.
			Site.Sql("insert into metersetting(MeasureID,MeasureName,TermID,PortID) values('760001','cf压力','7600','01'),('760002','cf流量','7600','02')");
		}

		[Fact]
		public void HostWithTerminalsIsKeptUntilTheyAreDeleted()
		{
			Rows();
			var s = new Site();
			s.Get(L);
			// The same HTML is posted from a fresh Site, so the refusal is checked for a postback
			// without s's session as well as for s itself.
			var late = new Site { Html = s.Html }; // its session ended before the post back
			late.PostBack(L, "__EVENTTARGET", "del_comm", "hidden_comm", "76");
			Assert.Contains("下有终端，不能删除", late.Html);
			s.PostBack(L, "__EVENTTARGET", "del_comm", "hidden_comm", "76");
			Assert.Contains("下有终端，不能删除", s.Html);
			// After the refusal, host 76 must still be listed.
			Assert.Contains("<td>76</td>", s.Html);

			s.Get(T);
			s.PostBack(T, "__EVENTTARGET", "btbycommid", "Hidden_comm", "76");
			foreach (string term in new[] { "7600", "7601" })
			{
				// btDisplay selects the terminal, then del_term deletes it; del_ok() in the answer
				// confirms each one.
				s.PostBack(T, "__EVENTTARGET", "btDisplay", "hidden_term", term);
				s.PostBack(T, "__EVENTTARGET", "del_term");
				Assert.Contains("del_ok()", s.Html);
			}
			s.Get(M);
			s.PostBack(M, "__EVENTTARGET", "btbytermid", "hidden_term", "7600");
			Assert.DoesNotContain("760001", s.Html); // the terminal's meters went with it

			s.Get(L);
			// With no terminals left, the same delete succeeds: the page answers down_del() and
			// row 76 disappears.
			s.PostBack(L, "__EVENTTARGET", "del_comm", "hidden_comm", "76");
			Assert.Contains("down_del()", s.Html);
			Assert.DoesNotContain("<td>76</td>", s.Html);
		}

		[Fact]
		public void UsedMobileNumberAndRepeatedPortsAreRefused()
		{
			Rows();
			// Region 760 is deleted first, in case a stopped run left it, then given to 7601 so
			// the page has a stored region to preselect.
			Site.Sql("delete from region where ID=760");
			Site.Sql("insert into region(ID,Name,SRC) values(760,'cf区','shmap.gif')");
			Site.Sql("update terminalsetting set RegionID=760 where TermID='7601'");
			var s = new Site();
			s.Get(T);
			s.PostBack(T, "__EVENTTARGET", "btbycommid", "Hidden_comm", "76");
			s.PostBack(T, "__EVENTTARGET", "btDisplay", "hidden_term", "7600");
			// ddlRegion 1 is posted along with the display, yet the page must mark the stored
			// region 760 as selected.
			s.PostBack(T, "__EVENTTARGET", "btDisplay", "hidden_term", "7601", "ddlRegion", "1");
			Assert.Contains("selected=\"selected\" value=\"760\"", s.Html);
			s.PostBack(T, "__EVENTTARGET", "is_edit");
			// Terminal 7600 already uses this number, and the save must fail with the database
			// message.
			s.PostBack(T, "__EVENTTARGET", "bt_is_save", "tbmobileno", "13900007600");
			Assert.Contains("数据库未能修改", s.Html);
			// With a free number, a send cycle of 10 is refused.
			s.PostBack(T, "__EVENTTARGET", "bt_is_save", "tbmobileno", "13900007602", "tbsend", "10");
			Assert.Contains("上报周期错误", s.Html);
			// Every time is refused: 2500 has hour 25, 0960 has minute 60, and 12 has two digits
			// instead of four.
			foreach (string time in new[] { "2500", "0960", "12" })
			{
				s.PostBack(T, "__EVENTTARGET", "bt_is_save", "tbsend", "60", "tbopen1", time);
				Assert.Contains("第一次开机时间格式", s.Html);
			}
			// Blank analog and digital counts and a blank send cycle are accepted; the query below
			// shows that they are stored as 0.
			s.PostBack(T, "__EVENTTARGET", "bt_is_save", "tbopen1", "2359", "tbanol", "", "tbdigi", "", "tbsend", ""); // may be empty
			Assert.Contains("new_add_term('7601')", s.Html);
			// concat_ws joins the four columns with spaces, so a single scalar compares them all.
			Assert.Equal("0 0 0 2359", Site.Sql("select concat_ws(' ',I_Anol,I_Digi,SendCycle,OpenTime1) from terminalsetting where TermID='7601'"));
			Site.Sql("delete from region where ID=760");

			s.Get(M);
			s.PostBack(M, "__EVENTTARGET", "btbytermid", "hidden_term", "7600");
			s.PostBack(M, "__EVENTTARGET", "edit_port_back");
			// In the port grid, rows ctl01 and ctl02 are 760001 and 760002; giving both port 01 is
			// refused.
			s.PostBack(M, "__EVENTTARGET", "save_port", "dgPort$ctl01$ddlport", "01", "dgPort$ctl02$ddlport", "01");
			Assert.Contains("端口号不能重复", s.Html);
			s.PostBack(M, "__EVENTTARGET", "save_port", "dgPort$ctl01$ddlport", "02", "dgPort$ctl02$ddlport", "01");
			s.PostBack(M, "__EVENTTARGET", "btbytermid");
			// Only the port grid and what follows it are searched, so that selects earlier in the
			// page cannot satisfy the pattern.
			string ports = s.Html.Substring(s.Html.IndexOf("id=\"dgPort\""));
			// (.|\n)* spans line breaks, and the fixed order of the four parts ties each selected
			// port to its meter.
			Assert.Matches("760001(.|\\n)*selected=\"selected\" value=\"02\"(.|\\n)*760002(.|\\n)*selected=\"selected\" value=\"01\"", ports); // swapped
			Clean();
		}

		[Fact]
		public void SettingAddsAHostWithATerminalThatTheQueryFinds()
		{
			Clean();
			var s = new Site();
			s.Get("system/Setting.aspx?type=top");
			s.PostBack("system/Setting.aspx", "btAddComm", "确认增加", "tbCommNum", "2");
			// The fields are named after the grid rows, dgComm$ctlNN followed by a cell control;
			// both hosts are saved in one postback.
			s.PostBack("system/Setting.aspx", "btSaveComm", "保存", "dgComm$ctl01$ctl00", "cf主机", "dgComm$ctl01$ctl01", "13900007600",
				"dgComm$ctl02$ctl00", "cf主机二", "dgComm$ctl02$ctl01", "13900007609"); // the second row is an alternating item
			Assert.Contains("cf主机二", s.Html);
			s.PostBack("system/Setting.aspx", "__EVENTTARGET", "dgComm$ctl01$ctl07"); // 增加终端
			s.PostBack("system/Setting.aspx", "btAddLog", "确认增加", "tbLogNum", "2", "ddlLogType", "DL01");
			s.PostBack("system/Setting.aspx", "btSaveLog", "保存", "dgTerm$ctl01$ctl00", "cf测站", "dgTerm$ctl01$ctl01", "东路", "dgTerm$ctl01$ctl02", "13900007601",
				"dgTerm$ctl02$ctl00", "cf测站二", "dgTerm$ctl02$ctl01", "西路", "dgTerm$ctl02$ctl02", "13900007602");
			// The terminal ids are taken from their MeterDetails links, since they are assigned
			// when saved; exactly two must appear.
			MatchCollection terms = Regex.Matches(s.Html, "MeterDetails.aspx\\?TermID=(\\d+)");
			Assert.Equal(2, terms.Count);
			string a = "system/MeterDetails.aspx?TermID=" + terms[0].Groups[1].Value, b = "system/MeterDetails.aspx?TermID=" + terms[1].Groups[1].Value;
			// @p0 and @p1 take the two ids passed after the statement, giving each new terminal
			// one meter.
			Site.Sql("insert into metersetting(MeasureID,MeasureName,TermID,PortID) values('760001','cf甲压力',@p0,'01'),('760101','cf乙压力',@p1,'01')",
				terms[0].Groups[1].Value, terms[1].Groups[1].Value);
			string pageA = s.Get(a);
			s.Get(b); // the second terminal in another tab
			// Putting pageA back into s.Html after b was fetched makes the next postback come from
			// a page that was not the last one served, as from a second tab.
			s.Html = pageA;
			s.PostBack(a, "__EVENTTARGET", "dgMeter$ctl01$ctl00"); // 修改
			// The edit must show terminal a's meter even though b was opened more recently.
			Assert.Equal("760001", Val(s, "lbMeaID"));
			s.Get("system/Setting.aspx?type=top"); // the top link clears the terminal table
			s.Html = pageA;
			s.PostBack(a, "btBack", "返回");
			s.Get("system/Setting.aspx");
			s.PostBack("system/Setting.aspx", "btBacktoComm", "返回通讯主机配置");
			// After the terminal table has been cleared, going back through a and then to the host
			// list must still answer 200.
			Assert.Equal(HttpStatusCode.OK, s.Last.StatusCode);

			s.Get("system/inquery.aspx");
			s.PostBack("system/inquery.aspx", "__EVENTTARGET", "ddpQuery", "ddpQuery", "Term");
			s.PostBack("system/inquery.aspx", "btQuery", "查询", "ddpQuery", "Term", "tbName", "cf测");
			// The query redirects; the part of Location from system/ on is fetched to reach the
			// result page.
			s.Get(s.Location.Substring(s.Location.IndexOf("system/")));
			// For the first terminal the last cell only has to hold two digits.
			Assert.Matches("cf测站</td><td>DL01</td><td>13900007601</td><td>东路</td><td>\\d\\d</td>", Cells(s));
			Assert.Contains("cf测站二</td><td>DL01</td><td>13900007602</td><td>西路</td>", Cells(s));
			Clean();
		}

		[Fact]
		public void QueryPagesKeepHostsWithTerminalsAndRefuseARepeatedDataType()
		{
			Rows();
			Site.Sql("insert into meterinfo values('cf_p','压力计','PT','','4-20mA','01','MPa',1.6,1,3,1,0,0.6,0.1,0.05)");
			var s = new Site();
			s.Get("system/inquery.aspx");
			// The query for id 76 is made before query_comm.aspx is fetched on its own.
			s.PostBack("system/inquery.aspx", "btQuery", "查询", "tbID", "76");
			const string Q = "system/query_comm.aspx";
			s.Get(Q);
			s.PostBack(Q, "__EVENTTARGET", "dgComm$ctl01$ctl00"); // 修改
			s.PostBack(Q, "btDel", "删除");
			// The host still has terminals, so the delete from the edit form is refused.
			Assert.Contains("通讯主机下有终端，不能删除", s.Html);
			s.PostBack(Q, "btSave", "保存", "tbName", "cf主机二");
			Assert.Contains("<td>76</td><td>cf主机二</td>", s.Html);
			Assert.Equal("", Site.Sql("select Note from commsetting where CommID='76'")); // the empty note left as it was
			s.PostBack(Q, "__EVENTTARGET", "dgComm$ctl01$ctl00");
			// Blank speed and cycle are accepted on save.
			s.PostBack(Q, "btSave", "保存", "tbSpeed", "", "tbCycle", "");
			Assert.Contains("修改成功", s.Html);

			const string QM = "system/query_meter.aspx?TermID=7601";
			s.Get(QM);
			s.PostBack(QM, "btAdd", "增加", "ddptype", "cf_p", "ddpdatatype", "01");
			// The first add under 7601 gives 760101 with data type 01; its name joins the
			// terminal's name cf乙 with the type's name.
			Assert.Contains("<td>760101</td><td>cf乙压力计</td><td>cf_p</td><td>01</td><td>01</td>", Cells(s));
			s.PostBack(QM, "btAdd", "增加", "ddptype", "cf_p", "ddpdatatype", "01");
			// A second meter with the same type and data type 01 on this terminal is refused.
			Assert.Contains("该数据类型已经存在", s.Html);
			s.PostBack(QM, "btAdd", "增加", "ddptype", "cf_p", "ddpdatatype", "02");
			// Data type 02 is accepted and takes the next id, 760102.
			Assert.Contains("<td>760102</td><td>cf乙压力计</td><td>cf_p</td><td>02</td><td>02</td>", Cells(s));
			Clean();
		}

		[Fact]
		public void ConfigPortSavesAPortAndGoesBackToTheTerminals()
		{
			Rows();
			var s = new Site();
			const string Q = "system/query_term.aspx?CommID=76", P = "system/config_port.aspx?TermID=7600";
			s.Get(Q);
			s.PostBack(Q, "__EVENTTARGET", "dgTerm$ctl01$ctl02"); // 端口设置 of 7600
			// The link redirects to the port page of 7600.
			Assert.EndsWith("config_port.aspx?TermID=7600", s.Location);
			s.Get(P);
			Assert.Contains("<td>760002</td><td>cf流量</td>", Cells(s));
			// ctl02 is the grid row of 760002, the second meter, and its port is set to 03.
			s.PostBack(P, "btSave", "保存", "dgPort$ctl02$tbPort", "03");
			Assert.Contains("保存成功", s.Html);
			s.Get(P);
			// The page is loaded again, so the 03 checked is the stored value and not the posted
			// one.
			Assert.Matches("760002</td><td>cf流量</td><td><input [^>]*value=\"03\"", Cells(s));
			s.PostBack(P, "btBack", "返回");
			// Back returns to the terminal list of host 76.
			Assert.EndsWith("query_term.aspx?CommID=76", s.Location);
			Clean();
		}
	}
}
