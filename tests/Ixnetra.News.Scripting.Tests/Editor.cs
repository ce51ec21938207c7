using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Ixnetra.News.Editor;
using Ixnetra.News.Entities;
using Ixnetra.Remoter;
using Ixnetra.Remoter.Interception;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Ixnetra.News.Scripting.Tests
{
	/// <summary>
	/// The service started as the README does (./start-web.sh service, with the OLAP stand-in, on free
	/// ports), an OLAP server record for the stand-in and a report folder, and the editor created as
	/// NewsControl.StartNews creates it after the download, in a Form on a UI thread of its own (the
	/// tests call it through Invoke). The report "Sales by year" (years by country, sales) is made by a
	/// script. The script console's feature is not set here: a test that needs it adds it.
	/// </summary>
	public class Editor : IDisposable
	{
		public const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
		public readonly string ServerName;
		public readonly string FolderName;
		public readonly string Files;
		public global::News.NewsControl Control;
		public ApplicationEditor App;
		readonly Process web;
		Form form;

		static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		public Editor()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "start-web.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));
			int port = FreePort(), olapPort = FreePort();
			ProcessStartInfo psi = new ProcessStartInfo("bash", "./start-web.sh service");
			psi.WorkingDirectory = root;
			psi.UseShellExecute = false;
			psi.EnvironmentVariables["NEWS_SERVICE_PORT"] = port.ToString();
			psi.EnvironmentVariables["NEWS_SERVICE_FCGI_PORT"] = FreePort().ToString();
			psi.EnvironmentVariables["NEWS_OLAP_PORT"] = olapPort.ToString();
			web = Process.Start(psi);
			string suffix = Guid.NewGuid().ToString("N").Substring(0, 8);
			Files = Path.Combine(Path.GetTempPath(), "scripts" + suffix) + "/";
			// the client keeps its cookie jar (the service's anonymous user) in the user's profile
			// folder; this editor gets one of its own, apart from other clients on this machine
			Environment.SetEnvironmentVariable("XDG_DATA_HOME", Files + "profile");
			string http = "http://127.0.0.1:" + port;
			AppSettings.SetHttpServer(http);
			for (int i = 0; ; i++)
			{
				try { Rules.Call("SystemReportStorage.GetFolder", "/"); break; }
				catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
			}

			OlapProvider provider = new OlapProvider();
			provider.Name = "XMLA" + suffix;
			provider.Type = "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders";
			provider.QueryGenType = "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX";
			provider.ConnectionTemplate = "Data Source={$SERVER};Initial Catalog={$CATALOG};User Id={$USER};Password={$PASSWORD}";
			Rules.Call("OlapProviders.AddProvider", provider);
			OlapServer server = new OlapServer();
			ServerName = server.Name = "Olap" + suffix;
			server.Server = "127.0.0.1:" + olapPort;
			server.Provider = provider.Name;
			Rules.Call("OlapServers.AddServer", server);
			Folder folder = new Folder();
			FolderName = folder.Name = "scripts" + suffix;
			Rules.Call("SystemReportStorage.SaveFolder", folder, "/");
			Directory.CreateDirectory(Files);
			// the XLS export's module ("Excel Filter") counts as installed when its folder is beside the client
			Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Excel Filter"));

			Exception failed = null;
			ManualResetEvent started = new ManualResetEvent(false);
			Thread ui = new Thread(() =>
			{
				try
				{
					form = new Form();
					form.Size = new System.Drawing.Size(1000, 700);
					Control = new global::News.NewsControl();
					Control.Dock = DockStyle.Fill;
					form.Controls.Add(Control);
					Control.Server = http;
					// the client folder is this one; StartNews loads Ixnetra.News.Client.dll from it
					typeof(global::News.NewsControl).GetField("path", Any).SetValue(null, AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'));
					typeof(global::News.NewsControl).GetMethod("StartNews", Any).Invoke(Control, new object[] { null });
					App = (ApplicationEditor)Control.Controls[0];
					form.Show();
				}
				catch (Exception e) { failed = e; }
				started.Set();
				if (failed == null) Application.Run(form);
			});
			ui.SetApartmentState(ApartmentState.STA);
			ui.IsBackground = true;
			ui.Start();
			started.WaitOne();
			if (failed != null) throw failed;

			string[] run = Run("User '%server%/Foodmart/Sales' alice pw\n"
				+ "Explore '%server%/Foodmart/Sales'\n"
				+ "Add Rows [Time]\n"
				+ "Add Columns [Geography]\n"
				+ "Remove Dimension [Measures]\n"
				+ "SaveAs '%folder%Sales by year' /Y\n");
			if (run[1] != "") throw new Exception(run[1]);
		}

		public T On<T>(Func<T> f)
		{
			return (T)form.Invoke(f);
		}

		public void On(Action a)
		{
			form.Invoke(a);
		}

		/// <summary>The script with %server%, %folder% (Common/folder/) and %files% filled in.</summary>
		public string Script(string script)
		{
			return script.Replace("%server%", ServerName).Replace("%folder%", "Common/" + FolderName + "/").Replace("%files%", Files);
		}

		/// <summary>Runs the script through NewsControl's Script and Run; gives ScriptResults and ScriptErrors.</summary>
		public string[] Run(string script)
		{
			return On(() =>
			{
				Control.Script = Script(script);
				Control.Run();
				return new string[] { Control.ScriptResults, Control.ScriptErrors };
			});
		}

		public bool ReportExists(string name)
		{
			Folder f = (Folder)Rules.Call("SystemReportStorage.GetFolder", FolderName);
			return (bool)Rules.Call("SystemReportStorage.ExistsReport", f, name);
		}

		public static object Get(object o, string field)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				FieldInfo f = t.GetField(field, Any);
				if (f != null) return f.GetValue(o);
				PropertyInfo p = t.GetProperty(field, Any);
				if (p != null) return p.GetValue(o, null);
			}
			throw new MissingMemberException(o.GetType().Name, field);
		}

		public static void Set(object o, string field, object value)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				FieldInfo f = t.GetField(field, Any);
				if (f != null) { f.SetValue(o, value); return; }
			}
			throw new MissingMemberException(o.GetType().Name, field);
		}

		public static object Call(object o, string method, params object[] args)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
				foreach (MethodInfo m in t.GetMethods(Any | BindingFlags.DeclaredOnly))
					if (m.Name == method && m.GetParameters().Length == args.Length)
					{
						try { return m.Invoke(o, args); }
						catch (TargetInvocationException e) { throw e.InnerException; }
					}
			throw new MissingMethodException(o.GetType().Name, method);
		}

		public void Dispose()
		{
			try
			{
				On(() => form.Close());
				Folder f = (Folder)Rules.Call("SystemReportStorage.GetFolder", FolderName);
				foreach (Report r in (Report[])Rules.Call("SystemReportStorage.GetReports", f))
					Rules.Call("SystemReportStorage.DeleteReport", r);
				Rules.Call("SystemReportStorage.DeleteFolder", f);
				Rules.Call("OlapServers.RemoveServer", Rules.Call("OlapServers.GetServer", ServerName));
				Rules.Call("OlapProviders.RemoveProvider", Rules.Call("OlapProviders.GetProvider", "XMLA" + ServerName.Substring(4)));
				Directory.Delete(Files, true);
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
