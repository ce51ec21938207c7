/*
 * Tests the client download into a folder, and the control's install check, against the
 * DeploymentServer fixture. Each test sets the fixture's Files to the name and byte pairs the
 * download should deliver. The constructor points remote calls at the fixture.
 */
using System;
using System.IO;
using System.Net;
using Ixnetra.News;
using Ixnetra.Remoter.Interception;
using Xunit;

namespace NewsControl.Tests
{
	public class NewsControlTests : IClassFixture<DeploymentServer>
	{
		readonly DeploymentServer server;

		public NewsControlTests(DeploymentServer server)
		{
			this.server = server;
			AppSettings.SetHttpServer(server.HttpServer);
		}

		static string NewFolder()
		{
			return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
		}

		[Fact]
		public void Get_replaces_the_client_folder_with_the_server_files_and_stamps_the_version()
		{
			string folder = NewFolder();
			Directory.CreateDirectory(folder);
			File.WriteAllText(Path.Combine(folder, "old.dll"), "old");
			File.Copy(typeof(Assert).Assembly.Location, Path.Combine(folder, "Ixnetra.News.Client.dll"));
			server.Files = new object[] { "Ixnetra.News.Client.dll", new byte[] { 1, 2, 3 }, "news.resource.dat", new byte[] { 4 } };

			// The last version part is what version.dat must hold afterwards.
			new GetVersionPartToFolder().Get(folder, new string[] { "1.0", "client", "4", "20240101" }, null);

			Assert.Equal(new byte[] { 1, 2, 3 }, File.ReadAllBytes(folder + @"\Ixnetra.News.Client.dll"));
			Assert.Equal(new byte[] { 4 }, File.ReadAllBytes(folder + @"\news.resource.dat"));
			Assert.Equal("20240101", File.ReadAllText(folder + @"\version.dat"));
			Assert.False(File.Exists(Path.Combine(folder, "old.dll")));
			Directory.Delete(folder, true);
		}

		[Fact]
		public void Get_refuses_a_file_name_that_leaves_the_client_folder()
		{
			string folder = NewFolder();
			// A name starting with ..\ would resolve outside the client folder, so Get must refuse
			// it with exactly this message.
			server.Files = new object[] { @"..\outside.dll", new byte[] { 1 } };

			Exception ex = Assert.Throws<Exception>(() => new GetVersionPartToFolder().Get(folder, new string[] { "1.0", "client", "1", "1" }, null));

			Assert.Equal(@"Invalid file name: ..\outside.dll", ex.Message);
			// The folder is never created by the test, so this delete relies on Get having created
			// it before it refused the file.
			Directory.Delete(folder, true);
		}

		[Fact]
		public void CheckDownloadAndInstall_without_a_service_throws_the_connection_error()
		{
			News.NewsControl control = new News.NewsControl();
			control.Server = "http://127.0.0.1:1/NewsService";
			try
			{
				// Nothing is expected to listen on loopback port 1. The failure must surface as a
				// WebException and leave Loaded at "false".
				Assert.Throws<WebException>(() => control.CheckDownloadAndInstall());
				Assert.Equal("false", control.Loaded);
			}
			finally
			{
				// The fixture's address is restored for the later tests, in case the control
				// changed where remote calls go.
				AppSettings.SetHttpServer(server.HttpServer);
			}
		}
	}
}
