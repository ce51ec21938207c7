/*
 * Hosts a report editor as a WinForms user control: a toolbar, a side panel bar with exploring,
 * calculus, formatting, printing and presentation panels, and a central area that switches between
 * a home panel, a tab-layout container and a page-layout report view. ApplicationEditorInitialize
 * is meant to run once after construction; it loads startup settings through SelfConnect, builds
 * the command objects and selects the explore panel. Bind attaches a Report to new ReportView
 * instances and wires their events back here. Focus events then pick ActiveViewPort, which most
 * toolbar handlers assume is set. Toolbar clicks reach SimulatedButtonClick through MouseUp hit
 * testing and are dispatched on each button's Tag string, while a shared counter drives the wait
 * cursor and picReloj.
 */
namespace Ixnetra.News.Editor {
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Reflection;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;
	using Ixnetra.Remoter;
	using Ixnetra.News.Resources;
	using Ixnetra.News.Serializing;
	using Ixnetra.News.Entities;
	using Ixnetra.News.Windows.Forms;
	using Ixnetra.News.UI;
	using Ixnetra.News.UI.Controls;
	using Ixnetra.News.Editor.Commands;
	using Ixnetra.News.ExceptionsManager;

	/// <summary>
	/// Implements IActiveBorderColor through the two color properties near the end, which
	/// nPanelBar_SelectedItemChange sets for each panel before repainting the bordered controls.
	/// </summary>
	public class ApplicationEditor : UserControl, Ixnetra.News.Windows.Forms.IActiveBorderColor, IRetrieveNotification  
	{
		/// <summary>
		/// A static constructor runs once per AppDomain, before the first instance is created, so
		/// these four assemblies are passed to Library.Load before any editor code runs.
		/// </summary>
		static ApplicationEditor()
		{
			//Load basic assemblies for general app
			Library.Load(typeof(Ixnetra.News.Entities.Folder).Assembly);
			Library.Load(typeof(Ixnetra.News.UI.Controls.BaseControl).Assembly);
			Library.Load(typeof(Ixnetra.UI.Controls.Traffic).Assembly);
			Library.Load(typeof(Ixnetra.Remoter.Client.CallHTTP).Assembly);
		}

		internal Hashtable Restrictions = new Hashtable();
		const int GWL_HWNDPARENT = -8;
		public Commands.cmdView cmdView;
		public Commands.cmdInsert cmdInsert;
		public Commands.cmdFile cmdFile;
		public Commands.cmdEdit cmdEdit;
		public Commands.cmdPivot cmdPivot;
		/// <summary>
		/// IsRecording needs both this host and its Console to be non-null, so Record does nothing
		/// while this stays null.
		/// </summary>
		internal Ixnetra.News.Scripting.Host RecordingHost = null;
		private DeployComponents DeployStuff;
		public ComboBox cmbZoom;
		private ImageList imageList1;
		private CheckBox checkBox1;
		private MainMenu mainMenu1;
		private MenuItem menuItem4;
		private MenuItem menuItem8;
		private MenuItem mnuPageSetup;
		private MenuItem mnuPrint;
		private MenuItem mnuPrintPreview;
		private MenuItem mnuExportMetafile;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// True while ArrangeToolbar is setting buttons and cmbZoom. cmbZoom_SelectedIndexChanged
		/// and SimulatedButtonClick check it and ignore events raised by those changes made in
		/// code.
		/// </summary>
		private bool bArranging = false;
		/// <summary>
		/// The view that last took focus. Bind sets it to reportViewCenter and the GotFocus
		/// handlers switch it, and toolbar, zoom and selection handlers dereference it without
		/// checking for null.
		/// </summary>
		public Ixnetra.News.UI.Controls.ReportView ActiveViewPort;
		private MenuItem mnuExit;
		private MenuItem cmdFile2;
		private MenuItem mnuUndo;
		private MenuItem cmdHelp;
		private MenuItem cmdEdit2;
		private MenuItem mnuSaveAs;
		private MenuItem menuItem1;
		private MenuItem mnuOpen;
		private MenuItem mnuNew;
		private MenuItem mnuSave;
		private MenuItem mnuSendTo;
		private MenuItem mnuMailRecipient;
		private MenuItem mnuRedo;
		private MenuItem menuItem2;
		private MenuItem menuItem3;
		private MenuItem mnuCut;
		private MenuItem mnuCopy;
		private MenuItem mnuPaste;
		private MenuItem mnuDelete;
		private MenuItem mnuDeletePage;
		private MenuItem menuItem5;
		private MenuItem menuItem7;
		private MenuItem mnuSelect;
		private MenuItem mnuSelectAll;
		private MenuItem mnuSelectTable;
		private MenuItem mnuSelectDimension;
		private MenuItem mnuSelectColumn;
		private MenuItem mnuSelectRow;
		private MenuItem mnuFind;
		private MenuItem mnuReplace;
		private MenuItem menuItem9;
		private MenuItem mnuSort;
		private MenuItem mnuBringToFront;
		private MenuItem mnuSendToBack;
		private MenuItem mnuBringForward;
		private MenuItem mnuSendBackward;
		private MenuItem menuItem6;
		private MenuItem mnuAlign;
		private MenuItem mnuAlignLeft;
		private MenuItem mnuAlignCenter;
		private MenuItem mnuAlignRight;
		private MenuItem mnuAlignUp;
		private MenuItem mnuAlignMiddle;
		private MenuItem mnuAlignBottom;
		private MenuItem menuItem10;
		private MenuItem mnuProperties;
		private MenuItem cmdView2;
		private MenuItem mnuPageLayoutView;
		private Ixnetra.News.UI.Controls.ReportView reportViewCenter;
		private Ixnetra.News.UI.Controls.ReportView reportViewTop;
		private Ixnetra.News.UI.Controls.ReportView reportViewPageLayout;
		private MenuItem mnuPrintLayoutView;
		private MenuItem menuItem11;
		private MenuItem mnuToolBar;
		private MenuItem mnuRuls;
		private MenuItem mnuStatusBar;
		private MenuItem mnuPrintGuide;
		private MenuItem menuItem12;
		private MenuItem menuItem13;
		private MenuItem mnuGrid;
		private MenuItem menuItem14;
		private MenuItem mnuZoom;
		private MenuItem menuItem15;
		private MenuItem mnuOptions;
		private MenuItem cmdInsert2;
		private MenuItem mnuPageBreak;
		private MenuItem menuItem16;
		private MenuItem mnuTextBox;
		private MenuItem mnuTable;
		private MenuItem mmuGraph;
		private MenuItem mnuPicture;
		private MenuItem menuItem17;
		private MenuItem mnuFilter;
		private MenuItem mnuDimension;
		private MenuItem mnuMember;
		private MenuItem mnuHelpNewtown;
		private MenuItem mnuSwitch;
		private MenuItem mnuSupport;
		private MenuItem menuItem18;
		private MenuItem mnuAbout;
		private MenuItem menuItem19;
		private MenuItem mnuClose;
		private MenuItem menuItem20;
		private MenuItem menuItem21;
		private MenuItem menuItem22;
		private MenuItem menuItem23;
		private MenuItem menuItem24;
		private MenuItem menuItem25;
		private MenuItem menuItem26;
		private MenuItem menuItem27;
		private MenuItem menuItem28;
		private MenuItem mnuZoom100;
		private MenuItem mnuZoom200;
		private MenuItem mnuZoom75;
		private MenuItem mnuZoom50;
		private MenuItem mnuZoom25;
		private MenuItem menuItem29;
		private MenuItem menuItem30;
		private MenuItem mnuZoomPageWidth;
		private MenuItem mnuZoomPageHeight;
		private MenuItem menuItem31;
		private MenuItem mnuInsertPage;
		private MenuItem menuItem34;
		private MenuItem mnuConnect;
		private MenuItem mnuDisconnect;
		private MenuItem mnuPublish;
		internal Splitter splitter2;
		internal Ixnetra.News.Windows.Forms.nPanelBar nPanelBar;
		internal panExploring panExploring;
		internal panCalculus panCalculus;
		internal panFormatting panFormatting;
		internal panPrinting panPrinting;
		private panPresentacion panPresentacion;
		internal Ixnetra.News.Windows.Forms.nLine nTopLine;
		public panHome panHome;
		private Panel panPreContainer;
		internal Panel panContainer;
		internal Splitter splitter1;
		public Label lblZoom;
		private Label lblStatus;
		internal Ixnetra.News.Windows.Forms.nTitle nTitulo;
		internal ToolBar toolBar1;
		public UserSettings UserSettings;
		/// <summary>
		/// Caches the localized "LBL_OF" text on the first progress callback, so BytesReceived
		/// looks it up only once.
		/// </summary>
		private string lblConstDe = string.Empty;
		internal ToolBarButton cmdNuevo;
		internal ToolBarButton cmdAbrir;
		internal ToolBarButton cmdGuardar;
		internal ToolBarButton cmdGuardarComo;
		internal ToolBarButton toolBarButton4;
		internal ToolBarButton cmdPrint;
		private ToolBarButton cmdCreateTable;
		private ToolBarButton toolBarButton2;
		private ToolBarButton cmdCut;
		private ToolBarButton cmdCopy;
		private ToolBarButton cmdPaste;
		private ToolBarButton espacio;
		private ToolBarButton espacio2;
		private ToolBarButton espacio3;
		private ToolBarButton espacio4;
		private ToolBarButton espacio6;
		private ToolBarButton toolBarButton1;
		private ToolBarButton cmdBack;
		internal ToolBarButton toolBarButton5;
		private ToolBarButton cmdForward;
		private ToolBarButton vwViewTable;
		private ToolBarButton vwViewChart;
		private ToolBarButton vwViewBoth;
		private ToolBarButton cmdCreateTextbox;
		private ToolBarButton cmdCreateInstantChart;
		public ToolBarButton separatorPageLayout;
		public ToolBarButton cmdBringToFront;
		public ToolBarButton cmdSendToBack;
		private string cliVersion = "";
		/// <summary>
		/// Set by ShowHome and cleared by HideHome.
		/// </summary>
		internal bool IsHomeVisible;
		internal Panel panContenedorToolbar;
		internal Ixnetra.News.Windows.Forms.nPanelBorderedActive panPreContenedorToolbar;
		/// <summary>
		/// Set in the finally block of ApplicationEditorInitialize. Any later call therefore stops
		/// after reapplying the Tag server, even if the first call threw partway through.
		/// </summary>
		private bool initialized = false;
		/// <summary>
		/// Created lazily by StartScriptConsole. The script accessors below create it on demand or
		/// return empty text while it is null.
		/// </summary>
		internal Ixnetra.News.Scripting.Host host;
		internal ToolBarButton toolGuardarComoSeparator;
		internal ToolBarButton vwViewDrill;
		/// <summary>
		/// The view the focus handlers last arranged for. A repeated GotFocus on the same view
		/// skips the reset, toolbar and zoom work.
		/// </summary>
		private Ixnetra.News.UI.Controls.ReportView prev = null;
		private PictureBox picReloj;
		private ToolBarButton cmdScript;
		private ToolBarButton toolExportarSeparador;
		private ToolBarButton cmdExportReport;
		private ToolBarButton cmdImportReport;
		/// <summary>
		/// The panel bar tag used for the calculus panel. It is chosen by feature flag during
		/// initialization and read by SelectPanelButton and FixPanelBar, so both use the same tag.
		/// </summary>
		private string _calculusTag = "";
		private bool _isShowingPopup = false;
		/// <summary>
		/// When true, ChangesSaved asks before discarding work and GetConfirmation returns a
		/// warning text.
		/// </summary>
		public bool MustSaveChanges = false;

		public ApplicationEditor()
		{
			InitializeComponent();
		}

		public string Version
		{
			get { return cliVersion; }
			set { cliVersion = value; }
		}
		public bool IsShowingPopup
		{
			get { return _isShowingPopup; }
			set { _isShowingPopup = value; }
		}

		#region Auxiliars for WebServices

		/// <summary>
		/// Only "SERVER" (mapped to "WWW") and "PROXY" are accepted, and any other type throws
		/// before the client proxy is touched. authType is cast to AuthenticationType without a
		/// range check, because C# enum casts accept any integer.
		/// </summary>
		public void SetCredentials(string type, string prefix, string username, string password, int authType)
		{
			Ixnetra.Remoter.Interception.WebCredentials credential;
			if (type == "SERVER")
			{
				credential = new Ixnetra.Remoter.Interception.WebCredentials("WWW");
			}
			else if (type == "PROXY")
			{
				credential = new Ixnetra.Remoter.Interception.WebCredentials("PROXY");
			}
			else
			{
				throw new Exception("Invalid credential type received");
			}

			// The fields are filled before the single SetCredentials call, so the proxy only ever
			// receives a complete credential.
			credential.autenticationType = (Ixnetra.Remoter.Interception.AuthenticationType)authType;
			credential.password = password;
			credential.prefix = prefix;
			credential.username = username;

			Ixnetra.Remoter.Interception.ClientProxy.SetCredentials(credential);
		}

		[DllImport("user32.dll")]
		private static extern IntPtr GetActiveWindow();

		[DllImport("user32.dll")]
		private static extern IntPtr GetParent(IntPtr hwnd);

		/// <summary>
		/// For GetAsyncKeyState, the low bit of the result reports a press since the previous call,
		/// and BytesReceived polls that bit.
		/// </summary>
		[DllImport("user32", SetLastError = true)]
		private static extern short GetAsyncKeyState(int vKey);

		const int VK_ESCAPE = 0x1B;

		#endregion

		#region Inicializacion

		/// <summary>
		/// The Tag server address is applied on every call, even after initialization, so a later
		/// Tag change retargets the HTTP server. The rest runs once. SelfConnect fills UserSettings
		/// and Features, which Bind and the feature checks below read, so it must come before
		/// cmdFile.New and the Load* calls.
		/// </summary>
		public void ApplicationEditorInitialize()
		{
			try
			{
				if (Tag != null)
					Ixnetra.Remoter.Interception.AppSettings.SetHttpServer(Tag.ToString());

				if (initialized)
					return;

				// Clears any previous notification callback before SelfConnect installs
				// BytesReceived again.
				ActiveNotification.Clear();
				Tx.CheckVersion();
				panHome = new panHome();
				panHome.Application = this;
				cmdView		= new cmdView(this);
				cmdFile		= new cmdFile(this);
				cmdPivot	= new cmdPivot(this);
				cmdEdit		= new cmdEdit(this);
				cmdInsert	= new Commands.cmdInsert(this);
				// Subscribed only here, behind the initialized guard, so the handler is attached
				// once.
				this.nPanelBar.SelectedItemChange += new EventHandler(nPanelBar_SelectedItemChange);
				this.panExploring = new panExploring();
				this.panExploring.Application = this;
				// On 256-color displays the toolbar gets a palette color that renders on a limited
				// palette. nPanelBar_SelectedItemChange makes the same check for the calculus
				// border.
				if (Ixnetra.News.Windows.Forms.CurrentMachine.ScreenColors <= 256)
				{
					toolBar1.BackColor	= Paleta.GrisPocosColores;
				}
				panHome.lblVersion.Text = this.cliVersion;
				SelfConnect();
				cmdFile.New();
				SelectPanelButton(PanelButton.Explore);
				LoadToolbarTooltips();
				LoadScriptButton();
				LoadImportExportReportButton();

				SaveCodeBase();

				this.panExploring.PreCalculateTree();

				DeployStuff = new DeployComponents();

				// Without the CalculatedMembers key the designer's ButtonTags list, which already
				// holds LBL_CALCULOS, stays in place. With the key the list is rewritten so that
				// its second button carries LBL_CALCULOS_RESTRICTED. _calculusTag always matches
				// that button, so SelectPanelButton and FixPanelBar address the right entry.
				if (!Features.Current.ContainsKey(FeaturesEnum.CalculatedMembers))
					_calculusTag = "LBL_CALCULOS";
				else
				{	_calculusTag = "LBL_CALCULOS_RESTRICTED";
					this.nPanelBar.ButtonTags = "LBL_EXPLORAR," + _calculusTag + ",LBL_FORMATO,LBL_IMPRIMIR";
				}
			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				initialized = true;
			}
		}

		/// <summary>
		/// Writes the current HTTP server as "LastServer" under a SOFTWARE subkey of
		/// HKEY_CURRENT_USER; the hive opened is the current user's despite the variable name. Any
		/// registry error is swallowed so initialization goes on.
		/// </summary>
		private void SaveCodeBase()
		{
			string ws = Ixnetra.Remoter.Interception.AppSettings.GetHttpServer();

			try
			{
				Microsoft.Win32.RegistryKey hklm = Microsoft.Win32.Registry.CurrentUser;
				Microsoft.Win32.RegistryKey software = hklm.CreateSubKey("SOFTWARE\\Ixnetra\\NEWS");
				if (software  != null)
				{
					software.SetValue("LastServer", ws);
					software.Close();
				}
				hklm.Close();
			} catch {}
		}

		/// <summary>
		/// Only ever shows the button. It starts hidden in InitializeComponent, so without the
		/// feature it stays hidden.
		/// </summary>
		private void LoadScriptButton()
		{
			if(Ixnetra.News.Entities.Features.Current.ContainsKey(FeaturesEnum.RecordAndPlayback))
			{
				this.cmdScript.Visible = true;
			}
		}
		/// <summary>
		/// The separator and both report backup buttons share one flag, so they appear and
		/// disappear together.
		/// </summary>
		private void LoadImportExportReportButton()
		{
			bool visible = Ixnetra.News.Entities.Features.Current.ContainsKey(FeaturesEnum.ReportBackup);
			toolExportarSeparador.Visible = visible;
			cmdImportReport.Visible = visible;
			cmdExportReport.Visible = visible;
		}
		/// <summary>
		/// Button tooltips hold resource keys such as "LBL_ABRIR_TOOLTIP" until this pass replaces
		/// them with Tx.Get text. Buttons with empty tooltips are skipped.
		/// </summary>
		private void LoadToolbarTooltips()
		{
			foreach(ToolBarButton btnCurrent in toolBar1.Buttons)
			{
				if (btnCurrent.ToolTipText != "")
					btnCurrent.ToolTipText = Tx.Get(btnCurrent.ToolTipText);
			}
		}
		#endregion

		#region Dispose code generated

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Calls ActiveNotification.Clear, the counterpart of the Set in SelfConnect, so the
			// BytesReceived callback is dropped together with the control.
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
				ActiveNotification.Clear();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// Builds the menus, the toolbar and the panels. Each toolbar button's Tag must match a
		/// case in SimulatedButtonClick and the names passed to PushState, and its ImageIndex
		/// points into imageList1. Tooltip texts are resource keys that LoadToolbarTooltips
		/// translates later.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ApplicationEditor));
			this.cmbZoom = new System.Windows.Forms.ComboBox();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.lblZoom = new System.Windows.Forms.Label();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.cmdFile2 = new System.Windows.Forms.MenuItem();
			this.mnuNew = new System.Windows.Forms.MenuItem();
			this.mnuOpen = new System.Windows.Forms.MenuItem();
			this.mnuClose = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			this.mnuSave = new System.Windows.Forms.MenuItem();
			this.mnuSaveAs = new System.Windows.Forms.MenuItem();
			this.menuItem20 = new System.Windows.Forms.MenuItem();
			this.mnuConnect = new System.Windows.Forms.MenuItem();
			this.mnuDisconnect = new System.Windows.Forms.MenuItem();
			this.menuItem34 = new System.Windows.Forms.MenuItem();
			this.mnuExportMetafile = new System.Windows.Forms.MenuItem();
			this.mnuPublish = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.mnuPageSetup = new System.Windows.Forms.MenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.MenuItem();
			this.mnuPrint = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.mnuSendTo = new System.Windows.Forms.MenuItem();
			this.mnuMailRecipient = new System.Windows.Forms.MenuItem();
			this.menuItem21 = new System.Windows.Forms.MenuItem();
			this.mnuExit = new System.Windows.Forms.MenuItem();
			this.cmdEdit2 = new System.Windows.Forms.MenuItem();
			this.mnuUndo = new System.Windows.Forms.MenuItem();
			this.mnuRedo = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.mnuCut = new System.Windows.Forms.MenuItem();
			this.mnuCopy = new System.Windows.Forms.MenuItem();
			this.mnuPaste = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuDelete = new System.Windows.Forms.MenuItem();
			this.mnuDeletePage = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mnuSelect = new System.Windows.Forms.MenuItem();
			this.mnuSelectAll = new System.Windows.Forms.MenuItem();
			this.menuItem22 = new System.Windows.Forms.MenuItem();
			this.mnuSelectTable = new System.Windows.Forms.MenuItem();
			this.mnuSelectDimension = new System.Windows.Forms.MenuItem();
			this.menuItem23 = new System.Windows.Forms.MenuItem();
			this.mnuSelectColumn = new System.Windows.Forms.MenuItem();
			this.mnuSelectRow = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.mnuFind = new System.Windows.Forms.MenuItem();
			this.mnuReplace = new System.Windows.Forms.MenuItem();
			this.menuItem9 = new System.Windows.Forms.MenuItem();
			this.mnuSort = new System.Windows.Forms.MenuItem();
			this.mnuBringToFront = new System.Windows.Forms.MenuItem();
			this.mnuSendToBack = new System.Windows.Forms.MenuItem();
			this.mnuBringForward = new System.Windows.Forms.MenuItem();
			this.mnuSendBackward = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.mnuAlign = new System.Windows.Forms.MenuItem();
			this.mnuAlignLeft = new System.Windows.Forms.MenuItem();
			this.mnuAlignCenter = new System.Windows.Forms.MenuItem();
			this.mnuAlignRight = new System.Windows.Forms.MenuItem();
			this.menuItem24 = new System.Windows.Forms.MenuItem();
			this.mnuAlignUp = new System.Windows.Forms.MenuItem();
			this.mnuAlignMiddle = new System.Windows.Forms.MenuItem();
			this.mnuAlignBottom = new System.Windows.Forms.MenuItem();
			this.menuItem25 = new System.Windows.Forms.MenuItem();
			this.menuItem19 = new System.Windows.Forms.MenuItem();
			this.menuItem10 = new System.Windows.Forms.MenuItem();
			this.mnuProperties = new System.Windows.Forms.MenuItem();
			this.cmdView2 = new System.Windows.Forms.MenuItem();
			this.mnuPageLayoutView = new System.Windows.Forms.MenuItem();
			this.mnuPrintLayoutView = new System.Windows.Forms.MenuItem();
			this.menuItem11 = new System.Windows.Forms.MenuItem();
			this.mnuToolBar = new System.Windows.Forms.MenuItem();
			this.menuItem26 = new System.Windows.Forms.MenuItem();
			this.menuItem27 = new System.Windows.Forms.MenuItem();
			this.menuItem28 = new System.Windows.Forms.MenuItem();
			this.mnuRuls = new System.Windows.Forms.MenuItem();
			this.mnuStatusBar = new System.Windows.Forms.MenuItem();
			this.mnuPrintGuide = new System.Windows.Forms.MenuItem();
			this.menuItem12 = new System.Windows.Forms.MenuItem();
			this.menuItem13 = new System.Windows.Forms.MenuItem();
			this.mnuGrid = new System.Windows.Forms.MenuItem();
			this.menuItem14 = new System.Windows.Forms.MenuItem();
			this.mnuZoom = new System.Windows.Forms.MenuItem();
			this.mnuZoomPageWidth = new System.Windows.Forms.MenuItem();
			this.mnuZoomPageHeight = new System.Windows.Forms.MenuItem();
			this.menuItem31 = new System.Windows.Forms.MenuItem();
			this.mnuZoom200 = new System.Windows.Forms.MenuItem();
			this.menuItem29 = new System.Windows.Forms.MenuItem();
			this.mnuZoom100 = new System.Windows.Forms.MenuItem();
			this.menuItem30 = new System.Windows.Forms.MenuItem();
			this.mnuZoom75 = new System.Windows.Forms.MenuItem();
			this.mnuZoom50 = new System.Windows.Forms.MenuItem();
			this.mnuZoom25 = new System.Windows.Forms.MenuItem();
			this.menuItem15 = new System.Windows.Forms.MenuItem();
			this.mnuOptions = new System.Windows.Forms.MenuItem();
			this.cmdInsert2 = new System.Windows.Forms.MenuItem();
			this.mnuPageBreak = new System.Windows.Forms.MenuItem();
			this.mnuInsertPage = new System.Windows.Forms.MenuItem();
			this.menuItem16 = new System.Windows.Forms.MenuItem();
			this.mnuTextBox = new System.Windows.Forms.MenuItem();
			this.mnuTable = new System.Windows.Forms.MenuItem();
			this.mmuGraph = new System.Windows.Forms.MenuItem();
			this.mnuPicture = new System.Windows.Forms.MenuItem();
			this.mnuSwitch = new System.Windows.Forms.MenuItem();
			this.menuItem17 = new System.Windows.Forms.MenuItem();
			this.mnuFilter = new System.Windows.Forms.MenuItem();
			this.mnuDimension = new System.Windows.Forms.MenuItem();
			this.mnuMember = new System.Windows.Forms.MenuItem();
			this.cmdHelp = new System.Windows.Forms.MenuItem();
			this.mnuHelpNewtown = new System.Windows.Forms.MenuItem();
			this.mnuSupport = new System.Windows.Forms.MenuItem();
			this.menuItem18 = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.panPreContainer = new System.Windows.Forms.Panel();
			this.panContainer = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.nTitulo = new Ixnetra.News.Windows.Forms.nTitle();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.nPanelBar = new Ixnetra.News.Windows.Forms.nPanelBar();
			this.nTopLine = new Ixnetra.News.Windows.Forms.nLine();
			this.lblStatus = new System.Windows.Forms.Label();
			this.panPreContenedorToolbar = new Ixnetra.News.Windows.Forms.nPanelBorderedActive();
			this.panContenedorToolbar = new System.Windows.Forms.Panel();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.cmdNuevo = new System.Windows.Forms.ToolBarButton();
			this.cmdAbrir = new System.Windows.Forms.ToolBarButton();
			this.cmdGuardar = new System.Windows.Forms.ToolBarButton();
			this.toolGuardarComoSeparator = new System.Windows.Forms.ToolBarButton();
			this.cmdGuardarComo = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.cmdPrint = new System.Windows.Forms.ToolBarButton();
			this.cmdCreateTable = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.cmdCut = new System.Windows.Forms.ToolBarButton();
			this.cmdCopy = new System.Windows.Forms.ToolBarButton();
			this.cmdPaste = new System.Windows.Forms.ToolBarButton();
			this.espacio = new System.Windows.Forms.ToolBarButton();
			this.espacio2 = new System.Windows.Forms.ToolBarButton();
			this.espacio3 = new System.Windows.Forms.ToolBarButton();
			this.espacio4 = new System.Windows.Forms.ToolBarButton();
			this.espacio6 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.cmdBack = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
			this.cmdForward = new System.Windows.Forms.ToolBarButton();
			this.vwViewTable = new System.Windows.Forms.ToolBarButton();
			this.vwViewChart = new System.Windows.Forms.ToolBarButton();
			this.vwViewBoth = new System.Windows.Forms.ToolBarButton();
			this.vwViewDrill = new System.Windows.Forms.ToolBarButton();
			this.cmdCreateTextbox = new System.Windows.Forms.ToolBarButton();
			this.cmdCreateInstantChart = new System.Windows.Forms.ToolBarButton();
			this.separatorPageLayout = new System.Windows.Forms.ToolBarButton();
			this.cmdBringToFront = new System.Windows.Forms.ToolBarButton();
			this.cmdSendToBack = new System.Windows.Forms.ToolBarButton();
			this.cmdScript = new System.Windows.Forms.ToolBarButton();
			this.picReloj = new System.Windows.Forms.PictureBox();
			this.toolExportarSeparador = new System.Windows.Forms.ToolBarButton();
			this.cmdExportReport = new System.Windows.Forms.ToolBarButton();
			this.cmdImportReport = new System.Windows.Forms.ToolBarButton();
			this.panPreContainer.SuspendLayout();
			this.panContainer.SuspendLayout();
			this.panPreContenedorToolbar.SuspendLayout();
			this.panContenedorToolbar.SuspendLayout();
			this.SuspendLayout();
			// 
			// cmbZoom
			// 
			this.cmbZoom.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
			this.cmbZoom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbZoom.Items.AddRange(new object[] {
															 "10%",
															 "25%",
															 "50%",
															 "75%",
															 "100%",
															 "150%",
															 "200%",
															 "800%"});
			this.cmbZoom.Location = new System.Drawing.Point(736, 7);
			this.cmbZoom.Name = "cmbZoom";
			this.cmbZoom.Size = new System.Drawing.Size(64, 21);
			this.cmbZoom.TabIndex = 3;
			this.cmbZoom.Visible = false;
			this.cmbZoom.SelectedIndexChanged += new System.EventHandler(this.cmbZoom_SelectedIndexChanged);
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// lblZoom
			// 
			this.lblZoom.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
			this.lblZoom.Location = new System.Drawing.Point(696, 11);
			this.lblZoom.Name = "lblZoom";
			this.lblZoom.Size = new System.Drawing.Size(40, 16);
			this.lblZoom.TabIndex = 10;
			this.lblZoom.Text = "Zoom:";
			this.lblZoom.Visible = false;
			// 
			// checkBox1
			// 
			this.checkBox1.Location = new System.Drawing.Point(448, 8);
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.Size = new System.Drawing.Size(120, 16);
			this.checkBox1.TabIndex = 12;
			this.checkBox1.Text = "Show printing lines";
			this.checkBox1.Visible = false;
			this.checkBox1.CheckedChanged += new System.EventHandler(this.checkBox1_CheckedChanged);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new MenuItem[] {
																 this.cmdFile2,
																 this.cmdEdit2,
																 this.cmdView2,
																 this.cmdInsert2,
																 this.cmdHelp});
			// 
			// cmdFile2
			// 
			this.cmdFile2.Index = 0;
			this.cmdFile2.MenuItems.AddRange(new MenuItem[] {
																this.mnuNew,
																this.mnuOpen,
																this.mnuClose,
																this.menuItem8,
																this.mnuSave,
																this.mnuSaveAs,
																this.menuItem20,
																this.mnuConnect,
																this.mnuDisconnect,
																this.menuItem34,
																this.mnuExportMetafile,
																this.mnuPublish,
																this.menuItem4,
																this.mnuPageSetup,
																this.mnuPrintPreview,
																this.mnuPrint,
																this.menuItem1,
																this.mnuSendTo,
																this.menuItem21,
																this.mnuExit});
			this.cmdFile2.Text = "&Archivo";
			// 
			// mnuNew
			// 
			this.mnuNew.Index = 0;
			this.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.mnuNew.Text = "&Nuevo";
			// 
			// mnuOpen
			// 
			this.mnuOpen.Index = 1;
			this.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlA;
			this.mnuOpen.Text = "&Abrir...";
			// 
			// mnuClose
			// 
			this.mnuClose.Index = 2;
			this.mnuClose.Text = "&Cerrar";
			this.mnuClose.Click += new System.EventHandler(this.mnuClose_Click);
			// 
			// menuItem8
			// 
			this.menuItem8.Index = 3;
			this.menuItem8.Text = "-";
			// 
			// mnuSave
			// 
			this.mnuSave.Index = 4;
			this.mnuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlG;
			this.mnuSave.Text = "&Guardar";
			// 
			// mnuSaveAs
			// 
			this.mnuSaveAs.Index = 5;
			this.mnuSaveAs.Text = "G&uardar como...";
			// 
			// menuItem20
			// 
			this.menuItem20.Index = 6;
			this.menuItem20.Text = "-";
			// 
			// mnuConnect
			// 
			this.mnuConnect.Index = 7;
			this.mnuConnect.Text = "C&onectar...";
			// 
			// mnuDisconnect
			// 
			this.mnuDisconnect.Index = 8;
			this.mnuDisconnect.Text = "&Desconectar";
			// 
			// menuItem34
			// 
			this.menuItem34.Index = 9;
			this.menuItem34.Text = "-";
			// 
			// mnuExportMetafile
			// 
			this.mnuExportMetafile.Index = 10;
			this.mnuExportMetafile.Text = "E&xportar...";
			// 
			// mnuPublish
			// 
			this.mnuPublish.Index = 11;
			this.mnuPublish.Text = "Pu&blicar...";
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 12;
			this.menuItem4.Text = "-";
			// 
			// mnuPageSetup
			// 
			this.mnuPageSetup.Index = 13;
			this.mnuPageSetup.Text = "Con&figurar página...";
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Index = 14;
			this.mnuPrintPreview.Text = "Vista preli&minar";
			// 
			// mnuPrint
			// 
			this.mnuPrint.Index = 15;
			this.mnuPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
			this.mnuPrint.Text = "&Imprimir...";
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 16;
			this.menuItem1.Text = "-";
			// 
			// mnuSendTo
			// 
			this.mnuSendTo.Index = 17;
			this.mnuSendTo.MenuItems.AddRange(new MenuItem[] {
																 this.mnuMailRecipient});
			this.mnuSendTo.Text = "En&viar a...";
			// 
			// mnuMailRecipient
			// 
			this.mnuMailRecipient.Index = 0;
			this.mnuMailRecipient.Text = "Destinatario de &correo...";
			// 
			// menuItem21
			// 
			this.menuItem21.Index = 18;
			this.menuItem21.Text = "-";
			// 
			// mnuExit
			// 
			this.mnuExit.Index = 19;
			this.mnuExit.Text = "&Salir";
			// 
			// cmdEdit2
			// 
			this.cmdEdit2.Index = 1;
			this.cmdEdit2.MenuItems.AddRange(new MenuItem[] {
																this.mnuUndo,
																this.mnuRedo,
																this.menuItem2,
																this.mnuCut,
																this.mnuCopy,
																this.mnuPaste,
																this.menuItem3,
																this.mnuDelete,
																this.mnuDeletePage,
																this.menuItem5,
																this.mnuSelect,
																this.menuItem7,
																this.mnuFind,
																this.mnuReplace,
																this.menuItem9,
																this.mnuSort,
																this.menuItem6,
																this.mnuAlign,
																this.menuItem10,
																this.mnuProperties});
			this.cmdEdit2.Text = "&Edición";
			// 
			// mnuUndo
			// 
			this.mnuUndo.Index = 0;
			this.mnuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
			this.mnuUndo.Text = "&Deshacer";
			// 
			// mnuRedo
			// 
			this.mnuRedo.Index = 1;
			this.mnuRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY;
			this.mnuRedo.Text = "&Rehacer";
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 2;
			this.menuItem2.Text = "-";
			// 
			// mnuCut
			// 
			this.mnuCut.Index = 3;
			this.mnuCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
			this.mnuCut.Text = "Cor&tar";
			// 
			// mnuCopy
			// 
			this.mnuCopy.Index = 4;
			this.mnuCopy.Text = "&Copiar";
			// 
			// mnuPaste
			// 
			this.mnuPaste.Index = 5;
			this.mnuPaste.Text = "&Pegar";
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 6;
			this.menuItem3.Text = "-";
			// 
			// mnuDelete
			// 
			this.mnuDelete.Index = 7;
			this.mnuDelete.Text = "&Eliminar";
			// 
			// mnuDeletePage
			// 
			this.mnuDeletePage.Index = 8;
			this.mnuDeletePage.Text = "Eliminar pá&gina";
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 9;
			this.menuItem5.Text = "-";
			// 
			// mnuSelect
			// 
			this.mnuSelect.Index = 10;
			this.mnuSelect.MenuItems.AddRange(new MenuItem[] {
																 this.mnuSelectAll,
																 this.menuItem22,
																 this.mnuSelectTable,
																 this.mnuSelectDimension,
																 this.menuItem23,
																 this.mnuSelectColumn,
																 this.mnuSelectRow});
			this.mnuSelect.Text = "&Seleccionar";
			// 
			// mnuSelectAll
			// 
			this.mnuSelectAll.Index = 0;
			this.mnuSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlE;
			this.mnuSelectAll.Text = "&Todo";
			// 
			// menuItem22
			// 
			this.menuItem22.Index = 1;
			this.menuItem22.Text = "-";
			// 
			// mnuSelectTable
			// 
			this.mnuSelectTable.Index = 2;
			this.mnuSelectTable.Text = "Ta&bla";
			// 
			// mnuSelectDimension
			// 
			this.mnuSelectDimension.Index = 3;
			this.mnuSelectDimension.Text = "&Dimensión";
			// 
			// menuItem23
			// 
			this.menuItem23.Index = 4;
			this.menuItem23.Text = "-";
			// 
			// mnuSelectColumn
			// 
			this.mnuSelectColumn.Index = 5;
			this.mnuSelectColumn.Text = "&Columna";
			// 
			// mnuSelectRow
			// 
			this.mnuSelectRow.Index = 6;
			this.mnuSelectRow.Text = "&Fila";
			// 
			// menuItem7
			// 
			this.menuItem7.Index = 11;
			this.menuItem7.Text = "-";
			// 
			// mnuFind
			// 
			this.mnuFind.Index = 12;
			this.mnuFind.Shortcut = System.Windows.Forms.Shortcut.CtrlB;
			this.mnuFind.Text = "&Buscar...";
			// 
			// mnuReplace
			// 
			this.mnuReplace.Index = 13;
			this.mnuReplace.Shortcut = System.Windows.Forms.Shortcut.CtrlL;
			this.mnuReplace.Text = "Reempla&zar...";
			// 
			// menuItem9
			// 
			this.menuItem9.Index = 14;
			this.menuItem9.Text = "-";
			// 
			// mnuSort
			// 
			this.mnuSort.Index = 15;
			this.mnuSort.MenuItems.AddRange(new MenuItem[] {
															   this.mnuBringToFront,
															   this.mnuSendToBack,
															   this.mnuBringForward,
															   this.mnuSendBackward});
			this.mnuSort.Text = "&Ordenar";
			// 
			// mnuBringToFront
			// 
			this.mnuBringToFront.Index = 0;
			this.mnuBringToFront.Text = "Traer al &frente";
			// 
			// mnuSendToBack
			// 
			this.mnuSendToBack.Index = 1;
			this.mnuSendToBack.Text = "&Enviar al fondo";
			// 
			// mnuBringForward
			// 
			this.mnuBringForward.Index = 2;
			this.mnuBringForward.Text = "Traer hacia &adelante";
			// 
			// mnuSendBackward
			// 
			this.mnuSendBackward.Index = 3;
			this.mnuSendBackward.Text = "En&viar hacia atrás";
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 16;
			this.menuItem6.Text = "-";
			// 
			// mnuAlign
			// 
			this.mnuAlign.Index = 17;
			this.mnuAlign.MenuItems.AddRange(new MenuItem[] {
																this.mnuAlignLeft,
																this.mnuAlignCenter,
																this.mnuAlignRight,
																this.menuItem24,
																this.mnuAlignUp,
																this.mnuAlignMiddle,
																this.mnuAlignBottom,
																this.menuItem25,
																this.menuItem19});
			this.mnuAlign.Text = "&Alinear ";
			// 
			// mnuAlignLeft
			// 
			this.mnuAlignLeft.Index = 0;
			this.mnuAlignLeft.Text = "Alinear a la &izquierda";
			// 
			// mnuAlignCenter
			// 
			this.mnuAlignCenter.Index = 1;
			this.mnuAlignCenter.Text = "Alinear al &centro";
			// 
			// mnuAlignRight
			// 
			this.mnuAlignRight.Index = 2;
			this.mnuAlignRight.Text = "Alinear a la &derecha";
			// 
			// menuItem24
			// 
			this.menuItem24.Index = 3;
			this.menuItem24.Text = "-";
			// 
			// mnuAlignUp
			// 
			this.mnuAlignUp.Index = 4;
			this.mnuAlignUp.Text = "Alinear &arriba";
			// 
			// mnuAlignMiddle
			// 
			this.mnuAlignMiddle.Index = 5;
			this.mnuAlignMiddle.Text = "Alinear al &medio";
			// 
			// mnuAlignBottom
			// 
			this.mnuAlignBottom.Index = 6;
			this.mnuAlignBottom.Text = "Alinear a&bajo";
			// 
			// menuItem25
			// 
			this.menuItem25.Index = 7;
			this.menuItem25.Text = "-";
			// 
			// menuItem19
			// 
			this.menuItem19.Checked = true;
			this.menuItem19.Index = 8;
			this.menuItem19.Text = "Relativo a la &página";
			// 
			// menuItem10
			// 
			this.menuItem10.Index = 18;
			this.menuItem10.Text = "-";
			// 
			// mnuProperties
			// 
			this.mnuProperties.Index = 19;
			this.mnuProperties.Text = "P&ropiedades";
			// 
			// cmdView2
			// 
			this.cmdView2.Index = 2;
			this.cmdView2.MenuItems.AddRange(new MenuItem[] {
																this.mnuPageLayoutView,
																this.mnuPrintLayoutView,
																this.menuItem11,
																this.mnuToolBar,
																this.menuItem28,
																this.mnuRuls,
																this.mnuStatusBar,
																this.mnuPrintGuide,
																this.menuItem12,
																this.menuItem13,
																this.mnuGrid,
																this.menuItem14,
																this.mnuZoom,
																this.menuItem15,
																this.mnuOptions});
			this.cmdView2.Text = "&Ver";
			// 
			// mnuPageLayoutView
			// 
			this.mnuPageLayoutView.Index = 0;
			this.mnuPageLayoutView.Text = "&Diseño de pantalla";
			// 
			// mnuPrintLayoutView
			// 
			this.mnuPrintLayoutView.Index = 1;
			this.mnuPrintLayoutView.Text = "Diseño de im&presión";
			// 
			// menuItem11
			// 
			this.menuItem11.Index = 2;
			this.menuItem11.Text = "-";
			// 
			// mnuToolBar
			// 
			this.mnuToolBar.Index = 3;
			this.mnuToolBar.MenuItems.AddRange(new MenuItem[] {
																  this.menuItem26,
																  this.menuItem27});
			this.mnuToolBar.Text = "&Barras de herramientas";
			// 
			// menuItem26
			// 
			this.menuItem26.Index = 0;
			this.menuItem26.Text = "&Estándar";
			// 
			// menuItem27
			// 
			this.menuItem27.Index = 1;
			this.menuItem27.Text = "&Formato";
			// 
			// menuItem28
			// 
			this.menuItem28.Index = 4;
			this.menuItem28.Text = "-";
			// 
			// mnuRuls
			// 
			this.mnuRuls.Index = 5;
			this.mnuRuls.Text = "&Reglas";
			// 
			// mnuStatusBar
			// 
			this.mnuStatusBar.Checked = true;
			this.mnuStatusBar.Index = 6;
			this.mnuStatusBar.Text = "Barra de &estado";
			// 
			// mnuPrintGuide
			// 
			this.mnuPrintGuide.Index = 7;
			this.mnuPrintGuide.Text = "Gu&ías de impresión";
			// 
			// menuItem12
			// 
			this.menuItem12.Index = 8;
			this.menuItem12.Text = "Panel de &navegación";
			// 
			// menuItem13
			// 
			this.menuItem13.Index = 9;
			this.menuItem13.Text = "-";
			// 
			// mnuGrid
			// 
			this.mnuGrid.Index = 10;
			this.mnuGrid.Text = "&Grilla…";
			// 
			// menuItem14
			// 
			this.menuItem14.Index = 11;
			this.menuItem14.Text = "-";
			// 
			// mnuZoom
			// 
			this.mnuZoom.Index = 12;
			this.mnuZoom.MenuItems.AddRange(new MenuItem[] {
															   this.mnuZoomPageWidth,
															   this.mnuZoomPageHeight,
															   this.menuItem31,
															   this.mnuZoom200,
															   this.menuItem29,
															   this.mnuZoom100,
															   this.menuItem30,
															   this.mnuZoom75,
															   this.mnuZoom50,
															   this.mnuZoom25});
			this.mnuZoom.Text = "&Zoom";
			// 
			// mnuZoomPageWidth
			// 
			this.mnuZoomPageWidth.Index = 0;
			this.mnuZoomPageWidth.Text = "Ancho de página";
			// 
			// mnuZoomPageHeight
			// 
			this.mnuZoomPageHeight.Index = 1;
			this.mnuZoomPageHeight.Text = "Alto de página";
			// 
			// menuItem31
			// 
			this.menuItem31.Index = 2;
			this.menuItem31.Text = "-";
			// 
			// mnuZoom200
			// 
			this.mnuZoom200.Index = 3;
			this.mnuZoom200.Text = "200%";
			// 
			// menuItem29
			// 
			this.menuItem29.Index = 4;
			this.menuItem29.Text = "-";
			// 
			// mnuZoom100
			// 
			this.mnuZoom100.Index = 5;
			this.mnuZoom100.Text = "100%";
			// 
			// menuItem30
			// 
			this.menuItem30.Index = 6;
			this.menuItem30.Text = "-";
			// 
			// mnuZoom75
			// 
			this.mnuZoom75.Index = 7;
			this.mnuZoom75.Text = "75%";
			// 
			// mnuZoom50
			// 
			this.mnuZoom50.Index = 8;
			this.mnuZoom50.Text = "50%";
			// 
			// mnuZoom25
			// 
			this.mnuZoom25.Index = 9;
			this.mnuZoom25.Text = "25%";
			// 
			// menuItem15
			// 
			this.menuItem15.Index = 13;
			this.menuItem15.Text = "-";
			// 
			// mnuOptions
			// 
			this.mnuOptions.Index = 14;
			this.mnuOptions.Text = "&Opciones...";
			// 
			// cmdInsert2
			// 
			this.cmdInsert2.Index = 3;
			this.cmdInsert2.MenuItems.AddRange(new MenuItem[] {
																  this.mnuPageBreak,
																  this.mnuInsertPage,
																  this.menuItem16,
																  this.mnuTextBox,
																  this.mnuTable,
																  this.mmuGraph,
																  this.mnuPicture,
																  this.mnuSwitch,
																  this.menuItem17,
																  this.mnuFilter,
																  this.mnuDimension,
																  this.mnuMember});
			this.cmdInsert2.Text = "&Insertar";
			// 
			// mnuPageBreak
			// 
			this.mnuPageBreak.Index = 0;
			this.mnuPageBreak.Text = "&Salto de página";
			// 
			// mnuInsertPage
			// 
			this.mnuInsertPage.Index = 1;
			this.mnuInsertPage.Text = "&Página";
			// 
			// menuItem16
			// 
			this.menuItem16.Index = 2;
			this.menuItem16.Text = "-";
			// 
			// mnuTextBox
			// 
			this.mnuTextBox.Index = 3;
			this.mnuTextBox.Text = "&Cuadro de texto";
			// 
			// mnuTable
			// 
			this.mnuTable.Index = 4;
			this.mnuTable.Text = "&Tabla";
			// 
			// mmuGraph
			// 
			this.mmuGraph.Index = 5;
			this.mmuGraph.Text = "&Gráfico";
			// 
			// mnuPicture
			// 
			this.mnuPicture.Index = 6;
			this.mnuPicture.Text = "&Imagen";
			// 
			// mnuSwitch
			// 
			this.mnuSwitch.Index = 7;
			this.mnuSwitch.Text = "I&nterruptor";
			// 
			// menuItem17
			// 
			this.menuItem17.Index = 8;
			this.menuItem17.Text = "-";
			// 
			// mnuFilter
			// 
			this.mnuFilter.Index = 9;
			this.mnuFilter.Text = "&Filtro";
			// 
			// mnuDimension
			// 
			this.mnuDimension.Index = 10;
			this.mnuDimension.Text = "&Dimensión";
			// 
			// mnuMember
			// 
			this.mnuMember.Index = 11;
			this.mnuMember.Text = "&Miembro calculado";
			// 
			// cmdHelp
			// 
			this.cmdHelp.Index = 4;
			this.cmdHelp.MenuItems.AddRange(new MenuItem[] {
															   this.mnuHelpNewtown,
															   this.mnuSupport,
															   this.menuItem18,
															   this.mnuAbout});
			this.cmdHelp.Text = "Ay&uda";
			// 
			// mnuHelpNewtown
			// 
			this.mnuHelpNewtown.Index = 0;
			this.mnuHelpNewtown.Shortcut = System.Windows.Forms.Shortcut.F1;
			this.mnuHelpNewtown.Text = "Ay&uda de Newton ";
			// 
			// mnuSupport
			// 
			this.mnuSupport.Index = 1;
			this.mnuSupport.Text = "&Soporte";
			// 
			// menuItem18
			// 
			this.menuItem18.Index = 2;
			this.menuItem18.Text = "-";
			// 
			// mnuAbout
			// 
			this.mnuAbout.Index = 3;
			this.mnuAbout.Text = "&Acerca de Newton...";
			// 
			// panPreContainer
			// 
			this.panPreContainer.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.panPreContainer.Controls.Add(this.panContainer);
			this.panPreContainer.Controls.Add(this.nTitulo);
			this.panPreContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panPreContainer.Location = new System.Drawing.Point(234, 32);
			this.panPreContainer.Name = "panPreContainer";
			this.panPreContainer.Size = new System.Drawing.Size(570, 328);
			this.panPreContainer.TabIndex = 20;
			// 
			// panContainer
			// 
			this.panContainer.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.panContainer.Controls.Add(this.splitter1);
			this.panContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panContainer.Location = new System.Drawing.Point(0, 22);
			this.panContainer.Name = "panContainer";
			this.panContainer.Size = new System.Drawing.Size(570, 306);
			this.panContainer.TabIndex = 21;
			// 
			// splitter1
			// 
			this.splitter1.BackColor = System.Drawing.Color.White;
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Enabled = false;
			this.splitter1.Location = new System.Drawing.Point(0, 0);
			this.splitter1.MinSize = 0;
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(570, 4);
			this.splitter1.TabIndex = 20;
			this.splitter1.TabStop = false;
			this.splitter1.Visible = false;
			// 
			// nTitulo
			// 
			this.nTitulo.ActiveBorderColor = System.Drawing.SystemColors.WindowText;
			this.nTitulo.ActiveBorderColorLight = System.Drawing.Color.Empty;
			this.nTitulo.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(231)), ((System.Byte)(227)), ((System.Byte)(231)));
			this.nTitulo.BottomBorder = false;
			this.nTitulo.BottomBorderColor = System.Drawing.Color.Empty;
			this.nTitulo.Dock = System.Windows.Forms.DockStyle.Top;
			this.nTitulo.Font = new System.Drawing.Font("Tahoma", 8.25F, ((System.Drawing.FontStyle.Bold)), System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.nTitulo.LeftBorder = false;
			this.nTitulo.LeftBorderColor = System.Drawing.Color.Empty;
			this.nTitulo.Location = new System.Drawing.Point(0, 0);
			this.nTitulo.Name = "nTitulo";
			this.nTitulo.RightBorder = false;
			this.nTitulo.RightBorderColor = System.Drawing.Color.Empty;
			this.nTitulo.Size = new System.Drawing.Size(570, 22);
			this.nTitulo.TabIndex = 30;
			this.nTitulo.Text = "LBL_EXPLORAR";
			this.nTitulo.TopBorder = false;
			this.nTitulo.TopBorderColor = System.Drawing.Color.Empty;
			// 
			// splitter2
			// 
			this.splitter2.BackColor = System.Drawing.Color.White;
			this.splitter2.Location = new System.Drawing.Point(230, 32);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(4, 328);
			this.splitter2.TabIndex = 24;
			this.splitter2.TabStop = false;
			// 
			// nPanelBar
			// 
			this.nPanelBar.BackColor = System.Drawing.Color.White;
			this.nPanelBar.ButtonIcons = "Panel_Formatting,Panel_Formatting,Panel_Formatting,Panel_Printing";
			this.nPanelBar.ButtonTags = "LBL_EXPLORAR,LBL_CALCULOS,LBL_FORMATO,LBL_IMPRIMIR";
			this.nPanelBar.Dock = System.Windows.Forms.DockStyle.Left;
			this.nPanelBar.Location = new System.Drawing.Point(0, 31);
			this.nPanelBar.Name = "nPanelBar";
			this.nPanelBar.SelectedItemTag = "LBL_EXPLORAR";
			this.nPanelBar.Size = new System.Drawing.Size(230, 329);
			this.nPanelBar.TabIndex = 26;
			this.nPanelBar.Visible = false;
			this.nPanelBar.VisibleElements = 4;
			// 
			// nTopLine
			// 
			this.nTopLine.ActiveBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(128)), ((System.Byte)(255)), ((System.Byte)(128)));
			this.nTopLine.ActiveBorderColorLight = System.Drawing.Color.Empty;
			this.nTopLine.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(128)), ((System.Byte)(255)), ((System.Byte)(128)));
			this.nTopLine.Dock = System.Windows.Forms.DockStyle.Top;
			this.nTopLine.Location = new System.Drawing.Point(230, 31);
			this.nTopLine.Name = "nTopLine";
			this.nTopLine.Size = new System.Drawing.Size(574, 1);
			this.nTopLine.TabIndex = 27;
			this.nTopLine.TabStop = false;
			this.nTopLine.Text = "nLine1";
			// 
			// lblStatus
			// 
			this.lblStatus.AutoSize = true;
			this.lblStatus.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.lblStatus.Location = new System.Drawing.Point(730, 345);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(73, 17);
			this.lblStatus.TabIndex = 28;
			this.lblStatus.Text = "125 de 250kb";
			this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblStatus.Visible = false;
			// 
			// panPreContenedorToolbar
			// 
			this.panPreContenedorToolbar.ActiveBorderColor = System.Drawing.Color.Empty;
			this.panPreContenedorToolbar.ActiveBorderColorLight = System.Drawing.Color.Empty;
			this.panPreContenedorToolbar.BottomBorder = false;
			this.panPreContenedorToolbar.BottomBorderColor = System.Drawing.Color.Empty;
			this.panPreContenedorToolbar.Controls.Add(this.panContenedorToolbar);
			this.panPreContenedorToolbar.Dock = System.Windows.Forms.DockStyle.Top;
			this.panPreContenedorToolbar.DockPadding.Bottom = 1;
			this.panPreContenedorToolbar.DockPadding.Left = 4;
			this.panPreContenedorToolbar.DockPadding.Right = 1;
			this.panPreContenedorToolbar.DockPadding.Top = 5;
			this.panPreContenedorToolbar.LeftBorder = true;
			this.panPreContenedorToolbar.LeftBorderColor = System.Drawing.Color.Empty;
			this.panPreContenedorToolbar.Location = new System.Drawing.Point(0, 0);
			this.panPreContenedorToolbar.Name = "panPreContenedorToolbar";
			this.panPreContenedorToolbar.RightBorder = true;
			this.panPreContenedorToolbar.RightBorderColor = System.Drawing.Color.Empty;
			this.panPreContenedorToolbar.Size = new System.Drawing.Size(804, 31);
			this.panPreContenedorToolbar.TabIndex = 29;
			this.panPreContenedorToolbar.TopBorder = true;
			this.panPreContenedorToolbar.TopBorderColor = System.Drawing.Color.Empty;
			// 
			// panContenedorToolbar
			// 
			this.panContenedorToolbar.Controls.Add(this.toolBar1);
			this.panContenedorToolbar.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panContenedorToolbar.Location = new System.Drawing.Point(4, 5);
			this.panContenedorToolbar.Name = "panContenedorToolbar";
			this.panContenedorToolbar.Size = new System.Drawing.Size(799, 25);
			this.panContenedorToolbar.TabIndex = 10;
			// 
			// toolBar1
			// 
			this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.cmdNuevo,
																						this.cmdAbrir,
																						this.cmdGuardar,
																						this.toolGuardarComoSeparator,
																						this.cmdGuardarComo,
																						this.toolExportarSeparador,
																						this.cmdExportReport,
																						this.cmdImportReport,
																						this.toolBarButton4,
																						this.cmdPrint,
																						this.cmdCreateTable,
																						this.toolBarButton2,
																						this.cmdCut,
																						this.cmdCopy,
																						this.cmdPaste,
																						this.espacio,
																						this.espacio2,
																						this.espacio3,
																						this.espacio4,
																						this.espacio6,
																						this.toolBarButton1,
																						this.cmdBack,
																						this.toolBarButton5,
																						this.cmdForward,
																						this.vwViewTable,
																						this.vwViewChart,
																						this.vwViewBoth,
																						this.vwViewDrill,
																						this.cmdCreateTextbox,
																						this.cmdCreateInstantChart,
																						this.separatorPageLayout,
																						this.cmdBringToFront,
																						this.cmdSendToBack,
																						this.cmdScript});
			this.toolBar1.ButtonSize = new System.Drawing.Size(23, 22);
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Location = new System.Drawing.Point(0, -2);
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(805, 28);
			this.toolBar1.TabIndex = 9;
			this.toolBar1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.toolBar1_MouseUp);
			// 
			// cmdNuevo
			// 
			this.cmdNuevo.ImageIndex = 8;
			this.cmdNuevo.Tag = "cmdNuevo";
			this.cmdNuevo.ToolTipText = "LBL_INICIO_TOOLTIP";
			// 
			// cmdAbrir
			// 
			this.cmdAbrir.ImageIndex = 4;
			this.cmdAbrir.Tag = "cmdAbrir";
			this.cmdAbrir.ToolTipText = "LBL_ABRIR_TOOLTIP";
			// 
			// cmdGuardar
			// 
			this.cmdGuardar.ImageIndex = 11;
			this.cmdGuardar.Tag = "cmdGuardar";
			this.cmdGuardar.ToolTipText = "LBL_GUARDAR_TOOLTIP";
			// 
			// toolGuardarComoSeparator
			// 
			this.toolGuardarComoSeparator.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// cmdGuardarComo
			// 
			this.cmdGuardarComo.ImageIndex = 5;
			this.cmdGuardarComo.Tag = "cmdGuardarComo";
			this.cmdGuardarComo.ToolTipText = "LBL_GUARDARCOMO_TOOLTIP";
			// 
			// toolBarButton4
			// 
			this.toolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// cmdPrint
			// 
			this.cmdPrint.ImageIndex = 22;
			this.cmdPrint.Tag = "cmdPrint";
			this.cmdPrint.ToolTipText = "LBL_IMPRIMIR_TOOLTIP";
			// 
			// cmdCreateTable
			// 
			this.cmdCreateTable.ImageIndex = 3;
			this.cmdCreateTable.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.cmdCreateTable.Tag = "cmdCreateTable";
			this.cmdCreateTable.Visible = false;
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			this.toolBarButton2.Visible = false;
			// 
			// cmdCut
			// 
			this.cmdCut.ImageIndex = 13;
			this.cmdCut.Tag = "cmdCut";
			this.cmdCut.Visible = false;
			// 
			// cmdCopy
			// 
			this.cmdCopy.ImageIndex = 9;
			this.cmdCopy.Tag = "cmdCopy";
			this.cmdCopy.Visible = false;
			// 
			// cmdPaste
			// 
			this.cmdPaste.ImageIndex = 14;
			this.cmdPaste.Tag = "cmdPaste";
			this.cmdPaste.Visible = false;
			// 
			// espacio
			// 
			this.espacio.Enabled = false;
			// 
			// espacio2
			// 
			this.espacio2.Enabled = false;
			// 
			// espacio3
			// 
			this.espacio3.Enabled = false;
			// 
			// espacio4
			// 
			this.espacio4.Enabled = false;
			// 
			// espacio6
			// 
			this.espacio6.Enabled = false;
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			this.toolBarButton1.Visible = false;
			// 
			// cmdBack
			// 
			this.cmdBack.Enabled = false;
			this.cmdBack.ImageIndex = 21;
			this.cmdBack.Tag = "cmdBack";
			this.cmdBack.ToolTipText = "LBL_ATRAS_TOOLTIP";
			// 
			// toolBarButton5
			// 
			this.toolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// cmdForward
			// 
			this.cmdForward.Enabled = false;
			this.cmdForward.ImageIndex = 20;
			this.cmdForward.Tag = "cmdForward";
			this.cmdForward.ToolTipText = "LBL_ADELANTE_TOOLTIP";
			// 
			// vwViewTable
			// 
			this.vwViewTable.ImageIndex = 26;
			this.vwViewTable.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.vwViewTable.Tag = "vwViewTable";
			this.vwViewTable.ToolTipText = "LBL_DATOS_TOOLTIP";
			// 
			// vwViewChart
			// 
			this.vwViewChart.ImageIndex = 6;
			this.vwViewChart.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.vwViewChart.Tag = "vwViewChart";
			this.vwViewChart.ToolTipText = "LBL_GRAFICO_TOOLTIP";
			// 
			// vwViewBoth
			// 
			this.vwViewBoth.ImageIndex = 25;
			this.vwViewBoth.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.vwViewBoth.Tag = "vwViewBoth";
			this.vwViewBoth.ToolTipText = "LBL_AMBOS_TOOLTIP";
			// 
			// vwViewDrill
			// 
			this.vwViewDrill.ImageIndex = 1;
			this.vwViewDrill.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.vwViewDrill.Tag = "vwViewDrill";
			this.vwViewDrill.ToolTipText = "LBL_DRILL_TOOLTIP";
			// 
			// cmdCreateTextbox
			// 
			this.cmdCreateTextbox.ImageIndex = 1;
			this.cmdCreateTextbox.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.cmdCreateTextbox.Tag = "cmdCreateTextbox";
			this.cmdCreateTextbox.Visible = false;
			// 
			// cmdCreateInstantChart
			// 
			this.cmdCreateInstantChart.ImageIndex = 6;
			this.cmdCreateInstantChart.Tag = "cmdCreateInstantChart";
			this.cmdCreateInstantChart.Visible = false;
			// 
			// separatorPageLayout
			// 
			this.separatorPageLayout.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			this.separatorPageLayout.Visible = false;
			// 
			// cmdBringToFront
			// 
			this.cmdBringToFront.ImageIndex = 23;
			this.cmdBringToFront.Tag = "cmdBringToFront";
			this.cmdBringToFront.ToolTipText = "LBL_TRAER_AL_FRENTE_TOOLTIP";
			this.cmdBringToFront.Visible = false;
			// 
			// cmdSendToBack
			// 
			this.cmdSendToBack.ImageIndex = 24;
			this.cmdSendToBack.Tag = "cmdSendToBack";
			this.cmdSendToBack.ToolTipText = "LBL_ENVIAR_AL_FONDO_TOOLTIP";
			this.cmdSendToBack.Visible = false;
			// 
			// cmdScript
			// 
			this.cmdScript.ImageIndex = 27;
			this.cmdScript.Tag = "cmdScript";
			this.cmdScript.Visible = false;
			// 
			// picReloj
			// 
			this.picReloj.BackColor = System.Drawing.Color.Gray;
			this.picReloj.Image = ((System.Drawing.Image)(resources.GetObject("picReloj.Image")));
			this.picReloj.Location = new System.Drawing.Point(377, 155);
			this.picReloj.Name = "picReloj";
			this.picReloj.Size = new System.Drawing.Size(51, 51);
			this.picReloj.TabIndex = 32;
			this.picReloj.TabStop = false;
			this.picReloj.Visible = false;
			// 
			// toolExportarSeparador
			// 
			this.toolExportarSeparador.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// cmdExportReport
			// 
			this.cmdExportReport.ImageIndex = 28;
			this.cmdExportReport.Tag = "cmdExportReport";
			this.cmdExportReport.ToolTipText = "LBL_EXPORTREPORT_TOOLTIP";
			// 
			// cmdImportReport
			// 
			this.cmdImportReport.ImageIndex = 29;
			this.cmdImportReport.Tag = "cmdImportReport";
			this.cmdImportReport.ToolTipText = "LBL_IMPORTREPORT_TOOLTIP";
			// 
			// ApplicationEditor
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.Controls.Add(this.picReloj);
			this.Controls.Add(this.lblStatus);
			this.Controls.Add(this.cmbZoom);
			this.Controls.Add(this.panPreContainer);
			this.Controls.Add(this.splitter2);
			this.Controls.Add(this.checkBox1);
			this.Controls.Add(this.lblZoom);
			this.Controls.Add(this.nTopLine);
			this.Controls.Add(this.nPanelBar);
			this.Controls.Add(this.panPreContenedorToolbar);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "ApplicationEditor";
			this.Size = new System.Drawing.Size(804, 360);
			this.Load += new System.EventHandler(this.Start_Load);
			this.panPreContainer.ResumeLayout(false);
			this.panContainer.ResumeLayout(false);
			this.panPreContenedorToolbar.ResumeLayout(false);
			this.panContenedorToolbar.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Centers picReloj horizontally with its bottom edge on the vertical middle. For an
		/// 804x360 client and a 51x51 picture: x = 402 - 25 = 377 and y = 180 - 51 = 129.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			picReloj.Location = new Point(
				((this.ClientSize.Width / 2) - (picReloj.Width / 2)),
				((this.ClientSize.Height / 2) - picReloj.Height)
				); 		
			base.OnResize(e);
		}

		#region Layout Helpers

		/// <summary>
		/// Does nothing while the home panel is first in panPreContainer. Otherwise it cancels
		/// pending view actions, swaps panContainer for reportViewPageLayout and shows the zoom and
		/// ordering tools. nTitulo is added after the view, and WinForms docks in reverse z-order,
		/// so the title takes the top strip before the view fills the rest.
		/// </summary>
		internal void SetPageView()
		{
			if (panPreContainer.Controls[0] != this.panHome)
			{
				ActiveViewPort.ResetActions();
				panPreContainer.Controls.Clear();
				panPreContainer.Controls.Add(reportViewPageLayout);
				panPreContainer.Controls.Add(nTitulo);

				nTitulo.Dock = DockStyle.Top;
				lblZoom.Visible = true;
				cmbZoom.Visible = true;
				separatorPageLayout.Visible = true;
				cmdSendToBack.Visible = true;
				cmdBringToFront.Visible = true;

				reportViewPageLayout.Dock = DockStyle.Fill;
				reportViewPageLayout.Content.ActivePageViewLayout = PageViewLayout.PrintLayout;
				reportViewPageLayout.Focus();
				FixToolbarButtons();
			}
		}

		/// <summary>
		/// Restores panContainer in place of the home panel, using the same add order as
		/// SetPageView so the title docks first. It also retitles and re-enables the side panels
		/// from the active content.
		/// </summary>
		internal void HideHome()
		{
			panPreContainer.Controls.Clear();
			panPreContainer.Controls.Add(panContainer);
			panPreContainer.Controls.Add(nTitulo);
			nTitulo.Dock = DockStyle.Top;
			panContainer.Dock = DockStyle.Fill;
			nTitulo.Text = ActiveViewPort.Content.Title;
			FixPanelBar();
			if (IsHomeVisible == true)
			{
				IsHomeVisible = false;
			}
		}

		/// <summary>
		/// Pushes the measuring units to each report view that exists, skipping any that are null.
		/// </summary>
		internal void SetUnits(Ixnetra.UI.Controls.Units unit)
		{
			if (reportViewCenter != null)
				reportViewCenter.Units = unit;
			if (reportViewTop != null)
				reportViewTop.Units = unit;
			if (reportViewPageLayout != null)
				reportViewPageLayout.Units = unit;
		}

		/// <summary>
		/// Detaches the handlers Bind hooked on the views, so an old view stops calling back into
		/// this editor. Removing with a new delegate works because delegate equality compares
		/// target and method.
		/// </summary>
		internal void CloseReport()
		{
			if (ActiveViewPort != null)
				ActiveViewPort.ReleaseActive();

			if (reportViewCenter != null)
			{
				reportViewCenter.ActionsReset -= new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ReportView_ActionsReset);
				reportViewCenter.CurrentPageChanged -= new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ActiveViewPort_CurrentPageChanged);
				reportViewCenter.GotFocus -= new EventHandler(reportViewCenter_GotFocus);
			}

			if (reportViewTop != null)
			{
				reportViewTop.ActionsReset -= new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ReportView_ActionsReset);
				reportViewTop.CurrentPageChanged -= new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ActiveViewPort_CurrentPageChanged);
				reportViewTop.GotFocus -= new EventHandler(reportViewTop_GotFocus);
			}
			splitter1.Visible = false;
		}

		#endregion

		/// <summary>
		/// Returns lowercase "true" or "false" text built from the initialized flag.
		/// </summary>
		public string Loaded
		{
			get { return initialized ? "true" : "false"; }
		}

		#region Home
		/// <summary>
		/// Fills at most four recent and four top reports into the home panel, the slots past the
		/// returned ones emptied (from the last, so an empty list ends on the first slot's "no
		/// reports" text). It then disables the panels and the toolbar until a report is chosen.
		/// </summary>
		internal void ShowHome()
		{
			Ixnetra.News.Entities.Report[] history;
			history = (Ixnetra.News.Entities.Report[])Rules.Call("UserOptions.GetRecent", 0, 4);
			for (int w1 = 3; w1 >= 0; w1--)
			{
				panHome.SetRecent(w1, w1 < history.Length ? history[w1] : null);
			}
			history = (Ixnetra.News.Entities.Report[])Rules.Call("SystemOptions.GetTop", 0, 4);
			for (int t1 = 3; t1 >= 0; t1--)
			{
				panHome.SetTop(t1, t1 < history.Length ? history[t1] : null);
			}

			panPreContainer.Controls.Clear();
			panPreContainer.Controls.Add(panHome);
			panPreContainer.Controls.Add(nTitulo);
			nTitulo.Dock = DockStyle.Top;
			panHome.Dock = DockStyle.Fill;
			nTitulo.Text = Tx.Get("LBL_WELCOME");
			// The panels and toolbar stay disabled until a selection change.
			// reportViewCenter_ActiveSelectionChanged then re-enables the toolbar because
			// cmdGuardar is disabled here.
			cmdView.DisablePanels();
			EnableToolbar(false);
			this.panHome.UpdatePermissions();
			IsHomeVisible = true;
		}
		#endregion

		/// <summary>
		/// Nesting counter for the wait state. Each StartWait adds one, and the cursor and picReloj
		/// are cleared only when the count returns to zero: two StartWait calls followed by one
		/// EndWait leave the clock visible.
		/// </summary>
		int WaitCount = 0;
		bool _endedWaiting = false;

		public void StartWait()
		{
			_endedWaiting = false;
			WaitCount ++;
			Cursor.Current = Cursors.WaitCursor;
			picReloj.Visible = true;
		}

		/// <summary>
		/// Clamping at zero keeps an unmatched EndWait from taking the count below zero. Without
		/// it, the next StartWait/EndWait pair would end at -1 and never clear the cursor.
		/// </summary>
		public void EndWait()
		{
			WaitCount --;
			if (WaitCount < 0)
				WaitCount = 0;
			if (WaitCount == 0)
			{
				Cursor.Current = Cursors.Default;
				_endedWaiting = true;
				picReloj.Visible = false;
			}
		}

		/// <summary>
		/// Sets the count to zero and then calls EndWait, which goes to -1, clamps back to 0 and
		/// clears the cursor. This ends the wait however many starts are unmatched, which is why
		/// the toolbar's catch block calls it.
		/// </summary>
		public void ResetWait()
		{
			WaitCount = 0;
			EndWait();
		}

		#region Events

		/// <summary>
		/// Mirror of SetPageView: skipped while home shows; otherwise it brings back panContainer
		/// in tab layout and hides the zoom and ordering tools.
		/// </summary>
		internal void SetControlView()
		{
			if (panPreContainer.Controls[0] != this.panHome)
			{
				ActiveViewPort.ResetActions();
				panPreContainer.Controls.Clear();
				panPreContainer.Controls.Add(panContainer);
				panPreContainer.Controls.Add(nTitulo);

				nTitulo.Dock = DockStyle.Top;
				lblZoom.Visible = false;
				cmbZoom.Visible = false;
				separatorPageLayout.Visible = false;
				cmdSendToBack.Visible = false;
				cmdBringToFront.Visible = false;

				panContainer.Dock = DockStyle.Fill;
				ActiveViewPort.Content.ActivePageViewLayout = PageViewLayout.TabLayout;
				panContainer.Focus();
			}
		}

		public string BrowseReport(string currentReport)
		{
			return cmdFile.Browse(currentReport);
		}

		private void Start_Load(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Drops the trailing "%" and scales by 0.01, so "150%" becomes 1.5. Changes made in code
		/// during ArrangeToolbar are ignored through bArranging.
		/// </summary>
		private void cmbZoom_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!bArranging)
				ActiveViewPort.Zoom = ((float)0.01 * float.Parse(cmbZoom.Text.Substring(0, cmbZoom.Text.Length - 1)));
		}

		/// <summary>
		/// Returns false when the user cancels or the save fails, and true otherwise, including
		/// when nothing needs saving. answer is "/Y" after a save, "/N" when changes are discarded
		/// and null when no prompt was shown or on cancel; callers pass it on to Record and the
		/// open commands.
		/// </summary>
		internal bool ChangesSaved(out string answer)
		{
			if (ActiveViewPort != null && MustSaveChanges)
			{
				DialogResult dr;

				dr = nMessageBox.Show(Tx.Get("LBL_SAVE_CHANGES").Replace("%1", ActiveViewPort.Content.Title), 
					Tx.Get("MSG_TITLE"), 
					MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Warning, 
					MessageBoxDefaultButton.Button1, 
					MessageBoxOptions.ServiceNotification
					);

				switch (dr)
				{
					case DialogResult.Yes:
						answer = "/Y";
						ActiveViewPort.ResetActions();
						// On a failed save the method returns false with answer already set to
						// "/Y", and the title is left unchanged.
						if (!cmdFile.Save(false))
							return false;
						else
							nTitulo.Text = ActiveViewPort.Content.Title;
						break;
					case DialogResult.Cancel:
						answer = null;
						return false;
					default:
						answer = "/N";
						break;
				}
			}
			else
			{
				answer = null;
			}

			return true;
		}

		public string GetConfirmation()
		{
			return MustSaveChanges 
				? Tx.Get("LBL_LOSE_INFORMATION")
				: "";
		}

		/// <summary>
		/// Calls are ignored while bArranging is set or when no button was hit. Without an active
		/// view only cmdNuevo and cmdAbrir go on. Exceptions from any command reset the wait state
		/// and are shown in ErrorBox, so a failed command never leaves the wait cursor on.
		/// </summary>
		private void SimulatedButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			try
			{
				if (bArranging || e.Button == null)
					return;
				if (this.ActiveViewPort == null && e.Button.Tag.ToString() != "cmdNuevo" && e.Button.Tag.ToString() != "cmdAbrir")
					return;

				switch((string)e.Button.Tag)
				{
					case "cmdNuevo":
						string answer;
						if(!this.ChangesSaved(out answer))
							return;
						if (this.ActiveViewPort != null)
							this.ActiveViewPort.ResetActions();
						// The answer is appended to the recorded text: "New /Y", "New /N", or "New
						// " when answer is null, because concatenating null adds nothing.
						Record(Ixnetra.News.Scripting.CommandsEnum.NewReport, "New " + answer);
						this.cmdFile.New();
						this.MustSaveChanges = false;
						break;
					case "cmdAbrir":
						string counterAnswer;
						if (!this.ChangesSaved(out counterAnswer))
							return;
						if (this.ActiveViewPort != null)
							this.ActiveViewPort.ResetActions();
						if (cmdFile.internalOpen(counterAnswer))
							this.MustSaveChanges = true;
						break;
					case "cmdGuardar":
						this.ActiveViewPort.ResetActions();
						// Captured before Save because a first save of an unsaved report is not
						// recorded as a "Save" script command. Only re-saves of an already saved
						// report are recorded.
						bool isNew = !ActiveViewPort.Content.Saved;
						if (cmdFile.Save(false))
						{
							this.MustSaveChanges = false;
							if (!isNew)
								Record(Ixnetra.News.Scripting.CommandsEnum.SaveReport, "Save");
						}
						nTitulo.Text = ActiveViewPort.Content.Title;
						break;
					case "cmdGuardarComo":
						this.ActiveViewPort.ResetActions();
						if (cmdFile.SaveAs())
							this.MustSaveChanges = false;
						nTitulo.Text = ActiveViewPort.Content.Title;
						break;
					case "cmdGuardarComoEMF":
						this.ActiveViewPort.ResetActions();
						cmdFile.ExportMetafile();
						this.MustSaveChanges = false;
						break;
					case "cmdCreateChart":
						if (e.Button.Pushed)
						{
							this.ActiveViewPort.ResetActions();
							// The button is pressed again after ResetActions. If that call raises
							// ActionsReset, ReportView_ActionsReset would have released the create
							// buttons.
							e.Button.Pushed = true;
							this.ActiveViewPort.StartCreate(typeof(Ixnetra.News.UI.Controls.PivotChart));
						}
						else
							this.ActiveViewPort.ResetActions();
						break;
					case "cmdCreateTable":
						if (e.Button.Pushed)
						{
							this.ActiveViewPort.ResetActions();
							e.Button.Pushed = true;
							this.ActiveViewPort.StartCreate(typeof(Ixnetra.News.UI.Controls.PivotTable));
						}
						else
							this.ActiveViewPort.ResetActions();
						break;
					case "cmdCreateTextbox":
						if (e.Button.Pushed)
						{
							this.ActiveViewPort.ResetActions();
							e.Button.Pushed = true;
							this.ActiveViewPort.StartCreate(typeof(Ixnetra.News.UI.Controls.Textbox));
						}
						else
							this.ActiveViewPort.ResetActions();
						break;
					case "cmdBorrar":
						this.ActiveViewPort.ResetActions();
						this.ActiveViewPort.Content.ActiveSelection.Delete();
						break;
					case "cmdPrint":
						this.ActiveViewPort.ResetActions();
						cmdFile.PrintPreview();
						break;
					case "cmdCreateInstantChart":
						this.ActiveViewPort.ResetActions();
						cmdInsert.InsertInstantChart();
						break;
					case "cmdBack":
						this.ActiveViewPort.ResetActions();
						cmdView.Back();
						break;
					case "cmdForward":
						this.ActiveViewPort.ResetActions();
						cmdView.Forward();
						break;
					case "cmdBringToFront":
						this.ActiveViewPort.ResetActions();
						cmdEdit.BringToFront();
						break;
					case "cmdSendToBack":
						this.ActiveViewPort.ResetActions();
						cmdEdit.SendToBack();
						break;
					case "vwWebLayout":
						this.ActiveViewPort.ResetActions();
						this.ActiveViewPort.ViewStyle = ViewStyleEnum.WebLayout;
						PushState("vwPageLayout", false);
						PushState("vwControlLayout", false);
						this.checkBox1.Enabled = true;
						break;
					case "vwViewTable":
						cmdViewTable();
						break;
					case "vwViewChart":
						cmdViewChart();
						break;
					case "vwViewBoth":
						cmdViewBoth();
						break;
					case "vwViewDrill":
						this.ActiveViewPort.ResetActions();
						// The drill button's Pushed state after the click decides whether
						// drill-through is shown or hidden.
						if (vwViewDrill.Pushed)
							cmdView.ShowDrillThrough();
						else
							cmdView.HideDrillThrough();
						break;
					case "cmdScript":
						this.StartScriptConsole(true);
						break;
					case "cmdExportReport":
						this.cmdFile.SaveAsFile();
						break;
					case "cmdImportReport":
						// answer is the variable declared under cmdNuevo. All switch sections
						// share one scope, and the out argument assigns it here.
						if (!this.ChangesSaved(out answer))
							return;
						if (this.ActiveViewPort != null)
							this.ActiveViewPort.ResetActions();
						cmdFile.internalOpenFromFile(answer);
						break;
				}
			}
			catch (Exception ex)
			{
				ResetWait();
				ErrorBox.Show(ex);
			}
		}

		/// <summary>
		/// Creates the script host once and reuses it. With visible false the call only makes sure
		/// the host exists, which the script accessors below rely on.
		/// </summary>
		private void StartScriptConsole(bool visible)
		{
			if (host == null)
				host = new Ixnetra.News.Scripting.Host(this);

			if (visible)
				host.Show();
		}
		/// <summary>
		/// Releases every create tool button when a view resets its actions. PushState ignores tags
		/// that no toolbar button carries.
		/// </summary>
		internal void ReportView_ActionsReset()
		{
			this.PushState("cmdCreateTextbox", false);
			this.PushState("cmdCreateTitle", false);
			this.PushState("cmdCreateChart", false);
			this.PushState("cmdCreateTable", false);
		}
		/// <summary>
		/// Setting Text runs initialization unless the AutoCommit feature is present. After the
		/// first run, ApplicationEditorInitialize only reapplies the Tag server.
		/// </summary>
		protected override void OnTextChanged(EventArgs e)
		{
			if (!Features.Current.Contains(FeaturesEnum.AutoCommit))
			{
				ApplicationEditorInitialize();
			}
		}
		/// <summary>
		/// Sets Pushed on the first button whose Tag text equals s and stops there. When no button
		/// matches, nothing changes.
		/// </summary>
		public void PushState(string s, bool checkedValue)
		{
			foreach(ToolBarButton btnCurrent in this.toolBar1.Buttons)
			{
				if (btnCurrent.Tag != null && btnCurrent.Tag.ToString() == s)
				{
					btnCurrent.Pushed = checkedValue;
					return;
				}
			}
		}

		private void checkBox1_CheckedChanged(object sender, System.EventArgs e)
		{
			this.ActiveViewPort.ShowPrintingCanvas = checkBox1.Checked;
		}

		/// <summary>
		/// Switches the selection to table display and releases the chart and both buttons. The
		/// clicked button keeps its own state, and the switch is recorded as a Show/Hide pair for
		/// the script console.
		/// </summary>
		internal void cmdViewTable()
		{
			this.ActiveViewPort.ResetActions();
 			this.ActiveViewPort.Content.ChangedControlType(ControlType.Table);
			this.PushState("vwViewChart", false);
			this.PushState("vwViewBoth", false);
			Record(Ixnetra.News.Scripting.CommandsEnum.ShowTable, "Show Table");
			Record(Ixnetra.News.Scripting.CommandsEnum.HideChart, "Hide Chart");
		}
        
		internal void cmdViewChart()
		{
			this.ActiveViewPort.ResetActions();
			this.ActiveViewPort.Content.ChangedControlType(ControlType.Chart);
			this.PushState("vwViewTable", false);
			this.PushState("vwViewBoth", false);
			Record(Ixnetra.News.Scripting.CommandsEnum.ShowChart, "Show Chart");
			Record(Ixnetra.News.Scripting.CommandsEnum.HideTable, "Hide Table");
		}
        
		/// <summary>
		/// For Both, the two recorded commands are ShowTable and ShowChart, with no Hide entry.
		/// </summary>
		internal void cmdViewBoth()
		{
			this.ActiveViewPort.ResetActions();
			this.ActiveViewPort.Content.ChangedControlType(ControlType.Both);
			this.PushState("vwViewTable", false);
			this.PushState("vwViewChart", false);
			Record(Ixnetra.News.Scripting.CommandsEnum.ShowTable, "Show Table");
			Record(Ixnetra.News.Scripting.CommandsEnum.ShowChart, "Show Chart");
		}
		/// <summary>
		/// Reloads the printing panel only if it has been created, because the panel bar builds
		/// panels lazily.
		/// </summary>
		internal void ActiveViewPort_CurrentPageChanged()
		{
			if(this.panPrinting != null)
				this.panPrinting.Reload();
		}
		/// <summary>
		/// The order matters: pending actions on the other views are reset first, then
		/// ActiveViewPort is switched, because ArrangeToolbar and CatchZoomValue read it. The
		/// active marker moves last.
		/// </summary>
		internal void reportViewCenter_GotFocus(object sender, System.EventArgs e)
		{
			if (prev != reportViewCenter)
			{
				if (reportViewTop != null)
					reportViewTop.ResetActions();
				reportViewPageLayout.ResetActions();
				ActiveViewPort = reportViewCenter;

				ArrangeToolbar();

				prev = reportViewCenter;
				if (reportViewTop != null)
					reportViewTop.ReleaseActive();
				reportViewPageLayout.ReleaseActive();
				reportViewCenter.ReceiveActive();
				CatchZoomValue();
			}
		}
		/// <summary>
		/// Same sequence as the center view's handler, with the top view becoming active.
		/// </summary>
		internal void reportViewTop_GotFocus(object sender, System.EventArgs e)
		{
			if (prev != reportViewTop)
			{
				reportViewCenter.ResetActions();
				reportViewPageLayout.ResetActions();
				ActiveViewPort = reportViewTop;

				ArrangeToolbar();

				prev = reportViewTop;
				reportViewCenter.ReleaseActive();
				reportViewPageLayout.ResetActions();
				reportViewTop.ReceiveActive();
				CatchZoomValue();
			}
		}
		/// <summary>
		/// Same switch for the page layout view, wrapped so that a failure during a focus change is
		/// shown in ErrorBox instead of escaping the event.
		/// </summary>
		internal void reportViewPageLayout_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				if (prev != reportViewPageLayout)
				{
					reportViewCenter.ResetActions();
					if (reportViewTop != null)
						reportViewTop.ResetActions();
					ActiveViewPort = reportViewPageLayout;

					ArrangeToolbar();
					if (reportViewTop != null)
						prev = reportViewTop;
					reportViewCenter.ReleaseActive();
					if (reportViewTop != null)
						reportViewTop.ResetActions();
					reportViewPageLayout.ReceiveActive();

					CatchZoomValue();
				}
			}
			catch(Exception ex)
			{
				ErrorBox.Show(ex);
			}
		}

		/// <summary>
		/// Syncs the toolbar and the zoom box to ActiveViewPort, with bArranging set so these
		/// changes made in code do not act as user clicks. Zoom is matched by truncating Zoom*100:
		/// 0.75 selects "75%", while 1.25 matches no item and leaves the selection as it was.
		/// Errors are swallowed, and the finally block always clears the flag.
		/// </summary>
		private void ArrangeToolbar()
		{
			try
			{
				bArranging = true;
				if (ActiveViewPort.ViewStyle == ViewStyleEnum.WebLayout)
				{
					PushState("vwPageLayout", false);
					PushState("vwWebLayout", true);
					checkBox1.Checked = this.ActiveViewPort.ShowPrintingCanvas;
					checkBox1.Enabled = true;
				}
				else
				{
					PushState("vwWebLayout", false);
					PushState("vwPageLayout", true);
					checkBox1.Checked = this.ActiveViewPort.ShowPrintingCanvas;
					checkBox1.Enabled = false;
				}

				PushState("vwViewTable", true);
				PushState("vwViewChart", false);
				PushState("vwViewBoth", false);
				
				foreach (string currentZoom in cmbZoom.Items)
				{
					if ((int)((ActiveViewPort.Zoom)*100) == int.Parse(currentZoom.Substring(0, currentZoom.Length - 1)))
					{
						cmbZoom.SelectedItem = currentZoom;
						break;
					}
				}
			}
			catch(Exception) {}
			finally
			{
				bArranging = false;
			}
		}
		/// <summary>
		/// Gives the top view the active content the first time it has none, so both views show the
		/// same report.
		/// </summary>
		private void splitter1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			if (reportViewTop != null && reportViewTop.Content == null)
				reportViewTop.Content = this.ActiveViewPort.Content;
		}
		/// <summary>
		/// Same matching as ArrangeToolbar but without bArranging. Selecting "75%" for a zoom of
		/// 0.75 therefore raises SelectedIndexChanged, which sets Zoom back to 0.01 * 75, the same
		/// value.
		/// </summary>
		private void CatchZoomValue()
		{
			foreach (string currentZoom in cmbZoom.Items)
			{
				if ((int) (ActiveViewPort.Zoom * 100) == int.Parse(currentZoom.Substring(0, currentZoom.Length - 1)))
				{
					cmbZoom.SelectedItem = currentZoom;
					break;
				}
			}
		}

		#endregion

		#region Extensibility Help
		/// <summary>
		/// Application.Exit closes every form of the process, not just the one hosting this
		/// control.
		/// </summary>
		public void Exit()
		{
			Application.Exit();
		}
		#endregion

		#region Bind Report
		/// <summary>
		/// Disposes the previous views, hooks the report's events, builds fresh center and
		/// page-layout views and wires them to the editor's handlers. It then makes the center view
		/// active and assigns the content. Units come from UserSettings, so SelfConnect must have
		/// run first. An unsaved report ends on the home screen and a saved one updates the title.
		/// </summary>
		public void Bind(Ixnetra.News.UI.Controls.Report Report)
		{
			if (this.reportViewCenter != null)
			{
				// Removing the view from its parent before Dispose takes it out of the layout.
				// Parent must be set, and it is whenever a previous Bind added the view.
				this.reportViewCenter.Parent.Controls.Remove(reportViewCenter);
				this.reportViewCenter.Dispose();
			}
			if (this.reportViewTop != null)
			{
				this.reportViewTop.Parent.Controls.Remove(reportViewTop);
				this.reportViewTop.Dispose();
			}
			if (this.reportViewPageLayout != null && this.reportViewPageLayout.Parent != null)
			{
				this.reportViewPageLayout.Parent.Controls.Remove(reportViewTop);
				this.reportViewPageLayout.Dispose();
			}
			if (this.panCalculus != null)
				this.panCalculus.ClearCalculated();

			Report.RecordCommandEvent += new Ixnetra.News.UI.Controls.Report.RecordDelegate(Report_RecordCommand);
			Report.FixToolbarButtonsEvent += new EventHandler(Report_FixToolbarButtons);
			this.reportViewCenter = new Ixnetra.News.UI.Controls.ReportView(this);
			this.reportViewCenter.Dock = DockStyle.Fill;

			this.reportViewPageLayout = new Ixnetra.News.UI.Controls.ReportView(this);
			// The page layout view starts at 0.75, which CatchZoomValue maps to the "75%" item.
			this.reportViewPageLayout.Zoom = 0.75F;
			this.reportViewPageLayout.ViewStyle = Ixnetra.News.UI.Controls.ViewStyleEnum.PageLayout;
			this.reportViewPageLayout.Dock = DockStyle.Fill;

			this.reportViewCenter.ActionsReset += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ReportView_ActionsReset);
			this.reportViewCenter.CurrentPageChanged += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ActiveViewPort_CurrentPageChanged);
			if (this.reportViewTop != null)
			{
				this.reportViewTop.ActionsReset += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ReportView_ActionsReset);
				this.reportViewTop.CurrentPageChanged += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ActiveViewPort_CurrentPageChanged);
			}
			this.reportViewPageLayout.ActionsReset += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ReportView_ActionsReset);
			this.reportViewPageLayout.CurrentPageChanged += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ActiveViewPort_CurrentPageChanged);

			this.reportViewCenter.GotFocus += new EventHandler(reportViewCenter_GotFocus);
			this.reportViewCenter.ActiveSelectionChanged += new EventHandler(reportViewCenter_ActiveSelectionChanged);
			if (this.reportViewTop != null)
			{
				this.reportViewTop.GotFocus += new EventHandler(reportViewTop_GotFocus);
				this.reportViewTop.ActiveSelectionChanged += new EventHandler(reportViewCenter_ActiveSelectionChanged);
			}
			this.reportViewPageLayout.GotFocus += new EventHandler(reportViewPageLayout_GotFocus);
			this.reportViewPageLayout.ActiveSelectionChanged += new EventHandler(reportViewCenter_ActiveSelectionChanged);

			this.reportViewCenter.StartedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(StartWait);
			if (this.reportViewTop != null)
				this.reportViewTop.StartedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(StartWait);
			this.reportViewPageLayout.StartedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(StartWait);

			this.reportViewCenter.EndedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(EndWait);
			if (this.reportViewTop != null)
				this.reportViewTop.EndedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(EndWait);
			this.reportViewPageLayout.EndedWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(EndWait);

			this.reportViewCenter.ResetWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ResetWait);
			if (this.reportViewTop != null)
				this.reportViewTop.ResetWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ResetWait);
			this.reportViewPageLayout.ResetWaiting += new Ixnetra.News.UI.Controls.ReportView.VoidDelegate(ResetWait);

			// The splitter is brought to the front before the center view. The center view ends up
			// first in z-order, so it docks last and its Fill takes what remains after the
			// top-docked splitter.
			this.splitter1.Visible = true;
			this.panContainer.Controls.Add(this.reportViewCenter);
			if (this.reportViewTop != null)
				this.panContainer.Controls.Add(this.reportViewTop);
			if (this.reportViewTop != null)
				this.reportViewTop.BringToFront();
			if (Environment.MachineName.ToLower() == "devhost.example")
				this.splitter1.Visible = true;
			this.splitter1.BringToFront();
			this.reportViewCenter.BringToFront();
			// ActiveViewPort is set before Content is assigned, because the content's selection
			// handler and later toolbar code read it.
			ActiveViewPort = reportViewCenter;
			reportViewCenter.ViewStyle = ViewStyleEnum.ControlLayout;
			reportViewCenter.ReceiveActive();
			reportViewCenter.Content = Report;
			reportViewPageLayout.Content = Report;
			this.reportViewCenter.Content.SelectionChanged += new EventHandler(Content_SelectionChanged);
			reportViewPageLayout.Units = this.UserSettings.Units;
			reportViewCenter.Units = this.UserSettings.Units;
			if(this.panCalculus != null)
				this.panCalculus.RebindEvents();

			if(this.reportViewTop != null)
				reportViewTop.Units = this.UserSettings.Units;
			if (!Report.Saved)
				cmdView.ShowHome();
			else
				UpdateTitle();
		}

		/// <summary>
		/// Covers the buttons that need an open report. cmdAbrir and cmdImportReport are left
		/// alone, so opening a report stays possible from the home screen.
		/// </summary>
		internal void EnableToolbar(bool value)
		{
			cmdNuevo.Enabled = value;
			cmdGuardar.Enabled = value;
			cmdGuardarComo.Enabled = value;
			cmdPrint.Enabled = value;
			cmdExportReport.Enabled = value;
			vwViewBoth.Enabled = value;
			vwViewTable.Enabled = value;
			vwViewChart.Enabled = value;
			vwViewDrill.Enabled = value;
		}

		/// <summary>
		/// A report with no controls leaves only the explore panel usable. Adding the first control
		/// re-enables the rest on the next call.
		/// </summary>
		public void FixPanelBar()
		{
			if (ActiveViewPort.Content.ControlQuantity <= 0)
			{
				nPanelBar.Enable(_calculusTag , false);
				nPanelBar.Enable("LBL_FORMATO", false);
				nPanelBar.Enable("LBL_IMPRIMIR", false);
				nPanelBar.Enable("LBL_PRESENTACION", false);
			}
			else
			{
				nPanelBar.Enable(_calculusTag , true);
				nPanelBar.Enable("LBL_FORMATO", true);
				nPanelBar.Enable("LBL_IMPRIMIR", true);
				nPanelBar.Enable("LBL_PRESENTACION", true);
			}
		}

		public void UpdateTitle()
		{
			nTitulo.Text = ActiveViewPort.Content.Title;
		}

		#endregion

		#region First connection


		/// <summary>
		/// Reads the startup settings array: [0] user name, [1] a ValuePair holding the units, [2]
		/// format defaults, [3] permissions and, when present, [4] the feature list. A missing
		/// feature list becomes an empty SortedList, so later ContainsKey checks work on an empty
		/// set. A failure to enable SupportNewLineChars shows a message box, and startup continues.
		/// </summary>
		private void SelfConnect()
		{
			try
			{
				//Connect events
				ActiveNotification.Set(new Ixnetra.Remoter.BytesReceived(BytesReceived));

				//Add to managed types
				if (!Serializator.ManagedTypes.Contains(typeof(System.Collections.Comparer)))
					Serializator.ManagedTypes.Add(typeof(System.Collections.Comparer));

				//Set default units
				object[] settings = (object[]) Rules.Call("UserOptions.GetStartupSettings");
				UserSettings = new UserSettings(this);
				UserSettings.Username = (string) settings[0];
				ValuePair cnfUnit = null;
				cnfUnit = (ValuePair) settings[1];
				if (cnfUnit != null && cnfUnit.Value != null)
					UserSettings.Units = (Ixnetra.UI.Controls.Units) cnfUnit.Value;

				string[] UIvalues = (string[]) settings[2];
				FormatDefaults.GetDefaultValuesFromServer(UIvalues);

				//Set user permissions
				UserSettings.Permissions = (Permissions) settings[3];
				UpdatePermissions();

				if (settings.Length>4)
				{
					Features.Current = (SortedList) settings[4];
				}

				if (Features.Current == null)
					Features.Current = new SortedList();
				Features.LoadFeatures();

				try 
				{
					if (Features.Current.Contains(FeaturesEnum.SupportNewLineChars))
						Rules.Call("UserOptions.EnableEncoding");
				} 
				catch 
				{
					MessageBox.Show("NEWS: Feature SupportNewLineChars could not be activated.");
				}
            
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Save requires either write permission and open requires either read permission. New
		/// requires save plus CanExploreFromHome. For example, a user with only
		/// CanReadPersonalReports loses New, Save, Save As and the separator but keeps Open.
		/// Buttons are only hidden here, never shown.
		/// </summary>
		private void UpdatePermissions()
		{
			bool canNew		= true;
			bool canSave	= true;
			bool canOpen	= true;

			//New & Save: Allow new only when user can Save
			if (!UserSettings.Permissions.CanWriteCommonReports && !UserSettings.Permissions.CanWritePersonalReports)
				canSave = false;

			//Open: Allow Open only when user Can Open
			if (!UserSettings.Permissions.CanReadCommonReports && !UserSettings.Permissions.CanReadPersonalReports)
				canOpen = false;

			if (!canSave || !UserSettings.Permissions.CanExploreFromHome)
				canNew = false;

			if (!canNew)
				cmdNuevo.Visible = false;

			if (!canSave)
			{
				cmdGuardar.Visible = false;
				cmdGuardarComo.Visible = false;
				toolGuardarComoSeparator.Visible = false;
			}

			if (!canOpen)
				cmdAbrir.Visible = false;
		}
		#endregion

		private void mnuClose_Click(object sender, System.EventArgs e)
		{
		}

		#region Selecting Panels
		/// <summary>
		/// Each value maps to one panel bar tag in SelectPanelButton. Calculus maps to _calculusTag
		/// rather than a fixed string.
		/// </summary>
		public enum PanelButton
		{
			Explore = 0,
			Calculus = 1,
			Formatting = 2,
			Printing = 3,
			Presentacion = 4,
		}
		/// <summary>
		/// Sets the tag, then calls the handler directly with the bar as sender (the handler casts
		/// sender to nPanelBar) and null arguments. Unknown values fall back to the explore panel.
		/// </summary>
		public void SelectPanelButton(PanelButton pb)
		{
			string itemTag;

			switch (pb)
			{
				case PanelButton.Explore :
					itemTag = "LBL_EXPLORAR";
					break;
				case PanelButton.Calculus :
					itemTag = _calculusTag;
					break;
				case PanelButton.Formatting :
					itemTag = "LBL_FORMATO";
					break;
				case PanelButton.Printing :
					itemTag = "LBL_IMPRIMIR";
					break;
                
				case PanelButton.Presentacion :
					itemTag = "LBL_PRESENTACION";
					break;
				default:
					itemTag = "LBL_EXPLORAR";
					break;
			}
			nPanelBar.SelectedItemTag = itemTag;
			nPanelBar_SelectedItemChange(nPanelBar, null);
		}
		/// <summary>
		/// Hides the calculus and formatting flags first, so only the chosen panel is marked
		/// visible. Each panel is created once on first use. The border colors are set for the
		/// chosen panel, and the bordered controls are invalidated so they repaint. An unknown tag
		/// returns before any repaint or content swap.
		/// </summary>
		private void nPanelBar_SelectedItemChange(object sender, EventArgs e)
		{
			if (this.panCalculus != null) this.panCalculus.IsVisible = false;
			if (this.panFormatting != null) this.panFormatting.IsVisible = false;
			nPanelBar nPB = (nPanelBar)sender;
			Control display = null; 
			switch (nPB.SelectedItemTag)
			{
				case "LBL_EXPLORAR":
					this.ActiveBorderColor = System.Drawing.Color.FromArgb(137, 0, 148);
					this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(177, 89, 185);
					if(this.panExploring == null) 
					{
						this.panExploring = new panExploring();
						this.panExploring.Application = this;
					}
					display = this.panExploring;
					this.cmdView.SetControlView();
					break;
				case "LBL_CALCULOS":
				case "LBL_CALCULOS_RESTRICTED":
					// On 256-color displays the calculus border uses a different dark color,
					// matching the toolbar palette check in initialization.
					if(Ixnetra.News.Windows.Forms.CurrentMachine.ScreenColors > 256)
					{
						this.ActiveBorderColor = System.Drawing.Color.FromArgb(255, 162, 0);
						this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(255, 195, 89);
					}
					else
					{
						this.ActiveBorderColor = System.Drawing.Color.FromArgb(128, 128, 0);
						this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(255, 195, 89);
					}
					if(this.panCalculus == null) 
					{
						this.panCalculus = new panCalculus();
						this.panCalculus.Application = this;
					}
					this.panCalculus.Show();
					this.panCalculus.IsVisible = true;
					display = this.panCalculus;
					break;
				case "LBL_FORMATO":
					this.ActiveBorderColor = System.Drawing.Color.FromArgb(0, 155, 211);
					this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(89, 190, 226);
					if(this.panFormatting == null) 
					{
						this.panFormatting = new panFormatting();
						this.panFormatting.Application = this;
					}
					this.panFormatting.Display(true);
					this.panFormatting.IsVisible = true;
					display = this.panFormatting;
					break;
				case "LBL_IMPRIMIR":
					this.ActiveBorderColor = System.Drawing.Color.FromArgb(45, 137, 0);
					this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(118, 178, 89);
					if(this.panPrinting == null) 
					{
						this.panPrinting = new panPrinting();
						this.panPrinting.Application = this;
					}
					// Print and export restrictions are applied again each time the printing panel
					// opens, so its buttons follow the current rules.
					if (cmdView.Cannot(Ixnetra.News.Scripting.RestrictionsEnum.Print))
						cmdView.Disable(Ixnetra.News.Scripting.RestrictionsEnum.Print);
					if (cmdView.Cannot(Ixnetra.News.Scripting.RestrictionsEnum.Export))
						cmdView.Disable(Ixnetra.News.Scripting.RestrictionsEnum.Export);
					display = this.panPrinting;
					this.cmdView.SetPageView();
					break;
				case "LBL_PRESENTACION":
					this.ActiveBorderColor = System.Drawing.Color.FromArgb(180, 0, 1);
					this.ActiveBorderColorLight = System.Drawing.Color.FromArgb(206, 89, 90);
					if(this.panPresentacion == null) 
					{
						this.panPresentacion = new panPresentacion();
						this.panPresentacion.Application = this;
					}
					display = this.panPresentacion;
					break;
				default:
					return;
			}
			this.nPanelBar.Invalidate(true);
			this.nTopLine.Invalidate(true);
			this.nTitulo.Invalidate(true);
			this.panPreContenedorToolbar.Invalidate(true);
			// The panel is swapped only when it is not already the bar's first content, which
			// avoids rebuilding the same panel on reselection.
			if (this.nPanelBar.Content.Controls.Count == 0 || this.nPanelBar.Content.Controls[0] != display)
			{
				this.nPanelBar.Content.Controls.Clear();
				this.nPanelBar.Content.Controls.Add(display);
				this.nPanelBar.Content.Controls[0].Dock = DockStyle.Fill;
			}
		}
		#endregion

		/// <summary>
		/// Default border colors used until the first panel selection sets real ones.
		/// </summary>
		private System.Drawing.Color _activeBorderColor = System.Drawing.Color.Violet;
		public System.Drawing.Color ActiveBorderColor
		{
			get { return _activeBorderColor; }
			set { _activeBorderColor = value; }
		}

		private System.Drawing.Color _activeBorderColorLight = System.Drawing.Color.Magenta;
		[System.ComponentModel.Browsable(true)]
		public System.Drawing.Color ActiveBorderColorLight
		{
			get { return _activeBorderColorLight; }
			set { _activeBorderColorLight = value; }
		}

		/// <summary>
		/// Refreshes the formatting panel only while it is showing. The back and forward buttons
		/// follow the content's navigation history.
		/// </summary>
		private void Content_SelectionChanged(object sender, EventArgs e)
		{
			bool formatValuesEnabled = this.ActiveViewPort.Content.ActiveSelection.HasFormattableControls;

			if (this.panFormatting != null && this.panFormatting.IsVisible)
			{
				this.panFormatting.Display(formatValuesEnabled);
			}

			this.cmdBack.Enabled = this.ActiveViewPort.Content.CanBack;
			this.cmdForward.Enabled = this.ActiveViewPort.Content.CanForward;
		}

        /// <summary>
        /// Total of -1 marks the end of a transfer and hides the label. Otherwise sizes are shown
        /// in KB by shifting right by 10: Received 128000 and Total 256000 give "125 &lt;LBL_OF&gt;
        /// 250kb". The method returns false when Esc was pressed since the last poll, and true to
        /// continue.
        /// </summary>
        public bool BytesReceived(int Received, int Total)
        {
            //If the operation has finished
            if (Total == -1)
            {
                this.lblStatus.Visible = false;
                this.lblStatus.Text = "";
                return true;
            }

            if (!lblStatus.Visible)
            {
                // Placed at the bottom-right corner only when the label first appears, so later
                // updates keep the position the user sees.
                this.lblStatus.Location = new System.Drawing.Point(this.Width - this.lblStatus.Width - 2, this.Height - this.lblStatus.Height - 2);
                this.lblStatus.Visible = true;
            }

            int right = this.lblStatus.Right;
            if( lblConstDe == string.Empty ) 
				lblConstDe = Tx.Get("LBL_OF");
            this.lblStatus.Text = ((int) Received >> 10) + " " + lblConstDe + " " + ((int) Total >> 10) + "kb";
            // AutoSize changes the width when the text changes. Shifting Left by the growth keeps
            // the right edge where it was, so the label grows leftward.
            this.lblStatus.Left -= this.lblStatus.Right - right;
            this.lblStatus.Refresh();

			//Check if user wants to cancel the operation
            short keyState = GetAsyncKeyState(VK_ESCAPE);
            if ((keyState & 1) != 0)
                return false;

            return true;
        }

		/// <summary>
		/// Walks from this control's window up the parent chain with GetParent until the handle
		/// matches or no parent remains. A hidden control never matches.
		/// </summary>
		private bool CheckIfMine(IntPtr handle)
		{
			if (!this.Visible)
				return false;

			IntPtr controlHandle = this.Handle;
			while (controlHandle != IntPtr.Zero)
			{
				if (controlHandle == handle)
					return true;
				controlHandle = GetParent(controlHandle);
			}

			return false;
		}

		/// <summary>
		/// Handles selection changes from every view. If ShowHome disabled the toolbar, it is
		/// re-enabled here, with cmdGuardar.Enabled standing for that state.
		/// </summary>
		private void reportViewCenter_ActiveSelectionChanged(object sender, EventArgs e)
		{
			Ixnetra.News.UI.Controls.ReportView rv = (Ixnetra.News.UI.Controls.ReportView)sender;
			if (!this.cmdGuardar.Enabled)
				EnableToolbar(true);
			FixToolbarButtons();
			if (this.panCalculus != null)this.panCalculus.ClearCalculated();
		}

		/// <summary>
		/// Releases all four view buttons, then enables them only when something is selected. Only
		/// a single PivotChart selection presses one of the buttons, following its ShowMethod, and
		/// turns drill on or off. With two controls selected, all four are enabled and none
		/// pressed.
		/// </summary>
		public void FixToolbarButtons()
		{
			this.PushState("vwViewTable", false);
			this.PushState("vwViewChart", false);
			this.PushState("vwViewBoth", false);
			this.PushState("vwViewDrill", false);

			SelectionItemsCollection col = this.ActiveViewPort.Content.ActiveSelection.Controls;
			if (col.Count == 0)
				this.vwViewBoth.Enabled = this.vwViewTable.Enabled = this.vwViewChart.Enabled = this.vwViewDrill.Enabled = false;
			else
			{
				this.vwViewBoth.Enabled = this.vwViewTable.Enabled = this.vwViewChart.Enabled = this.vwViewDrill.Enabled = true;
				if (col.Count == 1)
				{
					Ixnetra.News.UI.Controls.BaseControl bc = col[0];
					if (bc is Ixnetra.News.UI.Controls.PivotChart)
					{
						switch (((Ixnetra.News.UI.Controls.PivotChart)bc).ShowMethod)
						{
							case Ixnetra.News.UI.ControlType.Table:
								this.PushState("vwViewTable", true);
								break;
							case Ixnetra.News.UI.ControlType.Chart:
								this.PushState("vwViewChart", true);
								break;
							case Ixnetra.News.UI.ControlType.Both:
								this.PushState("vwViewBoth", true);
								break;
						}
						if (!((Ixnetra.News.UI.Controls.PivotChart)bc).DrillThroughEnabled)
							this.vwViewDrill.Enabled = false;
						else
						{
							this.vwViewDrill.Enabled = true;
							if (((Ixnetra.News.UI.Controls.PivotChart)bc).ShowDrill)
								this.PushState("vwViewDrill", true);
							else
								this.PushState("vwViewDrill", false);
						}
					}
				}
			}
		}

		public void Control_ViewChanged()
		{
			FixToolbarButtons();
		}

		/// <summary>
		/// Maps the mouse-up point to a button. When no button is hit the result is null, and
		/// SimulatedButtonClick returns without acting.
		/// </summary>
		private void toolBar1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ToolBarButton tbb = GetButtonByPosition(new Point(e.X, e.Y));
			ToolBarButtonClickEventArgs tbbcea = new ToolBarButtonClickEventArgs(tbb);
			SimulatedButtonClick(sender, tbbcea);
		}
		/// <summary>
		/// Adds up the widths of visible buttons from the left, so each button covers (end - width,
		/// end) with strict bounds; with 23-pixel buttons, x = 23 hits neither the first nor the
		/// second. Only enabled buttons can be returned.
		/// </summary>
		ToolBarButton GetButtonByPosition(Point Position)
		{
			int currentWidth = 0;
			foreach (ToolBarButton btn in this.toolBar1.Buttons)
			{
				if (btn.Visible)
					currentWidth = currentWidth + btn.Rectangle.Width;
				if (btn.Enabled)
				{
					if (Position.X > (currentWidth - btn.Rectangle.Width) && Position.X < currentWidth)
					{
						if (Position.Y > btn.Rectangle.Top && Position.Y < btn.Rectangle.Bottom)
						{
							return btn;
						}
					}
				}
			}
			return null;
		}

		internal bool IsRecording
		{
			get
			{
				return (this.RecordingHost != null && this.RecordingHost.Console != null);
			}
		}
		internal void Record(Ixnetra.News.Scripting.CommandsEnum cmd, string command)
		{
			if (this.IsRecording)
			{
				this.RecordingHost.Console.Record(cmd, command);
			}
		}

		/// <summary>
		/// An empty or null name creates a new report only when the New restriction allows it. Any
		/// other name is opened by its full path.
		/// </summary>
		public void SetCurrentReport(string FullReportName)
		{
			if (FullReportName == null || FullReportName == "")
			{
				if (cmdView.Can(Ixnetra.News.Scripting.RestrictionsEnum.New))
					cmdFile.New();
				else
					return;
			}
			else
			{
				cmdFile.Open(FullReportName);
			}
		}

		/// <summary>
		/// Makes sure the host exists without showing it, so the returned console is never that of
		/// a missing host.
		/// </summary>
		public Ixnetra.News.Scripting.Console GetConsole()
		{
			StartScriptConsole(false);
			return this.host.Console;
		}

		/// <summary>
		/// Returns null without an active view, the bare title for an unsaved report, and the
		/// folder path followed by the title for a saved one.
		/// </summary>
		public string GetCurrentReport()
		{
			string rootName = null;
			if (this.ActiveViewPort != null && this.ActiveViewPort.ReportView != null && this.ActiveViewPort.ReportView.Content != null)
			{
				Ixnetra.News.UI.Controls.Report monitored = this.ActiveViewPort.ReportView.Content;
				if(monitored.Saved)
					rootName = cmdFile.GetFolderFullPath(monitored.Folder, monitored.FolderIsPersonal) + monitored.Title;
				else
					rootName = monitored.Title;
			}
			return rootName;
		}

		/// <summary>
		/// Reading the script never creates the host: with none, the result is empty text.
		/// </summary>
		public string GetCurrentScript()
		{
			if (this.host == null)
				return "";
			return this.host.Console.Script;
		}

		/// <summary>
		/// Writing or running a script creates the hidden host first, so these calls work before
		/// the console has ever been opened.
		/// </summary>
		public void SetCurrentScript(string script)
		{
			if (this.host == null)
				StartScriptConsole(false);
			this.host.Console.Script = script;
		}

		public void Run()
		{
			if (this.host == null)
				StartScriptConsole(false);
			this.host.Console.Run();
		}
		/// <summary>
		/// Like the script getter, errors and results read as empty text until a host exists.
		/// </summary>
		public string GetCurrentScriptErrors()
		{
			if (this.host == null)
				return "";
			else
				return host.Console.Errors;
		}
		public string GetCurrentScriptResults()
		{
			if (this.host == null)
				return "";
			else
				return host.Console.Results;
		}

		/// <summary>
		/// The element name is parsed into a RestrictionsEnum by a Parser built on a new Host for
		/// each call. The result then turns the matching restriction on or off through cmdView.
		/// </summary>
		public void SetEnabled(string element, bool valor)
		{
			Ixnetra.News.Scripting.Parser p = new Ixnetra.News.Scripting.Parser(new Ixnetra.News.Scripting.Host(this));
			Ixnetra.News.Scripting.RestrictionsEnum rEnum = p.ParseRestrictionsEnum("Element", element);
			if (valor)
				cmdView.Enable(rEnum);
			else
				cmdView.Disable(rEnum);
		}

		public bool GetEnabled(string element)
		{
			Ixnetra.News.Scripting.Parser p = new Ixnetra.News.Scripting.Parser(new Ixnetra.News.Scripting.Host(this));
			Ixnetra.News.Scripting.RestrictionsEnum rEnum = p.ParseRestrictionsEnum("Element", element);
			return cmdView.Can(rEnum);
		}

		/// <summary>
		/// Forwards the report's command events into the script recorder, which does nothing unless
		/// recording.
		/// </summary>
		private void Report_RecordCommand(Ixnetra.News.Scripting.CommandsEnum commandType, string fullCommand)
		{
			Record(commandType, fullCommand);
		}

		private void Report_FixToolbarButtons(object sender, EventArgs e)
		{
			FixToolbarButtons();
		}
	}
}
