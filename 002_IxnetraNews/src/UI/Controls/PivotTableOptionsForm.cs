/*
 * A modal dialog for pivot options: hide-zero and hide-missing switches for rows and columns, a
 * format priority choice and a drill limit, plus top, bottom, left or right placement of the
 * table, graph and drill-through parts. The caller sets the public controls and the three position
 * fields before showing it, and reads them back afterwards. Load fills the position combos under
 * _initializing and replays the show-checkbox handlers. After that, each checkbox or combo change
 * rewrites a position field and redraws pivotPreview1. OK validates the choices and can veto the
 * close through _okToCose.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls;
using Ixnetra.News.Resources ;

namespace Ixnetra.News.UI.Controls
{
	public class PivotTableOptionsForm : System.Windows.Forms.Form
	{

		#region  Windows Form Designer generated code 



		public CheckBox chRowMissing;
		private Label label2;
		private Label label3;
		public CheckBox chRowZero;
		public CheckBox chColumnZero;
		public CheckBox chColumnMissing;
		private GroupBox groupBox1;
		private Panel panel2;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Splitter splitter4;
		private System.Windows.Forms.Button btnCancel;
		private GroupBox groupBox2;
		private Label label4;
		public RadioButton opColumns;
		public RadioButton opRows;
		#endregion

		TabControl tabControl1;
		TabPage tabGeneral;
		TabPage tabLayout;
		GroupBox grpTable;
		GroupBox grpGraph;
		GroupBox grpDrill;
		public CheckBox chkShowTable;
		public Ixnetra.UI.Controls.PositionSelector posDrill ;
		public Ixnetra.UI.Controls.PositionSelector posGraph ;
		Label label1;
		Label label5;
		Label label6;
		public CheckBox chkShowGraph;
		public Ixnetra.UI.Controls.PositionSelector posTable ;
		public CheckBox chkShowDrill;
		private ComboBox cmbTablePosition;
		private ComboBox cmbGraphPosition;
		private ComboBox cmbDrillPosition;
		private PivotPreview pivotPreview1;
		Label label7;
		public TextBox txtDrillLimit;

		/// <summary>
		/// Each field is set to None when its show checkbox is unchecked. Otherwise it comes from
		/// the caller or from the combo.
		/// </summary>
		public Ixnetra.UI.Controls.LayoutPosition TablePosition;
		public Ixnetra.UI.Controls.LayoutPosition GraphPosition;
		public Ixnetra.UI.Controls.LayoutPosition DrillPosition;

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// btnOK_Click sets this false on a failed check. The Closing handler then cancels the
		/// close and resets it.
		/// </summary>
		bool _okToCose = true;
		/// <summary>
		/// This is true only during Load. The combo handlers ignore changes while it is set, so
		/// filling and preselecting the combos keeps the caller's positions.
		/// </summary>
		bool _initializing = false;


		public PivotTableOptionsForm()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Add any initialization after the InitializeComponent() call
			this.DialogResult = DialogResult.Cancel;
			Tx.ReplaceTags(this);
		}

		/// <summary>
		/// Adds the entries top, bottom, left, right and selects top. Its callers run under
		/// _initializing, so the resulting SelectedIndexChanged is ignored.
		/// </summary>
		private void FillCombo(ComboBox c)
		{
			c.Items.Add(Tx.Get("LBL_POSITION_TOP"));
			c.Items.Add(Tx.Get("LBL_POSITION_BOTTOM"));
			c.Items.Add(Tx.Get("LBL_POSITION_LEFT"));
			c.Items.Add(Tx.Get("LBL_POSITION_RIGHT"));
			c.SelectedIndex = 0;
		}

		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (! (components == null) )
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region  Windows Form Designer generated code 
		//*************************************************************************
		//Method:   InitializeComponent()
		//Description: Initialize the form
		//
		//Parameters: 
		//Returns: -
		//*************************************************************************
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{

			// To make the form looking like other forms:
			// - size of 278*371

			this.chRowMissing = new System.Windows.Forms.CheckBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.chRowZero = new System.Windows.Forms.CheckBox();
			this.chColumnZero = new System.Windows.Forms.CheckBox();
			this.chColumnMissing = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.txtDrillLimit = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.panel2 = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.splitter4 = new System.Windows.Forms.Splitter();
			this.btnCancel = new System.Windows.Forms.Button();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.opRows = new System.Windows.Forms.RadioButton();
			this.opColumns = new System.Windows.Forms.RadioButton();
			this.label4 = new System.Windows.Forms.Label();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabGeneral = new System.Windows.Forms.TabPage();
			this.tabLayout = new System.Windows.Forms.TabPage();
			this.pivotPreview1 = new PivotPreview();
			this.grpDrill = new System.Windows.Forms.GroupBox();
			this.cmbDrillPosition = new System.Windows.Forms.ComboBox();
			this.label6 = new System.Windows.Forms.Label();
			this.posDrill = new Ixnetra.UI.Controls.PositionSelector ();
			this.chkShowDrill = new System.Windows.Forms.CheckBox();
			this.grpGraph = new System.Windows.Forms.GroupBox();
			this.cmbGraphPosition = new System.Windows.Forms.ComboBox();
			this.label5 = new System.Windows.Forms.Label();
			this.posGraph = new Ixnetra.UI.Controls.PositionSelector ();
			this.chkShowGraph = new System.Windows.Forms.CheckBox();
			this.grpTable = new System.Windows.Forms.GroupBox();
			this.cmbTablePosition = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.posTable = new Ixnetra.UI.Controls.PositionSelector ();
			this.chkShowTable = new System.Windows.Forms.CheckBox();
			this.groupBox1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabGeneral.SuspendLayout();
			this.tabLayout.SuspendLayout();
			this.grpDrill.SuspendLayout();
			this.grpGraph.SuspendLayout();
			this.grpTable.SuspendLayout();
			this.SuspendLayout();
			// 
			// chRowMissing
			// 
			this.chRowMissing.Location = new System.Drawing.Point(28, 56);
			this.chRowMissing.Name = "chRowMissing";
			this.chRowMissing.Size = new System.Drawing.Size(188, 16);
			this.chRowMissing.TabIndex = 3;
			this.chRowMissing.Text = "LBL_HIDE_MISSING_VALUES";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 80);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(220, 20);
			this.label2.TabIndex = 4;
			this.label2.Text = "LBL_PIVOT_OPTIONS_COLUMNS:";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 20);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(184, 20);
			this.label3.TabIndex = 1;
			this.label3.Text = "LBL_PIVOT_OPTIONS_ROWS:";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chRowZero
			// 
			this.chRowZero.Location = new System.Drawing.Point(28, 40);
			this.chRowZero.Name = "chRowZero";
			this.chRowZero.Size = new System.Drawing.Size(188, 16);
			this.chRowZero.TabIndex = 2;
			this.chRowZero.Text = "LBL_HIDE_ZERO_VALUES";
			this.chRowZero.CheckedChanged += new System.EventHandler(this.chRowZero_CheckedChanged);
			// 
			// chColumnZero
			// 
			this.chColumnZero.Location = new System.Drawing.Point(28, 100);
			this.chColumnZero.Name = "chColumnZero";
			this.chColumnZero.Size = new System.Drawing.Size(188, 16);
			this.chColumnZero.TabIndex = 5;
			this.chColumnZero.Text = "LBL_HIDE_ZERO_VALUES";
			this.chColumnZero.CheckedChanged += new System.EventHandler(this.chColumnZero_CheckedChanged);
			// 
			// chColumnMissing
			// 
			this.chColumnMissing.Location = new System.Drawing.Point(28, 116);
			this.chColumnMissing.Name = "chColumnMissing";
			this.chColumnMissing.Size = new System.Drawing.Size(188, 16);
			this.chColumnMissing.TabIndex = 6;
			this.chColumnMissing.Text = "LBL_HIDE_MISSING_VALUES";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.txtDrillLimit);
			this.groupBox1.Controls.Add(this.label7);
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.chRowZero);
			this.groupBox1.Controls.Add(this.chColumnMissing);
			this.groupBox1.Controls.Add(this.chColumnZero);
			this.groupBox1.Controls.Add(this.chRowMissing);
			this.groupBox1.Controls.Add(this.label3);
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(248, 184);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "LBL_PIVOT_CONTENT";
			// 
			// txtDrillLimit
			// 
			this.txtDrillLimit.Location = new System.Drawing.Point(28, 160);
			this.txtDrillLimit.Name = "txtDrillLimit";
			this.txtDrillLimit.Size = new System.Drawing.Size(40, 20);
			this.txtDrillLimit.TabIndex = 8;
			this.txtDrillLimit.MaxLength = 5;
			this.txtDrillLimit.Text = "100";
			this.txtDrillLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(16, 136);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(220, 20);
			this.label7.TabIndex = 7;
			this.label7.Text = "LBL_PIVOT_OPTIONS_DRILL_LIMIT:";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.btnOK);
			this.panel2.Controls.Add(this.splitter4);
			this.panel2.Controls.Add(this.btnCancel);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel2.DockPadding.All = 9;
			this.panel2.Location = new System.Drawing.Point(0, 331);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(278, 40);
			this.panel2.TabIndex = 7;
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnOK.Location = new System.Drawing.Point(117, 9);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(72, 22);
			this.btnOK.TabIndex = 11;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// splitter4
			// 
			this.splitter4.Dock = System.Windows.Forms.DockStyle.Right;
			this.splitter4.Enabled = false;
			this.splitter4.Location = new System.Drawing.Point(189, 9);
			this.splitter4.Name = "splitter4";
			this.splitter4.Size = new System.Drawing.Size(8, 22);
			this.splitter4.TabIndex = 9;
			this.splitter4.TabStop = false;
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Dock = System.Windows.Forms.DockStyle.Right;
			this.btnCancel.Location = new System.Drawing.Point(197, 9);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(72, 22);
			this.btnCancel.TabIndex = 12;
			this.btnCancel.Text = "CMD_CANCEL";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.opRows);
			this.groupBox2.Controls.Add(this.opColumns);
			this.groupBox2.Controls.Add(this.label4);
			this.groupBox2.Location = new System.Drawing.Point(8, 200);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(248, 88);
			this.groupBox2.TabIndex = 7;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "LBL_PIVOT_FORMAT";
			// 
			// opRows
			// 
			this.opRows.Location = new System.Drawing.Point(28, 60);
			this.opRows.Name = "opRows";
			this.opRows.Size = new System.Drawing.Size(196, 24);
			this.opRows.TabIndex = 10;
			this.opRows.Text = "LBL_PIVOT_OPTIONS_ROWS";
			// 
			// opColumns
			// 
			this.opColumns.Location = new System.Drawing.Point(28, 40);
			this.opColumns.Name = "opColumns";
			this.opColumns.Size = new System.Drawing.Size(204, 24);
			this.opColumns.TabIndex = 9;
			this.opColumns.Text = "LBL_PIVOT_OPTIONS_COLUMNS";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 20);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(224, 20);
			this.label4.TabIndex = 8;
			this.label4.Text = "LBL_FORMAT_PRIORITY:";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tabControl1.Controls.Add(this.tabGeneral);
			this.tabControl1.Controls.Add(this.tabLayout);
			this.tabControl1.Location = new System.Drawing.Point(4, 8);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(270, 320);
			this.tabControl1.TabIndex = 8;
			// 
			// tabGeneral
			// 
			this.tabGeneral.Controls.Add(this.groupBox2);
			this.tabGeneral.Controls.Add(this.groupBox1);
			this.tabGeneral.Location = new System.Drawing.Point(4, 22);
			this.tabGeneral.Name = "tabGeneral";
			this.tabGeneral.Size = new System.Drawing.Size(262, 294);
			this.tabGeneral.TabIndex = 0;
			this.tabGeneral.Text = "LBL_GENERAL";
			// 
			// tabLayout
			// 
			this.tabLayout.Controls.Add(this.pivotPreview1);
			this.tabLayout.Controls.Add(this.grpDrill);
			this.tabLayout.Controls.Add(this.grpGraph);
			this.tabLayout.Controls.Add(this.grpTable);
			this.tabLayout.Location = new System.Drawing.Point(4, 22);
			this.tabLayout.Name = "tabLayout";
			this.tabLayout.Size = new System.Drawing.Size(262, 294);
			this.tabLayout.TabIndex = 1;
			this.tabLayout.Text = "LBL_LAYOUT";
			// 
			// pivotPreview1
			// 
			this.pivotPreview1.Location = new System.Drawing.Point(176, 16);
			this.pivotPreview1.Name = "pivotPreview1";
			this.pivotPreview1.Size = new System.Drawing.Size(80, 88);
			this.pivotPreview1.TabIndex = 3;
			// 
			// grpDrill
			// 
			this.grpDrill.Controls.Add(this.cmbDrillPosition);
			this.grpDrill.Controls.Add(this.label6);
			this.grpDrill.Controls.Add(this.posDrill);
			this.grpDrill.Controls.Add(this.chkShowDrill);
			this.grpDrill.Location = new System.Drawing.Point(8, 200);
			this.grpDrill.Name = "grpDrill";
			this.grpDrill.Size = new System.Drawing.Size(248, 80);
			this.grpDrill.TabIndex = 2;
			this.grpDrill.TabStop = false;
			this.grpDrill.Text = "LBL_DRILL_THROUGH";
			// 
			// cmbDrillPosition
			// 
			this.cmbDrillPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbDrillPosition.Location = new System.Drawing.Point(104, 48);
			this.cmbDrillPosition.Name = "cmbDrillPosition";
			this.cmbDrillPosition.Size = new System.Drawing.Size(121, 21);
			this.cmbDrillPosition.TabIndex = 6;
			this.cmbDrillPosition.SelectedIndexChanged += new System.EventHandler(this.cmbDrillPosition_SelectedIndexChanged);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 48);
			this.label6.Name = "label6";
			this.label6.TabIndex = 4;
			this.label6.Text = "LBL_POSITION:";
			// 
			// posDrill
			// 
			this.posDrill.LayoutPosition = Ixnetra.UI.Controls.LayoutPosition.None;
			this.posDrill.Location = new System.Drawing.Point(120, 40);
			this.posDrill.Name = "posDrill";
			this.posDrill.Size = new System.Drawing.Size(52, 52);
			this.posDrill.TabIndex = 3;
			this.posDrill.Visible = false;
			// 
			// chkShowDrill
			// 
			this.chkShowDrill.Location = new System.Drawing.Point(16, 24);
			this.chkShowDrill.Name = "chkShowDrill";
			this.chkShowDrill.Size = new System.Drawing.Size(192, 16);
			this.chkShowDrill.TabIndex = 1;
			this.chkShowDrill.Text = "LBL_SHOW_DRILL_THROUGH";
			this.chkShowDrill.CheckedChanged += new System.EventHandler(this.chkShowDrill_CheckedChanged);
			// 
			// grpGraph
			// 
			this.grpGraph.Controls.Add(this.cmbGraphPosition);
			this.grpGraph.Controls.Add(this.label5);
			this.grpGraph.Controls.Add(this.posGraph);
			this.grpGraph.Controls.Add(this.chkShowGraph);
			this.grpGraph.Location = new System.Drawing.Point(8, 112);
			this.grpGraph.Name = "grpGraph";
			this.grpGraph.Size = new System.Drawing.Size(248, 80);
			this.grpGraph.TabIndex = 1;
			this.grpGraph.TabStop = false;
			this.grpGraph.Text = "LBL_GRAPH";
			// 
			// cmbGraphPosition
			// 
			this.cmbGraphPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbGraphPosition.Location = new System.Drawing.Point(104, 48);
			this.cmbGraphPosition.Name = "cmbGraphPosition";
			this.cmbGraphPosition.Size = new System.Drawing.Size(121, 21);
			this.cmbGraphPosition.TabIndex = 5;
			this.cmbGraphPosition.SelectedIndexChanged += new System.EventHandler(this.cmbGraphPosition_SelectedIndexChanged);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 48);
			this.label5.Name = "label5";
			this.label5.TabIndex = 4;
			this.label5.Text = "LBL_POSITION:";
			// 
			// posGraph
			// 
			this.posGraph.LayoutPosition = Ixnetra.UI.Controls.LayoutPosition.None;
			this.posGraph.Location = new System.Drawing.Point(120, 40);
			this.posGraph.Name = "posGraph";
			this.posGraph.Size = new System.Drawing.Size(52, 52);
			this.posGraph.TabIndex = 3;
			this.posGraph.Visible = false;
			// 
			// chkShowGraph
			// 
			this.chkShowGraph.Location = new System.Drawing.Point(16, 24);
			this.chkShowGraph.Name = "chkShowGraph";
			this.chkShowGraph.Size = new System.Drawing.Size(136, 16);
			this.chkShowGraph.TabIndex = 1;
			this.chkShowGraph.Text = "LBL_SHOW_GRAPH";
			this.chkShowGraph.CheckedChanged += new System.EventHandler(this.chkShowGraph_CheckedChanged);
			// 
			// grpTable
			// 
			this.grpTable.Controls.Add(this.cmbTablePosition);
			this.grpTable.Controls.Add(this.label1);
			this.grpTable.Controls.Add(this.posTable);
			this.grpTable.Controls.Add(this.chkShowTable);
			this.grpTable.Location = new System.Drawing.Point(8, 8);
			this.grpTable.Name = "grpTable";
			this.grpTable.Size = new System.Drawing.Size(160, 96);
			this.grpTable.TabIndex = 0;
			this.grpTable.TabStop = false;
			this.grpTable.Text = "LBL_TABLE";
			// 
			// cmbTablePosition
			// 
			this.cmbTablePosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbTablePosition.Location = new System.Drawing.Point(16, 64);
			this.cmbTablePosition.Name = "cmbTablePosition";
			this.cmbTablePosition.Size = new System.Drawing.Size(121, 21);
			this.cmbTablePosition.TabIndex = 3;
			this.cmbTablePosition.SelectedIndexChanged += new System.EventHandler(this.cmbTablePosition_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 48);
			this.label1.Name = "label1";
			this.label1.TabIndex = 2;
			this.label1.Text = "LBL_POSITION:";
			// 
			// posTable
			// 
			this.posTable.LayoutPosition = Ixnetra.UI.Controls.LayoutPosition.None;
			this.posTable.Location = new System.Drawing.Point(120, 40);
			this.posTable.Name = "posTable";
			this.posTable.Size = new System.Drawing.Size(52, 52);
			this.posTable.TabIndex = 1;
			this.posTable.Visible = false;
			// 
			// chkShowTable
			// 
			this.chkShowTable.Location = new System.Drawing.Point(16, 24);
			this.chkShowTable.Name = "chkShowTable";
			this.chkShowTable.Size = new System.Drawing.Size(128, 16);
			this.chkShowTable.TabIndex = 0;
			this.chkShowTable.Text = "LBL_SHOW_TABLE";
			this.chkShowTable.CheckedChanged += new System.EventHandler(this.chkShowTable_CheckedChanged);
			// 
			// PivotTableOptionsForm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(278, 371);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.panel2);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PivotTableOptionsForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "LBL_PIVOT_OPTIONS";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.PivotTableOptionsForm_Closing);
			this.Load += new System.EventHandler(this.PivotTableOptionsForm_Load);
			this.groupBox1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabGeneral.ResumeLayout(false);
			this.tabLayout.ResumeLayout(false);
			this.grpDrill.ResumeLayout(false);
			this.grpGraph.ResumeLayout(false);
			this.grpTable.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion






		/// <summary>
		/// Checks run in order and only the first failure is reported. For example, with only
		/// drill-through checked and a bad limit, only ERR_CANNOT_DISPLAY_ONLY_DRILL appears. Close
		/// runs either way, and Closing keeps the form open on failure.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this._okToCose = true;


			if ((! chkShowDrill.Checked) && (! chkShowGraph.Checked) && (! chkShowTable.Checked)) 
			{
				ErrorBox.Show("ERR_MUST_SELECT_AT_LEAST_ONE");
				this._okToCose = false;
			}
			else if (chkShowDrill.Checked && (! chkShowGraph.Checked) && (! chkShowTable.Checked)) 
			{
				ErrorBox.Show("ERR_CANNOT_DISPLAY_ONLY_DRILL");
				this._okToCose = false;
			}
			else if (! pivotPreview1.IsOK)
			{
				ErrorBox.Show("ERR_SAME_POSITION");
				this._okToCose = false;
			}
			else if (txtDrillLimit.Text == "" || ! this.IsNumeric(txtDrillLimit.Text) || Convert.ToInt32(txtDrillLimit.Text) <= 0)
			{
				// The || chain short-circuits, so Convert.ToInt32 only sees text that IsNumeric
				// accepted. "12.5" fails IsNumeric, while "0" and "-3" parse but fail the <= 0
				// test.
				ErrorBox.Show("ERR_INVALID_LIMIT");
				this._okToCose = false;
			}

			this.Close ();
		}
		/// <summary>
		/// Only integer text is accepted: optional surrounding whitespace and a leading sign, no
		/// decimal point. Parsing into a double means the check itself puts no Int32 bound on the
		/// value.
		/// </summary>
		private bool IsNumeric(string s)
		{
			double num ;
			if (double.TryParse(s, 
				System.Globalization.NumberStyles.Integer, 
				System.Globalization.NumberFormatInfo.InvariantInfo, // for en-US language, just use : System.Globalization.CultureInfo.CurrentCulture.NumberFormat
				out num))
			{
				return true;
			}
			return false;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void chRowZero_CheckedChanged(object sender, System.EventArgs e)
		{

		}

		private void chColumnZero_CheckedChanged(object sender, System.EventArgs e)
		{

		}

	
		private void chRowZero_Click(object sender, System.EventArgs e)
		{
			if (this.chRowZero.Checked) 
				chRowMissing.Checked = true;
		}

		private void chColumnZero_Click(object sender, System.EventArgs e)
		{
			if (this.chColumnZero.Checked) 
				chColumnMissing.Checked = true;
		}

		/// <summary>
		/// Rechecking reads the position back from the combo, so a combo still showing left
		/// restores Left. The drill and graph handlers follow the same pattern.
		/// </summary>
		private void chkShowTable_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkShowTable.Checked) 
			{
				this.cmbTablePosition.Enabled = true;
				cmbTablePosition_SelectedIndexChanged(this, new System.EventArgs());
			}
			else 
			{

				this.cmbTablePosition.Enabled = false;
				this.TablePosition = LayoutPosition.None  ;
			}

			this.RefreshPreview();
		}

		private void chkShowGraph_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkShowGraph.Checked) 
			{
				this.cmbGraphPosition.Enabled = true;
				cmbGraphPosition_SelectedIndexChanged(this, new System.EventArgs());
			}
			else 
			{

				this.cmbGraphPosition.Enabled = false;
				this.GraphPosition = LayoutPosition.None;
			}

			this.RefreshPreview();
		}

		private void chkShowDrill_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkShowDrill.Checked) 
			{
				this.cmbDrillPosition.Enabled = true;
				cmbDrillPosition_SelectedIndexChanged(this, new System.EventArgs());
			}
			else 
			{

				this.cmbDrillPosition.Enabled = false;
				this.DrillPosition = LayoutPosition.None;
			}

			this.RefreshPreview();
		}

		/// <summary>
		/// Returns early before FillCombo has run. None leaves the default top entry showing while
		/// the field stays None.
		/// </summary>
		private void SetSelectedIndex (ComboBox c , LayoutPosition PositionToCheck)
		{
			if (c.SelectedItem == null )
				return ;

			if (PositionToCheck == LayoutPosition.Top)
				c.SelectedItem = Tx.Get("LBL_POSITION_TOP");
			else if (PositionToCheck == LayoutPosition.Bottom)
				c.SelectedItem = Tx.Get("LBL_POSITION_BOTTOM");
			else if (PositionToCheck == LayoutPosition.Left)
				c.SelectedItem = Tx.Get("LBL_POSITION_LEFT");
			else if (PositionToCheck == LayoutPosition.Right)
				c.SelectedItem = Tx.Get("LBL_POSITION_RIGHT");
		}
		/// <summary>
		/// Maps the selected text back to a LayoutPosition by writing through ref into a field. If
		/// nothing is selected or the text doesn't match, the field is unchanged.
		/// </summary>
		private void SetNewPosition (ComboBox c , ref LayoutPosition PositionToChange)
		{
			if (c.SelectedItem == null )
				return ;

			if (c.SelectedItem.ToString() == Tx.Get("LBL_POSITION_TOP"))
				PositionToChange =  LayoutPosition.Top;
			else if (c.SelectedItem.ToString() == Tx.Get("LBL_POSITION_BOTTOM"))
				PositionToChange =  LayoutPosition.Bottom  ;
			else if (c.SelectedItem.ToString() == Tx.Get("LBL_POSITION_LEFT"))
				PositionToChange =  LayoutPosition.Left ;
			else if (c.SelectedItem.ToString() == Tx.Get("LBL_POSITION_RIGHT"))
				PositionToChange =  LayoutPosition.Right ;
		}

		/// <summary>
		/// Before Load the combo is empty, so a show checkbox toggled early reaches SetNewPosition
		/// and changes nothing.
		/// </summary>
		private void cmbTablePosition_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._initializing  )
			{
				this.SetNewPosition(cmbTablePosition, ref TablePosition);
				this.RefreshPreview();
			}
		}

		private void cmbGraphPosition_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._initializing)
			{
				this.SetNewPosition(cmbGraphPosition, ref GraphPosition);
				this.RefreshPreview();
			}
		}

		private void cmbDrillPosition_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._initializing)
			{
				this.SetNewPosition(cmbDrillPosition, ref DrillPosition);
				this.RefreshPreview();
			}
		}

		private void RefreshPreview ()
		{
			this.pivotPreview1.Preview(this.TablePosition,
				this.GraphPosition, this.DrillPosition);
		}

		/// <summary>
		/// The reset means a veto blocks only one attempt, so a later Cancel or title-bar close
		/// goes through.
		/// </summary>
		private void PivotTableOptionsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			e.Cancel = !this._okToCose;
			this._okToCose = true;
		}

		/// <summary>
		/// The combos must be filled before the show handlers run, because those handlers enable or
		/// disable the combos. _initializing is cleared last so that later edits reach the position
		/// fields.
		/// </summary>
		private void PivotTableOptionsForm_Load(object sender, System.EventArgs e)
		{

			this._initializing = true;
			this.FillCombo(this.cmbTablePosition);
			this.SetSelectedIndex(this.cmbTablePosition, this.TablePosition);

			this.FillCombo(this.cmbGraphPosition);
			this.SetSelectedIndex(this.cmbGraphPosition, this.GraphPosition);

			this.FillCombo(this.cmbDrillPosition);
			this.SetSelectedIndex(this.cmbDrillPosition, this.DrillPosition);

			// Replays each checkbox's current state. Unchecked parts get None and a disabled
			// combo, checked parts keep the caller's position, and the preview is redrawn each
			// time.
			this.chkShowDrill_CheckedChanged(this, new System.EventArgs());
			this.chkShowTable_CheckedChanged(this, new System.EventArgs());
			this.chkShowGraph_CheckedChanged(this, new System.EventArgs());

			//Set the News standard icon
			this.Icon = Constants.NewsIcon;

			this._initializing = false;


		}
	}

}
