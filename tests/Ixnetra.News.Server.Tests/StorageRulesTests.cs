/*
 * Checks the fixed points the storage code depends on. These are the root folder ids, one root per
 * account under a common parent, the file layout in the storage folder, the refusal messages for
 * clashing moves and copies, and what lookups of missing items give back. Server exceptions reach
 * the test as thrown exceptions because Service.GoAs rethrows a deserialized Exception.
 * Assert.Throws therefore sees the server's own type and message.
 */
using System;
using System.IO;
using Ixnetra.News.Entities;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>The rules the storage jobs rest on.</summary>
	[Collection("Server")]
	public class StorageRulesTests
	{
		readonly Service service;

		public StorageRulesTests(Service service)
		{
			this.service = service;
		}

		static string Unique()
		{
			return "R" + Guid.NewGuid().ToString("N").Substring(0, 8);
		}

		[Fact]
		public void RootFoldersHaveFixedIdsAndEachUserHasOwnRoot()
		{
			Folder system = (Folder)service.Go("SystemReportStorage.GetFolder", "/");
			// The system root has a fixed id and no parent, shown by Guid.Empty.
			Assert.Equal(new Guid("00000000-0000-0000-0000-000000000001"), system.id);
			Assert.Equal(Guid.Empty, system.Parent);

			Folder alice = (Folder)service.Go("UserReportStorage.GetFolder", "/");
			Folder bob = (Folder)service.GoAs(@"DOMAIN\bob", "UserReportStorage.GetFolder", "/");
			// An account's root is named after it with the backslash turned into a dot
			// (DOMAIN\alice gives DOMAIN.alice). Every account's root hangs under the same parent,
			// which has a fixed id.
			Assert.Equal("DOMAIN.alice", alice.Name);
			Assert.Equal(new Guid("00000000-0000-0000-0000-000000000002"), alice.Parent);
			Assert.Equal(alice.Parent, bob.Parent);
			Assert.NotEqual(alice.id, bob.id);
			// GetFolderType gives 1 for the system root and 2 for an account's root.
			Assert.Equal(1, service.Go("SystemReportStorage.GetFolderType", system.id));
			Assert.Equal(2, service.Go("UserReportStorage.GetFolderType", alice.id));
		}

		[Fact]
		public void ReportContentIsStoredInItsOwnFile()
		{
			string name = Unique();
			Report report = new Report();
			report.Name = name;
			ReportContent content = new ReportContent();
			content.Blob = new byte[] { 5, 6 };
			service.Go("SystemReportStorage.SaveReport", report, content, "/");

			Guid child = ((Report)service.Go("SystemReportStorage.GetReport", "/", name)).ChildId;
			// Each content gets its own file under ReportContent, named by the report's ChildId in
			// braces, while all reports share Report.dat and no single content file is written.
			Assert.True(File.Exists(Path.Combine(service.Storage, "ReportContent/{" + child + "}.dat")));
			Assert.True(File.Exists(Path.Combine(service.Storage, "Report.dat")));
			Assert.False(File.Exists(Path.Combine(service.Storage, "ReportContent.dat")));
		}

		[Fact]
		public void NameClashesAreRefused()
		{
			Folder top = new Folder();
			top.Name = Unique();
			service.Go("SystemReportStorage.SaveFolder", top, "/");
			Folder sub = new Folder();
			sub.Name = "Sub";
			service.Go("SystemReportStorage.SaveFolder", sub, "/" + top.Name);
			Report report = new Report();
			report.Name = "Q1";
			ReportContent content = new ReportContent();
			service.Go("SystemReportStorage.SaveReport", report, content, "/" + top.Name);

			// A copy into the same folder is refused even under a different name.
			Assert.Equal("Report cannot copy into itself", Assert.Throws<Exception>(() => service.Go("SystemReportStorage.CopyReport", "/" + top.Name, "Q1", "/" + top.Name, "Q2")).Message);
			// A folder cannot be copied or moved into its own subfolder, nor moved onto itself.
			Assert.Equal("Cannot copy a folder into a subfolder of itself.", Assert.Throws<Exception>(() => service.Go("SystemReportStorage.CopyFolder", "/" + top.Name, "/" + top.Name + "/Sub")).Message);
			Assert.Equal("Cannot move a folder into itself or a subfolder of itself.", Assert.Throws<Exception>(() => service.Go("SystemReportStorage.MoveFolder", "/" + top.Name, "/" + top.Name + "/Sub")).Message);
			Assert.Equal("Cannot move a folder into itself or a subfolder of itself.", Assert.Throws<Exception>(() => service.Go("SystemReportStorage.MoveFolder", "/" + top.Name, "/" + top.Name)).Message);
			Folder rootless = new Folder();
			rootless.Name = Unique();
			// SaveFolder called without a path argument is refused.
			Assert.Equal("Missing folder location.", Assert.Throws<Exception>(() => service.Go("SystemReportStorage.SaveFolder", rootless)).Message);
		}

		[Fact]
		public void MissingItems()
		{
			// Missing items differ by call: a report by name throws FileNotFoundException, and a
			// folder by unknown Guid gives null. ExistsReport gives false, and provider and server
			// lookups give null.
			Assert.Equal("Report not found.", Assert.Throws<FileNotFoundException>(() => service.Go("SystemReportStorage.GetReport", "/", "no such report")).Message);
			Assert.Throws<FileNotFoundException>(() => service.Go("UserReportStorage.GetReports", "/no such folder"));
			Assert.Null(service.Go("SystemReportStorage.GetFolder", Guid.NewGuid()));
			Assert.False((bool)service.Go("SystemReportStorage.ExistsReport", "/", "no such report"));
			Assert.Null(service.Go("OlapProviders.GetProvider", "no such provider"));
			Assert.Null(service.Go("OlapServers.GetServer", Guid.NewGuid()));
		}
	}
}
