/*
 * Drives the options, recent/top list and credential calls through the shared Service fixture.
 * Each call is serialized and run as Service.User, unless GoAs names another account. The options
 * test checks that system options are seen by every account while user options belong to one
 * account. The list test saves two real reports so the lists hold report ids, then deletes one to
 * see it leave both lists. The fixture and its storage folder last for the whole Server
 * collection, so names carry a random prefix.
 */
using System;
using System.Linq;
using Ixnetra.News.Entities;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>System and user options, the recent and top report lists, saved credentials.</summary>
	[Collection("Server")]
	public class OptionsTests
	{
		readonly Service service;

		public OptionsTests(Service service)
		{
			this.service = service;
		}

		[Fact]
		public void SystemAndUserOptions()
		{
			// The second SetOption on the same path and key replaces the first, so the read gives
			// mm, and another account reads that same system value.
			service.Go("SystemOptions.SetOption", "/Page", "units", "cm");
			service.Go("SystemOptions.SetOption", "/Page", "units", "mm");
			Assert.Equal("mm", ((ValuePair)service.Go("SystemOptions.GetOption", "/Page", "units")).Value);
			Assert.Equal("mm", ((ValuePair)service.GoAs(@"DOMAIN\bob", "SystemOptions.GetOption", "/Page", "units")).Value);

			service.Go("UserOptions.SetOption", "/Page", "units", "in");
			// The user value is stored apart from the system value set above; alice reads in while
			// the system option still holds mm.
			Assert.Equal("in", ((ValuePair)service.Go("UserOptions.GetOption", "/Page", "units")).Value);
			// each user has their own
			Assert.Null(service.GoAs(@"DOMAIN\bob", "UserOptions.GetOption", "/Page", "units"));
			// A key that was never set comes back as null, not as an error.
			Assert.Null(service.Go("SystemOptions.GetOption", "/Page", "none"));
		}

		/// <summary>
		/// Saves a one-byte report in the system root and reads it back by name, because only the
		/// stored Report carries the id the list calls take.
		/// </summary>
		Report SaveReport(string name)
		{
			Report report = new Report();
			report.Name = name;
			ReportContent content = new ReportContent();
			content.Blob = new byte[] { 1 };
			service.Go("SystemReportStorage.SaveReport", report, content, "/");
			return (Report)service.Go("SystemReportStorage.GetReport", "/", name);
		}

		[Fact]
		public void RecentAndTopReports()
		{
			// A fresh account name per run gives a recent list that starts empty, even though the
			// storage is shared.
			string prefix = Guid.NewGuid().ToString("N").Substring(0, 6);
			Report a = SaveReport(prefix + "A"), b = SaveReport(prefix + "B");
			string user = @"DOMAIN\recent" + prefix;

			service.GoAs(user, "UserOptions.AddRecent", a.id);
			service.GoAs(user, "UserOptions.AddRecent", b.id);
			service.GoAs(user, "UserOptions.AddRecent", a.id);
			// listed once each, the last modified first
			Assert.Equal(new[] { b.id, a.id }, ((Report[])service.GoAs(user, "UserOptions.GetRecent", 1, 10)).Select(r => r.id).ToArray());

			// Clearing first drops entries left by other runs. AddTop takes either a Report or its
			// id, and adding b twice still lists it once.
			service.Go("SystemOptions.ClearTop");
			service.Go("SystemOptions.AddTop", a);
			service.Go("SystemOptions.AddTop", b.id);
			service.Go("SystemOptions.AddTop", b.id);
			Assert.Equal(new[] { b.id, a.id }, ((Report[])service.Go("SystemOptions.GetTop")).Select(r => r.id).ToArray());

			// a deleted report drops out of both lists
			service.Go("SystemReportStorage.DeleteReport", "/", b.Name);
			Assert.Equal(new[] { a.id }, ((Report[])service.GoAs(user, "UserOptions.GetRecent")).Select(r => r.id).ToArray());
			Assert.Equal(new[] { a.id }, ((Report[])service.Go("SystemOptions.GetTop")).Select(r => r.id).ToArray());
		}

		[Fact]
		public void SaveAndResetCredential()
		{
			// The stored credential is keyed by provider, server and the cube's first constructor
			// argument, tab-separated, which is the key read back under /Credentials.
			OlapCube cube = new OlapCube("Foodmart", "Sales");
			cube.Server = new OlapServer();
			cube.Server.Provider = "XMLA";
			cube.Server.Server = "olap.example";
			string key = "XMLA\tolap.example\tFoodmart";

			service.Go("UserCredentials.SaveCredential", cube, "carol", "secret");
			// The partial credential gives the username with an empty password, while the full one
			// in the user options still holds it.
			Credential partial = (Credential)service.Go("UserCredentials.GetPartialCredential", cube);
			Assert.Equal("carol", partial.Username);
			Assert.Equal("", partial.Password);
			Assert.Equal("secret", ((Credential)((ValuePair)service.Go("UserOptions.GetOption", "/Credentials", key)).Value).Password);

			// Reset keeps the username and blanks only the password.
			service.Go("UserCredentials.ResetCredential", cube);
			Credential stored = (Credential)((ValuePair)service.Go("UserOptions.GetOption", "/Credentials", key)).Value;
			Assert.Equal("carol", stored.Username);
			Assert.Equal("", stored.Password);
		}
	}
}
