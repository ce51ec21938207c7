using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Ixnetra.News.Editor;
using Ixnetra.News.Entities;
using Ixnetra.Remoter;

namespace Ixnetra.News.Client.Tests
{
	/// <summary>
	/// The service and the OLAP stand-in started as the README does (./start-web.sh service), a server
	/// record for the stand-in as the admin site makes it, and the editor created as NewsControl.StartNews
	/// does after the download, in a form on its own UI thread. Ports: free ones from NEWS_TEST_PORT on.
	/// </summary>
	public class EditorSession : IDisposable
	{
		public const string ServerName = "Editor jobs stand-in";
		public ApplicationEditor App;
		public Form Form;
		Process web;
		Thread ui;
		/// <summary>Answers a modal dialog the editor opens (true when it did); others are cancelled and listed in Unexpected.</summary>
		public Func<Form, bool> OnDialog;
		public readonly System.Collections.Generic.List<string> Unexpected = new System.Collections.Generic.List<string>();

		static int port = int.Parse(Environment.GetEnvironmentVariable("NEWS_TEST_PORT") ?? "0");

		static int FreePort()
		{
			for (; ; )
			{
				TcpListener l = new TcpListener(IPAddress.Loopback, port == 0 ? 0 : port++);
				try { l.Start(); }
				catch (SocketException) { continue; }
				int p = ((IPEndPoint)l.LocalEndpoint).Port;
				l.Stop();
				return p;
			}
		}

		public EditorSession()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "start-web.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));
			int http = FreePort(), olap;
			ProcessStartInfo psi = new ProcessStartInfo("bash", "./start-web.sh service");
			psi.WorkingDirectory = root;
			psi.UseShellExecute = false;
			psi.EnvironmentVariables["NEWS_SERVICE_PORT"] = http.ToString();
			psi.EnvironmentVariables["NEWS_SERVICE_FCGI_PORT"] = FreePort().ToString();
			psi.EnvironmentVariables["NEWS_OLAP_PORT"] = (olap = FreePort()).ToString();
			web = Process.Start(psi);
			try { Start(http, olap); }
			catch { Dispose(); throw; }
		}

		void Start(int http, int olap)
		{
			Ixnetra.Remoter.Interception.AppSettings.SetHttpServer("http://127.0.0.1:" + http);
			for (int i = 0; ; i++)
			{
				try { Rules.Call("SystemReportStorage.GetFolder", "/"); break; }
				catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
			}
			foreach (OlapServer old in ((OlapServer[])Rules.Call("OlapServers.GetServersFromStorage")).Where(s => s.Name == ServerName))
				Rules.Call("OlapServers.RemoveServer", old);
			if (Rules.Call("OlapProviders.GetProvider", "MS Analysis Services") == null)
			{
				OlapProvider provider = new OlapProvider();
				provider.Name = "MS Analysis Services";
				provider.Type = "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders";
				provider.QueryGenType = "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX";
				provider.ConnectionTemplate = "Data Source={$SERVER};Initial Catalog={$CATALOG};User Id={$USER};Password={$PASSWORD}";
				Rules.Call("OlapProviders.AddProvider", provider);
			}
			OlapServer server = new OlapServer();
			server.Name = ServerName;
			server.Server = "127.0.0.1:" + olap;
			server.Provider = "MS Analysis Services";
			server.SelectAllCubes = true;
			Rules.Call("OlapServers.AddServer", server);

			ManualResetEvent started = new ManualResetEvent(false);
			Exception failed = null;
			ui = new Thread(() =>
			{
				try
				{
					Form = new Form();
					Form.Size = new Size(1100, 760);
					// NewsControl.StartNews: created by name, Tag = the service, then ApplicationEditorInitialize
					App = (ApplicationEditor)typeof(ApplicationEditor).Assembly.CreateInstance("Ixnetra.News.Editor.ApplicationEditor", true);
					App.Tag = "http://127.0.0.1:" + http;
					App.GetType().GetMethod("ApplicationEditorInitialize").Invoke(App, null);
					Form.Controls.Add(App);
					App.Dock = DockStyle.Fill;
					System.Windows.Forms.Timer t = new System.Windows.Forms.Timer();
					t.Interval = 200;
					t.Tick += delegate { Dialogs(); };
					t.Start();
					Form.Shown += delegate { started.Set(); };
					Application.Run(Form);
				}
				catch (Exception e) { failed = e; started.Set(); }
			});
			ui.SetApartmentState(ApartmentState.STA);
			ui.IsBackground = true;
			ui.Start();
			started.WaitOne();
			if (failed != null) throw failed;
		}

		void Dialogs()
		{
			foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
			{
				if (f == Form || !f.Visible || !f.Modal) continue;
				if (OnDialog != null && OnDialog(f)) continue;
				if (f is Ixnetra.News.UI.frmCredentials)
				{
					// the user types the OLAP account the cube asks for
					Field<TextBox>(f, "txtUser").Text = "analyst";
					Field<TextBox>(f, "txtPassword").Text = "pw";
					Call(f, "btnOK_Click", null, EventArgs.Empty);
					continue;
				}
				Unexpected.Add(f.GetType().Name + ": " + f.Text);
				f.DialogResult = DialogResult.Cancel;
			}
		}

		/// <summary>Runs on the editor's UI thread, as a click would.</summary>
		public T Ui<T>(Func<T> f)
		{
			if (!Form.InvokeRequired) return f();
			T result = default(T);
			Exception failed = null;
			IAsyncResult done = Form.BeginInvoke((MethodInvoker)delegate { try { result = f(); } catch (Exception e) { failed = e; } });
			if (!done.AsyncWaitHandle.WaitOne(120000))
				throw new TimeoutException("the editor did not answer; open forms: " + string.Join(", ", Application.OpenForms.Cast<Form>().Select(x => x.GetType().Name + " " + x.Text)));
			if (failed != null) throw new TargetInvocationException(failed);
			return result;
		}

		public void Ui(Action f)
		{
			Ui(() => { f(); return 0; });
		}

		/// <summary>A field the editor keeps to itself (its panels, dialogs' controls).</summary>
		public static T Field<T>(object o, string name)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				FieldInfo f = t.GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
				if (f != null) return (T)f.GetValue(o);
			}
			throw new MissingFieldException(o.GetType().Name, name);
		}

		/// <summary>Calls a handler the editor keeps to itself (a button's Click).</summary>
		public static object Call(object o, string name, params object[] args)
		{
			return o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).Invoke(o, args);
		}

		public void Dispose()
		{
			try
			{
				if (App == null) return;
				OlapServer s = (OlapServer)Rules.Call("OlapServers.GetServer", ServerName);
				if (s != null) Rules.Call("OlapServers.RemoveServer", s);
			}
			finally
			{
				if (Form != null && Form.IsHandleCreated) Form.BeginInvoke((MethodInvoker)delegate { Form.Close(); });
				if (ui != null) ui.Join(10000);
				// SIGTERM lets start-web.sh stop nginx, fastcgi-mono-server4 and the OLAP stand-in itself
				Process.Start("kill", "-TERM " + web.Id).WaitForExit();
				web.WaitForExit(10000);
			}
		}
	}
}
