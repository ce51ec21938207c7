using System;
using System.Collections.Generic;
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
using Xunit;

namespace Ixnetra.News.Client.Tests
{
	/// <summary>
	/// The service and the OLAP stand-in started as the README does (./start-web.sh service), a server
	/// record for the stand-in, and the editor created as NewsControl.StartNews does after the download,
	/// in a form on its own UI thread. Ports: free ones, or from NEWS_TEST_PORT (and the two after it).
	/// </summary>
	public class EditorOnService : IDisposable
	{
		public const string ServerName = "PivotJobs stand-in";
		public ApplicationEditor App;
		public string OlapAddress;
		Form form;
		Process web;
		Thread ui;
		/// <summary>Answers a dialog the editor opens (true when it closed it); unanswered ones are closed and listed in Unexpected.</summary>
		public Func<Form, bool> OnDialog;
		public readonly List<string> Unexpected = new List<string>();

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

		public EditorOnService()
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
			catch { Stop(); throw; }
		}

		void Start(int http, int olap)
		{
			Ixnetra.Remoter.Interception.AppSettings.SetHttpServer("http://127.0.0.1:" + http);
			for (int i = 0; ; i++)
			{
				try { Rules.Call("SystemReportStorage.GetFolder", "/"); break; }
				catch (Exception) { if (i == 120) throw; Thread.Sleep(1000); }
			}
			// the record the admin site would make for the stand-in (the default provider, MDX generator)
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
			server.Server = OlapAddress = "127.0.0.1:" + olap;
			server.Provider = "MS Analysis Services";
			server.SelectAllCubes = true;
			Rules.Call("OlapServers.AddServer", server);

			ManualResetEvent started = new ManualResetEvent(false);
			Exception failed = null;
			ui = new Thread(() =>
			{
				try
				{
					// an error in an event handler is shown to the user (Windows Forms' thread exception dialog): here it is listed
					Application.ThreadException += delegate(object sender, ThreadExceptionEventArgs e) { Unexpected.Add("error: " + e.Exception); };
					form = new Form();
					form.Size = new Size(1100, 760);
					// NewsControl.StartNews: created by name, Tag = the service, then ApplicationEditorInitialize
					App = (ApplicationEditor)typeof(ApplicationEditor).Assembly.CreateInstance("Ixnetra.News.Editor.ApplicationEditor", true);
					App.Tag = "http://127.0.0.1:" + http;
					App.GetType().GetMethod("ApplicationEditorInitialize").Invoke(App, null);
					form.Controls.Add(App);
					App.Dock = DockStyle.Fill;
					System.Windows.Forms.Timer t = new System.Windows.Forms.Timer();
					t.Interval = 200;
					t.Tick += delegate { Dialogs(); };
					t.Start();
					form.Shown += delegate { started.Set(); };
					Application.Run(form);
				}
				catch (Exception e) { failed = e; started.Set(); }
			});
			ui.Start();
			started.WaitOne();
			if (failed != null) throw failed;
		}

		readonly List<Form> answering = new List<Form>();

		/// <summary>
		/// Each tick looks at the dialogs the editor has open and answers each once, from the message
		/// loop (not inside the tick: a dialog's answer may open another one, which the next ticks see).
		/// </summary>
		void Dialogs()
		{
			foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
			{
				if (f == form || !f.Visible || !f.Modal || answering.Contains(f)) continue;
				answering.Add(f);
				form.BeginInvoke((MethodInvoker)delegate
				{
					try { Answer(f); }
					catch (Exception e) { Unexpected.Add(f.GetType().Name + " answer failed: " + e); f.DialogResult = DialogResult.Cancel; }
					finally { answering.Remove(f); }
				});
			}
		}

		void Answer(Form f)
		{
			if (OnDialog != null && OnDialog(f)) return;
			if (f is Ixnetra.News.UI.frmCredentials)
			{
				// the user types the OLAP account the cube asks for
				Field<TextBox>(f, "txtUser").Text = "analyst";
				Field<TextBox>(f, "txtPassword").Text = "pw";
				Click(f, "btnOK");
				return;
			}
			Unexpected.Add(f.GetType().Name + ": " + string.Join(" ", Texts(f)));
			f.DialogResult = DialogResult.Cancel;
		}

		/// <summary>A click on a button of a form, by its field name (a hidden or disabled one does nothing).</summary>
		public static void Click(object owner, string button)
		{
			Field<Button>(owner, button).PerformClick();
		}

		/// <summary>Calls a method the editor keeps to itself.</summary>
		public static object Call(object o, string method, params object[] args)
		{
			MethodInfo m = Hierarchy(o.GetType()).SelectMany(t => t.GetMethods(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
				.First(x => x.Name == method && x.GetParameters().Length == args.Length && x.GetParameters().Select((p, i) => args[i] == null || p.ParameterType.IsInstanceOfType(args[i])).All(b => b));
			try { return m.Invoke(o, args); }
			catch (TargetInvocationException e) { throw e.InnerException; }
		}

		static IEnumerable<string> Texts(Control c)
		{
			yield return c.Text;
			foreach (Control child in c.Controls)
				foreach (string s in Texts(child))
					if (s != "") yield return s;
		}

		/// <summary>Runs on the editor's UI thread, as a click would.</summary>
		public T Ui<T>(Func<T> f)
		{
			if (!form.InvokeRequired) return f();
			T result = default(T);
			Exception failed = null;
			IAsyncResult done = form.BeginInvoke((MethodInvoker)delegate { try { result = f(); } catch (Exception e) { failed = e; } });
			if (!done.AsyncWaitHandle.WaitOne(120000))
				throw new TimeoutException("the editor did not answer; open forms: " + string.Join(", ", Application.OpenForms.Cast<Form>().Select(x => x.GetType().Name + " " + x.Text)));
			if (failed != null) throw new TargetInvocationException(failed);
			return result;
		}

		public void Ui(Action f)
		{
			Ui(() => { f(); return 0; });
		}

		/// <summary>A click on the toolbar button with that tag (a toggle button changes state first, as the toolbar does).</summary>
		public void Button(string tag)
		{
			Ui(() =>
			{
				ToolBar bar = Field<ToolBar>(App, "toolBar1");
				ToolBarButton b = bar.Buttons.Cast<ToolBarButton>().Single(x => (string)x.Tag == tag);
				if (b.Style == ToolBarButtonStyle.ToggleButton) b.Pushed = !b.Pushed;
				App.GetType().GetMethod("SimulatedButtonClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(App, new object[] { bar, new ToolBarButtonClickEventArgs(b) });
			});
		}

		static IEnumerable<Type> Hierarchy(Type t)
		{
			for (; t != null; t = t.BaseType) yield return t;
		}

		/// <summary>A field the editor keeps to itself (its panels and toolbar buttons).</summary>
		public static T Field<T>(object o, string name)
		{
			return (T)Hierarchy(o.GetType()).Select(t => t.GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)).First(f => f != null).GetValue(o);
		}

		/// <summary>Whether the control's window shows inside the editor's window.</summary>
		public bool OnScreen(Control c)
		{
			return Ui(() => form.RectangleToScreen(form.ClientRectangle).Contains(c.RectangleToScreen(c.ClientRectangle)));
		}

		public void Dispose()
		{
			try
			{
				OlapServer s = (OlapServer)Rules.Call("OlapServers.GetServer", ServerName);
				if (s != null) Rules.Call("OlapServers.RemoveServer", s);
			}
			finally { Stop(); }
		}

		void Stop()
		{
			if (form != null && form.IsHandleCreated) form.BeginInvoke((MethodInvoker)delegate { form.Close(); });
			if (ui != null) ui.Join(10000);
			// SIGTERM lets start-web.sh stop nginx, fastcgi-mono-server4 and the OLAP stand-in itself
			Process.Start("kill", "-TERM " + web.Id).WaitForExit();
			web.WaitForExit(10000);
		}
	}
}
