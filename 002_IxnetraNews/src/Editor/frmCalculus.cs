/*
 * Hosts a two-tab editor panel: one tab builds calculated members from a formula, the other edits
 * above/between/below traffic formatting for the controls in the active selection. Show must run
 * first: on its first call it runs InitializeFirstRun, which creates the CalculusManager and fills
 * the comparison combos, and then UpdatePanelSettings reads the merged format from the selection
 * and either fills the panel or hides it. Formula text arrives from toolbar buttons, menus,
 * dialogs, drag and drop and member picking; ApplyCalculated hands it to CalculusManager and
 * records a script command. _editingMember, _originalName and _oldFormula are shared by these
 * paths. In pick mode the panel captures the mouse on a hidden button and, on release, sends a
 * click as window messages to whatever window lies under the cursor.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Ixnetra.News.Editor
{
	public class frmCalculus : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Used by btnPickerHidden_MouseUp to find the window under the cursor, given screen
		/// coordinates.
		/// </summary>
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="WindowFromPoint")]
		public static extern IntPtr WindowFromPoint(System.Drawing.Point point);
		
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="ChildWindowFromPoint")]
		public static extern IntPtr  ChildWindowFromPoint(IntPtr hWnd, System.Drawing.Point point);
		
		/// <summary>
		/// Delivers synchronously, so the activate and button-down messages are handled before the
		/// button-up that PostMessage queues.
		/// </summary>
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="SendMessage")]
		public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
		
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="PostMessage")]
		public static extern int PostMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
		
		
		/// <summary>
		/// Walked repeatedly by GetTopLevelWindow until it yields a zero handle.
		/// </summary>
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="GetParent")]
		public static extern IntPtr GetParent(IntPtr hWnd);
		
		/// <summary>
		/// The native call fills a RECT (left, top, right, bottom); only X and Y are read
		/// afterwards, and they line up with left and top, while the other two fields receive right
		/// and bottom rather than a width and height.
		/// </summary>
		[System.Runtime.InteropServices.DllImport ("user32.dll", EntryPoint="GetWindowRect")]
		private static extern bool GetWindowRect(IntPtr hwnd, ref Rectangle rectangle);
		
		/// <summary>
		/// Routes the digit, operator, parenthesis and power buttons to one handler, which inserts
		/// the button's Text, so a button's caption is exactly the token it adds; CE and "=" get
		/// their own handlers in InitializeComponent.
		/// </summary>
		private void InitializeEvents()
		{
			this.tool0.Click += new System.EventHandler(this.toolBar_Click);
			this.tool1.Click += new System.EventHandler(this.toolBar_Click);
			this.tool2.Click += new System.EventHandler(this.toolBar_Click);
			this.tool3.Click += new System.EventHandler(this.toolBar_Click);
			this.tool4.Click += new System.EventHandler(this.toolBar_Click);
			this.tool5.Click += new System.EventHandler(this.toolBar_Click);
			this.tool6.Click += new System.EventHandler(this.toolBar_Click);
			this.tool7.Click += new System.EventHandler(this.toolBar_Click);
			this.tool8.Click += new System.EventHandler(this.toolBar_Click);
			this.tool9.Click += new System.EventHandler(this.toolBar_Click);
			this.toolMas.Click += new System.EventHandler(this.toolBar_Click);
			this.toolMenos.Click += new System.EventHandler(this.toolBar_Click);
			this.toolPor.Click += new System.EventHandler(this.toolBar_Click);
			this.toolDivido.Click += new System.EventHandler(this.toolBar_Click);
			this.toolParentesis1.Click += new System.EventHandler(this.toolBar_Click);
			this.toolParentesis2.Click += new System.EventHandler(this.toolBar_Click);
			this.toolPotencia.Click += new System.EventHandler(this.toolBar_Click);
		}
		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);

		}

		ArrayList _formats = new ArrayList();
		/// <summary>
		/// Gates InitializeFirstRun inside Show, which also keeps the SelectionChanged and
		/// formula-box handlers from being attached twice.
		/// </summary>
		bool _firstRun = true;

		string symbol = String.Empty;
		/// <summary>
		/// OR of the formattable-item flags reported by the selection; GetFormatFromControls
		/// overwrites it only when the result is non-zero, so it keeps its previous value when the
		/// selection has nothing formattable.
		/// </summary>
		Ixnetra.UI.Controls.FormattableItemsEnum _fie = new Ixnetra.UI.Controls.FormattableItemsEnum();
		bool _initializing = false;

		string _addText = String.Empty;
		/// <summary>
		/// Stored (encoded) name of the member being edited, passed by ref to
		/// Manager.ApplyCalculated; txtName_TextChanged empties it whenever the name box text
		/// changes.
		/// </summary>
		string _originalName = String.Empty;

		/// <summary>
		/// Switched by tbtMode's push state; decides whether SelectedMemberInControl loads a member
		/// for editing or inserts its name into the formula.
		/// </summary>
		public CalcSelectionMode CurrentMode = CalcSelectionMode.SelectMember;

		public frmCalculus()
		{
			InitializeComponent();
			InitializeEvents();

			// Removing the page shifts tabTraffic to index 0, which matters to the handlers that
			// branch on SelectedIndex.
			if(Ixnetra.News.Entities.Features.Current.ContainsKey(Ixnetra.News.Entities.FeaturesEnum.Pivotable))
			{
				this.tabControl1.TabPages.Remove(this.tabCalculus);
			}


		}

		private void ReplaceTags()
		{
			// Passes the control tree to Tx for the tag captions set in InitializeComponent, then
			// refreshes the tab headers so translated captions appear.
			Ixnetra.News.Resources.Tx.ReplaceTags(this);
			this.tabControl1.RefreshTabPageHeaders();
		}

		public void Show()
		{
			// First-run setup must precede UpdatePanelSettings: it creates Manager, which the
			// SelectedMemberInControl setter uses when GetFormatFromControls assigns it, and it
			// adds the combo items that SetFormatToPanel selects by index.
			_initializing = true;
			if(this._firstRun)
			{
				InitializeFirstRun();
			}
			UpdatePanelSettings();

			_initializing = false;
			this.Invalidate();
		}

		/// <summary>
		/// Called from Show and on every selection change; shows the tabs and the apply button,
		/// then hides both again when the selection yields no format.
		/// </summary>
		private void UpdatePanelSettings()
		{
			// Formats
			#region Check Item Formattable

			this.tabControl1.Visible = true;
			this.btnApply.Visible = true;

			_originalFormat = GetFormatFromControls();

			if(_originalFormat != null)
			{
				SetFormatToPanel(_originalFormat);
			}
			else
			{
				this.tabControl1.Visible = false;
				this.btnApply.Visible = false;
			}
			#endregion

		}

		/// <summary>
		/// ORs each IFormattableControl's WhatToFormat flags, collects the format each one returns,
		/// and merges them; returns null when the flags stay zero, for example when the selection
		/// holds no formattable control.
		/// </summary>
		private Ixnetra.UI.Controls.Format GetFormatFromControls()
		{
			Ixnetra.UI.Controls.FormattableItemsEnum fieOriginal = new Ixnetra.UI.Controls.FormattableItemsEnum();
			Ixnetra.UI.Controls.Format fTemp = new Ixnetra.UI.Controls.Format();
			Ixnetra.UI.Controls.Format f=null;
			ArrayList formats = new ArrayList();

			foreach(Ixnetra.News.UI.Controls.BaseControl v in Application.ActiveViewPort.Content.ActiveSelection.Controls)
			{
				if(v is Ixnetra.UI.Controls.IFormattableControl)
				{
					// fTemp is reassigned by the out parameter on every pass, so each control's
					// own returned format is what gets added.
					fieOriginal |= ((Ixnetra.UI.Controls.IFormattableControl)v).WhatToFormat(out fTemp);
					formats.Add(fTemp);
				}
				if(v is Ixnetra.UI.Controls.ICalculatedMemberCapable)
				{
					Ixnetra.News.Olap.Helper.Member temp = ((Ixnetra.UI.Controls.ICalculatedMemberCapable)v).SelectedMember;
					// Assigning the property runs its setter logic; with several capable controls
					// each non-null member is applied in turn and the last one wins.
					if(temp != null)
						this.SelectedMemberInControl = temp;
				}
			}
			if(fieOriginal != 0)
			{
				f = Ixnetra.UI.Controls.Format.MergeFormats(formats);
				_fie = fieOriginal;
			}

			return f;
		}

		/// <summary>
		/// A colour picker keeps its current colour when the format reports that colour as null,
		/// while the value boxes are emptied; a comparison of -1 selects the first combo entry,
		/// which needs the items added in InitializeFirstRun.
		/// </summary>
		private void SetFormatToPanel(Ixnetra.UI.Controls.Format f)
		{
			if(!f.Traffic.AboveBackColorIsNull)
				this.pckAboveBack.Color = f.Traffic.AboveBackColor;

			if(!f.Traffic.AboveTextColorIsNull)
				this.pckAboveText.Color = f.Traffic.AboveTextColor;

			if(!f.Traffic.BelowBackColorIsNull)
				this.pckBelowBack.Color = f.Traffic.BelowBackColor;

			if(!f.Traffic.BelowTextColorIsNull)
				this.pckBelowText.Color = f.Traffic.BelowTextColor;

			if(!f.Traffic.BetweenBackColorIsNull)
				this.pckBetweenBack.Color = f.Traffic.BetweenBackColor;
			
			if(!f.Traffic.BetweenTextColorIsNull)
				this.pckBetweenText.Color = f.Traffic.BetweenTextColor;

			this.txtAbove.Text = !f.Traffic.AboveValueIsNull ? f.Traffic.AboveValue.ToString() : "";
			this.txtBelow.Text = !f.Traffic.BelowValueIsNull ? f.Traffic.BelowValue.ToString() : "";

			if(f.Traffic.AboveSelection != -1)
				this.cmbAbove.SelectedIndex = f.Traffic.AboveSelection;
			else
				this.cmbAbove.SelectedIndex = 0;

			if(f.Traffic.BelowSelection != -1)
				this.cmbBelow.SelectedIndex = f.Traffic.BelowSelection;
			else
				this.cmbBelow.SelectedIndex = 0;

			// On the traffic tab the current Delete state is saved as the calculus tab's and
			// Delete is enabled, and the traffic tab's saved state is set to enabled, matching the
			// swap done in tabControl1_SelectedIndexChanged.
			if(this.tabControl1.SelectedIndex == 1)
			{
				_previousDeleteBtnStateCalculated = this.btnDelete.Enabled;
				this.btnDelete.Enabled = true;
				_previousDeleteBtnStateTraffic = true;
			}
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

		#region Windows Form Designer generated code
		private Ixnetra.News.Windows.Forms.nGroupBox groupBox1;
		private System.Windows.Forms.Label label21;
		private System.Windows.Forms.Label label22;
		private Ixnetra.News.Windows.Forms.nGroupBox groupBox2;
		private System.Windows.Forms.Label label23;
		private System.Windows.Forms.Label label24;
		private System.Windows.Forms.Label label25;
		private System.Windows.Forms.Label label26;
		private System.Windows.Forms.ComboBox cmbBelow;
		private System.Windows.Forms.TextBox txtBelow;
		private Ixnetra.UI.Controls.ColorPicker pckBelowText;
		private Ixnetra.UI.Controls.ColorPicker pckBelowBack;
		private Ixnetra.UI.Controls.ColorPicker pckBetweenBack;
		private Ixnetra.UI.Controls.ColorPicker pckBetweenText;
		private Ixnetra.News.Windows.Forms.nGroupBox groupbox;
		private Ixnetra.UI.Controls.ColorPicker pckAboveBack;
		private Ixnetra.UI.Controls.ColorPicker pckAboveText;
		private System.Windows.Forms.TextBox txtAbove;
		private System.Windows.Forms.ComboBox cmbAbove;
		private string lbl_all;
		private string lbl_column_header;
		private string lbl_content;
		private string lbl_row_header;
		private string lbl_bars;
		private string lbl_reference;
		private string lbl_axis;
		private string lbl_selection;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;

		public Ixnetra.News.UI.Controls.FormulaTextBox formulaTextBox;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.Button button3;
		private Ixnetra.News.Windows.Forms.nButton btnApplyCalculated;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TabPage tabTraffic;
		private System.Windows.Forms.TabPage tabCalculus;
		private Ixnetra.News.Windows.Forms.nButton nButton2;
		private System.Windows.Forms.Panel panInferior;
		private System.ComponentModel.IContainer components;
		private Ixnetra.News.Windows.Forms.nButton btnApply1;
		private Ixnetra.News.Windows.Forms.nButton btnApply;
		private Ixnetra.News.Windows.Forms.nButton tool8;
		private Ixnetra.News.Windows.Forms.nButton tool9;
		private Ixnetra.News.Windows.Forms.nButton tool4;
		private Ixnetra.News.Windows.Forms.nButton tool5;
		private Ixnetra.News.Windows.Forms.nButton tool6;
		private Ixnetra.News.Windows.Forms.nButton tool7;
		private Ixnetra.News.Windows.Forms.nButton tool0;
		private Ixnetra.News.Windows.Forms.nButton tool1;
		private Ixnetra.News.Windows.Forms.nButton tool2;
		private Ixnetra.News.Windows.Forms.nButton tool3;
		private Ixnetra.News.Windows.Forms.nButton toolMas;
		private Ixnetra.News.Windows.Forms.nButton toolMenos;
		private Ixnetra.News.Windows.Forms.nButton toolPor;
		private Ixnetra.News.Windows.Forms.nButton toolDivido;
		private Ixnetra.News.Windows.Forms.nButton toolParentesis1;
		private Ixnetra.News.Windows.Forms.nButton toolPotencia;
		private Ixnetra.News.Windows.Forms.nButton toolParentesis2;
		private Ixnetra.News.Windows.Forms.nButton toolClear;
		private Ixnetra.News.Windows.Forms.nButton toolIgual;
		private Ixnetra.News.Windows.Forms.nButton btnDelete;
		private Ixnetra.News.Windows.Forms.nButton btnNew;
		private Ixnetra.News.Windows.Forms.nButton btnCheckSyntax;
		private Ixnetra.News.Windows.Forms.nButton _nButton1;
		private Ixnetra.News.Windows.Forms.nToggleButton _tbtMode;
		private Ixnetra.News.Windows.Forms.nButton nButton1;
		private Ixnetra.News.Windows.Forms.nToggleButton tbtMode;
		public Ixnetra.News.Windows.Forms.nTabControl tabControl1;
		/// <summary>
		/// Invisible button that holds mouse capture during pick mode, so the next mouse release
		/// anywhere arrives in btnPickerHidden_MouseUp.
		/// </summary>
		private System.Windows.Forms.Button btnPickerHidden;
		/// <summary>
		/// Created in InitializeFirstRun; null until the first Show.
		/// </summary>
		private CalculusManager Manager;

		/// <summary>
		/// Delete button enabled state remembered per tab and swapped back in when that tab is
		/// selected again.
		/// </summary>
		bool _previousDeleteBtnStateCalculated = false;
		bool _previousDeleteBtnStateTraffic = false;
		Ixnetra.News.Olap.Helper.Member _selectedMemberInControl = null;
		/// <summary>
		/// Calculated member currently loaded for editing, or null for a new one; passed by ref to
		/// Manager.ApplyCalculated, and its ID is read right after that call.
		/// </summary>
		Ixnetra.News.Olap.Helper.Member _editingMember = null;

		/// <summary>
		/// Must be assigned before Show; nearly every path reaches the active viewport's content
		/// through it.
		/// </summary>
		public ApplicationEditor Application;

		private Ixnetra.UI.Controls.Format _originalFormat;
		/// <summary>
		/// Formula as last applied or loaded; CE restores it and FormulaHasChanged compares against
		/// it.
		/// </summary>
		private string _oldFormula = String.Empty;

		/// <summary>
		/// Win32 values: MK_LBUTTON and HTCLIENT are 1, WM_MOUSEACTIVATE is 0x21, WM_LBUTTONDOWN
		/// 0x201 and WM_LBUTTONUP 0x202.
		/// </summary>
		int MK_LBUTTON = 1;
		int HT_CLIENT = 1;
		int WM_MOUSEACTIVATE = 0x21;
		int WM_LBUTTONDOWN = 0x201;
		int WM_LBUTTONUP = 0x202;


		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmCalculus));
			this.tabControl1 = new Ixnetra.News.Windows.Forms.nTabControl();
			this.tabCalculus = new System.Windows.Forms.TabPage();
			this.btnPickerHidden = new System.Windows.Forms.Button();
			this.nButton1 = new Ixnetra.News.Windows.Forms.nButton();
			this.tbtMode = new Ixnetra.News.Windows.Forms.nToggleButton(this.components);
			this.btnCheckSyntax = new Ixnetra.News.Windows.Forms.nButton();
			this.btnNew = new Ixnetra.News.Windows.Forms.nButton();
			this.formulaTextBox = new Ixnetra.News.UI.Controls.FormulaTextBox();
			this.tool8 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool9 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool4 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool5 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool6 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool7 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool0 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool1 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool2 = new Ixnetra.News.Windows.Forms.nButton();
			this.tool3 = new Ixnetra.News.Windows.Forms.nButton();
			this.nButton2 = new Ixnetra.News.Windows.Forms.nButton();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnApplyCalculated = new Ixnetra.News.Windows.Forms.nButton();
			this.label2 = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.toolMas = new Ixnetra.News.Windows.Forms.nButton();
			this.toolMenos = new Ixnetra.News.Windows.Forms.nButton();
			this.toolPor = new Ixnetra.News.Windows.Forms.nButton();
			this.toolDivido = new Ixnetra.News.Windows.Forms.nButton();
			this.toolParentesis1 = new Ixnetra.News.Windows.Forms.nButton();
			this.toolPotencia = new Ixnetra.News.Windows.Forms.nButton();
			this.toolParentesis2 = new Ixnetra.News.Windows.Forms.nButton();
			this.toolClear = new Ixnetra.News.Windows.Forms.nButton();
			this.toolIgual = new Ixnetra.News.Windows.Forms.nButton();
			this.tabTraffic = new System.Windows.Forms.TabPage();
			this.groupBox1 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.pckBelowBack = new Ixnetra.UI.Controls.ColorPicker();
			this.pckBelowText = new Ixnetra.UI.Controls.ColorPicker();
			this.label22 = new System.Windows.Forms.Label();
			this.label21 = new System.Windows.Forms.Label();
			this.txtBelow = new System.Windows.Forms.TextBox();
			this.cmbBelow = new System.Windows.Forms.ComboBox();
			this.btnApply1 = new Ixnetra.News.Windows.Forms.nButton();
			this.groupBox2 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.pckBetweenBack = new Ixnetra.UI.Controls.ColorPicker();
			this.pckBetweenText = new Ixnetra.UI.Controls.ColorPicker();
			this.label23 = new System.Windows.Forms.Label();
			this.label24 = new System.Windows.Forms.Label();
			this.groupbox = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.pckAboveBack = new Ixnetra.UI.Controls.ColorPicker();
			this.pckAboveText = new Ixnetra.UI.Controls.ColorPicker();
			this.label25 = new System.Windows.Forms.Label();
			this.label26 = new System.Windows.Forms.Label();
			this.txtAbove = new System.Windows.Forms.TextBox();
			this.cmbAbove = new System.Windows.Forms.ComboBox();
			this._tbtMode = new Ixnetra.News.Windows.Forms.nToggleButton(this.components);
			this._nButton1 = new Ixnetra.News.Windows.Forms.nButton();
			this.button3 = new System.Windows.Forms.Button();
			this.button2 = new System.Windows.Forms.Button();
			this.panInferior = new System.Windows.Forms.Panel();
			this.btnDelete = new Ixnetra.News.Windows.Forms.nButton();
			this.btnApply = new Ixnetra.News.Windows.Forms.nButton();
			this.tabControl1.SuspendLayout();
			this.tabCalculus.SuspendLayout();
			this.panel1.SuspendLayout();
			this.tabTraffic.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupbox.SuspendLayout();
			this.panInferior.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.tabCalculus,
																					  this.tabTraffic});
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(232, 438);
			this.tabControl1.TabIndex = 7;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabCalculus
			// 
			this.tabCalculus.AutoScroll = true;
			this.tabCalculus.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabCalculus.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.btnPickerHidden,
																					  this.nButton1,
																					  this.tbtMode,
																					  this.btnCheckSyntax,
																					  this.btnNew,
																					  this.formulaTextBox,
																					  this.tool8,
																					  this.tool9,
																					  this.tool4,
																					  this.tool5,
																					  this.tool6,
																					  this.tool7,
																					  this.tool0,
																					  this.tool1,
																					  this.tool2,
																					  this.tool3,
																					  this.nButton2,
																					  this.panel1,
																					  this.label2,
																					  this.txtName,
																					  this.label1,
																					  this.toolMas,
																					  this.toolMenos,
																					  this.toolPor,
																					  this.toolDivido,
																					  this.toolParentesis1,
																					  this.toolPotencia,
																					  this.toolParentesis2,
																					  this.toolClear,
																					  this.toolIgual});
			this.tabCalculus.DockPadding.All = 8;
			this.tabCalculus.Location = new System.Drawing.Point(4, 25);
			this.tabCalculus.Name = "tabCalculus";
			this.tabCalculus.Size = new System.Drawing.Size(224, 409);
			this.tabCalculus.TabIndex = 5;
			this.tabCalculus.Text = "LBL_CALCULUS";
			// 
			// btnPickerHidden
			// 
			this.btnPickerHidden.Location = new System.Drawing.Point(96, 256);
			this.btnPickerHidden.Name = "btnPickerHidden";
			this.btnPickerHidden.Size = new System.Drawing.Size(88, 23);
			this.btnPickerHidden.TabIndex = 31;
			this.btnPickerHidden.Text = "Recibe eventos";
			this.btnPickerHidden.Visible = false;
			this.btnPickerHidden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnPickerHidden_MouseUp);
			// 
			// nButton1
			// 
			this.nButton1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.nButton1.Image = ((System.Drawing.Image)(resources.GetObject("nButton1.Image")));
			this.nButton1.Location = new System.Drawing.Point(160, 192);
			this.nButton1.Name = "nButton1";
			this.nButton1.Pushed = false;
			this.nButton1.Size = new System.Drawing.Size(18, 18);
			this.nButton1.TabIndex = 29;
			this.nButton1.Text = "8";
			this.nButton1.Click += new System.EventHandler(this.nButton1_Click);
			// 
			// tbtMode
			// 
			this.tbtMode.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tbtMode.Image = ((System.Drawing.Image)(resources.GetObject("tbtMode.Image")));
			this.tbtMode.Location = new System.Drawing.Point(178, 192);
			this.tbtMode.Name = "tbtMode";
			this.tbtMode.Pushed = false;
			this.tbtMode.Size = new System.Drawing.Size(18, 18);
			this.tbtMode.TabIndex = 30;
			this.tbtMode.Text = "9";
			this.tbtMode.OnPushStateChanged += new System.EventHandler(this.tbtMode_OnPushStateChanged);
			this.tbtMode.Click += new System.EventHandler(this.tbtMode_Click);
			this.tbtMode.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tbtMode_MouseUp);
			// 
			// btnCheckSyntax
			// 
			this.btnCheckSyntax.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnCheckSyntax.Font = new System.Drawing.Font("Wingdings 2", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(2)));
			this.btnCheckSyntax.Image = null;
			this.btnCheckSyntax.Location = new System.Drawing.Point(24, 288);
			this.btnCheckSyntax.Name = "btnCheckSyntax";
			this.btnCheckSyntax.Pushed = false;
			this.btnCheckSyntax.Size = new System.Drawing.Size(52, 18);
			this.btnCheckSyntax.TabIndex = 28;
			this.btnCheckSyntax.Text = "P";
			this.btnCheckSyntax.Visible = false;
			this.btnCheckSyntax.Click += new System.EventHandler(this.btnCheckSyntax_Click);
			// 
			// btnNew
			// 
			this.btnNew.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnNew.Enabled = false;
			this.btnNew.Image = null;
			this.btnNew.Location = new System.Drawing.Point(16, 216);
			this.btnNew.Name = "btnNew";
			this.btnNew.Pushed = false;
			this.btnNew.Size = new System.Drawing.Size(56, 18);
			this.btnNew.TabIndex = 27;
			this.btnNew.Text = "CMD_NEW";
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// formulaTextBox
			// 
			this.formulaTextBox.AllowDrop = true;
			this.formulaTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.formulaTextBox.Cleared = true;
			this.formulaTextBox.Cursor = System.Windows.Forms.Cursors.Arrow;
			this.formulaTextBox.Location = new System.Drawing.Point(16, 64);
			this.formulaTextBox.Name = "formulaTextBox";
			this.formulaTextBox.SelectedText = "";
			this.formulaTextBox.SelectionLength = 0;
			this.formulaTextBox.SelectionStart = 0;
			this.formulaTextBox.Size = new System.Drawing.Size(192, 97);
			this.formulaTextBox.TabIndex = 8;
			this.formulaTextBox.GotFocus += new System.EventHandler(this.formulaTextBox_GotFocus);
			this.formulaTextBox.KeyUp += new System.Windows.Forms.KeyEventHandler(this.formulaTextBox_KeyUp);
			// 
			// tool8
			// 
			this.tool8.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool8.Image = null;
			this.tool8.Location = new System.Drawing.Point(160, 168);
			this.tool8.Name = "tool8";
			this.tool8.Pushed = false;
			this.tool8.Size = new System.Drawing.Size(18, 18);
			this.tool8.TabIndex = 25;
			this.tool8.Text = "8";
			// 
			// tool9
			// 
			this.tool9.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool9.Image = null;
			this.tool9.Location = new System.Drawing.Point(178, 168);
			this.tool9.Name = "tool9";
			this.tool9.Pushed = false;
			this.tool9.Size = new System.Drawing.Size(18, 18);
			this.tool9.TabIndex = 26;
			this.tool9.Text = "9";
			// 
			// tool4
			// 
			this.tool4.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool4.Image = null;
			this.tool4.Location = new System.Drawing.Point(88, 168);
			this.tool4.Name = "tool4";
			this.tool4.Pushed = false;
			this.tool4.Size = new System.Drawing.Size(18, 18);
			this.tool4.TabIndex = 23;
			this.tool4.Text = "4";
			// 
			// tool5
			// 
			this.tool5.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool5.Image = null;
			this.tool5.Location = new System.Drawing.Point(106, 168);
			this.tool5.Name = "tool5";
			this.tool5.Pushed = false;
			this.tool5.Size = new System.Drawing.Size(18, 18);
			this.tool5.TabIndex = 24;
			this.tool5.Text = "5";
			// 
			// tool6
			// 
			this.tool6.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool6.Image = null;
			this.tool6.Location = new System.Drawing.Point(124, 168);
			this.tool6.Name = "tool6";
			this.tool6.Pushed = false;
			this.tool6.Size = new System.Drawing.Size(18, 18);
			this.tool6.TabIndex = 21;
			this.tool6.Text = "6";
			// 
			// tool7
			// 
			this.tool7.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool7.Image = null;
			this.tool7.Location = new System.Drawing.Point(142, 168);
			this.tool7.Name = "tool7";
			this.tool7.Pushed = false;
			this.tool7.Size = new System.Drawing.Size(18, 18);
			this.tool7.TabIndex = 22;
			this.tool7.Text = "7";
			// 
			// tool0
			// 
			this.tool0.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool0.Image = null;
			this.tool0.Location = new System.Drawing.Point(16, 168);
			this.tool0.Name = "tool0";
			this.tool0.Pushed = false;
			this.tool0.Size = new System.Drawing.Size(18, 18);
			this.tool0.TabIndex = 19;
			this.tool0.Text = "0";
			// 
			// tool1
			// 
			this.tool1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool1.Image = null;
			this.tool1.Location = new System.Drawing.Point(34, 168);
			this.tool1.Name = "tool1";
			this.tool1.Pushed = false;
			this.tool1.Size = new System.Drawing.Size(18, 18);
			this.tool1.TabIndex = 20;
			this.tool1.Text = "1";
			// 
			// tool2
			// 
			this.tool2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool2.Image = null;
			this.tool2.Location = new System.Drawing.Point(52, 168);
			this.tool2.Name = "tool2";
			this.tool2.Pushed = false;
			this.tool2.Size = new System.Drawing.Size(18, 18);
			this.tool2.TabIndex = 17;
			this.tool2.Text = "2";
			// 
			// tool3
			// 
			this.tool3.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tool3.Image = null;
			this.tool3.Location = new System.Drawing.Point(70, 168);
			this.tool3.Name = "tool3";
			this.tool3.Pushed = false;
			this.tool3.Size = new System.Drawing.Size(18, 18);
			this.tool3.TabIndex = 18;
			this.tool3.Text = "3";
			// 
			// nButton2
			// 
			this.nButton2.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.nButton2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.nButton2.Image = null;
			this.nButton2.Location = new System.Drawing.Point(128, 312);
			this.nButton2.Name = "nButton2";
			this.nButton2.Pushed = false;
			this.nButton2.Size = new System.Drawing.Size(72, 21);
			this.nButton2.TabIndex = 16;
			this.nButton2.Text = "CMD_CLEAR";
			this.nButton2.Visible = false;
			this.nButton2.Click += new System.EventHandler(this.nButton2_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.btnApplyCalculated});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(8, 345);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(208, 56);
			this.panel1.TabIndex = 14;
			this.panel1.Visible = false;
			// 
			// btnApplyCalculated
			// 
			this.btnApplyCalculated.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnApplyCalculated.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnApplyCalculated.Image = null;
			this.btnApplyCalculated.Location = new System.Drawing.Point(75, 6);
			this.btnApplyCalculated.Name = "btnApplyCalculated";
			this.btnApplyCalculated.Pushed = false;
			this.btnApplyCalculated.Size = new System.Drawing.Size(72, 21);
			this.btnApplyCalculated.TabIndex = 13;
			this.btnApplyCalculated.Text = "CMD_APPLY";
			this.btnApplyCalculated.Visible = false;
			this.btnApplyCalculated.Click += new System.EventHandler(this.btnApplyCalculated_Click);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 48);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(160, 16);
			this.label2.TabIndex = 5;
			this.label2.Text = "LBL_FORMULA:";
			// 
			// txtName
			// 
			this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.txtName.Location = new System.Drawing.Point(88, 12);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(120, 21);
			this.txtName.TabIndex = 4;
			this.txtName.Text = "";
			this.txtName.LostFocus += new System.EventHandler(this.txtName_LostFocus);
			this.txtName.TextChanged += new System.EventHandler(this.txtName_TextChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 16);
			this.label1.TabIndex = 3;
			this.label1.Text = "LBL_NAME:";
			// 
			// toolMas
			// 
			this.toolMas.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolMas.Image = null;
			this.toolMas.Location = new System.Drawing.Point(16, 192);
			this.toolMas.Name = "toolMas";
			this.toolMas.Pushed = false;
			this.toolMas.Size = new System.Drawing.Size(18, 18);
			this.toolMas.TabIndex = 16;
			this.toolMas.Text = "+";
			// 
			// toolMenos
			// 
			this.toolMenos.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolMenos.Image = null;
			this.toolMenos.Location = new System.Drawing.Point(34, 192);
			this.toolMenos.Name = "toolMenos";
			this.toolMenos.Pushed = false;
			this.toolMenos.Size = new System.Drawing.Size(18, 18);
			this.toolMenos.TabIndex = 16;
			this.toolMenos.Text = "-";
			// 
			// toolPor
			// 
			this.toolPor.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolPor.Image = null;
			this.toolPor.Location = new System.Drawing.Point(52, 192);
			this.toolPor.Name = "toolPor";
			this.toolPor.Pushed = false;
			this.toolPor.Size = new System.Drawing.Size(18, 18);
			this.toolPor.TabIndex = 16;
			this.toolPor.Text = "*";
			// 
			// toolDivido
			// 
			this.toolDivido.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolDivido.Image = null;
			this.toolDivido.Location = new System.Drawing.Point(70, 192);
			this.toolDivido.Name = "toolDivido";
			this.toolDivido.Pushed = false;
			this.toolDivido.Size = new System.Drawing.Size(18, 18);
			this.toolDivido.TabIndex = 16;
			this.toolDivido.Text = "/";
			// 
			// toolParentesis1
			// 
			this.toolParentesis1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolParentesis1.Image = null;
			this.toolParentesis1.Location = new System.Drawing.Point(94, 192);
			this.toolParentesis1.Name = "toolParentesis1";
			this.toolParentesis1.Pushed = false;
			this.toolParentesis1.Size = new System.Drawing.Size(17, 18);
			this.toolParentesis1.TabIndex = 16;
			this.toolParentesis1.Text = "(";
			// 
			// toolPotencia
			// 
			this.toolPotencia.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolPotencia.Image = null;
			this.toolPotencia.Location = new System.Drawing.Point(111, 192);
			this.toolPotencia.Name = "toolPotencia";
			this.toolPotencia.Pushed = false;
			this.toolPotencia.Size = new System.Drawing.Size(17, 18);
			this.toolPotencia.TabIndex = 16;
			this.toolPotencia.Text = "^";
			// 
			// toolParentesis2
			// 
			this.toolParentesis2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolParentesis2.Image = null;
			this.toolParentesis2.Location = new System.Drawing.Point(128, 192);
			this.toolParentesis2.Name = "toolParentesis2";
			this.toolParentesis2.Pushed = false;
			this.toolParentesis2.Size = new System.Drawing.Size(18, 18);
			this.toolParentesis2.TabIndex = 16;
			this.toolParentesis2.Text = ")";
			// 
			// toolClear
			// 
			this.toolClear.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolClear.Image = null;
			this.toolClear.Location = new System.Drawing.Point(102, 216);
			this.toolClear.Name = "toolClear";
			this.toolClear.Pushed = false;
			this.toolClear.Size = new System.Drawing.Size(44, 18);
			this.toolClear.TabIndex = 16;
			this.toolClear.Text = "CE";
			this.toolClear.Click += new System.EventHandler(this.toolClear_Click);
			// 
			// toolIgual
			// 
			this.toolIgual.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.toolIgual.Image = null;
			this.toolIgual.Location = new System.Drawing.Point(152, 216);
			this.toolIgual.Name = "toolIgual";
			this.toolIgual.Pushed = false;
			this.toolIgual.Size = new System.Drawing.Size(44, 18);
			this.toolIgual.TabIndex = 16;
			this.toolIgual.Text = "=";
			this.toolIgual.Click += new System.EventHandler(this.toolIgual_Click);
			// 
			// tabTraffic
			// 
			this.tabTraffic.AutoScroll = true;
			this.tabTraffic.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabTraffic.Controls.AddRange(new System.Windows.Forms.Control[] {
																					 this.groupBox1,
																					 this.groupBox2,
																					 this.groupbox});
			this.tabTraffic.DockPadding.All = 8;
			this.tabTraffic.Location = new System.Drawing.Point(4, 25);
			this.tabTraffic.Name = "tabTraffic";
			this.tabTraffic.Size = new System.Drawing.Size(224, 409);
			this.tabTraffic.TabIndex = 4;
			this.tabTraffic.Text = "LBL_TRAFFIC";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.pckBelowBack,
																					this.pckBelowText,
																					this.label22,
																					this.label21,
																					this.txtBelow,
																					this.cmbBelow,
																					this.btnApply1});
			this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupBox1.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.groupBox1.Location = new System.Drawing.Point(8, 136);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(208, 265);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.Text = "LBL_BELOW";
			// 
			// pckBelowBack
			// 
			this.pckBelowBack.Color = System.Drawing.Color.Empty;
			this.pckBelowBack.Location = new System.Drawing.Point(176, 56);
			this.pckBelowBack.Name = "pckBelowBack";
			this.pckBelowBack.Size = new System.Drawing.Size(32, 16);
			this.pckBelowBack.TabIndex = 5;
			// 
			// pckBelowText
			// 
			this.pckBelowText.Color = System.Drawing.Color.Empty;
			this.pckBelowText.Location = new System.Drawing.Point(72, 56);
			this.pckBelowText.Name = "pckBelowText";
			this.pckBelowText.Size = new System.Drawing.Size(32, 16);
			this.pckBelowText.TabIndex = 4;
			// 
			// label22
			// 
			this.label22.Location = new System.Drawing.Point(112, 56);
			this.label22.Name = "label22";
			this.label22.Size = new System.Drawing.Size(72, 16);
			this.label22.TabIndex = 3;
			this.label22.Text = "LBL_BACKCOLOR:";
			// 
			// label21
			// 
			this.label21.Location = new System.Drawing.Point(16, 56);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(88, 16);
			this.label21.TabIndex = 2;
			this.label21.Text = "LBL_FONT_COLOR:";
			// 
			// txtBelow
			// 
			this.txtBelow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.txtBelow.Location = new System.Drawing.Point(128, 24);
			this.txtBelow.Name = "txtBelow";
			this.txtBelow.Size = new System.Drawing.Size(56, 21);
			this.txtBelow.TabIndex = 1;
			this.txtBelow.Text = "";
			this.txtBelow.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtBelow_KeyUp);
			// 
			// cmbBelow
			// 
			this.cmbBelow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbBelow.Location = new System.Drawing.Point(16, 24);
			this.cmbBelow.Name = "cmbBelow";
			this.cmbBelow.Size = new System.Drawing.Size(112, 21);
			this.cmbBelow.TabIndex = 0;
			// 
			// btnApply1
			// 
			this.btnApply1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnApply1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnApply1.Image = null;
			this.btnApply1.Location = new System.Drawing.Point(128, 238);
			this.btnApply1.Name = "btnApply1";
			this.btnApply1.Pushed = false;
			this.btnApply1.Size = new System.Drawing.Size(72, 21);
			this.btnApply1.TabIndex = 12;
			this.btnApply1.Text = "CMD_APPLY";
			this.btnApply1.Visible = false;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.pckBetweenBack,
																					this.pckBetweenText,
																					this.label23,
																					this.label24});
			this.groupBox2.Dock = System.Windows.Forms.DockStyle.Top;
			this.groupBox2.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.groupBox2.Location = new System.Drawing.Point(8, 88);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(208, 48);
			this.groupBox2.TabIndex = 1;
			this.groupBox2.Text = "LBL_BETWEEN";
			// 
			// pckBetweenBack
			// 
			this.pckBetweenBack.Color = System.Drawing.Color.Empty;
			this.pckBetweenBack.Location = new System.Drawing.Point(176, 24);
			this.pckBetweenBack.Name = "pckBetweenBack";
			this.pckBetweenBack.Size = new System.Drawing.Size(32, 16);
			this.pckBetweenBack.TabIndex = 5;
			// 
			// pckBetweenText
			// 
			this.pckBetweenText.Color = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.pckBetweenText.Location = new System.Drawing.Point(72, 24);
			this.pckBetweenText.Name = "pckBetweenText";
			this.pckBetweenText.Size = new System.Drawing.Size(32, 16);
			this.pckBetweenText.TabIndex = 4;
			// 
			// label23
			// 
			this.label23.Location = new System.Drawing.Point(112, 24);
			this.label23.Name = "label23";
			this.label23.Size = new System.Drawing.Size(72, 16);
			this.label23.TabIndex = 3;
			this.label23.Text = "LBL_BACKCOLOR:";
			// 
			// label24
			// 
			this.label24.Location = new System.Drawing.Point(16, 24);
			this.label24.Name = "label24";
			this.label24.Size = new System.Drawing.Size(88, 16);
			this.label24.TabIndex = 2;
			this.label24.Text = "LBL_FONT_COLOR:";
			// 
			// groupbox
			// 
			this.groupbox.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.pckAboveBack,
																				   this.pckAboveText,
																				   this.label25,
																				   this.label26,
																				   this.txtAbove,
																				   this.cmbAbove});
			this.groupbox.Dock = System.Windows.Forms.DockStyle.Top;
			this.groupbox.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.groupbox.Location = new System.Drawing.Point(8, 8);
			this.groupbox.Name = "groupbox";
			this.groupbox.Size = new System.Drawing.Size(208, 80);
			this.groupbox.TabIndex = 2;
			this.groupbox.Text = "LBL_ABOVE";
			// 
			// pckAboveBack
			// 
			this.pckAboveBack.Color = System.Drawing.Color.Empty;
			this.pckAboveBack.Location = new System.Drawing.Point(176, 56);
			this.pckAboveBack.Name = "pckAboveBack";
			this.pckAboveBack.Size = new System.Drawing.Size(32, 16);
			this.pckAboveBack.TabIndex = 5;
			// 
			// pckAboveText
			// 
			this.pckAboveText.Color = System.Drawing.Color.Empty;
			this.pckAboveText.Location = new System.Drawing.Point(72, 56);
			this.pckAboveText.Name = "pckAboveText";
			this.pckAboveText.Size = new System.Drawing.Size(32, 16);
			this.pckAboveText.TabIndex = 4;
			// 
			// label25
			// 
			this.label25.Location = new System.Drawing.Point(112, 56);
			this.label25.Name = "label25";
			this.label25.Size = new System.Drawing.Size(72, 16);
			this.label25.TabIndex = 3;
			this.label25.Text = "LBL_BACKCOLOR:";
			// 
			// label26
			// 
			this.label26.Location = new System.Drawing.Point(16, 56);
			this.label26.Name = "label26";
			this.label26.Size = new System.Drawing.Size(88, 16);
			this.label26.TabIndex = 2;
			this.label26.Text = "LBL_FONT_COLOR:";
			// 
			// txtAbove
			// 
			this.txtAbove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.txtAbove.Location = new System.Drawing.Point(128, 24);
			this.txtAbove.Name = "txtAbove";
			this.txtAbove.Size = new System.Drawing.Size(56, 21);
			this.txtAbove.TabIndex = 1;
			this.txtAbove.Text = "";
			this.txtAbove.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtAbove_KeyUp);
			// 
			// cmbAbove
			// 
			this.cmbAbove.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbAbove.Location = new System.Drawing.Point(16, 24);
			this.cmbAbove.Name = "cmbAbove";
			this.cmbAbove.Size = new System.Drawing.Size(112, 21);
			this.cmbAbove.TabIndex = 0;
			// 
			// _tbtMode
			// 
			this._tbtMode.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this._tbtMode.Image = null;
			this._tbtMode.Location = new System.Drawing.Point(114, 28);
			this._tbtMode.Name = "_tbtMode";
			this._tbtMode.Pushed = false;
			this._tbtMode.Size = new System.Drawing.Size(77, 21);
			this._tbtMode.TabIndex = 30;
			this._tbtMode.Text = "LBL_CAL_SELECT_MODE";
			this._tbtMode.Visible = false;
			// 
			// _nButton1
			// 
			this._nButton1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this._nButton1.Image = null;
			this._nButton1.Location = new System.Drawing.Point(0, 0);
			this._nButton1.Name = "_nButton1";
			this._nButton1.Pushed = false;
			this._nButton1.Size = new System.Drawing.Size(70, 22);
			this._nButton1.TabIndex = 0;
			// 
			// button3
			// 
			this.button3.Location = new System.Drawing.Point(8, 8);
			this.button3.Name = "button3";
			this.button3.TabIndex = 11;
			this.button3.Text = "Format";
			this.button3.Visible = false;
			// 
			// button2
			// 
			this.button2.Location = new System.Drawing.Point(88, 8);
			this.button2.Name = "button2";
			this.button2.TabIndex = 10;
			this.button2.Text = "Solve";
			this.button2.Visible = false;
			// 
			// panInferior
			// 
			this.panInferior.BackColor = System.Drawing.Color.White;
			this.panInferior.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.btnDelete,
																					  this.btnApply,
																					  this.button2,
																					  this.button3});
			this.panInferior.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panInferior.Location = new System.Drawing.Point(0, 438);
			this.panInferior.Name = "panInferior";
			this.panInferior.Size = new System.Drawing.Size(232, 34);
			this.panInferior.TabIndex = 13;
			// 
			// btnDelete
			// 
			this.btnDelete.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnDelete.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnDelete.Enabled = false;
			this.btnDelete.Image = null;
			this.btnDelete.Location = new System.Drawing.Point(74, 6);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Pushed = false;
			this.btnDelete.Size = new System.Drawing.Size(72, 21);
			this.btnDelete.TabIndex = 15;
			this.btnDelete.Text = "CMD_DELETE";
			this.btnDelete.Visible = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnApply
			// 
			this.btnApply.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnApply.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnApply.Image = null;
			this.btnApply.Location = new System.Drawing.Point(152, 6);
			this.btnApply.Name = "btnApply";
			this.btnApply.Pushed = false;
			this.btnApply.Size = new System.Drawing.Size(72, 21);
			this.btnApply.TabIndex = 14;
			this.btnApply.Text = "CMD_APPLY";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click_1);
			// 
			// frmCalculus
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.tabControl1,
																		  this.panInferior});
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "frmCalculus";
			this.Size = new System.Drawing.Size(232, 472);
			this.tabControl1.ResumeLayout(false);
			this.tabCalculus.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.tabTraffic.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupbox.ResumeLayout(false);
			this.panInferior.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region traffic

		private Ixnetra.UI.Controls.Format GetPanelSettings()
		{
			Ixnetra.UI.Controls.Format f = new Ixnetra.UI.Controls.Format();

			f.Traffic.AboveBackColor = this.pckAboveBack.Color;
			f.Traffic.AboveTextColor = this.pckAboveText.Color;

			f.Traffic.BelowBackColor = this.pckBelowBack.Color;
			f.Traffic.BelowTextColor = this.pckBelowText.Color;

			f.Traffic.BetweenBackColor = this.pckBetweenBack.Color;
			f.Traffic.BetweenTextColor = this.pckBetweenText.Color;

			f.Traffic.AboveValue = this.txtAbove.Text != String.Empty ? Convert.ToDouble(this.txtAbove.Text) : 0;
			f.Traffic.BelowValue = this.txtBelow.Text != String.Empty ? Convert.ToDouble(this.txtBelow.Text) : 0;

			// Combo text is matched against the same localized strings added in
			// InitializeFirstRun, so "greater" maps to 0 and "greater or equal" to 1, which
			// SetFormatToPanel later uses directly as SelectedIndex.
			if(this.cmbAbove.SelectedItem.ToString() == Ixnetra.News.Resources.Tx.Get("LBL_GREATER"))
			{
				f.Traffic.AboveSelection = 0;
			}
			else if(this.cmbAbove.SelectedItem.ToString() == Ixnetra.News.Resources.Tx.Get("LBL_GREATER_EQUAL"))
			{
				f.Traffic.AboveSelection = 1;
			}

			if(this.cmbBelow.SelectedItem.ToString() == Ixnetra.News.Resources.Tx.Get("LBL_LESS"))
			{
				f.Traffic.BelowSelection = 0;
			}
			else if(this.cmbBelow.SelectedItem.ToString() == Ixnetra.News.Resources.Tx.Get("LBL_LESS_EQUAL"))
			{
				f.Traffic.BelowSelection = 1;
			}

			return f;
		}

		/// <summary>
		/// Only controls implementing IFormattableControl receive the format together with the
		/// flags; other selected controls are skipped.
		/// </summary>
		private void ApplyTraffic(Ixnetra.UI.Controls.Format f, Ixnetra.UI.Controls.FormattableItemsEnum WhatToFormat)
		{
			foreach(Ixnetra.News.UI.Controls.BaseControl v in Application.ActiveViewPort.Content.ActiveSelection.Controls)
			{
				#region "Apply formatting to other User Controls"
				if(v is Ixnetra.UI.Controls.IFormattableControl)
				{
					((Ixnetra.UI.Controls.IFormattableControl)v).ApplyFormat(f, WhatToFormat);
				}
				#endregion
			}
		}

		/// <summary>
		/// Same walk as ApplyTraffic, but asks each formattable control to drop its traffic for the
		/// given flags.
		/// </summary>
		private void DeleteTraffic(Ixnetra.UI.Controls.FormattableItemsEnum WhatToFormat)
		{
			foreach(Ixnetra.News.UI.Controls.BaseControl v in Application.ActiveViewPort.Content.ActiveSelection.Controls)
			{
				#region "Apply formatting to other User Controls"
				if(v is Ixnetra.UI.Controls.IFormattableControl)
				{
					((Ixnetra.UI.Controls.IFormattableControl)v).DeleteTraffic(WhatToFormat);
				}
				#endregion
			}
		}

		bool CheckValidNumber(TextBox t)
		{
			double num;
			// Empty text fails, and so does text that NumberStyles.Any cannot read in the current
			// culture; on failure the error is shown and the box is focused.
			if(t.Text == String.Empty || (t.Text != String.Empty && !double.TryParse(t.Text, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.CurrentInfo,out num)))
			{
				Ixnetra.News.UI.ErrorBox.Show("ERR_MUST_BE_A_VALID_NUMBER");
				t.Focus();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Both boxes must hold numbers, so a single filled box fails here; btnApply handles the
		/// both-empty case before calling this.
		/// </summary>
		private bool ValidateTraffic()
		{
			//Check that the entries are valid decimal values...
			if(!CheckValidNumber(this.txtAbove)) return false;
			if(!CheckValidNumber(this.txtBelow)) return false;

			if(!ValuesOK())
			{
				Ixnetra.News.Scripting.Console scriptingConsole = Ixnetra.News.Scripting.Console.Current;
				if(scriptingConsole == null || scriptingConsole.Quiet)
				{
					// The prompt appears only without a scripting console or with a quiet one;
					// whatever the answer, the method returns true, so a No or Cancel applies the
					// values unswapped, e.g. above 10 and below 20 stay that way.
					if(Ixnetra.News.Windows.Forms.nMessageBox.Show(Ixnetra.News.Resources.Tx.Get("ERR_SWITCH_VALUES"), "NEWS", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation) == DialogResult.Yes)
					{
						this.SwitchValues();
					}
				}
			}
			return true;
		}

		bool ValuesOK()
		{
			double above = this.txtAbove.Text != String.Empty ? Convert.ToDouble(this.txtAbove.Text) : 0;
			double below = this.txtBelow.Text != String.Empty ? Convert.ToDouble(this.txtBelow.Text) : 0;
			// Equal values pass, e.g. above 5 and below 5 return true.
			if(below <= above)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Swaps both value texts and both colour pairs; the comparison combos and the between
		/// colours are left as they are.
		/// </summary>
		void SwitchValues()
		{
			//Switch the text...
			string TempText = this.txtAbove.Text;
			this.txtAbove.Text = this.txtBelow.Text;
			this.txtBelow.Text = TempText;

			//Switch the back colors...
			Color col = this.pckAboveBack.Color;
			this.pckAboveBack.Color = this.pckBelowBack.Color;
			this.pckBelowBack.Color = col;
			//Switch the fore colors...
			col = this.pckAboveText.Color;
			this.pckAboveText.Color = this.pckBelowText.Color;
			this.pckBelowText.Color = col;
		}

		#endregion

		internal void InitializeFirstRun()
		{
			// Application must already be set, since the default name below reads its content's
			// CalculatedQty.
			Manager = new CalculusManager(this.formulaTextBox, Application);
			this.formulaTextBox.Manager = Manager;

			lbl_all = Ixnetra.News.Resources.Tx.Get("LBL_ALL");
			lbl_column_header = Ixnetra.News.Resources.Tx.Get("LBL_COLUMN_HEADER");
			lbl_content = Ixnetra.News.Resources.Tx.Get("LBL_CONTENT");
			lbl_row_header = Ixnetra.News.Resources.Tx.Get("LBL_ROW_HEADER");
			lbl_selection = Ixnetra.News.Resources.Tx.Get("LBL_SELECTION");
			lbl_axis = Ixnetra.News.Resources.Tx.Get("LBL_AXIS");
			lbl_reference = Ixnetra.News.Resources.Tx.Get("LBL_REFERENCE");

			// The first matching flag among Bars, Lines and Slices picks the label; with none of
			// them set, lbl_bars stays unset.
			if((_fie & Ixnetra.UI.Controls.FormattableItemsEnum.Bars) > 0)
			{
				lbl_bars = Ixnetra.News.Resources.Tx.Get("LBL_BARS");
			}
			else if((_fie & Ixnetra.UI.Controls.FormattableItemsEnum.Lines) > 0)
			{
				lbl_bars = Ixnetra.News.Resources.Tx.Get("LBL_LINES");
			}
			else if((_fie & Ixnetra.UI.Controls.FormattableItemsEnum.Slices) > 0)
			{
				lbl_bars = Ixnetra.News.Resources.Tx.Get("LBL_SLICES");
			}

			ReplaceTags();

			// Adding order fixes the indices: 0 for the strict comparison and 1 for the inclusive
			// one, as GetPanelSettings assumes.
			this.cmbAbove.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_GREATER"));
			this.cmbAbove.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_GREATER_EQUAL"));
			this.cmbBelow.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_LESS"));
			this.cmbBelow.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_LESS_EQUAL"));

			this.formulaTextBox.MenuClicked += new System.EventHandler(this.formulaTextBox_MenuClicked);
			this.formulaTextBox.ValidationRequired += new Ixnetra.News.UI.Controls.FormulaTextBox.ValidationRequiredDelegate(this.formulaTextBox_ValidationRequired);
			this.formulaTextBox.DragDrop += new System.Windows.Forms.DragEventHandler(this.formulaTextBox_DragDrop);
			this.formulaTextBox.DragOver += new System.Windows.Forms.DragEventHandler(this.formulaTextBox_DragOver);

			// %1 is replaced by the content's calculated member count, e.g. a count of 3 puts "3"
			// into the template.
			this.txtName.Text = Ixnetra.News.Resources.Tx.Get("LBL_CALCULATED_NAME_DEFAULT").Replace("%1", Application.ActiveViewPort.Content.CalculatedQty.ToString());
			this.formulaTextBox.Text = String.Empty;

			if(Application != null)
			{
				Application.ActiveViewPort.Content.SelectionChanged += new System.EventHandler(this.Content_SelectionChanged);
			}

			_firstRun = false;
		}

		#region Calculated member

		/// <summary>
		/// Shows the function dialog and replaces the formula selection with the chosen name; with
		/// Empty true it appends one "..." placeholder per parameter, e.g. MaxParams 2 builds
		/// "F(..., ..., " and trimming two characters gives "F(..., ...)".
		/// </summary>
		private void InsertFunction(bool Empty)
		{
			frmFunctionSelection frm = new frmFunctionSelection();
			frm.ShowDialog();
			if(frm.DialogResult == DialogResult.OK)
			{
				string token = frm.SelectedFunction.Name;
				if(Empty)
				{
					short moreDimensions = 2;
					token += "(";
					// An unbounded function (MaxParams of int.MaxValue) gets two placeholders, and
					// a function with no parameters gets "F()".
					int paramCount = frm.SelectedFunction.MaxParams == int.MaxValue ? (int) moreDimensions : frm.SelectedFunction.MaxParams;
					for(int i = 0; i < paramCount; i++)
					{
						token += "..., ";
					}
					if(paramCount > 0)
					{
						token = token.Substring(0, token.Length - 2);
					}
					token += ")";
				}
				this.formulaTextBox.SelectedText = token;
			}
		}

		/// <summary>
		/// Setting the property to null only stores it; setting txtName also raises TextChanged,
		/// which empties _originalName again, and a null ActiveDimension makes the next member pick
		/// offer every dimension.
		/// </summary>
		public void ClearCalculated()
		{
			SelectedMemberInControl = null;
			_editingMember = null;
			_originalName = String.Empty;
			this.txtName.Text = Ixnetra.News.Resources.Tx.Get("LBL_CALCULATED_NAME_DEFAULT").Replace("%1", Application.ActiveViewPort.Content.CalculatedQty.ToString());
			this.formulaTextBox.Text = String.Empty;
			Manager.Syntax.ActiveDimension = null;
			formulaTextBox.HasAtLeastOneMember = false;
		}

		#endregion

		#region Events

		private void formulaTextBox_ValidationRequired(string Word, int startPosition, int endPosition, out WordType WordType)
		{
			// Classifies the word with the second argument false; the word positions are not
			// needed for the lookup.
			WordType = Manager.Syntax.GetWordTypeByWord(Word, false);
		}

		/// <summary>
		/// Inserts the appropriate tokens into the text box
		/// based on the selection the user has made from the menu
		/// </summary>
		private void formulaTextBox_MenuClicked(object sender, System.EventArgs e)
		{
			//Is the user trying to insert a function?
			if(((System.Windows.Forms.MenuItem)sender).Text == Ixnetra.News.Resources.Tx.Get("LBL_MENU_FUNCTION"))
			{
				// Menu items are told apart by their localized text, so these labels must match
				// the captions FormulaTextBox gives its menu.
				InsertFunction(true);
			}

			//Is the user trying to insert a number?
			else if(((System.Windows.Forms.MenuItem)sender).Text == Ixnetra.News.Resources.Tx.Get("LBL_MENU_NUMBER"))
			{
				frmNumberSelection frm = new frmNumberSelection();
				frm.ShowDialog();
				if(frm.DialogResult == DialogResult.OK)
				{
					this.formulaTextBox.SelectedText = frm.Number;
				}
			}

			//Is the user trying to insert a member?
			else if(((System.Windows.Forms.MenuItem)sender).Text == Ixnetra.News.Resources.Tx.Get("LBL_MENU_MEMBER"))
			{
				InsertMember();
			}

			//Is the user deleting a selected element?
			else if(((System.Windows.Forms.MenuItem)sender).Text == Ixnetra.News.Resources.Tx.Get("LBL_DELETE"))
			{
				this.formulaTextBox.SelectedText = String.Empty;
			}

			//Is the user adding a new token in place of another?
			else if(((System.Windows.Forms.MenuItem)sender).Text == Ixnetra.News.Resources.Tx.Get("LBL_CHANGE"))
			{
				//Let's do the modification based on the type of word it is...
				WordType Type = Manager.Syntax.GetWordTypeByWord(this.formulaTextBox.GetTextInSelectionRectangle());

				//Is it a member?
				if(Type == WordType.Member)
				{
					InsertMember();
				}
					//Otherwise, a function
				else
				{
					InsertFunction(false);
				}
			}
			// Runs after every branch, including a cancelled dialog, so the selection rectangles
			// are always hidden.
			this.formulaTextBox.SetRectanglesVisibility(false);
		}

		private void InsertMember()
		{
			Ixnetra.News.UI.Controls.DimensionPickerForm frm = null;
			Ixnetra.News.Olap.Helper.DimensionSelection dimSel;
			ArrayList bindingParameterStack = new ArrayList();
			ArrayList firstBoundStack = new ArrayList();
			Ixnetra.News.UI.Controls.PivotTable pt;

			// Scans the formula up to the caret, filling the two stacks that decide whether the
			// caret sits in a second-bound parameter.
			Manager.Syntax.FindSyntaxErrors(new ArrayList[]{bindingParameterStack, firstBoundStack}, formulaTextBox.SelectionStart);
			bool isSecondBound = Manager.Syntax.IsStackOfSecondBoundParameter(bindingParameterStack, firstBoundStack);
			// The first selected control is cast to PivotTable, so this needs a non-empty
			// selection whose first control is a pivot table.
			pt = (Ixnetra.News.UI.Controls.PivotTable)Application.ActiveViewPort.Content.ActiveSelection.Controls[0];

			// Guards against opening a second picker while one is showing; the flag is cleared
			// again after the dialog closes.
			if(Application.IsShowingPopup)
				return;
			else
				Application.IsShowingPopup = true;

			// A known active dimension limits the picker to that dimension, except in a
			// second-bound parameter, where every dimension is offered.
			if(Manager.Syntax.ActiveDimension != null && !isSecondBound)
			{
				dimSel = new Ixnetra.News.Olap.Helper.DimensionSelection();
				dimSel.SetDimension(Manager.Syntax.ActiveDimension.Dimension);
				frm = new Ixnetra.News.UI.Controls.DimensionPickerForm(pt, dimSel, false);
			}
			else
			{
				// Each entry is a new selection carrying only the dimension, not the pivot table's
				// own selection object; column selections then start at index 1, after this first
				// one taken from PivotAxes[0].
				frm = new Ixnetra.News.UI.Controls.DimensionPickerForm(pt, GetNewDimensionSelection((Ixnetra.News.Olap.Helper.DimensionSelection)pt.PivotAxes[0].DimensionSelections[0]), false);
				for(int i=1;i<pt.ColumnDimensionSelections.Count;i++)
				{
					frm.AddDimensionSelection(GetNewDimensionSelection((Ixnetra.News.Olap.Helper.DimensionSelection)pt.ColumnDimensionSelections[i]));
				}
				for(int i = 0;i<pt.RowDimensionSelections.Count;i++)
				{
					frm.AddDimensionSelection(GetNewDimensionSelection((Ixnetra.News.Olap.Helper.DimensionSelection)pt.RowDimensionSelections[i]));
				}
				// Filter dimensions are offered only for a second-bound parameter.
				if(isSecondBound)
				{
					for(int i = 0; i < pt.FilterDimensionSelections.Count; i++)
					{
						frm.AddDimensionSelection(GetNewDimensionSelection((Ixnetra.News.Olap.Helper.DimensionSelection)pt.FilterDimensionSelections[i]));
					}
				}
			}

			frm.ShowDialog();
			if(frm.DialogResult == DialogResult.OK)
			{
				// Inserts the decoded ID of the first selected member in place of the formula
				// selection.
				this.formulaTextBox.SelectedText = Ixnetra.News.Olap.Helper.TextEncoding.Decode(frm.DimensionSelection.GetFirstSelected().Member.ID);
			}
			frm.Dispose();
			Application.IsShowingPopup = false;
		}

		private Ixnetra.News.Olap.Helper.DimensionSelection GetNewDimensionSelection(Ixnetra.News.Olap.Helper.DimensionSelection orig)
		{
			Ixnetra.News.Olap.Helper.DimensionSelection ds = new Ixnetra.News.Olap.Helper.DimensionSelection();
			ds.SetDimension(orig.Dimension);
			return ds;
		}

		private void btnApplyCalculated_Click(object sender, System.EventArgs e)
		{
			tbtMode.Pushed = false;
			ApplyCalculated();
		}

		/// <summary>
		/// The name is encoded before the manager sees it, and the manager may change it through
		/// the reference, which is why the box is refilled from it afterwards.
		/// </summary>
		private void ApplyCalculated()
		{
			try
			{
				string name = Ixnetra.News.Olap.Helper.TextEncoding.Encode(this.txtName.Text);
				Manager.ApplyCalculated(ref _originalName, ref _editingMember, ref name, null);

				string str = "Calculus ";
				// The recorded command reads Calculus <member id> "<name>" "<formula>", with ID
				// and name decoded.
				str += Ixnetra.News.Olap.Helper.TextEncoding.Decode(_editingMember.ID);
				//Muestra siempre el nombre cambiado previamente almacenado en memoria
				str = str + " \"" + Ixnetra.News.Olap.Helper.TextEncoding.Decode(name) + "\" ";
				str = str + "\"" + this.formulaTextBox.Text + "\"";
				Application.Record(Ixnetra.News.Scripting.CommandsEnum.Calculus, str);

				// Assigning different text raises TextChanged, which empties _originalName.
				this.txtName.Text = Ixnetra.News.Olap.Helper.TextEncoding.Decode(name);

				tbtMode.Pushed = false;
				// Remembering the applied formula lets CE restore it; Delete and New become
				// available once a member exists.
				_oldFormula = this.formulaTextBox.Text;
				btnDelete.Enabled = true;
				btnNew.Enabled = true;

			}
			catch(MemberNameException mne)
			{
				Ixnetra.News.UI.ErrorBox.Show(mne);
				this.txtName.Focus();
			}
			catch (Exception exc) 
			{
				Ixnetra.News.UI.ErrorBox.Show(exc);
				this.formulaTextBox.Focus();
			}
		}

		private void formulaTextBox_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			bool isControl = (e.KeyCode == System.Windows.Forms.Keys.Left ||
				e.KeyCode == System.Windows.Forms.Keys.Right ||
				e.KeyCode == System.Windows.Forms.Keys.Up ||
				e.KeyCode == System.Windows.Forms.Keys.Down ||
				e.KeyCode == System.Windows.Forms.Keys.PageDown ||
				e.KeyCode == System.Windows.Forms.Keys.PageUp ||
				e.KeyCode == System.Windows.Forms.Keys.End ||
				e.KeyCode == System.Windows.Forms.Keys.ControlKey ||
				e.KeyCode == System.Windows.Forms.Keys.Home);

			// Navigation keys and Ctrl leave error marks alone; any other key clears them when
			// they are shown (Cleared is false).
			if(!isControl && !formulaTextBox.Cleared)
			{
				formulaTextBox.ClearErrors();
			}
		}

		private void nButton1_Click(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;
			InsertFunction(true);
		}

		private void nButton2_Click(object sender, System.EventArgs e)
		{
			this.formulaTextBox.Clear();
		}

		private void txtName_LostFocus(object sender, EventArgs e)
		{
			if(this.txtName.Text == String.Empty)
				this.txtName.Text = Ixnetra.News.Resources.Tx.Get("LBL_CALCULATED_NAME_DEFAULT").Replace("%1", Application.ActiveViewPort.Content.CalculatedQty.ToString());
		}

		private void btnApply_Click_1(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;

			// Tabs are identified by translated caption, so this relies on ReplaceTags having
			// already replaced LBL_TRAFFIC and LBL_CALCULUS.
			if(this.tabControl1.SelectedTab.Text == Ixnetra.News.Resources.Tx.Get("LBL_TRAFFIC"))
			{
				// Two empty value boxes mean removing traffic from the selection, after which the
				// panel is reread from the controls.
				if(this.txtAbove.Text == "" && this.txtBelow.Text == "")
				{
					DeleteTraffic(_fie);
					UpdatePanelSettings();
					return;
				}
				else
				{
					if(ValidateTraffic())
					{
						Ixnetra.UI.Controls.Format f = GetPanelSettings();
						ApplyTraffic(f, _fie);
					}
				}
			}
			else if(this.tabControl1.SelectedTab.Text == Ixnetra.News.Resources.Tx.Get("LBL_CALCULUS"))
			{
				ApplyCalculated();
			}

		}

		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Saves the Delete state of the tab being left and restores the one saved for the tab
			// being entered.
			if(this.tabControl1.SelectedIndex == 0)
			{
				_previousDeleteBtnStateTraffic = this.btnDelete.Enabled;
				this.btnDelete.Enabled = _previousDeleteBtnStateCalculated;
				this.formulaTextBox.Focus();
			}
			else if(this.tabControl1.SelectedIndex == 1)
			{
				_previousDeleteBtnStateCalculated = this.btnDelete.Enabled;
				this.btnDelete.Enabled = _previousDeleteBtnStateTraffic;
			}
		}

		private void toolBar_Click(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;
			// Inserts the caption of the clicked button, e.g. toolPor adds "*".
			formulaTextBox.Insert(((System.Windows.Forms.Control)sender).Text);

			formulaTextBox.Focus();

		}

		private void toolIgual_Click(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;
			// "=" applies the formula rather than inserting a character.
			ApplyCalculated();
		}

		private void toolClear_Click(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;
			// With a selection CE deletes only that; otherwise it restores the last applied or
			// loaded formula, which is empty after NewCalculated.
			if(formulaTextBox.SelectedText != "")
				formulaTextBox.SelectedText = "";
			else
			{
				formulaTextBox.Clear();
				formulaTextBox.Text = _oldFormula;
				formulaTextBox.Focus();
			}
		}

		private void txtName_TextChanged(object sender, System.EventArgs e)
		{
			// Fires for programmatic changes too, so every assignment to txtName.Text with new
			// text drops the stored original name.
			_originalName = String.Empty;
		}

		private void ReplaceDecimalSeparator(TextBox textBox)
		{
			string separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
			// Replaces the last character of the text, not the one at the caret, with the
			// culture's decimal separator, e.g. "3." becomes "3," under a comma culture, then
			// moves the caret to the end.
			textBox.Text = textBox.
				Text.Substring(0, textBox.Text.Length - 1) +
				separator;
			textBox.SelectionStart = textBox.Text.Length;
		}

		private void txtAbove_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// KeyData includes modifiers, so only an unmodified comma, period or keypad decimal
			// key matches.
			if(e.KeyData == System.Windows.Forms.Keys.Oemcomma || 
				e.KeyData == System.Windows.Forms.Keys.OemPeriod ||
				e.KeyData == System.Windows.Forms.Keys.Decimal)
			{
				ReplaceDecimalSeparator(txtAbove);
			}
		}

		private void txtBelow_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if(e.KeyData == System.Windows.Forms.Keys.Oemcomma || 
				e.KeyData == System.Windows.Forms.Keys.OemPeriod ||
				e.KeyData == System.Windows.Forms.Keys.Decimal)
			{
				ReplaceDecimalSeparator(txtBelow);
			}
		}

		private System.Windows.Forms.Control getTopForm(System.Windows.Forms.Control control)
		{
			// Climbs Parent links to the outermost control; a control without a parent is returned
			// as is.
			System.Windows.Forms.Control ret = control;
			while(ret.Parent != null)
			{
				ret = ret.Parent;
			}
			return ret;
		}

		#endregion

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if(this._editingMember != null)
			{
				// Each ICalculatedMemberCapable in the selection deletes the edited member within
				// the syntax checker's active dimension; the panel then starts a new member.
				foreach(Ixnetra.News.UI.Controls.BaseControl v in Application.ActiveViewPort.Content.ActiveSelection.Controls)
				{
					if(v is Ixnetra.UI.Controls.ICalculatedMemberCapable)
					{
						((Ixnetra.UI.Controls.ICalculatedMemberCapable)v).DeleteCalculatedMember(Manager.Syntax.ActiveDimension, _editingMember);
					}
				}
				ClearCalculated();
				NewCalculated();
			}
			// On the traffic tab the selection's traffic is also removed, so one click can delete
			// both.
			if(this.tabControl1.SelectedIndex == 1)
			{
				DeleteTraffic(_fie);
				UpdatePanelSettings();
			}
		}

		private void btnNew_Click(object sender, System.EventArgs e)
		{
			this.tbtMode.Pushed = false;
			NewCalculated();
		}

		/// <summary>
		/// Drops the edited member and resets name, formula and _oldFormula; Delete and New stay
		/// disabled until a member is applied or loaded.
		/// </summary>
		private void NewCalculated()
		{
			_editingMember = null;
			this.txtName.Text = Ixnetra.News.Resources.Tx.Get("LBL_CALCULATED_NAME_DEFAULT").Replace("%1", Application.ActiveViewPort.Content.CalculatedQty.ToString());
			this.formulaTextBox.Clear();
			this.formulaTextBox.Focus();
			this.btnDelete.Enabled = false;
			this.btnNew.Enabled = false;
			_oldFormula = String.Empty;
		}

		private bool FormulaHasChanged
		{
			get
			{
				return formulaTextBox.Text != _oldFormula;
			}
		}

		private bool ProceedAnyway()
		{
			// Returns true, so the SelectMember branch of SelectedMemberInControl always
			// continues.
			return true;
		}

		private void tbtMode_OnPushStateChanged(object sender, EventArgs e)
		{
			if(tbtMode.isPushed)
				CurrentMode = CalcSelectionMode.PickMember;				
			else
				CurrentMode = CalcSelectionMode.SelectMember;
		}

		private void btnCheckSyntax_Click(object sender, System.EventArgs e)
		{
			Manager.Syntax.ValidateSyntaxAndDisplayErrors();
		}

		private void formulaTextBox_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			String text = String.Empty,name;
			// Expects newline-separated rows with tab-separated fields and takes the second field
			// of each non-empty row; only data containing a newline is handled.
			name = e.Data.GetData("Text").ToString();
			String[] aux = name.Split('\n');
			if(aux.Length > 1)
			{
				foreach(String arr in aux)
				{
					if(arr != "")
						text += Ixnetra.News.Olap.Helper.TextEncoding.Decode(arr.Split('\t')[1])+" + ";
				}
				// Removes the trailing " + ", e.g. "a\tX\nb\tY\n" yields "X + Y + " and then "X +
				// Y".
				text = text.Substring(0,text.Length-3);
				// If the caret is on a "..." placeholder, it is selected first so the dropped text
				// replaces it.
				PrepareInsertPosition();
				formulaTextBox.Insert(text);
				formulaTextBox.ClearErrors();

			}
		}

		private void formulaTextBox_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Accepts the drop as a move whenever the source allows moving.
			if ((e.AllowedEffect & DragDropEffects.Move)>0)
				e.Effect = DragDropEffects.Move;
		}

		#region Dimensions Selection Changes
		/// <summary>
		/// If to do something with selection changes this is the right place
		/// </summary>
		public void Content_SelectionChanged(object sender, EventArgs e)
		{
			//Refresh traffic values and controls
			UpdatePanelSettings();
		}
		#endregion

		private void formulaTextBox_GotFocus(object sender, EventArgs e)
		{
			// Focusing the formula box leaves pick mode.
			tbtMode.Pushed = false;
		}

		private void tbtMode_Click(object sender, EventArgs e)
		{
			// While capture is held a second click is ignored; pushing the toggle captures the
			// mouse on the hidden button and shows the picker cursor.
			if(btnPickerHidden.Capture)
			{
				return;
			}
			if(tbtMode.Pushed)
			{
				btnPickerHidden.Capture = true;
				btnPickerHidden.Cursor = new Cursor(typeof(Ixnetra.News.Client.ResourceLoader), "Ixnetra.News.UI.Resources.Picker.cur");	
			}
		}

		private void tbtMode_MouseUp(object sender, MouseEventArgs e)
		{
		}

		private void btnPickerHidden_MouseUp(object sender, MouseEventArgs e)
		{
			btnPickerHidden.Capture = false;
			Cursor.Current = Cursors.Default;
			Point ptScreenInicial = Cursor.Position;
			// Capture is released before the lookup, and the window is taken at the cursor's
			// screen position at release.
			IntPtr hWnd = WindowFromPoint(ptScreenInicial);

			byte[] rgbByte; 
			// Packs HTCLIENT into the low word and WM_LBUTTONDOWN into the high word, as
			// WM_MOUSEACTIVATE expects: bytes 01 00 and 01 02 give 0x02010001.
			rgbByte = MergeArrays(BitConverter.GetBytes(HT_CLIENT), BitConverter.GetBytes(WM_LBUTTONDOWN));
			// wParam carries the top-level ancestor of the target window.
			SendMessage(hWnd,WM_MOUSEACTIVATE, (int)GetTopLevelWindow(hWnd), BitConverter.ToInt32 (rgbByte, 0));
			
			// Coordinates are made relative to the window rectangle from GetWindowRect, e.g.
			// cursor (500,300) over a window at (450,250) gives (50,50).
			Point ptScreenFinal = GetRelativePosition(hWnd, ptScreenInicial);

			int x = ptScreenFinal.X;
			int y = ptScreenFinal.Y;
			
			rgbByte = MergeArrays(BitConverter.GetBytes(x), BitConverter.GetBytes(y));
			// lParam holds x in the low word and y in the high word; the down is sent and the up
			// posted, so the target sees a complete click.
			SendMessage(hWnd,WM_LBUTTONDOWN,MK_LBUTTON,BitConverter.ToInt32(rgbByte,0));
			PostMessage(hWnd,WM_LBUTTONUP,MK_LBUTTON,BitConverter.ToInt32(rgbByte,0));
		}

		private byte[] MergeArrays(byte[] b1, byte[] b2)
		{
			byte[] newBytes = new byte[4];

			// Keeps only the two low bytes of each value, so anything outside 16 bits is
			// truncated; on a little-endian machine these are the low-order halves.
			newBytes[0] = b1[0];
			newBytes[1] = b1[1];
			newBytes[2] = b2[0];
			newBytes[3] = b2[1];

			return newBytes;
		}

		private Point GetRelativePosition(IntPtr hwnd, Point absolutePosition)
		{
			Rectangle winRect = Rectangle.Empty;
			GetWindowRect (hwnd,  ref winRect);

			// Subtracts the window's top-left corner; if the call fails the rectangle stays empty
			// and the point comes back unchanged.
			return new Point(absolutePosition.X - winRect.X, absolutePosition.Y - winRect.Y);
		}

		private IntPtr GetTopLevelWindow(IntPtr hwnd)
		{
			IntPtr topWin, tempWin;
			topWin = hwnd;

			// Returns the last non-zero handle before GetParent yields zero; a zero handle comes
			// back as zero.
			for(tempWin = hwnd; tempWin != System.IntPtr.Zero; tempWin = GetParent(tempWin))
			{
				topWin = tempWin;
			}

			return topWin;
		}

		#region Editing members
		public Ixnetra.News.Olap.Helper.Member SelectedMemberInControl
		{
			get
			{
				return _selectedMemberInControl;
			}
			set
			{
				_selectedMemberInControl = value;
				// A null member is only stored. In SelectMember mode, a calculated member that is
				// not a cross-reference is loaded for editing, and any other member resets the
				// panel to a new one.
				if(_selectedMemberInControl != null)
				{
					if(CurrentMode == CalcSelectionMode.SelectMember)
					{
						if(ProceedAnyway())
						{
							if(_selectedMemberInControl is Ixnetra.News.Olap.Helper.CalculatedMember && !(((Ixnetra.News.Olap.Helper.CalculatedMember)_selectedMemberInControl).IsCrossReference))
							{
								_editingMember = _selectedMemberInControl;
								btnDelete.Enabled = true;
								btnNew.Enabled = true;
								Manager.Syntax.ClearFoundMembers();
								// Found members are cleared before the formula is rebuilt from the
								// member and its dimensions are searched again.
								this.formulaTextBox.Text = Manager.Parser.ReverseEngineerFormula(_selectedMemberInControl);
								Manager.Syntax.SearchDimensions(_selectedMemberInControl.Name);
								// This assignment raises TextChanged, which empties _originalName,
								// so the next line must come after it to restore the name.
								this.txtName.Text = Ixnetra.News.Olap.Helper.TextEncoding.Decode(_selectedMemberInControl.Name);
								_originalName = _selectedMemberInControl.Name;
							}
							else			
							{//If is not a CalculatedMember then disable Delete and New and clear formula textbox
								btnDelete.Enabled = false;
								btnNew.Enabled = false;
								_editingMember = null;
								this.txtName.Text = Ixnetra.News.Resources.Tx.Get("LBL_CALCULATED_NAME_DEFAULT").Replace("%1", Application.ActiveViewPort.Content.CalculatedQty.ToString());
								_originalName = String.Empty;
								this.formulaTextBox.Text = String.Empty;
							}
							// The loaded formula becomes the baseline for CE and
							// FormulaHasChanged.
							_oldFormula = formulaTextBox.Text;
						}
					}
					else
					{
						string TheName = String.Empty;
						string Name = String.Empty;
						// Measures are inserted by name and other members by ID, decoded and
						// wrapped in brackets unless already bracketed, e.g. "Sales" becomes
						// "[Sales]".
						if(_selectedMemberInControl.MemberType == Ixnetra.News.Olap.Helper.MemberType.Measure)
						{
							Name = _selectedMemberInControl.Name;
						}
						else
						{
							Name = _selectedMemberInControl.ID;
						}

						Name = Ixnetra.News.Olap.Helper.TextEncoding.Decode(Name);

						if(!Name.StartsWith("["))
							TheName = "[" + Name + "]";
						else
							TheName = Name;

						// Inserting replaces a placeholder under the caret, and pick mode ends
						// after one member.
						PrepareInsertPosition();
						formulaTextBox.Insert(TheName);

						this.tbtMode.Pushed = false;
					}
				}
			}
		}

		/// <summary>
		/// Selects the "..." placeholder the caret is in or just after, so the next insertion
		/// replaces it; exceptions are shown in an error box instead of propagating.
		/// </summary>
		private void PrepareInsertPosition()
		{
			try
			{
				int pos = formulaTextBox.SelectionStart;
				// An empty formula or a caret at the end returns without selecting anything.
				if(formulaTextBox.Text == "" || pos >= formulaTextBox.Text.Length)
					return;
			
				char theFirstChar = formulaTextBox.Text[pos];
			
				// When the caret is not on a dot it steps back one, so a caret just after a
				// placeholder still finds it.
				if(theFirstChar != '.' && pos > 0)
				{
					theFirstChar = formulaTextBox.Text[--pos];
				}

				// Steps back to the character before the run of dots, e.g. in "F(..., x)" a caret
				// at 3 or 5 stops at the "(" at index 1.
				while(theFirstChar == '.' && pos >= 0)
				{
					pos--;
					theFirstChar = formulaTextBox.Text[pos];
				}

				if(pos + 4 > formulaTextBox.Text.Length)
					return;

				// Selects the three characters after that position when they are "...", which in
				// the example is start 2, length 3.
				if(formulaTextBox.Text.Substring(pos + 1, 3) == "...")
				{
					//Selecciono puntos suspensivos...
					formulaTextBox.SelectionStart = pos + 1;
					formulaTextBox.SelectionLength = 3;
				}
			}
			catch(Exception ex)
			{
				Ixnetra.News.UI.ErrorBox.Show(ex);
			}
		}
		#endregion
	}
}
