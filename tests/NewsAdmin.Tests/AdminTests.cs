/*
 * Drives the admin site's WebForms pages through a Browser on the shared Site fixture, filling and
 * posting forms the way a user would. Rendered text is compared with the resource strings from Tx.
 * Browser.Post always posts the form of the page loaded last, so each post follows a Get of its
 * own page. Server records stay in the site's storage between tests. For that reason, each test
 * that adds a server gives it a random alias and deletes it again, most of them in a finally
 * block.
 */
using System;
using System.Text.RegularExpressions;
using Ixnetra.News.Resources;
using Xunit;

namespace NewsAdmin.Tests
{
	[Collection("Site")]
	public class AdminTests
	{
		private readonly Site site;
		private readonly Browser browser;

		public AdminTests(Site site)
		{
			this.site = site;
			browser = new Browser(site);
		}

		/// <summary>
		/// The alias is "T" followed by the first eight hex digits of a new GUID, for example
		/// "T3f2a9c01". This keeps it apart from aliases left by other tests or earlier runs.
		/// </summary>
		private static string NewAlias()
		{
			return "T" + Guid.NewGuid().ToString("N").Substring(0, 8);
		}

		/// <summary>Posts the server form of Servers_Edit.aspx (loaded) with the button named.</summary>
		private string PostServer(string alias, string server, string description, string button)
		{
			// Each field is posted under the name the loaded page gives it, looked up through
			// Browser.Name. Posting a button's name with any value tells WebForms which click
			// handler to run, such as btnAdd or btnTestConnection.
			return browser.Post(browser.Name("txtName"), alias, browser.Name("txtDescription"), description,
				browser.Name("txtServer"), server, browser.Name("listBoxProviders"), "MS Analysis Services",
				browser.Name("txtUser"), "admin", browser.Name("txtPassword"), "secret",
				browser.Name("security"), "rEnabled", browser.Name("newcubes"), "rShowNewCubes", browser.Name(button), "x");
		}

		private void AddServer(string alias)
		{
			browser.Get("Servers_Edit.aspx?Server=");
			// Only a successful add answers with the script that sends the browser to
			// Default.aspx. A refused add shows a message instead, so this assert fails.
			Assert.Contains("this.location = 'Default.aspx'", PostServer(alias, site.OlapServer, "stand-in", "btnAdd"));
		}

		private void DeleteServer(string alias)
		{
			browser.Get("Servers.aspx?Mode=S");
			// The delete button's name depends on the page's control naming, so it is read from
			// the list page.
			string delete = Regex.Match(browser.Html, "<input type=\"image\" name=\"([^\"]+)\" onclick=\"return DeleteServers").Groups[1].Value;
			// Posting "on" under the alias's name checks that one server's box. The .x and .y
			// fields are how a browser reports a click on an image button.
			browser.Post(browser.Name(alias), "on", delete + ".x", "1", delete + ".y", "1");
		}

		[Fact]
		public void HomePageShowsTheRefusedLicenceAndCreatesTheDefaultProvider()
		{
			browser.Get("Default.aspx");
			// the licence stand-in reports no licence: 0 connections and an empty expiry (a trial)
			Assert.Equal(Tx.Get("LBL_LICENSES_INFO_TRIAL").Replace("%1", "0").Replace("%2", ""), browser.Text("lblLicenseInfo"));
			// the site template's footer and the links by their labels
			Assert.Contains(Tx.Get("LBL_COPYRIGHT_FOOTER"), browser.Html);
			Assert.Contains(">" + Tx.Get("LBL_MANAGE_SERVERS") + "</a>", browser.Html);
			// The empty server form must offer the default provider already selected, after the
			// home page visit above.
			browser.Get("Servers_Edit.aspx?Server=");
			Assert.Contains("<option selected=\"selected\" value=\"MS Analysis Services\">", browser.Html);
		}

		[Fact]
		public void ServerIsTestedAgainstTheOlapServerAddedAndListed()
		{
			string alias = NewAlias();
			browser.Get("Servers_Edit.aspx?Server=");
			PostServer(alias, site.OlapServer, "stand-in", "btnTestConnection");
			Assert.Equal(Tx.Get("LBL_CONNECTION_COMPLETED_SUCCESSFULLY"), browser.Text("messages"));
			// The finally block deletes the server even when an assert fails after btnAdd.
			try
			{
				Assert.Contains("this.location = 'Default.aspx'", PostServer(alias, site.OlapServer, "stand-in", "btnAdd"));
				browser.Get("Servers.aspx?Mode=S");
				Assert.Contains("href=\"Servers_Edit.aspx?Server=" + alias + "\">" + alias + "</a>", browser.Html);
			}
			finally
			{
				DeleteServer(alias);
			}
		}

		[Fact]
		public void ServerFormRefusesAnEmptyAliasAndAnUnreachableServer()
		{
			browser.Get("Servers_Edit.aspx?Server=");
			PostServer("", site.OlapServer, "", "btnAdd");
			// The page shows the bare key here, not its Tx text, and the test holds it to that.
			Assert.Equal("ERR_SERVER_ALIAS_FIELD", browser.Text("messages"));
			// Port 1 on loopback is expected to refuse the connection. The error text must then
			// name the address exactly as it was typed.
			PostServer(NewAlias(), "127.0.0.1:1", "", "btnTestConnection");
			Assert.Equal(Tx.Get("ERR_COULD_NOT_CONNECT").Replace("%1", "127.0.0.1:1"), browser.Text("messages"));
		}

		[Fact]
		public void ServerIsEdited()
		{
			string alias = NewAlias();
			AddServer(alias);
			try
			{
				browser.Get("Servers_Edit.aspx?Server=" + alias);
				Assert.Contains("value=\"stand-in\"", browser.Html);
				Assert.Contains("this.location = 'Default.aspx'", PostServer(alias, site.OlapServer, "edited", "btnAdd"));
				browser.Get("Servers.aspx?Mode=S");
				Assert.Equal("edited", browser.Text(alias + "_desc"));
			}
			finally
			{
				DeleteServer(alias);
			}
		}

		[Fact]
		public void ServerIsNotRenamedToTheAliasOfAnother()
		{
			string alias = NewAlias(), other = NewAlias();
			AddServer(alias);
			AddServer(other);
			try
			{
				browser.Get("Servers_Edit.aspx?Server=" + other);
				// This renames the other server to the alias that is already taken, which must be
				// refused.
				PostServer(alias, site.OlapServer, "stand-in", "btnAdd");
				Assert.Equal("ERR_EXISTS_ALIAS", browser.Text("messages"));
			}
			finally
			{
				DeleteServer(other);
				DeleteServer(alias);
			}
		}

		[Fact]
		public void CheckedServerIsDeleted()
		{
			string alias = NewAlias();
			AddServer(alias);
			DeleteServer(alias);
			Assert.Contains("this.location = 'Servers.aspx'", browser.Html);
			browser.Get("Servers.aspx?Mode=S");
			Assert.DoesNotContain(alias, browser.Html);
		}

		[Fact]
		public void CubesPageListsTheCatalogsAndCubesAndSavesTheChosenOnes()
		{
			string alias = NewAlias();
			AddServer(alias);
			try
			{
				browser.Get("Cubes_Edit.aspx");
				// Group 1 is the checkbox's full posted name, which ends in $alias/catalog/cube.
				// Group 2 is the catalog and group 3 the cube. Group 4 matches only when the box
				// is rendered checked.
				MatchCollection cubes = Regex.Matches(browser.Html, "type=\"checkbox\" name=\"([^\"]*\\$" + alias + "/([^/\"]+)/([^\"]+))\"( checked)?");
				Assert.True(cubes.Count >= 2, "the stand-in's cubes are listed");
				foreach (Match cube in cubes)
				{
					Assert.Contains(">" + cube.Groups[2].Value + "</span>", browser.Html);   // its catalog
					Assert.True(cube.Groups[4].Success, "new cubes are shown");
				}
				// keep only the first cube
				browser.Post(cubes[0].Groups[1].Value, "on", browser.Name("btnUpdate"), Tx.Get("CMD_OK"));
				// Address is the path after redirects, so saving must land back on the home page.
				Assert.Equal("/Default.aspx", browser.Address);
				browser.Get("Cubes_Edit.aspx");
				// The page is reloaded to see what was stored: only cubes[0] may come back
				// checked.
				for (int i = 0; i < cubes.Count; i++)
					Assert.Equal(i == 0, browser.Html.Contains("name=\"" + cubes[i].Groups[1].Value + "\" checked"));
			}
			finally
			{
				DeleteServer(alias);
			}
		}

		[Fact]
		public void LicenceGenerationIsRefused()
		{
			browser.Get("License_Generate.aspx");
			browser.Post(browser.Name("txtSerialNumber"), "1234-5678", browser.Name("cmdGenerate"), "x");
			// Only the prefix is checked, so any error key passes.
			Assert.StartsWith("/Show_Error.aspx?E=", browser.Address);
		}

		[Fact]
		public void LicenceActivationIsRefusedAsAnInvalidKey()
		{
			browser.Get("License_Activate.aspx");
			browser.Post(browser.Name("txtActivationNumber"), "ABCD-EFGH", browser.Name("cmdActivate"), "x");
			Assert.Equal("/Show_Error.aspx?E=ERR_LICENSE_INVALID_KEY", browser.Address);
			Assert.Contains(">" + Tx.Get("ERR_LICENSE_INVALID_KEY") + "</span>", browser.Html);
		}

		[Fact]
		public void ErrorPageShowsItsTextEncoded()
		{
			browser.Get("Show_Error.aspx?E=" + Uri.EscapeDataString("Disk \"C\" full & more"));
			// The message comes from the query string and must come back HTML-encoded, so the
			// quotes and the ampersand appear as entities.
			Assert.Contains(">Disk &quot;C&quot; full &amp; more</span>", browser.Html);
		}
	}
}
