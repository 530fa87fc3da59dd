/*
 * Checks login and its redirects, the frameset, and the module links of top.aspx for admin and for
 * an account w2 that is recreated with modules 13 and 16 only.
 */
using Xunit;

namespace DataCheck.Tests
{
	public class LoginMenuTests
	{
		[Fact]
		public void RightPasswordReachesTheFramesWrongOneStaysOnLogin()
		{
			var s = new Site();
			s.Get("default.aspx");
			Assert.Contains("login.aspx", s.Location);
			// Both a GET and an empty postback without a logged-in account end at login.aspx.
			s.PostBack("default.aspx", "__EVENTTARGET", ""); // a postback without a logged-in account
			Assert.Contains("login.aspx", s.Location);

			s.LogIn("admin", "wrong");
			// A wrong password gives a 200 answer with the login form again instead of a redirect.
			Assert.Equal(200, (int)s.Last.StatusCode);
			Assert.Contains("name=\"pwd\"", s.Html);

			s.LogIn();
			Assert.Contains("default.aspx", s.Location);
			s.Get("default.aspx");
			Assert.Contains("top.aspx", s.Html);
			Assert.Contains("name=\"main\"", s.Html);
		}

		[Fact]
		public void LogInFromTheAddress()
		{
			var s = new Site();
			s.Get("login.aspx?account=admin&pwd=admin&type=2");
			Assert.Contains("default.aspx", s.Location);
			s.Get("top.aspx");
			Assert.Contains("changeiframe(15)", s.Html); // type 2 opens the first maintenance module
		}

		[Fact]
		public void MenuShowsOnlyTheAccountsModules()
		{
			// The mappings are deleted before the account, then both are inserted fresh, so w2 has
			// exactly modules 13 and 16.
			Site.Sql("delete from dc_mapping where account='w2'");
			Site.Sql("delete from dc_userinfo where account='w2'");
			Site.Sql("insert into dc_userinfo(account,pws) values('w2','pw')");
			Site.Sql("insert into dc_mapping(account,ID) values('w2',13),('w2',16)");
			var s = new Site().LogIn("w2", "pw");
			s.Get("top.aspx");
			Assert.Contains("id=\"a13\"", s.Html);
			Assert.Contains("id=\"a16\"", s.Html);
			Assert.DoesNotContain("id=\"a1\"", s.Html);
			Assert.DoesNotContain("id=\"a15\"", s.Html);
			Assert.Contains("changeiframe(13)", s.Html); // the first module it may use opens
		}

		[Fact]
		public void TopWithoutSessionGoesToLogin()
		{
			var s = new Site();
			s.Get("top.aspx");
			// Without a session the page answers with a script that opens login.aspx in the whole
			// window.
			Assert.Contains("window.open('login.aspx','_top')", s.Html);
		}
	}
}
