extern alias control;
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

namespace Ixnetra.News.Editor.Tests
{
	[CollectionDefinition("Editor")]
	public class EditorCollection { }

	/// <summary>
	/// The service started as the README does (./start-web.sh service on free ports), a common folder for
	/// the tests' reports (saved as the admin's first visit saves its root folder), and the client
	/// downloaded from the service into a temporary folder as NewsControl downloads it.
	/// </summary>
	public class EditorService : IDisposable
	{
		/// <summary>What Deployment.GetClientVersion would answer were its licence check passed.</summary>
		public static readonly string[] VersionInfo = { "1.0", "ES", "0", "test" };
		public string Address;
		public string ClientFolder;
		/// <summary>The OLAP stand-in started with the service (host:port).</summary>
		public string Olap;
		public Folder TestFolder;
		protected string Tree;
		/// <summary>The service's client download folder (006 Deployment reads it).</summary>
		public string Install { get { return Path.Combine(Tree, "005_Ixnetra/web/Install"); } }
		Process web;

		public EditorService()
		{
			Tree = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(Tree, "start-web.sh")))
				Tree = Path.GetDirectoryName(Tree.TrimEnd('/'));
		}

		static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		/// <summary>Done on first use, so a subclass may change the tree first.</summary>
		public void Start()
		{
			if (web != null)
			{
				AppSettings.SetHttpServer(Address);
				return;
			}
			int port = FreePort();
			ProcessStartInfo psi = new ProcessStartInfo("bash", "./start-web.sh service");
			psi.WorkingDirectory = Tree;
			psi.UseShellExecute = false;
			psi.EnvironmentVariables["NEWS_SERVICE_PORT"] = port.ToString();
			psi.EnvironmentVariables["NEWS_SERVICE_FCGI_PORT"] = FreePort().ToString();
			Olap = "127.0.0.1:" + (psi.EnvironmentVariables["NEWS_OLAP_PORT"] = FreePort().ToString());
			web = Process.Start(psi);
			Address = "http://127.0.0.1:" + port;
			AppSettings.SetHttpServer(Address);
			Folder root = null;
			for (int i = 0; root == null; i++)
			{
				try { root = (Folder)Rules.Call("SystemReportStorage.GetFolder", "/"); }
				catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
			}
			Folder folder = new Folder();
			folder.Name = "Editor tests " + Guid.NewGuid().ToString("N").Substring(0, 8);
			folder.Parent = root.id;
			Rules.Call("SystemReportStorage.SaveFolder", folder);
			TestFolder = (Folder)Rules.Call("SystemReportStorage.GetFolder", "/" + folder.Name);

			ClientFolder = Path.Combine(Path.GetTempPath(), "news-client-" + Guid.NewGuid().ToString("N"));
			new control::Ixnetra.News.GetVersionPartToFolder().Get(ClientFolder, VersionInfo, null);
			// the editor the tests name is the one downloaded (StartNews loads it from here too)
			System.Reflection.Assembly.LoadFrom(ClientFolder + @"\Ixnetra.News.Client.dll");
		}

		public virtual void Dispose()
		{
			if (web == null)
				return;
			try
			{
				AppSettings.SetHttpServer(Address);
				foreach (Report r in (Report[])Rules.Call("SystemReportStorage.GetReports", TestFolder))
					Rules.Call("SystemReportStorage.DeleteReport", r);
				Rules.Call("SystemReportStorage.DeleteFolder", TestFolder);
			}
			finally
			{
				// SIGTERM lets start-web.sh stop nginx, fastcgi-mono-server4 and the OLAP stand-in itself
				Process.Start("kill", "-TERM " + web.Id).WaitForExit();
				web.WaitForExit(10000);
				Directory.Delete(ClientFolder, true);
			}
		}
	}

	/// <summary>
	/// The service as it runs for authenticated users: a copy of the app whose Web.Config turns on Mono's
	/// Basic authentication module (users in users.xml) and the personal folders, as the README says.
	/// </summary>
	public class AuthenticatedService : EditorService
	{
		public const string User = "ana", Password = "ana-pw";

		public AuthenticatedService()
		{
			string tree = Path.Combine(Path.GetTempPath(), "news-auth-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(tree, "005_Ixnetra"));
			File.Copy(Path.Combine(Tree, "start-web.sh"), Path.Combine(tree, "start-web.sh"));
			Process.Start("cp", "-a '" + Path.Combine(Tree, "005_Ixnetra/web") + "' '" + Path.Combine(tree, "005_Ixnetra") + "'").WaitForExit();
			Process.Start("ln", "-s '" + Path.Combine(Tree, "stubs") + "' '" + Path.Combine(tree, "stubs") + "'").WaitForExit();
			string web = Path.Combine(tree, "005_Ixnetra/web");
			if (Directory.Exists(Path.Combine(web, "storage")))
				Directory.Delete(Path.Combine(web, "storage"), true);
			string config = File.ReadAllText(Path.Combine(web, "Web.Config"))
				.Replace("\"CanReadInPersonalFolders\" value=\"NO\"", "\"CanReadInPersonalFolders\" value=\"YES\"")
				.Replace("\"CanWriteInPersonalFolders\" value=\"NO\"", "\"CanWriteInPersonalFolders\" value=\"YES\"")
				.Replace("  </appSettings>", "    <add key=\"Authentication\" value=\"Basic\" />\n    <add key=\"Basic.Realm\" value=\"NEWS\" />\n    <add key=\"Basic.Users\" value=\"users.xml\" />\n  </appSettings>")
				.Replace("    <customErrors mode=\"Off\" />", "    <customErrors mode=\"Off\" />\n    <authentication mode=\"None\" />\n    <httpModules>\n      <add name=\"BasicAuthentication\" type=\"Mono.Http.Modules.BasicAuthenticationModule, Mono.Http, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756\" />\n    </httpModules>");
			File.WriteAllText(Path.Combine(web, "Web.Config"), config);
			File.WriteAllText(Path.Combine(web, "users.xml"), "<users>\n  <user name=\"" + User + "\" password=\"" + Password + "\" />\n</users>\n");
			Tree = tree;
			// the credentials the editor sends, as StartNews hands the control's on to it (SetCredentials)
			WebCredentials credentials = new WebCredentials("WWW");
			credentials.autenticationType = AuthenticationType.Basic;
			credentials.username = User;
			credentials.password = Password;
			ClientProxy.SetCredentials(credentials);
		}

		public override void Dispose()
		{
			try { base.Dispose(); }
			finally
			{
				ClientProxy.SetCredentials(new WebCredentials("WWW"));
				Directory.Delete(Tree, true);
			}
		}
	}
}
