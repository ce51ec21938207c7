/*
 * Tests for the report editor hosted in NewsControl, run against a live service that the fixtures
 * start. Each test opens a Session, which starts the downloaded editor on a form. The test clicks
 * toolbar buttons by their field names and queues answers for the report dialog before the click
 * that opens it. It then checks the control's properties, private editor fields read by
 * reflection, and server storage through Rules.Call. Tests in a class share one service and one
 * test folder, so every saved report gets a random name. PersonalFolderTests runs against the
 * authenticated service, where personal folders are on.
 */
extern alias control;
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Resources;
using Ixnetra.News.Windows.Forms;
using Ixnetra.Remoter;
using Xunit;
using SavedReport = Ixnetra.News.Entities.Report;

namespace Ixnetra.News.Editor.Tests
{
	/// <summary>
	/// Both classes are in one xUnit collection, so their tests run one after another; they set
	/// process-wide state through AppSettings.SetHttpServer and ClientProxy.SetCredentials.
	/// </summary>
	[Collection("Editor")]
	public class EditorJobsTests : IClassFixture<EditorService>
	{
		readonly EditorService service;

		public EditorJobsTests(EditorService service)
		{
			this.service = service;
			// xUnit builds a new instance for each test. Only the first Start launches the
			// service; later calls just point AppSettings back at its address.
			service.Start();
		}

		/// <summary>
		/// The test folder's name, used as the dialog path under "Common" and in full names such as
		/// "Common/&lt;Folder&gt;/&lt;name&gt;".
		/// </summary>
		string Folder { get { return service.TestFolder.Name; } }

		static string NewName()
		{
			// Six hex characters of a GUID, for example "Report 3fa85f", so reports from earlier
			// tests in the shared folder do not clash.
			return "Report " + Guid.NewGuid().ToString("N").Substring(0, 6);
		}

		/// <summary>A new report saved into the test folder through Save As and its dialog.</summary>
		string SaveNew(Session s)
		{
			string name = NewName();
			s.Click("cmdNuevo");
			// The answer is armed before the click because Save As shows its dialog modally. The
			// click returns only after the timer has opened Common/<Folder>, typed the name and
			// pressed OK.
			s.Answer(name, "Common", Folder);
			s.Click("cmdGuardarComo");
			return name;
		}

		[Fact]
		public void The_host_stops_at_the_licence_gate()
		{
			control::News.NewsControl control = new control::News.NewsControl();
			control.Server = service.Address;

			// The licence gate refuses the version, so CheckDownloadAndInstall throws with the
			// error key as its message, and Loaded stays the string "false".
			Exception e = Assert.ThrowsAny<Exception>(() => control.CheckDownloadAndInstall());

			Assert.Equal("ERR_LICENSE_EXPIRED", e.Message);
			Assert.Equal("false", control.Loaded);
		}

		[Fact]
		public void The_download_brings_the_client_folder_of_the_service_less_its_modules()
		{
			// version.dat is written by the download from VersionInfo rather than copied, so it is
			// checked separately. It must hold "test", the fourth VersionInfo entry.
			string[] downloaded = Directory.GetFiles(service.ClientFolder).Select(Path.GetFileName).Where(f => f != "version.dat").ToArray();
			foreach (string file in downloaded)
				Assert.Equal(File.ReadAllBytes(Path.Combine(service.Install, file)), File.ReadAllBytes(Path.Combine(service.ClientFolder, file)));
			Assert.Contains("Ixnetra.News.Client.dll", downloaded);
			Assert.Contains("news.resource.dat", downloaded);
			// Excel8.dll and wPDF.dll stay out of the download, yet the service still lists
			// wPDF.dll as a client component.
			Assert.DoesNotContain("Excel8.dll", downloaded);
			Assert.DoesNotContain("wPDF.dll", downloaded);
			Assert.Equal("test", File.ReadAllText(Path.Combine(service.ClientFolder, "version.dat")));
			object[] pdf = (object[])Rules.Call("Deployment.GetClientComponent", 0);
			Assert.Contains("wPDF.dll", pdf);
		}

		[Fact]
		public void The_editor_starts_with_the_server_settings_on_the_home_panel()
		{
			using (Session s = new Session(service))
			{
				Assert.Equal("true", s.App.Loaded);
				Assert.True(s.App.UserSettings.Permissions.CanWriteCommonReports);
				Assert.False(s.App.UserSettings.Permissions.CanReadPersonalReports);
				// Session.Field reads fields of any visibility, here the editor's private
				// home-panel flag.
				Assert.True((bool)Session.Field(s.App, "IsHomeVisible"));
				Assert.Equal(Tx.Get("LBL_WELCOME"), ((Control)Session.Field(s.App, "nTitulo")).Text);
				// The untitled label formatted with an empty argument gives the prefix, whatever
				// suffix the editor appends.
				Assert.StartsWith(Tx.Get("LBL_UNTITLED", ""), s.Control.Report);
			}
		}

		[Fact]
		public void New_from_the_toolbar_gives_an_untitled_report_on_the_home_panel()
		{
			using (Session s = new Session(service))
			{
				s.Click("cmdNuevo");

				Assert.False(s.App.ActiveViewPort.Content.Saved);
				Assert.StartsWith(Tx.Get("LBL_UNTITLED", ""), s.Control.Report);
				Assert.True((bool)Session.Field(s.App, "IsHomeVisible"));
			}
		}

		[Fact]
		public void Save_as_and_save_put_reports_into_common_folders_through_the_file_dialog()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);
				Assert.Equal("Common/" + Folder + "/" + name, s.Control.Report);
				// The Save that follows must update this same record (same id) without opening a
				// dialog. An unanswered dialog would be closed by the watchdog after about 20
				// ticks and show up in Unexpected.
				SavedReport saved = (SavedReport)Rules.Call("SystemReportStorage.GetReport", "/" + Folder, name);
				s.Click("cmdGuardar");
				Assert.Equal(saved.id, ((SavedReport)Rules.Call("SystemReportStorage.GetReport", "/" + Folder, name)).id);
				Assert.Empty(s.Unexpected);
			}
		}

		[Fact]
		public void Save_as_takes_no_report_at_the_top_of_common()
		{
			using (Session s = new Session(service))
			{
				string atTop = NewName();
				s.Click("cmdNuevo");
				// With only "Common" given, the Common root itself is selected, with no subfolder.
				s.Answer(atTop, "Common");
				s.Click("cmdGuardarComo");

				// Save As is refused at the top of Common. The dialog stays open after OK, Answer
				// cancels it, and the report stays untitled.
				Assert.StartsWith(Tx.Get("LBL_UNTITLED", ""), s.Control.Report);
				Assert.False((bool)Rules.Call("SystemReportStorage.ExistsReport", "/", atTop));
			}
		}

		[Fact]
		public void Open_through_the_file_dialog_shows_the_saved_report()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);
				// New first, so the check below proves that the open replaced the untitled report.
				s.Click("cmdNuevo");

				// The name now appears in the dialog's report list, so Answer selects it instead
				// of typing it.
				s.Answer(name, "Common", Folder);
				s.Click("cmdAbrir");

				Assert.Equal("Common/" + Folder + "/" + name, s.Control.Report);
				Assert.False((bool)Session.Field(s.App, "IsHomeVisible"));
				Assert.Equal(name, ((Control)Session.Field(s.App, "nTitulo")).Text);
				Assert.Empty(s.Unexpected);
			}
		}

		[Fact]
		public void The_home_panel_lists_recent_and_top_reports_and_opens_them()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);
				s.Click("cmdNuevo");

				panHome home = s.App.panHome;
				// The first recent label is the report just saved.
				LinkLabel recent = ((LinkLabel[])Session.Field(home, "RecientesLabels"))[0];
				Assert.Equal(name, recent.Text);
				SavedReport[] top = (SavedReport[])Rules.Call("SystemOptions.GetTop", 0, 4);
				// Only the first top.Length labels are compared; any labels beyond them are not
				// checked.
				Assert.Equal(top.Select(r => r.Name), ((LinkLabel[])Session.Field(home, "TopLabels")).Take(top.Length).Select(l => l.Text));

				// Calls the private link handler directly, as a click on the label would.
				Session.Invoke(home, "eLinkLabel_LinkClicked", recent, new LinkLabelLinkClickedEventArgs(recent.Links[0]));
				Assert.Equal("Common/" + Folder + "/" + name, s.Control.Report);

				// Queues No for any message box that New raises about the open report, so the
				// click does not block.
				nMessageBox.AddToAnswerQueue(DialogResult.No);
				s.Click("cmdNuevo");
				Assert.False(((Control)Session.Field(s.App, "nPanelBar")).Visible);
				// boton1 brings back the panel bar, which is hidden on the home panel. boton2
				// opens a report through the file dialog.
				Session.Invoke(home, "Boton_Clicked", Session.Field(home, "boton1"));
				Assert.True(((Control)Session.Field(s.App, "nPanelBar")).Visible);

				s.Answer(name, "Common", Folder);
				Session.Invoke(home, "Boton_Clicked", Session.Field(home, "boton2"));
				Assert.Equal("Common/" + Folder + "/" + name, s.Control.Report);
			}
		}

		[Fact]
		public void The_home_panel_lists_no_deleted_report()
		{
			using (Session s = new Session(service))
			{
				SaveNew(s);
				s.Click("cmdNuevo");
				// Every report in the test folder, including those saved by earlier tests, is
				// deleted by its full name.
				SavedReport[] deleted = (SavedReport[])Rules.Call("SystemReportStorage.GetReports", service.TestFolder);
				foreach (SavedReport r in deleted)
					s.App.cmdFile.Delete("Common/" + Folder + "/" + r.Name);
				// New again, so the labels checked below are the ones shown after the deletions.
				s.Click("cmdNuevo");

				panHome home = s.App.panHome;
				// Only visible labels count.
				LinkLabel[] listed = ((LinkLabel[])Session.Field(home, "RecientesLabels")).Concat((LinkLabel[])Session.Field(home, "TopLabels")).Where(l => l.Visible).ToArray();
				Assert.DoesNotContain(listed, l => deleted.Any(r => r.Name == l.Text));
			}
		}

		[Fact]
		public void Browse_gives_the_full_name_of_the_report_chosen()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);

				s.Answer(name, "Common", Folder);
				// BrowseReport returns the full name of the report picked in the dialog.
				Assert.Equal("Common/" + Folder + "/" + name, s.Control.BrowseReport(""));
			}
		}

		[Fact]
		public void Delete_takes_the_report_out_of_its_folder()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);

				s.App.cmdFile.Delete("Common/" + Folder + "/" + name);

				Assert.False((bool)Rules.Call("SystemReportStorage.ExistsReport", "/" + Folder, name));
			}
		}

		[Fact]
		public void A_report_exported_to_a_new_file_is_imported_back()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);
				string file = Path.Combine(Path.GetTempPath(), name + ".new");
				s.App.cmdFile.SaveAsFile(file);
				s.Click("cmdNuevo");

				// OpenFromFile reports success as true. The imported report takes its title from
				// the exported name.
				Assert.True(s.App.cmdFile.OpenFromFile(file));

				Assert.Equal(name, s.App.ActiveViewPort.Content.Title);
				Assert.False((bool)Session.Field(s.App, "IsHomeVisible"));
				File.Delete(file);
			}
		}

		[Fact]
		public void Permissions_from_the_server_hide_what_they_deny()
		{
			using (Session s = new Session(service))
			{
				// No New here: Save As runs on the startup document only to capture the dialog's
				// roots. Personal reads are off, so only Common is offered.
				s.Answer(NewName(), "Common", Folder);
				s.Click("cmdGuardarComo");
				Assert.Equal(new[] { "Common" }, s.Roots);

				// A fresh Permissions replaces the server's. The private UpdatePermissions
				// reapplies it to the toolbar: without write, Save and New are hidden; Open goes
				// only when read is denied as well.
				s.App.UserSettings.Permissions = new Permissions();
				s.App.UserSettings.Permissions.CanWriteCommonReports = false;
				s.App.UserSettings.Permissions.CanWritePersonalReports = false;
				Session.Invoke(s.App, "UpdatePermissions");
				Assert.False(((ToolBarButton)Session.Field(s.App, "cmdGuardar")).Visible);
				Assert.False(((ToolBarButton)Session.Field(s.App, "cmdNuevo")).Visible);
				Assert.True(((ToolBarButton)Session.Field(s.App, "cmdAbrir")).Visible);

				s.App.UserSettings.Permissions.CanReadCommonReports = false;
				s.App.UserSettings.Permissions.CanReadPersonalReports = false;
				Session.Invoke(s.App, "UpdatePermissions");
				Assert.False(((ToolBarButton)Session.Field(s.App, "cmdAbrir")).Visible);
			}
		}

		[Fact]
		public void Full_report_names_need_a_known_side_and_a_folder()
		{
			using (Session s = new Session(service))
			{
				Folder folder;
				string file;
				bool personal;
				// The bad names are one with no report part, one with an unknown side "Shared",
				// and one with an empty report part. Each must fail with the message formatted
				// with that name.
				foreach (string bad in new[] { "Common/" + Folder, "Shared/" + Folder + "/x", "Common/" + Folder + "/" })
					Assert.Equal(Tx.Get("ERR_INVALID_REPORT_NAME", bad), Assert.ThrowsAny<Exception>(() => s.App.cmdFile.GetFileReferenceFromFullFilename(bad, out folder, out file, out personal)).Message);

				// The side and folder match case-insensitively, while the report name is kept as
				// given.
				s.App.cmdFile.GetFileReferenceFromFullFilename("COMMON/" + Folder.ToUpper() + "/Mixed Case", out folder, out file, out personal);
				Assert.Equal(service.TestFolder.id, folder.id);
				Assert.Equal("Mixed Case", file);
				Assert.False(personal);
			}
		}

		[Fact]
		public void The_downloaded_editor_filters_a_view_through_the_win32_stand_in()
		{
			OlapProvider provider = new OlapProvider();
			provider.Name = "XMLA " + NewName();
			provider.Type = "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders";
			provider.QueryGenType = "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX";
			provider.ConnectionTemplate = "Data Source={$SERVER};Initial Catalog={$CATALOG};User Id={$USER};Password={$PASSWORD}";
			Rules.Call("OlapProviders.AddProvider", provider);
			OlapServer server = new OlapServer();
			server.Name = "Stand-in " + NewName();
			server.Server = service.Olap;
			server.Provider = provider.Name;
			Rules.Call("OlapServers.AddServer", server);
			// Reads the server back from the list to get the stored record with its cubes filled
			// in.
			server = ((OlapServer[])Rules.Call("OlapServers.GetServers")).Single(x => x.Name == server.Name);
			Rules.Call("UserCredentials.SaveCredential", server.Cubes.Single(c => c.CubeName == "Sales"), "reader", "pw");
			try
			{
				using (Session s = new Session(service))
				{
					s.App.cmdPivot.InsertView(server.Name + "/Foodmart/Sales", false);
					// its query asks user32 (IsWindowEnabled) from the downloaded client, which carries no dllmap
					s.App.cmdPivot.Filter(TextEncoding.Encode("[Product].[Drinks]"));

					// Each exported row is joined with "|", with null cells as empty text; for
					// example, the cells Sales, 750 and 912 become "Sales|750|912".
					string[] table = s.App.ActiveViewPort.Content.ActivePivotTable.GetCellsToExport().Select(r => string.Join("|", r.Select(c => c == null ? "" : c.Value))).ToArray();
					Assert.Equal(new[] { "Geography:|All Geography|Product:|Drinks", "", "|2004|2005", "Sales|750|912" }, table.Take(4));
					Assert.Empty(s.Unexpected);
				}
			}
			finally
			{
				Rules.Call("OlapServers.RemoveServer", server);
				Rules.Call("OlapProviders.RemoveProvider", provider);
			}
		}

		[Fact]
		public void The_host_surface_drives_the_started_editor()
		{
			using (Session s = new Session(service))
			{
				string name = SaveNew(s);
				s.Click("cmdNuevo");
				// Setting Report opens the named report in the editor.
				s.Control.Report = "Common/" + Folder + "/" + name;
				Assert.Equal("Common/" + Folder + "/" + name, s.Control.Report);

				string copy = "Common/" + Folder + "/" + name + " copy";
				// SaveAs writes a copy, Echo fills ScriptResults, Delete removes the copy again,
				// and the unknown last command must be reported in ScriptErrors.
				s.Control.Script = "SaveAs '" + copy + "'\nEcho 'saved'\nDelete '" + copy + "'\nFrobnicate 1";
				Assert.Equal("SaveAs '" + copy + "'\nEcho 'saved'\nDelete '" + copy + "'\nFrobnicate 1", s.Control.Script);
				s.Control.Run();
				Assert.StartsWith("saved", s.Control.ScriptResults);
				Assert.Contains("ERR_EXECUTION_INVALID_COMMAND", s.Control.ScriptErrors);
				Assert.False((bool)Rules.Call("SystemReportStorage.ExistsReport", "/" + Folder, name + " copy"));
				// GetConsole hands back the same object on every call.
				Assert.Same(s.Control.GetConsole(), s.Control.GetConsole());

				// The host properties take the strings "yes" and "no".
				s.Control.Toolbar = "no";
				Assert.False(((Control)Session.Field(s.App, "panPreContenedorToolbar")).Visible);
				s.Control.AllowOpen = "no";
				Assert.False(((ToolBarButton)Session.Field(s.App, "cmdAbrir")).Visible);
				s.Control.TitleBar = "no";
				Assert.False(((Control)Session.Field(s.App, "nTitulo")).Visible);
				// Each property must read back what was set. The loop leaves every one at "yes",
				// so Open is visible again afterwards.
				foreach (string p in new[] { "Toolbar", "Panels", "TitleBar", "AllowSave", "AllowSaveAs", "AllowNew", "AllowOpen" })
				{
					typeof(control::News.NewsControl).GetProperty(p).SetValue(s.Control, "no", null);
					Assert.Equal("no", typeof(control::News.NewsControl).GetProperty(p).GetValue(s.Control, null));
					typeof(control::News.NewsControl).GetProperty(p).SetValue(s.Control, "yes", null);
					Assert.Equal("yes", typeof(control::News.NewsControl).GetProperty(p).GetValue(s.Control, null));
				}
				Assert.True(((ToolBarButton)Session.Field(s.App, "cmdAbrir")).Visible);
			}
		}
	}

	[Collection("Editor")]
	public class PersonalFolderTests : IClassFixture<AuthenticatedService>
	{
		readonly AuthenticatedService service;

		/// <summary>
		/// The constructor does not start the service; Session's constructor calls Start.
		/// </summary>
		public PersonalFolderTests(AuthenticatedService service)
		{
			this.service = service;
		}

		[Fact]
		public void An_authenticated_user_saves_into_and_opens_from_personal_folders()
		{
			using (Session s = new Session(service))
			{
				// The server reports the Basic user whose credentials the fixture set.
				Assert.Equal(AuthenticatedService.User, s.App.UserSettings.Permissions.AuthenticatedUser);
				s.Click("cmdNuevo");
				// With only "Personal" given, the report is saved at the top of the personal root,
				// which Common refuses.
				s.Answer("Mine", "Personal");
				s.Click("cmdGuardarComo");
				Assert.Empty(s.Unexpected);
				Assert.Equal(new[] { "Common", "Personal" }, s.Roots);
				Assert.Equal("Personal/Mine", s.Control.Report);
				// The authenticated copy starts with its storage folder deleted, so the user's
				// root holds just this report and the common top holds none.
				Assert.Equal("Mine", ((SavedReport[])Rules.Call("UserReportStorage.GetReports", "/")).Single().Name);
				Assert.Empty((SavedReport[])Rules.Call("SystemReportStorage.GetReports", "/"));

				s.Click("cmdNuevo");
				s.Answer("Mine", "Personal");
				s.Click("cmdAbrir");
				Assert.Equal("Personal/Mine", s.Control.Report);
				Assert.Empty(s.Unexpected);
			}
		}
	}
}
