using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Ixnetra.News.Entities;
using Ixnetra.Remoter;
using Ixnetra.Remoter.Interception;
using Xunit;

namespace NewsService.Tests
{
	public class ServiceTests
	{
		static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		[Fact]
		public void StartedServiceKeepsAFolderAndRethrowsServerErrors()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "start-web.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));
			int port = FreePort();
			ProcessStartInfo psi = new ProcessStartInfo("bash", "./start-web.sh service");
			psi.WorkingDirectory = root;
			psi.UseShellExecute = false;
			psi.EnvironmentVariables["NEWS_SERVICE_PORT"] = port.ToString();
			psi.EnvironmentVariables["NEWS_SERVICE_FCGI_PORT"] = FreePort().ToString();
			psi.EnvironmentVariables["NEWS_OLAP_PORT"] = FreePort().ToString();
			Process web = Process.Start(psi);
			try
			{
				AppSettings.SetHttpServer("http://127.0.0.1:" + port);
				Folder root1 = null;
				for (int i = 0; root1 == null; i++)
				{
					try { root1 = (Folder)Rules.Call("SystemReportStorage.GetFolder", "/"); }
					catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
				}

				Folder f = new Folder();
				f.Name = "service test " + Guid.NewGuid();
				f.Parent = root1.id;
				Rules.Call("SystemReportStorage.SaveFolder", f);
				Folder back = (Folder)Rules.Call("SystemReportStorage.GetFolder", f.id);
				Assert.Equal(f.Name, back.Name);
				Rules.Call("SystemReportStorage.DeleteFolder", back);
				Assert.DoesNotContain(((Folder[])Rules.Call("SystemReportStorage.GetFolders", "/")), x => x.Name == f.Name);

				Assert.ThrowsAny<Exception>(() => Rules.Call("SystemOptions.GetTemplate", "../secret"));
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
