/*
 * Runs every folder and report operation against both the shared system storage and the per-user
 * storage. The two take the same call names behind a different prefix, so each Theory passes the
 * prefix in. Every test builds its own tree under a randomly named top folder, because the
 * fixture's storage lives for the whole collection and other tests' items stay in it. Paths are
 * slash-separated strings from '/'. The helpers reduce answers to name arrays so assertions
 * compare plain strings.
 */
using System;
using System.IO;
using System.Linq;
using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>Folders and reports in system storage (shared) and user storage (under the user's folder).</summary>
	[Collection("Server")]
	public class ReportStorageTests
	{
		readonly Service service;

		public ReportStorageTests(Service service)
		{
			this.service = service;
		}

		/// <summary>
		/// The 'N' format has no dashes, so "F" plus eight hex digits makes a short name with no
		/// path characters.
		/// </summary>
		static string Unique()
		{
			return "F" + Guid.NewGuid().ToString("N").Substring(0, 8);
		}

		/// <summary>A new folder under the path; returns the new folder's path.</summary>
		string NewFolder(string storage, string path, string name)
		{
			Folder folder = new Folder();
			folder.Name = name;
			service.Go(storage + ".SaveFolder", folder, path);
			// Builds the child path without a doubled slash: ('/', 'X') gives '/X' and ('/X', 'A')
			// gives '/X/A'.
			return path.TrimEnd('/') + "/" + name;
		}

		void NewReport(string storage, string path, string name, byte[] blob)
		{
			Report report = new Report();
			report.Name = name;
			ReportContent content = new ReportContent();
			content.Blob = blob;
			service.Go(storage + ".SaveReport", report, content, path);
		}

		string[] Reports(string storage, string path)
		{
			return ((Report[])service.Go(storage + ".GetReports", path)).Select(r => r.Name).ToArray();
		}

		string[] Folders(string storage, string path)
		{
			return ((Folder[])service.Go(storage + ".GetFolders", path)).Select(f => f.Name).ToArray();
		}

		[Theory]
		[InlineData("SystemReportStorage")]
		[InlineData("UserReportStorage")]
		public void SaveListAndGetFolderAndReport(string storage)
		{
			string top = Unique();
			string path = NewFolder(storage, "/", top);
			// bigger than the 10 KB limit: the call goes deflated both ways
			byte[] blob = new byte[30000];
			// The fixed seed gives the same 30000 bytes on every run, above the 10240 bytes at
			// which Service deflates the request.
			new Random(1).NextBytes(blob);
			NewReport(storage, path, "Sales", blob);

			Assert.Contains(top, Folders(storage, "/"));
			Assert.Equal(new[] { "Sales" }, Reports(storage, path));
			Assert.Empty((Report[])service.Go(storage + ".GetReports", path, 5, 10));  // a page past the last report
			Folder folder = (Folder)service.Go(storage + ".GetFolder", path);
			Assert.True((bool)service.Go(storage + ".ExistsReport", folder, "Sales"));
			Report report = (Report)service.Go(storage + ".GetReport", folder, "Sales");
			// The creator is Service.User because Go runs every call as that account.
			Assert.Equal(Service.User, report.UserCreated);
			// The full path has no leading slash: a report Sales in '/F12345678' gives
			// 'F12345678/Sales'.
			Assert.Equal(path.Substring(1) + "/Sales", service.Go(storage + ".GetReportFullPath", report.id));
			BaseStorageElement[] both = (BaseStorageElement[])service.Go(storage + ".GetReportAndContent", folder, "Sales");
			// The second element of the pair is the content, and its id equals the report's
			// ChildId, the link from a report to its content.
			Assert.Equal(report.ChildId, both[1].id);
			Assert.Equal(blob, ((ReportContent)service.Go(storage + ".GetReportContent", path, "Sales")).Blob);
		}

		[Theory]
		[InlineData("SystemReportStorage")]
		[InlineData("UserReportStorage")]
		public void RenameMoveCopyAndDeleteReport(string storage)
		{
			string top = NewFolder(storage, "/", Unique());
			string a = NewFolder(storage, top, "A");
			string b = NewFolder(storage, top, "B");
			NewReport(storage, a, "Draft", new byte[] { 1, 2, 3 });

			// RenameReport takes the folder path, the old name and the new name.
			service.Go(storage + ".RenameReport", a, "Draft", "Final");
			Assert.Equal(new[] { "Final" }, Reports(storage, a));
			service.Go(storage + ".MoveReport", a, "Final", b);
			Assert.Empty(Reports(storage, a));
			Assert.Equal(new[] { "Final" }, Reports(storage, b));
			// the copy takes the new name and its own content: deleting it leaves the original whole
			service.Go(storage + ".CopyReport", b, "Final", a, "Copy");
			Assert.Equal(new[] { "Copy" }, Reports(storage, a));
			Assert.Equal(new byte[] { 1, 2, 3 }, ((ReportContent)service.Go(storage + ".GetReportContent", a, "Copy")).Blob);
			service.Go(storage + ".DeleteReport", a, "Copy");
			Assert.Equal(new byte[] { 1, 2, 3 }, ((ReportContent)service.Go(storage + ".GetReportContent", b, "Final")).Blob);
			Folder folderB = (Folder)service.Go(storage + ".GetFolder", b);
			// DeleteReport, like GetReport and ExistsReport, also takes a Folder object in place
			// of a path.
			service.Go(storage + ".DeleteReport", folderB, "Final");
			Assert.Empty(Reports(storage, b));
			Assert.False((bool)service.Go(storage + ".ExistsReport", b, "Final"));
		}

		[Theory]
		[InlineData("SystemReportStorage")]
		[InlineData("UserReportStorage")]
		public void RenameMoveCopyAndDeleteFolder(string storage)
		{
			string top = NewFolder(storage, "/", Unique());
			string a = NewFolder(storage, top, "A");
			string b = NewFolder(storage, top, "B");
			NewFolder(storage, a, "Sub");
			NewReport(storage, a + "/Sub", "Q1", new byte[] { 7 });

			service.Go(storage + ".RenameFolder", a, "C");
			// GetFolders gives no order the test relies on, so the names are sorted before
			// comparing.
			Assert.Equal(new[] { "B", "C" }, Folders(storage, top).OrderBy(n => n).ToArray());
			// The move carries the whole subtree, so Sub and its report Q1 are found under the new
			// parent.
			service.Go(storage + ".MoveFolder", top + "/C", b);
			Assert.Equal(new[] { "B" }, Folders(storage, top));
			Assert.Equal(new[] { "Q1" }, Reports(storage, b + "/C/Sub"));
			// Copying leaves the source in place, so Q1 exists under both trees.
			service.Go(storage + ".CopyFolder", b + "/C", top);
			Assert.Equal(new[] { "Q1" }, Reports(storage, top + "/C/Sub"));
			Assert.Equal(new[] { "Q1" }, Reports(storage, b + "/C/Sub"));
			// Deleting B removes its subtree. The missing path then raises FileNotFoundException,
			// which Service.GoAs rethrows from the deserialized answer.
			service.Go(storage + ".DeleteFolder", b);
			Assert.Equal(new[] { "C" }, Folders(storage, top));
			Assert.Throws<FileNotFoundException>(() => service.Go(storage + ".GetFolder", b + "/C"));
			// asking for a missing folder creates nothing
			Assert.False((bool)service.Go(storage + ".ExistsFolder", top + "/Missing"));
			Assert.Equal(new[] { "C" }, Folders(storage, top));
		}
	}
}
