/*
 * Starts the service through start-web.sh on free loopback ports and talks to it over the remote
 * call path. It waits until a folder lookup answers. It then saves, reads back and deletes a
 * report with a large blob, and expects a template path that climbs out to come back as an
 * exception. It also checks that the download pages redirect. The process is stopped in finally,
 * so a failed assert still shuts it down.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;
using Ixnetra.Remoter;
using Ixnetra.Remoter.Interception;
using Xunit;

namespace NewsService.Tests
{
	public class ServiceTests
	{
		/// <summary>
		/// The listener is stopped at once and only the port number is kept.
		/// </summary>
		static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		[Fact]
		public void StartedServiceKeepsAReportAndRethrowsServerErrors()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			// Walks up from the test binaries to the first ancestor folder that holds
			// start-web.sh.
			while (!File.Exists(Path.Combine(root, "start-web.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));
			int port = FreePort();
			ProcessStartInfo psi = new ProcessStartInfo("bash", "./start-web.sh service");
			psi.WorkingDirectory = root;
			psi.UseShellExecute = false;
			// The web, FastCGI and OLAP listeners each get their own free port through these
			// variables.
			psi.EnvironmentVariables["NEWS_SERVICE_PORT"] = port.ToString();
			psi.EnvironmentVariables["NEWS_SERVICE_FCGI_PORT"] = FreePort().ToString();
			psi.EnvironmentVariables["NEWS_OLAP_PORT"] = FreePort().ToString();
			Process web = Process.Start(psi);
			try
			{
				AppSettings.SetHttpServer("http://127.0.0.1:" + port);
				Folder root1 = null;
				// Retries once a second while the service starts. After 121 failed attempts it
				// rethrows the last error.
				for (int i = 0; root1 == null; i++)
				{
					try { root1 = (Folder)Rules.Call("SystemReportStorage.GetFolder", "/"); }
					catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
				}

				// a large content travels compressed both ways
				Report r = new Report();
				r.Name = "service test " + Guid.NewGuid();
				ReportContent c = new ReportContent();
				c.Blob = new byte[100000];
				// A Random seeded with 1 fills the same 100000 bytes on every run.
				new Random(1).NextBytes(c.Blob);
				Rules.Call("SystemReportStorage.SaveReport", r, c, root1.id);
				// The answer holds the report at index 0 and its content at index 1.
				BaseStorageElement[] back = (BaseStorageElement[])Rules.Call("SystemReportStorage.GetReportAndContent", "/", r.Name);
				Assert.Equal(c.Blob, ((ReportContent)back[1]).Blob);
				Rules.Call("SystemReportStorage.DeleteReport", (Report)back[0]);
				Assert.DoesNotContain((Report[])Rules.Call("SystemReportStorage.GetReports", "/"), x => x.Name == r.Name);

				// A template name that climbs out with ../ must come back as an exception from the
				// server.
				Assert.ThrowsAny<Exception>(() => Rules.Call("SystemOptions.GetTemplate", "../secret"));

				// without a local installer the download pages send the browser to the public download pages
				foreach (string page in new[] { "DownloadFramework.aspx", "DownloadIE.aspx" })
				{
					HttpWebRequest request = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:" + port + "/" + page);
					// Redirects are not followed, so the 302 status and its Location header can be
					// checked.
					request.AllowAutoRedirect = false;
					using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
					{
						Assert.Equal(HttpStatusCode.Found, response.StatusCode);
						Assert.StartsWith("https://", response.Headers["Location"]);
					}
				}
			}
			finally
			{
				// SIGTERM lets start-web.sh stop nginx, fastcgi-mono-server4 and the OLAP stand-in itself
				Process.Start("kill", "-TERM " + web.Id).WaitForExit();
				web.WaitForExit(10000);
			}
		}
	}
}
