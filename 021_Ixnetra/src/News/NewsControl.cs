/*
 * A COM-visible user control that downloads, if needed, and hosts an editor control loaded from a
 * per-version client folder. CheckDownloadAndInstall gets the server's version info, and
 * GetVersionExists resolves the local folder into the static path and checks it. It downloads
 * through GetVersionPartToFolder when the check fails, then StartNews loads the client assembly,
 * creates the editor, passes credentials and docks it. Most public properties forward by
 * reflection through InvokeMethod to the hosted editor, giving null-based defaults before it
 * exists. An AssemblyResolve handler loads listed assemblies from the same folder.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Globalization;
using System.Threading;
using System.Text;
using System.Xml.Serialization;
using Microsoft.Win32;
using Ixnetra.Remoter;
using Ixnetra.Remoter.Interception;
using Ixnetra.News;
using Ixnetra.News.Serializing;
using ExceptionsManager = Ixnetra.News.ExceptionsManager;

namespace News
{
	/// <summary>
	/// AutoDual exposes the public members to COM hosts through a dual interface.
	/// </summary>
	[Guid("881235E3-2AA6-40d1-B282-DB2178045449"), ClassInterface(ClassInterfaceType.AutoDual), ProgId("News.NetControl")]
	public class NewsControl : System.Windows.Forms.UserControl, _DMyInterface
	{
		/// <summary>
		/// The editor created in StartNews. It is null until then, so forwarded calls return null.
		/// </summary>
		private Control app;
		public int hWnd
		{
			get { return (int) Handle; }
		}

		public string Report
		{
			// Null, whether the editor is not loaded or the method returned null, becomes "".
			get { object r = InvokeMethod("GetCurrentReport"); if(r == null) return ""; else return (string) r;}
			set { InvokeMethod("SetCurrentReport", value);}
		}
		public string Script
		{
			get { object r = InvokeMethod("GetCurrentScript"); if(r == null) return ""; else return (string) r;}
			set { InvokeMethod("SetCurrentScript", value);}
		}

		public string ScriptErrors
		{
			get { object r = InvokeMethod("GetCurrentScriptErrors"); if(r == null) return ""; else return (string) r;}
		}

		public string ScriptResults
		{
			get { object r = InvokeMethod("GetCurrentScriptResults"); if(r == null) return ""; else return (string) r;}
		}

		public string Loaded
		{
			// Becomes "true" only after CheckDownloadAndInstall completes without throwing.
			get {if (prLoaded == true) return "true" ; else return "false";}
		}

		public void Run()
		{
			InvokeMethod("Run");
		}

		public string Toolbar 
		{
			// The editor's GetEnabled takes a feature name. A null result maps to "yes".
			get {object r = InvokeMethod("GetEnabled", "Toolbar"); return BoolToString(r, true);}
			// Text is turned into a bool by StringToBool, so unrecognised text disables the
			// feature.
			set {InvokeMethod("SetEnabled", "Toolbar", StringToBool(value));}
		}

		public string Panels 
		{
			get {object r = InvokeMethod("GetEnabled", "Panels"); return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "Panels", StringToBool(value));}
		}

		public string TitleBar
		{
            get {object r = InvokeMethod("GetEnabled", "Title"); return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "Title", StringToBool(value));}
		}

		public string AllowSave 
		{
			get {object r = InvokeMethod("GetEnabled", "Save");return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "Save", StringToBool(value));}
		}

		[Description("Shows the Save As button in the toolbar."),
		Browsable(true),
		Category("Appearence")]
		public string AllowSaveAs
		{
			get {object r = InvokeMethod("GetEnabled", "SaveAs");return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "SaveAs", StringToBool(value));}
		}

		public string AllowNew
		{
			get {object r = InvokeMethod("GetEnabled", "New");return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "New", StringToBool(value));}
		}

		public string AllowOpen
		{
			get {object r = InvokeMethod("GetEnabled", "Open");return BoolToString(r,true);}
			set {InvokeMethod("SetEnabled", "Open", StringToBool(value));}
		}

		public string Server 
		{			
			get {if (this._server == null) return "" ; else return this._server;}
			set 
			{
				this._server = value; 
				// A null or empty value is stored but not passed to AppSettings.
				if (this._server != null && this._server != "") 
					AppSettings.SetHttpServer(this._server);
			}
		}

		public string Codebase 
		{
			get {if (this._codebase == null) return "" ; else return this._codebase;}
			set 
			{
				this._codebase = value; 
				if (this._server == null || this._server == "") 
				{
					string basePath = this._codebase;
					if (basePath!=null)
					{
						int i = basePath.LastIndexOf("/");
						// A codebase without enough "/" separators leaves the HTTP server unset.
						if (i==-1) return;
						basePath = basePath.Substring(0,i);
						i = basePath.LastIndexOf("/");
						if (i==-1) return;
						string version = basePath.Substring(i);
						basePath = basePath.Substring(0,i) + version.ToLower().Replace("client","service");
						AppSettings.SetHttpServer(basePath);
					}
				}
			}
		}

		public object GetConsole()
		{
			return InvokeMethod("GetConsole");
		}

		/// <summary>
		/// Order matters: GetVersionExists sets the static path that both downloader.Get and
		/// StartNews use, so it must run before them.
		/// </summary>
		public void CheckDownloadAndInstall()
		{
			try
			{
				GetVersionPartToFolder downloader = new GetVersionPartToFolder();
				string[] versionInfo = GetCurrentServerVersionInfo();
				if (!GetVersionExists(versionInfo))
					downloader.Get(path, versionInfo, null);
				StartNews(versionInfo);
				prLoaded = true;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		public string BrowseReport(string currentReport)
		{
			return (string) InvokeMethod("BrowseReport", currentReport);
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Collections.ArrayList AllApps = new System.Collections.ArrayList();
		private string _codebase = null;
		private string _server = null;

		private bool prLoaded = false;
		/// <summary>
		/// Guard in CurrentDomain_AssemblyResolve against the handler re-entering itself.
		/// </summary>
		private bool LoadedByEvent = false;

		public NewsControl()
		{
			try
			{
				// Errors are logged rather than thrown, so the control is still constructed if
				// initialization fails.
				Initialization();
			}
			catch (Exception ex)
			{
				ExceptionsManager.Manager.LogException(ex);
			}
			finally
			{
				System.GC.Collect();
			}
		}

		private void Initialization()
		{
			this.Load += new System.EventHandler(this.Applet_Load);
			// Registered before any client assembly is loaded, so dependencies resolve from the
			// version folder.
			AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
			RegisterTypes();
		}

		private void RegisterTypes()
		{
			// The Contains check keeps repeated constructions from adding Comparer twice.
			if (!Serializator.ManagedTypes.Contains(typeof(Comparer)))
				Serializator.ManagedTypes.Add(typeof(Comparer));
		}
		
		private void StartNews(string[] versionInfo)
		{
			try
			{
				string path = null; 
				// The folder set earlier by GetVersionExists.
				path = News.NewsControl.path + @"\Ixnetra.News.Client.dll";
				Assembly a;
				a = Assembly.LoadFrom(path);
				string httpServer = Ixnetra.Remoter.Interception.AppSettings.Get("httpServer");
				app = (Control) a.CreateInstance("Ixnetra.News.Editor.ApplicationEditor", true);					
				if (app == null) throw new Exception("Could not create instance: " + "ApplicationEditor");
				// Sets the current thread's UI culture to "en" before the editor is set up.
				Thread.CurrentThread.CurrentUICulture = new CultureInfo("en");
				app.Tag = httpServer;

				//Assigns Client Version To App
				string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
				// The Version property is optional on the editor; it is set only when present.
				PropertyInfo pi = app.GetType().GetProperty("Version"); 
				if(pi != null)
					pi.SetValue(app, version, null); 

				Type t = app.GetType();
				MethodInfo credentials = t.GetMethod("SetCredentials");
				if(credentials != null)
				{
					WebCredentials creds = null;
					// Two passes, with tipo reset on each. When both credential sets exist, the
					// first pass sends SERVER and the second sends PROXY. With only server
					// credentials, SERVER is sent once.
					for(int i = 0; i< 2; i++)
					{
						string tipo = "";
						if(creds == null && ClientProxy.ServerCredentials != null)
						{
							creds = ClientProxy.ServerCredentials;
							tipo = "SERVER";
						}
						else if (ClientProxy.ProxyCredentials != null && tipo != "PROXY")
						{
							creds = ClientProxy.ProxyCredentials;
							tipo = "PROXY";
						}

						if (tipo != "")
							credentials.Invoke(app, new object[]{tipo, creds.prefix, creds.username, creds.password, (int) creds.autenticationType});
					}
				}	
				// Called only after Version and credentials are set.
				t.GetMethod("ApplicationEditorInitialize").Invoke(app, null);
			
				// Replaces any previous child, so the editor is Controls[0], which CheckChanges
				// relies on.
				this.Controls.Clear();
				this.Controls.Add(app);
				this.Controls[0].Dock = DockStyle.Fill;
			}
			catch (System.Reflection.TargetInvocationException tie)
			{
				// Unwraps the reflection wrapper so callers see the editor's own exception.
				throw tie.InnerException;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		private string[] GetCurrentServerVersionInfo()
		{
			try
			{
				string[] r = (string[]) Ixnetra.Remoter.Rules.Call("Deployment.GetClientVersion");
				return r;
			}
			catch (Exception e)
			{
                // Logs the failure, then rethrows it to CheckDownloadAndInstall.
                ExceptionsManager.Manager.LogException(e);
				string message = "";
				if (this._server == null || this._server == "")
					message += "Server is null. ";
				else
					message += "Server is " + this._server + ". ";
				if (this._codebase == null || this._codebase == "")
					message += "Codebase is null. ";
				else
					message += "Codebase is " + this._codebase + ". ";
                throw e;
			}
		}

		private bool GetVersionExists(string[] versionInfo)
		{
			// Builds LocalApplicationData\NEWS\Client\{v0}\{v1} and stores it in path, even when
			// it returns false. It returns true only if the folder exists, the summed sizes of
			// "*.d??" files equal versionInfo[2] as a decimal string, and version.dat equals
			// versionInfo[3], or "" when fewer than four entries. Files named with wpdf, excel,
			// olelib or version.dat are not counted. Two files of 1000 and 2500 bytes give "3500".
			string commonAppDataPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData);
			string clientFolder = commonAppDataPath + @"\NEWS\Client";
			string versionPath = clientFolder + @"\" + versionInfo[0] + @"\" + versionInfo[1];
			// Rejects version parts such as ".." that would resolve outside the client folder.
			if (!Path.GetFullPath(versionPath).StartsWith(Path.GetFullPath(clientFolder + @"\"), StringComparison.OrdinalIgnoreCase))
				throw new Exception("Invalid client version: " + versionInfo[0] + " " + versionInfo[1]);
			path = versionPath;
			bool r = false;
			string version = versionInfo.Length < 4 ? "" : versionInfo[3];
			if (Directory.Exists(path))
			{
				long l = 0;
				foreach(string f in Directory.GetFiles(News.NewsControl.path, "*.d??"))
					if (f.ToLower().IndexOf("wpdf") == -1 && f.ToLower().IndexOf("excel") == -1 && f.ToLower().IndexOf("olelib") == -1 && f.ToLower().IndexOf("version.dat") == -1)
						l += new FileInfo(f).Length;
				if (l.ToString() == versionInfo[2]) 
				{ 
					string path2 = News.NewsControl.path + @"\version.dat";
					if (File.Exists(path2))
					{
						StreamReader sr = File.OpenText(path2);
						string dat = sr.ReadToEnd();
						sr.Close();
						if (dat == version) r = true;
					}
				}
			}
			return r;
		}

		public string CheckChanges
		{
			get
			{
				Control app = null;
				if (this.Controls.Count > 0)
				{
					// The hosted editor is the first child after StartNews.
					app = this.Controls[0];
				}
				if (app != null)
					return app.GetType().GetMethod("GetConfirmation").Invoke(app,null).ToString();
				else
					return "";
			}
		}
		
		/// <summary>
		/// Static, so it is shared by every instance in the process and holds the last folder
		/// resolved.
		/// </summary>
		private static string path = "";

		private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
		{
			// Loading inside the handler can raise the event again. A nested call returns null
			// instead of recursing.
			if (LoadedByEvent)
			{
				return null;
			}
			else
			{
				LoadedByEvent = true;
			}
			
			try
			{
				// Names without a comma, and names containing neither "norlevex" nor "news", are
				// left for the runtime: null is returned.
				if (args.Name.IndexOf(",")!=-1)
				{
					string assemblyName = args.Name.Substring(0,args.Name.IndexOf(","));
					if (assemblyName=="Ixnetra.News.Entities.1")
						assemblyName = "Ixnetra.News.Types";
					if (assemblyName.ToLower().IndexOf("norlevex")!=-1 || assemblyName.ToLower().IndexOf("news")!=-1)
					{
						if (assemblyName.StartsWith(" "))
							assemblyName = assemblyName.TrimStart();

						// The ".resources" suffix is stripped, so resource requests get the main
						// assembly.
						if (assemblyName.EndsWith(".resources"))
							assemblyName = assemblyName.Replace(".resources","");

						Assembly r;
						// Listed names load from the version folder. Others load through the
						// current domain by simple name.
						if (assemblyName.ToLower() == "norlevex.newton.ui.components" || 
							assemblyName.ToLower() == "ixnetra.news.ui.components" ||
							assemblyName.ToLower() == "norlevex.newton.client" ||
							assemblyName.ToLower() == "ixnetra.news.client" ||
							assemblyName.ToLower() == "ixnetra.remoter.client" ||
							assemblyName.ToLower() == "ixnetra.news.serializing" ||
							assemblyName.ToLower() == "norlevex.newton.types" ||
							assemblyName.ToLower() == "ixnetra.news.types" ||
							assemblyName.ToLower() == "ixnetra.news.labellibrary")
							r = Assembly.LoadFile(path + @"\" + assemblyName + ".dll");
						else
							r = AppDomain.CurrentDomain.Load(assemblyName);
						return r;
					}
				}
				return null;
			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				// Cleared even on failure, so later resolves are handled again.
				LoadedByEvent = false;
			}
		}

		static private string GetAssemblyInfoFromPath(string assName, string assPath)
		{
			// Reads the full display name from the file on disk.
			AssemblyName an = AssemblyName.GetAssemblyName(assPath +"\\"+assName+".dll");
			return an.FullName;
		}

		internal static string GetLabel(string label)
		{
			// Unlike the Applet and downloader versions, exceptions from the remote call
			// propagate.
			return Ixnetra.Remoter.Rules.Call("Deployment.GetLabel", label).ToString();
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		//This method is used to call "voids" or "functions" in the applet
		private object InvokeMethod(string methodName, params object[] parametros)
		{
			object r = null;
			// Returns null while no editor is loaded. If the editor is loaded but lacks the
			// method, it throws instead.
			if(app != null)
			{
				Type t = app.GetType();
				MethodInfo mi = t.GetMethod(methodName);
				if(mi != null)
				{
					try
					{					
						r = mi.Invoke(app, parametros);
					}
					catch (System.Reflection.TargetInvocationException tie)
					{
						throw tie.InnerException;
					}
				}
				else 
					throw new Exception("Method: " + methodName + " not found.");
			}
			return r;
		}

		//This method is used to call "properties" in the applet
		private object InvokeGet(string propertyName)
		{
			object r = null;
			// Same contract as InvokeMethod, for properties.
			if(app != null)
			{
				Type t = app.GetType();
				PropertyInfo pi = t.GetProperty(propertyName);
				if(pi != null)
				{
					try
					{
						r = pi.GetValue(app, null);
					}
					catch (System.Reflection.TargetInvocationException tie)
					{
						throw tie.InnerException;
					}
				}
				else 
					throw new Exception("Property: " + propertyName + " not found.");
			}
			return r;
		}
		
		private bool StringToBool(string cad)
		{
			cad = cad.Trim().ToLower();
			// Accepts y, yes, true, verdadero or 1, ignoring case and surrounding spaces. Any
			// other text is false.
			if(cad == "y" || cad == "yes"  || cad == "true" ||  cad == "verdadero" ||  cad == "1") return true;
			else return false;
		}

		private string BoolToString(object valor, bool defaultValue)
		{
			bool r;
			// A null value, such as before the editor loads, uses the default.
			if(valor == null) r = defaultValue;
			else r = (bool) valor;
			if (r) return "yes";
			else return "no";
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// NewsControl
			// 
			this.Name = "NewsControl";
		}	

		private void Applet_Load(object sender, EventArgs e)
		{
		}									

		/// <summary>
		/// This method is called when the applet is registered in our system.
		/// It puts the key called "Control" in our system's registry
		/// It also puts the parameter "CodeBase" that tells our system where our
		/// applet is located
		/// </summary>
		[ComRegisterFunction()]
		public static void RegisterClass(string key)
		{
			// Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it
			StringBuilder sb = new StringBuilder(key);
			// The key arrives with the hive prefix. Removing it makes the key relative to
			// ClassesRoot.
			sb.Replace(@"HKEY_CLASSES_ROOT\","");

			// Open the CLSID\{guid} key for write access
			RegistryKey k = Registry.ClassesRoot.OpenSubKey(sb.ToString(),true);
 
			//And create the 'Control' key - this allows it to show up in the ActiveX control container
			RegistryKey ctrl = k.CreateSubKey("Control");
			// The "Control" subkey lets ActiveX containers list the class.
			ctrl.Close();

			RegistryKey inprocServer32 = k.OpenSubKey("InprocServer32", true); 
			// Lets COM find the assembly by its location.
			inprocServer32.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase);
			inprocServer32.Close(); 

			RegistryKey versionKey = k.CreateSubKey("Version");
			versionKey.SetValue("","1.0");
			versionKey.Close();

			RegistryKey TypeLib = k.CreateSubKey("TypeLib");
			// Points the class at its type library.
			TypeLib.SetValue("","{6D5435E3-2AA6-40d1-B282-DB2178045449}");
			TypeLib.Close();

			k.Close();
		}

		/// <summary>
		/// Called when the applet is unregistered
		/// Removes all keys and values (but not the key passed in).
		/// </summary>
		[ComUnregisterFunction()]
		public static void UnregisterClass(string key)
		{
			// Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it
			StringBuilder sb = new StringBuilder(key);
			sb.Replace(@"HKEY_CLASSES_ROOT\","");			
			RegistryKey k = Registry.ClassesRoot.OpenSubKey(sb.ToString(),true);

			// False means a missing subkey is not an error.
			k.DeleteSubKey("Control",false); 

			RegistryKey inprocServer32 = k.OpenSubKey("InprocServer32", true); 
			k.DeleteSubKey("CodeBase",false);

			k.DeleteSubKey("TypeLib",false);

            k.DeleteSubKey("Version", false);

			k.Close();
		}
	}
}
