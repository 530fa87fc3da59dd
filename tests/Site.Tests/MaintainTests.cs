/*
 * Works the maintenance pages for measuring points (newMeasureSetting and MeasureSetting) and for
 * users and their module rights (sysmaintain). Row finds a grid row's DataGrid1$ctlNN prefix by
 * its text, paging the grid if needed, and Click posts the event target that prefix plus a suffix
 * names, with any edit fields. Points and Users remove the 75xxxx points and mt_ accounts of
 * earlier runs, and Points also seeds meters 750001 and 750002 for the add form to offer.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace DataCheck.Tests
{
	/// <summary>Measuring-point master data, users and rights.</summary>
	public class MaintainTests
	{
		const string MS = "maintain/MeasureSetting.aspx", NM = "maintain/newMeasureSetting.aspx", SM = "maintain/sysmaintain.aspx";

		/// <summary>Clicks a link button of the grid (its postback target).</summary>
		static string Click(Site s, string path, string target, params string[] nv) =>
			s.PostBack(path, [.. nv, "__EVENTTARGET", target, "__EVENTARGUMENT", ""]);

		/// <summary>The control prefix (DataGrid1$ctlNN) of the grid row showing text, turning the pages until it is found.</summary>
		static string Row(Site s, string path, string text)
		{
			// page starts at 2 because the first pass searches the page already shown; each later
			// pass follows the link to the next page number.
			for (int page = 2; ; page++)
			{
				foreach (var tr in s.Html.Split("<tr"))
					if (tr.Contains("<td>" + text + "</td>"))
						return Regex.Match(tr, @"DataGrid1\$ctl\d+").Value;
				// The pager link is found by its number in the HTML-encoded postback script; with
				// no such link the text is not in the grid, and the assertion fails.
				var pager = Regex.Match(s.Html, @"(DataGrid1\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">" + page + "</a>");
				Assert.True(pager.Success, text + " not in the grid");
				Click(s, path, pager.Groups[1].Value);
			}
		}

		static void Points()
		{
			// Each _ matches one character, so only ids made of 75 and four more characters are
			// removed.
			Site.Sql("delete from measuresetting where MeasureID like '75____'");
			Site.Sql("delete from metersetting where MeasureID like '75____'");
			Site.Sql("insert into metersetting(MeterID,TermID,MeasureID,MeasureName) values('750001','7500','750001','mt点'),('750002','7500','750002','mt点')");
		}

		static void Users()
		{
			// The backslash makes _ literal, so only accounts starting with mt_ are removed.
			Site.Sql("delete from dc_mapping where account like 'mt\\_%'");
			Site.Sql("delete from dc_userinfo where account like 'mt\\_%'");
		}

		[Fact]
		public void AddEditAndDeleteAMeasuringPoint()
		{
			Points();
			var s = new Site().LogIn();
			s.Post(NM, "ddpMeasureID", "750001", "tbmeaName", "mt测点", "tbGroupID", "1", "tbAddress", "人民路1号", "tbx", "120", "tby", "-45", "Button1", "确定");
			Assert.Contains("MeasureSetting.aspx", s.Location);
			s.Get(MS);
			// The negative coordinate -45 is stored and listed as it was entered.
			Assert.Contains("<td>人民路1号</td><td>120</td><td>-45</td>", s.Html);
			var r = Row(s, MS, "750001");
			Click(s, MS, r + "$ctl00");
			// The first ctl00 opens the row for editing, and the same target posted with boxes
			// ctl03 to ctl07 saves them.
			Click(s, MS, r + "$ctl00", r + "$ctl03", "mt改名", r + "$ctl04", "2", r + "$ctl05", "新地址", r + "$ctl06", "7", r + "$ctl07", "8");
			Assert.Contains("<td>750001</td><td>mt改名</td><td>2</td><td>新地址</td><td>7</td><td>8</td>", s.Html);
			Click(s, MS, r + "$ctl01");
			Assert.Contains("back();", s.Html); // the page asks to confirm, then posts back through tbdopostback
			// The tbdopostback value a is the confirmed answer; b, used in a later test, leaves
			// the row in place.
			s.PostBack(MS, "__EVENTTARGET", "tbdopostback", "tbdopostback", "a");
			s.Post(MS, "tbMeaID", "750001", "btQuery", "查询");
			Assert.DoesNotContain("<td>750001</td>", s.Html);
		}

		[Fact]
		public void RefusesDuplicateIdBadQueryAndBadCoordinates()
		{
			Points();
			Site.Sql("insert into measuresetting(MeasureID,MeasureName,GroupID) values('750001','mt一','1')");
			var s = new Site().LogIn();
			s.Post(NM, "ddpMeasureID", "750001", "tbmeaName", "mt重复", "tbGroupID", "1", "tbx", "0", "tby", "0", "Button1", "确定");
			Assert.Contains("alert('错误：检测量编号已存在')", s.Html);
			s.Post(NM, "ddpMeasureID", "750002", "tbmeaName", "mt空", "tbGroupID", "1", "tbx", "", "tby", "0", "Button1", "确定");
			Assert.Null(Site.Sql("select MeasureID from measuresetting where MeasureID='750002'")); // a blank coordinate is refused, not saved as 0
			s.Post(MS, "tbMeaID", "75000G", "btQuery", "查询");
			// An id containing a letter is refused as a query condition.
			Assert.Contains("alert('查询条件出错')", s.Html);
			// Eleven more points named mt页 push 750020 past the first grid page.
			Site.Sql("insert into measuresetting(MeasureID,MeasureName,GroupID) values('750010','mt页','1'),('750011','mt页','1'),('750012','mt页','1'),('750013','mt页','1'),('750014','mt页','1'),('750015','mt页','1'),('750016','mt页','1'),('750017','mt页','1'),('750018','mt页','1'),('750019','mt页','1'),('750020','mt页','1')");
			s.Post(MS, "tbMeaName", "mt页", "btQuery", "查询");
			Row(s, MS, "750020"); // on page 2
			s.PostBack(MS, "tbMeaID", "750001", "btQuery", "查询"); // one page only
			var r = Row(s, MS, "750001");
			Click(s, MS, r + "$ctl00");
			Click(s, MS, r + "$ctl00", r + "$ctl06", "40000", r + "$ctl07", "0");
			// 40000 exceeds the Int16 maximum of 32767.
			Assert.Contains("GPS坐标X输入不正确", s.Html); // beyond Int16
			Click(s, MS, r + "$ctl00", r + "$ctl06", "40");
			Assert.Equal("", Site.Sql("select Address from measuresetting where MeasureID='750001'")); // the empty address left as it was
			s.Post(MS, "tbMeaID", "750001", "btQuery", "查询");
			// After the refusal, 40 is saved and the refused 40000 must not appear.
			Assert.DoesNotContain("<td>40000</td>", s.Html);
		}

		[Fact]
		public void DeleteTakesTheClickedRowOnlyWhenConfirmedAndNotWhileEditing()
		{
			Points();
			Site.Sql("insert into measuresetting(MeasureID,MeasureName,GroupID) values('750001','mt点','1'),('750002','mt点','1')");
			var s = new Site().LogIn();
			s.Post(MS, "tbMeaName", "mt点", "btQuery", "查询");
			string a = Row(s, MS, "750001"), b = Row(s, MS, "750002");
			Click(s, MS, a + "$ctl00");
			Click(s, MS, a + "$ctl00"); // 更新 as it is
			// Updating without changes shows the whole search again.
			Assert.Contains("<td>750002</td>", s.Html); // the search shown again, not the edited row alone
			Click(s, MS, a + "$ctl00");
			Click(s, MS, a + "$ctl02"); // 删除 beside 更新/取消
			// While the row is being edited, delete must not ask for confirmation.
			Assert.DoesNotContain("back();", s.Html);
			Click(s, MS, a + "$ctl01"); // 取消
			Click(s, MS, b + "$ctl01");
			// An unconfirmed delete keeps 750002.
			s.PostBack(MS, "__EVENTTARGET", "tbdopostback", "tbdopostback", "b"); // not confirmed
			Assert.Contains("<td>750002</td>", s.Html);
			Click(s, MS, b + "$ctl01");
			s.PostBack(MS, "__EVENTTARGET", "tbdopostback", "tbdopostback", "a");
			Assert.Contains("<td>750001</td>", s.Html); // the last search shown again
			Assert.DoesNotContain("<td>750002</td>", s.Html);
		}

		/// <summary>Fills the grid's new row and grants module 15, then saves it.</summary>
		static void NewUser(Site s, string account, string pws)
		{
			s.Post(SM, "btnew", "新增用户");
			// The new row's prefix comes from the name of its first edit box, ctl03.
			var r = Regex.Match(s.Html, @"name=""(DataGrid1\$ctl\d+)\$ctl03""").Groups[1].Value;
			string[] row = [r + "$ctl03", "mt测试员", r + "$ctl04", account, r + "$ctl05", pws];
			// Module 15 is moved into lbselected with the row's fields posted too, so the typed
			// values are not lost.
			s.PostBack(SM, [.. row, "lbAllItem", "15", "tbAdd", "添加 >>"]);
			Assert.Matches("id=\"lbselected\"[^>]*>\\s*<option value=\"15\">", s.Html);
			// The row's ctl00 saves it, with the fields sent once more.
			Click(s, SM, r + "$ctl00", row);
		}

		[Fact]
		public void NewAccountWithARightSeesThatModuleOnly()
		{
			Users();
			NewUser(new Site().LogIn(), "mt_user", "mtpw");
			var u = new Site().LogIn("mt_user", "mtpw");
			u.Get("top.aspx");
			Assert.Contains("id=\"a15\"", u.Html);
			Assert.DoesNotContain("id=\"a16\"", u.Html);
		}

		[Fact]
		public void RefusesTakenAccountAndLongPassword()
		{
			Users();
			var s = new Site().LogIn();
			s.Post(SM, "btnew", "新增用户");
			// Saving with every box blank is refused before any account check.
			Click(s, SM, Regex.Match(s.Html, @"name=""(DataGrid1\$ctl\d+)\$ctl03""").Groups[1].Value + "$ctl00"); // 更新 with the boxes left blank
			Assert.Contains("错误：用户名输入不正确", s.Html);
			NewUser(s, "admin", "x");
			Assert.Contains("账户名已存在", s.Html);
			NewUser(s, "mt_long", "12345678901");
			// An 11-character password is refused and, as checked below, not saved.
			Assert.Contains("alert('错误：密码长度", s.Html);
			s.Get(SM);
			Assert.DoesNotContain("mt_long", s.Html);
		}

		[Fact]
		public void EditRenamesTheAccountWithItsRightsAndDeleteRemovesIt()
		{
			Users();
			var o = new Site().LogIn(); // a second administrator, whose page was opened before mt_a came
			o.Get(SM);
			Site.Sql("insert into dc_userinfo(UserName,Account,PWS) values('mt甲','mt_a','pa')");
			Site.Sql("insert into dc_mapping(account,ID) values('mt_a',16),('mt_a',15)");
			var s = new Site().LogIn();
			s.Get(SM);
			var r = Row(s, SM, "mt_a");
			Assert.DoesNotContain("<td>pa</td>", s.Html); // no password in the list
			// o adds a row to its older page between s loading the page and s clicking edit.
			o.PostBack(SM, "btnew", "新增用户");
			Click(s, SM, r + "$ctl00");
			Assert.Contains("value=\"mt_a\"", s.Html); // its own row to edit, not one of the other page
			// Rights inserted as 16 then 15 are listed as 15 then 16.
			Assert.Matches("id=\"lbselected\"[^>]*>\\s*<option value=\"15\">测点维护</option>\\s*<option value=\"16\">用户权限</option>", s.Html);
			string[] row = [r + "$ctl03", "mt甲", r + "$ctl04", "mt_b", r + "$ctl05", "pb"];
			// Right 16 is removed with the new account and password posted, and the row is then
			// saved.
			s.PostBack(SM, [.. row, "lbselected", "16", "tbDel", "<< 删除"]);
			Click(s, SM, r + "$ctl00", row);
			Assert.Contains("default.aspx", new Site().LogIn("mt_b", "pb").Location);
			// After the rename the old account and password no longer log in.
			Assert.DoesNotContain("default.aspx", new Site().LogIn("mt_a", "pa").Location);
			var u = new Site().LogIn("mt_b", "pb");
			u.Get("top.aspx");
			Assert.Contains("id=\"a15\"", u.Html);
			Assert.DoesNotContain("id=\"a16\"", u.Html);

			s.Get(SM);
			Click(s, SM, Row(s, SM, "mt_b") + "$ctl02");
			Assert.DoesNotContain("<td>mt_b</td>", s.Html);
			// Deleting the row also ends the renamed account's login.
			Assert.DoesNotContain("default.aspx", new Site().LogIn("mt_b", "pb").Location);
		}
	}
}
