/*
 * A page-setup panel that edits the active document's paper size, orientation, margins and layout,
 * and starts print, preview, PDF and XLS export. Assigning Application runs Init, which reads the
 * user's unit setting, translates the tag texts, fills the combos and loads the current values;
 * Reload repeats only that last step. The spin boxes show inches or centimeters. The _cancelChange
 * flag keeps programmatic value changes from switching the paper combo to the custom entry. When
 * landscape is chosen, btnApply_Click swaps the displayed values back to portrait order before
 * writing them to the document, then swaps them again.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

using Ixnetra.News.PageLayout.PaperSize;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Windows.Forms;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.Editor
{
	public class frmPageSetup : UserControl
	{
		private nTabControl tabPageSetup;
		private RadioButton optVertical;
		private RadioButton optHorizontal;
		private Label label3;
		private Label label4;
		private ComboBox cboApplyTo;
		private ComboBox cboPaperSize;
		private Label label6;
		private Label label9;
		private PictureBox pictureBox1;
		private PictureBox pictureBox2;
		private nButton cmdPrint;
		private nButton cmdPrintPreview;
		private ApplicationEditor _application;
		private Container components = null;
		/// <summary>
		/// Holds the paper-size objects in the same order as the cboPaperSize items, so a combo
		/// index picks the matching object here.
		/// </summary>
		private ArrayList _papers = new ArrayList();
		/// <summary>
		/// Unit used by every conversion in this control; it is read once in Init.
		/// </summary>
		private Ixnetra.UI.Controls.Units _measurementUnit;
		/// <summary>
		/// While true, eudWidth_ValueChanged ignores value changes, so swaps and preset fills do
		/// not mark the paper as custom.
		/// </summary>
		private bool _cancelChange = false;
		private nGroupBox nGroupBox1;
		private Label label11;
		private Label label10;
		private Label label5;
		private Label label7;
		private nGroupBox nGroupBox2;
		private nGroupBox nGroupBox3;
		private eUpDown eudWidth;
		internal eUpDown eudHeight;
		internal eUpDown eudTop;
		internal eUpDown eudBottom;
		internal eUpDown eudLeft;
		private nButton btnApply;
		private tabOrganizar tabOrganizar1;
		private nButton cmdPDF;
		private TabPage tabPaper;
		private TabPage tabMargins;
		private TabPage tabLayout;
		private nButton cmdXLS;
		private eUpDown eudRight;
		private Layout _currentLayout;

		public ApplicationEditor Application
		{
			get
			{
				return _application;
			}

			// A non-null value triggers a full initialization, so the application must be assigned
			// before the panel is used.
			set
			{
				_application = value;

				if (value != null)
				{
					Init();
				}
			}
		}

		public frmPageSetup()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmPageSetup));
			this.tabPageSetup = new Ixnetra.News.Windows.Forms.nTabControl();
			this.tabPaper = new System.Windows.Forms.TabPage();
			this.nGroupBox3 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.eudHeight = new Ixnetra.UI.Controls.eUpDown();
			this.eudWidth = new Ixnetra.UI.Controls.eUpDown();
			this.label6 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.cboPaperSize = new System.Windows.Forms.ComboBox();
			this.label4 = new System.Windows.Forms.Label();
			this.nGroupBox2 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.label3 = new System.Windows.Forms.Label();
			this.optHorizontal = new System.Windows.Forms.RadioButton();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.optVertical = new System.Windows.Forms.RadioButton();
			this.cboApplyTo = new System.Windows.Forms.ComboBox();
			this.tabMargins = new System.Windows.Forms.TabPage();
			this.nGroupBox1 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.eudRight = new Ixnetra.UI.Controls.eUpDown();
			this.eudLeft = new Ixnetra.UI.Controls.eUpDown();
			this.eudBottom = new Ixnetra.UI.Controls.eUpDown();
			this.eudTop = new Ixnetra.UI.Controls.eUpDown();
			this.label7 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.tabLayout = new System.Windows.Forms.TabPage();
			this.tabOrganizar1 = new Ixnetra.News.Editor.tabOrganizar();
			this.cmdPrint = new Ixnetra.News.Windows.Forms.nButton();
			this.cmdPrintPreview = new Ixnetra.News.Windows.Forms.nButton();
			this.btnApply = new Ixnetra.News.Windows.Forms.nButton();
			this.cmdPDF = new Ixnetra.News.Windows.Forms.nButton();
			this.cmdXLS = new Ixnetra.News.Windows.Forms.nButton();
			this.tabPageSetup.SuspendLayout();
			this.tabPaper.SuspendLayout();
			this.nGroupBox3.SuspendLayout();
			this.nGroupBox2.SuspendLayout();
			this.tabMargins.SuspendLayout();
			this.nGroupBox1.SuspendLayout();
			this.tabLayout.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabPageSetup
			// 
			this.tabPageSetup.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.tabPageSetup.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.tabPageSetup.Controls.Add(this.tabPaper);
			this.tabPageSetup.Controls.Add(this.tabMargins);
			this.tabPageSetup.Controls.Add(this.tabLayout);
			this.tabPageSetup.Location = new System.Drawing.Point(0, 0);
			this.tabPageSetup.Name = "tabPageSetup";
			this.tabPageSetup.SelectedIndex = 0;
			this.tabPageSetup.Size = new System.Drawing.Size(232, 296);
			this.tabPageSetup.TabIndex = 0;
			// 
			// tabPaper
			// 
			this.tabPaper.AutoScroll = true;
			this.tabPaper.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabPaper.Controls.Add(this.nGroupBox3);
			this.tabPaper.Controls.Add(this.nGroupBox2);
			this.tabPaper.DockPadding.All = 8;
			this.tabPaper.Location = new System.Drawing.Point(4, 25);
			this.tabPaper.Name = "tabPaper";
			this.tabPaper.Size = new System.Drawing.Size(224, 267);
			this.tabPaper.TabIndex = 0;
			this.tabPaper.Text = "LBL_PAPERPANEL";
			// 
			// nGroupBox3
			// 
			this.nGroupBox3.Controls.Add(this.eudHeight);
			this.nGroupBox3.Controls.Add(this.eudWidth);
			this.nGroupBox3.Controls.Add(this.label6);
			this.nGroupBox3.Controls.Add(this.label9);
			this.nGroupBox3.Controls.Add(this.cboPaperSize);
			this.nGroupBox3.Controls.Add(this.label4);
			this.nGroupBox3.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nGroupBox3.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox3.Location = new System.Drawing.Point(8, 144);
			this.nGroupBox3.Name = "nGroupBox3";
			this.nGroupBox3.Size = new System.Drawing.Size(208, 115);
			this.nGroupBox3.TabIndex = 25;
			this.nGroupBox3.Text = "LBL_SIZE";
			// 
			// eudHeight
			// 
			this.eudHeight.DecimalPlaces = 2;
			this.eudHeight.Increment = new System.Decimal(new int[] {
																		 1,
																		 0,
																		 0,
																		 0});
			this.eudHeight.Location = new System.Drawing.Point(120, 72);
			this.eudHeight.Maximum = new System.Decimal(new int[] {
																	   100,
																	   0,
																	   0,
																	   0});
			this.eudHeight.Minimum = new System.Decimal(new int[] {
																	   0,
																	   0,
																	   0,
																	   0});
			this.eudHeight.Name = "eudHeight";
			this.eudHeight.Size = new System.Drawing.Size(72, 20);
			this.eudHeight.TabIndex = 15;
			this.eudHeight.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudHeight.Value = new System.Decimal(new int[] {
																	0,
																	0,
																	0,
																	0});
			this.eudHeight.ValueChanged += new System.EventHandler(this.eudWidth_ValueChanged);
			// 
			// eudWidth
			// 
			this.eudWidth.DecimalPlaces = 2;
			this.eudWidth.Increment = new System.Decimal(new int[] {
																	   1,
																	   0,
																	   0,
																	   0});
			this.eudWidth.Location = new System.Drawing.Point(120, 48);
			this.eudWidth.Maximum = new System.Decimal(new int[] {
																	  100,
																	  0,
																	  0,
																	  0});
			this.eudWidth.Minimum = new System.Decimal(new int[] {
																	  0,
																	  0,
																	  0,
																	  0});
			this.eudWidth.Name = "eudWidth";
			this.eudWidth.Size = new System.Drawing.Size(72, 20);
			this.eudWidth.TabIndex = 14;
			this.eudWidth.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudWidth.Value = new System.Decimal(new int[] {
																   0,
																   0,
																   0,
																   0});
			this.eudWidth.ValueChanged += new System.EventHandler(this.eudWidth_ValueChanged);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 72);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(72, 16);
			this.label6.TabIndex = 13;
			this.label6.Text = "LBL_HEIGHT:";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(16, 48);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(72, 16);
			this.label9.TabIndex = 12;
			this.label9.Text = "LBL_WIDTH:";
			// 
			// cboPaperSize
			// 
			this.cboPaperSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.cboPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPaperSize.Location = new System.Drawing.Point(120, 24);
			this.cboPaperSize.Name = "cboPaperSize";
			this.cboPaperSize.Size = new System.Drawing.Size(80, 21);
			this.cboPaperSize.TabIndex = 3;
			this.cboPaperSize.SelectedIndexChanged += new System.EventHandler(this.cboPaperSize_SelectedIndexChanged);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 24);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(104, 16);
			this.label4.TabIndex = 9;
			this.label4.Text = "LBL_PAPERSIZE:";
			// 
			// nGroupBox2
			// 
			this.nGroupBox2.Controls.Add(this.pictureBox1);
			this.nGroupBox2.Controls.Add(this.label3);
			this.nGroupBox2.Controls.Add(this.optHorizontal);
			this.nGroupBox2.Controls.Add(this.pictureBox2);
			this.nGroupBox2.Controls.Add(this.optVertical);
			this.nGroupBox2.Controls.Add(this.cboApplyTo);
			this.nGroupBox2.Dock = System.Windows.Forms.DockStyle.Top;
			this.nGroupBox2.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox2.Location = new System.Drawing.Point(8, 8);
			this.nGroupBox2.Name = "nGroupBox2";
			this.nGroupBox2.Size = new System.Drawing.Size(208, 136);
			this.nGroupBox2.TabIndex = 24;
			this.nGroupBox2.Text = "LBL_ORIENTATION";
			// 
			// pictureBox1
			// 
			this.pictureBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(40, 32);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(25, 31);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pictureBox1.TabIndex = 18;
			this.pictureBox1.TabStop = false;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(17, 104);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(70, 16);
			this.label3.TabIndex = 7;
			this.label3.Text = "LBL_APPLYTO:";
			// 
			// optHorizontal
			// 
			this.optHorizontal.Location = new System.Drawing.Point(88, 72);
			this.optHorizontal.Name = "optHorizontal";
			this.optHorizontal.Size = new System.Drawing.Size(112, 24);
			this.optHorizontal.TabIndex = 1;
			this.optHorizontal.Text = "LBL_LANDSCAPE";
			// 
			// pictureBox2
			// 
			this.pictureBox2.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
			this.pictureBox2.Location = new System.Drawing.Point(40, 72);
			this.pictureBox2.Name = "pictureBox2";
			this.pictureBox2.Size = new System.Drawing.Size(31, 23);
			this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pictureBox2.TabIndex = 19;
			this.pictureBox2.TabStop = false;
			// 
			// optVertical
			// 
			this.optVertical.Checked = true;
			this.optVertical.Location = new System.Drawing.Point(88, 40);
			this.optVertical.Name = "optVertical";
			this.optVertical.Size = new System.Drawing.Size(112, 16);
			this.optVertical.TabIndex = 0;
			this.optVertical.TabStop = true;
			this.optVertical.Text = "LBL_PORTRAIT";
			this.optVertical.CheckedChanged += new System.EventHandler(this.optVertical_CheckedChanged);
			// 
			// cboApplyTo
			// 
			this.cboApplyTo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.cboApplyTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboApplyTo.Location = new System.Drawing.Point(88, 104);
			this.cboApplyTo.Name = "cboApplyTo";
			this.cboApplyTo.Size = new System.Drawing.Size(112, 21);
			this.cboApplyTo.TabIndex = 2;
			// 
			// tabMargins
			// 
			this.tabMargins.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabMargins.Controls.Add(this.nGroupBox1);
			this.tabMargins.DockPadding.All = 8;
			this.tabMargins.Location = new System.Drawing.Point(4, 25);
			this.tabMargins.Name = "tabMargins";
			this.tabMargins.Size = new System.Drawing.Size(224, 267);
			this.tabMargins.TabIndex = 1;
			this.tabMargins.Text = "LBL_MARGINSPANEL";
			// 
			// nGroupBox1
			// 
			this.nGroupBox1.AutoScroll = true;
			this.nGroupBox1.Controls.Add(this.eudRight);
			this.nGroupBox1.Controls.Add(this.eudLeft);
			this.nGroupBox1.Controls.Add(this.eudBottom);
			this.nGroupBox1.Controls.Add(this.eudTop);
			this.nGroupBox1.Controls.Add(this.label7);
			this.nGroupBox1.Controls.Add(this.label10);
			this.nGroupBox1.Controls.Add(this.label11);
			this.nGroupBox1.Controls.Add(this.label5);
			this.nGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nGroupBox1.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox1.Location = new System.Drawing.Point(8, 8);
			this.nGroupBox1.Name = "nGroupBox1";
			this.nGroupBox1.Size = new System.Drawing.Size(208, 251);
			this.nGroupBox1.TabIndex = 30;
			this.nGroupBox1.Text = "LBL_MARGINSPANEL";
			// 
			// eudRight
			// 
			this.eudRight.DecimalPlaces = 2;
			this.eudRight.Increment = new System.Decimal(new int[] {
																	   1,
																	   0,
																	   0,
																	   0});
			this.eudRight.Location = new System.Drawing.Point(88, 112);
			this.eudRight.Maximum = new System.Decimal(new int[] {
																	 100,
																	 0,
																	 0,
																	 0});
			this.eudRight.Minimum = new System.Decimal(new int[] {
																	 0,
																	 0,
																	 0,
																	 0});
			this.eudRight.Name = "eudRight";
			this.eudRight.Size = new System.Drawing.Size(72, 20);
			this.eudRight.TabIndex = 28;
			this.eudRight.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudRight.Value = new System.Decimal(new int[] {
																   0,
																   0,
																   0,
																   0});
			// 
			// eudLeft
			// 
			this.eudLeft.DecimalPlaces = 2;
			this.eudLeft.Increment = new System.Decimal(new int[] {
																	  1,
																	  0,
																	  0,
																	  0});
			this.eudLeft.Location = new System.Drawing.Point(88, 88);
			this.eudLeft.Maximum = new System.Decimal(new int[] {
																	100,
																	0,
																	0,
																	0});
			this.eudLeft.Minimum = new System.Decimal(new int[] {
																	0,
																	0,
																	0,
																	0});
			this.eudLeft.Name = "eudLeft";
			this.eudLeft.Size = new System.Drawing.Size(72, 20);
			this.eudLeft.TabIndex = 27;
			this.eudLeft.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudLeft.Value = new System.Decimal(new int[] {
																  0,
																  0,
																  0,
																  0});
			// 
			// eudBottom
			// 
			this.eudBottom.DecimalPlaces = 2;
			this.eudBottom.Increment = new System.Decimal(new int[] {
																		1,
																		0,
																		0,
																		0});
			this.eudBottom.Location = new System.Drawing.Point(88, 64);
			this.eudBottom.Maximum = new System.Decimal(new int[] {
																	  100,
																	  0,
																	  0,
																	  0});
			this.eudBottom.Minimum = new System.Decimal(new int[] {
																	  0,
																	  0,
																	  0,
																	  0});
			this.eudBottom.Name = "eudBottom";
			this.eudBottom.Size = new System.Drawing.Size(72, 20);
			this.eudBottom.TabIndex = 26;
			this.eudBottom.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudBottom.Value = new System.Decimal(new int[] {
																	0,
																	0,
																	0,
																	0});
			// 
			// eudTop
			// 
			this.eudTop.DecimalPlaces = 2;
			this.eudTop.Increment = new System.Decimal(new int[] {
																	 1,
																	 0,
																	 0,
																	 0});
			this.eudTop.Location = new System.Drawing.Point(88, 40);
			this.eudTop.Maximum = new System.Decimal(new int[] {
																   100,
																   0,
																   0,
																   0});
			this.eudTop.Minimum = new System.Decimal(new int[] {
																   0,
																   0,
																   0,
																   0});
			this.eudTop.Name = "eudTop";
			this.eudTop.Size = new System.Drawing.Size(72, 20);
			this.eudTop.TabIndex = 25;
			this.eudTop.Unit = Ixnetra.UI.Controls.Units.Centimeters;
			this.eudTop.Value = new System.Decimal(new int[] {
																 0,
																 0,
																 0,
																 0});
			// 
			// label7
			// 
			this.label7.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.label7.Font = new System.Drawing.Font("Tahoma", 8F);
			this.label7.Location = new System.Drawing.Point(16, 40);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(72, 16);
			this.label7.TabIndex = 17;
			this.label7.Text = "LBL_MARGIN_UPPER:";
			// 
			// label10
			// 
			this.label10.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.label10.Font = new System.Drawing.Font("Tahoma", 8F);
			this.label10.Location = new System.Drawing.Point(16, 112);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(72, 16);
			this.label10.TabIndex = 23;
			this.label10.Text = "LBL_MARGIN_RIGHT:";
			// 
			// label11
			// 
			this.label11.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.label11.Font = new System.Drawing.Font("Tahoma", 8F);
			this.label11.Location = new System.Drawing.Point(16, 64);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(72, 16);
			this.label11.TabIndex = 24;
			this.label11.Text = "LBL_MARGIN_BOTTOM:";
			// 
			// label5
			// 
			this.label5.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.label5.Font = new System.Drawing.Font("Tahoma", 8F);
			this.label5.Location = new System.Drawing.Point(16, 88);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(72, 16);
			this.label5.TabIndex = 18;
			this.label5.Text = "LBL_MARGIN_LEFT:";
			// 
			// tabLayout
			// 
			this.tabLayout.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabLayout.Controls.Add(this.tabOrganizar1);
			this.tabLayout.DockPadding.All = 8;
			this.tabLayout.Location = new System.Drawing.Point(4, 25);
			this.tabLayout.Name = "tabLayout";
			this.tabLayout.Size = new System.Drawing.Size(224, 267);
			this.tabLayout.TabIndex = 2;
			this.tabLayout.Text = "LBL_LAYOUTPANEL";
			// 
			// tabOrganizar1
			// 
			this.tabOrganizar1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tabOrganizar1.Layout = Ixnetra.News.UI.Controls.Layout.Custom;
			this.tabOrganizar1.Location = new System.Drawing.Point(8, 20);
			this.tabOrganizar1.Name = "tabOrganizar1";
			this.tabOrganizar1.Size = new System.Drawing.Size(208, 188);
			this.tabOrganizar1.TabIndex = 0;
			// 
			// cmdPrint
			// 
			this.cmdPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdPrint.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.cmdPrint.Font = new System.Drawing.Font("Tahoma", 8F);
			this.cmdPrint.Image = null;
			this.cmdPrint.Location = new System.Drawing.Point(160, 332);
			this.cmdPrint.Name = "cmdPrint";
			this.cmdPrint.Pushed = false;
			this.cmdPrint.Size = new System.Drawing.Size(64, 22);
			this.cmdPrint.TabIndex = 3;
			this.cmdPrint.Text = "CMD_PRINT...";
			this.cmdPrint.Click += new System.EventHandler(this.cmdPrint_Click);
			// 
			// cmdPrintPreview
			// 
			this.cmdPrintPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdPrintPreview.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.cmdPrintPreview.Font = new System.Drawing.Font("Tahoma", 8F);
			this.cmdPrintPreview.Image = null;
			this.cmdPrintPreview.Location = new System.Drawing.Point(72, 304);
			this.cmdPrintPreview.Name = "cmdPrintPreview";
			this.cmdPrintPreview.Pushed = false;
			this.cmdPrintPreview.Size = new System.Drawing.Size(80, 22);
			this.cmdPrintPreview.TabIndex = 4;
			this.cmdPrintPreview.Text = "CMD_PRINTPREVIEW";
			this.cmdPrintPreview.Click += new System.EventHandler(this.cmdPrintPreview_Click);
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnApply.Font = new System.Drawing.Font("Tahoma", 8F);
			this.btnApply.Image = null;
			this.btnApply.Location = new System.Drawing.Point(160, 304);
			this.btnApply.Name = "btnApply";
			this.btnApply.Pushed = false;
			this.btnApply.Size = new System.Drawing.Size(64, 22);
			this.btnApply.TabIndex = 10;
			this.btnApply.Text = "CMD_APPLY";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// cmdPDF
			// 
			this.cmdPDF.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdPDF.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.cmdPDF.Font = new System.Drawing.Font("Tahoma", 8F);
			this.cmdPDF.Image = null;
			this.cmdPDF.Location = new System.Drawing.Point(48, 332);
			this.cmdPDF.Name = "cmdPDF";
			this.cmdPDF.Pushed = false;
			this.cmdPDF.Size = new System.Drawing.Size(48, 22);
			this.cmdPDF.TabIndex = 16;
			this.cmdPDF.Text = "CMD_PDF...";
			this.cmdPDF.Click += new System.EventHandler(this.nButton1_Click);
			// 
			// cmdXLS
			// 
			this.cmdXLS.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdXLS.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.cmdXLS.Font = new System.Drawing.Font("Tahoma", 8F);
			this.cmdXLS.Image = null;
			this.cmdXLS.Location = new System.Drawing.Point(104, 332);
			this.cmdXLS.Name = "cmdXLS";
			this.cmdXLS.Pushed = false;
			this.cmdXLS.Size = new System.Drawing.Size(48, 22);
			this.cmdXLS.TabIndex = 22;
			this.cmdXLS.Text = "CMD_XLS...";
			this.cmdXLS.Click += new System.EventHandler(this.cmdXLS_Click);
			// 
			// frmPageSetup
			// 
			this.BackColor = System.Drawing.Color.White;
			this.Controls.Add(this.cmdXLS);
			this.Controls.Add(this.cmdPDF);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.cmdPrintPreview);
			this.Controls.Add(this.cmdPrint);
			this.Controls.Add(this.tabPageSetup);
			this.Font = new System.Drawing.Font("Tahoma", 8F);
			this.Name = "frmPageSetup";
			this.Size = new System.Drawing.Size(232, 360);
			this.tabPageSetup.ResumeLayout(false);
			this.tabPaper.ResumeLayout(false);
			this.nGroupBox3.ResumeLayout(false);
			this.nGroupBox2.ResumeLayout(false);
			this.tabMargins.ResumeLayout(false);
			this.nGroupBox1.ResumeLayout(false);
			this.tabLayout.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Order matters: the unit must be known before values are converted, and the combos and
		/// _papers must be filled before InitData selects a paper by index.
		/// </summary>
		private void Init()
		{
			_measurementUnit = _application.UserSettings.Units;
			// The PDF button is shown only when the current feature set contains PDF layout.
			this.cmdPDF.Visible = Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.PDFLayout);
			InitTAG();
			InicializarCombos();
			InitData();
		}

		private void InitData()
		{
			optVertical.Checked = true;
			InitNumerics();
			// Selects the combo entry by its translated tag text, so the displayed name must equal
			// the text added in InicializarCombos.
			this.cboPaperSize.SelectedItem = Ixnetra.News.Resources.Tx.Get(_application.ActiveViewPort.Content.PaperSize.Tag.ToString());
			ChangeWH(cboPaperSize.SelectedIndex);
			optHorizontal.Checked = _application.ActiveViewPort.CurrentPage.PaperOrientation == Ixnetra.News.PageLayout.PageOrientationEnum.Landscape;
			optVertical.Checked = _application.ActiveViewPort.CurrentPage.PaperOrientation == Ixnetra.News.PageLayout.PageOrientationEnum.Portrait;
			
			tabOrganizar1.Layout = _application.ActiveViewPort.Content.Layout;
			_currentLayout = this.tabOrganizar1.Layout;
		}

		private void InitTAG()
		{
			Ixnetra.News.Resources.Tx.ReplaceTags(this);
			tabPageSetup.RefreshTabPageHeaders();
		}

		internal void InitNumerics()
		{
			// Margins come back from the converter in inches and are multiplied by 2.54 for
			// centimeters. For example, a 1 inch top margin shows as 2.54.
			decimal cm = new decimal(1);
			if(_measurementUnit == Ixnetra.UI.Controls.Units.Centimeters) cm = new decimal(2.54);

			this.eudTop.Minimum = this.eudBottom.Minimum = new decimal(0);
			// The margin limit is 22 inches, which is 55.88 in centimeter mode.
			this.eudTop.Maximum = this.eudBottom.Maximum = new decimal(22) * cm;
			this.eudTop.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchY(_application.ActiveViewPort.CurrentPage.Margins.Top) * (float)cm);
			this.eudBottom.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchY(_application.ActiveViewPort.CurrentPage.Margins.Bottom) * (float)cm);
	
			this.eudLeft.Minimum = this.eudRight.Minimum = new decimal(0);
			this.eudLeft.Maximum = eudRight.Maximum = new decimal(22) * cm;
			this.eudLeft.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchX(_application.ActiveViewPort.CurrentPage.Margins.Left) * (float)cm);
			this.eudRight.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchX(_application.ActiveViewPort.CurrentPage.Margins.Right) * (float)cm);
		
			this.eudWidth.Maximum = this.eudHeight.Maximum = new decimal(55.88) * cm;
			// Width and height range from 2.5 to 55.88 inches. In centimeter mode this becomes
			// 6.35 to about 141.94.
			this.eudWidth.Minimum = this.eudHeight.Minimum = new decimal(2.5) * cm;
			
			this.eudWidth.Increment = this.eudHeight.Increment = this.eudTop.Increment = this.eudBottom.Increment = this.eudLeft.Increment = this.eudRight.Increment  = new decimal(0.1);
		}

		/// <summary>
		/// Needs an index that is valid in _papers. For a preset paper it fills the boxes with that
		/// paper's dimensions. Custom paper leaves the boxes as they are, so the user's own values
		/// survive.
		/// </summary>
		private void ChangeWH(int index)
		{
			float cm = 1;
			if(_measurementUnit == Ixnetra.UI.Controls.Units.Centimeters) cm = 2.54F;

			Ixnetra.News.PageLayout.PaperSize.IPaperSize size = (Ixnetra.News.PageLayout.PaperSize.IPaperSize) _papers[index]; 
			if(size.Kind != PaperKind.Custom)
			{
				if(optVertical.Checked)
				{
					eudHeight.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchY(size.Height) * cm);
					eudWidth.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchX(size.Width) * cm);
				}
				else
				{
					eudWidth.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchY(size.Height) * cm);
					eudHeight.Value = (decimal)(Ixnetra.News.PageLayout.Converter.UnitToInchX(size.Width) * cm);
				}
			}
		}

		internal void Disable(Ixnetra.News.Scripting.RestrictionsEnum restriction)
		{
			switch (restriction)
			{
				case Ixnetra.News.Scripting.RestrictionsEnum.Print:
					this.cmdPrintPreview.Visible = false;
					this.cmdPrint.Visible = false;
										
					// cmdXLS.Right is 152 and cmdPrint.Right is 224, so moving it 72 pixels aligns
					// XLS with the hidden Print button's edge. The check makes a repeated Disable
					// a no-op.
					if(cmdXLS.Right != cmdPrint.Right) { cmdXLS.Left += 72; cmdPDF.Left += 72; }
					
					break;
				case Ixnetra.News.Scripting.RestrictionsEnum.Export:
					this.cmdPDF.Visible = false;
					this.cmdXLS.Visible = false;
					break;
			}
			
		}

		internal void Enable(Ixnetra.News.Scripting.RestrictionsEnum restriction)
		{
			switch (restriction)
			{
				case Ixnetra.News.Scripting.RestrictionsEnum.Print:
					this.cmdPrintPreview.Visible = true;
					this.cmdPrint.Visible = true;

					// Undoes the 72 pixel shift from Disable, but only if that shift was applied.
					if(cmdXLS.Right == cmdPrint.Right) { cmdXLS.Left -= 72; cmdPDF.Left -= 72; }
					break;
				case Ixnetra.News.Scripting.RestrictionsEnum.Export:
					this.cmdPDF.Visible = true;
					this.cmdXLS.Visible = true;
					break;
			}
		}



		private void InicializarCombos()
		{
			// Index 0 is the whole document and index 1 is the current page. btnApply_Click tells
			// them apart by comparing this translated text.
			cboApplyTo.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_APPLYALLDOCUMENT"));
			cboApplyTo.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_ACTUALPAGE"));
			cboApplyTo.SelectedIndex = 0;

			foreach (Ixnetra.News.PageLayout.PaperSize.IPaperSize size in Ixnetra.News.PageLayout.PaperSize.Papers.Enum)
			{
				cboPaperSize.Items.Add(Ixnetra.News.Resources.Tx.Get(size.Tag.ToString()));
				_papers.Add(size);
			}
		}

		#region Events

		/// <summary>
		/// The flag stops the values written by ChangeWH from switching the selection back to the
		/// custom entry.
		/// </summary>
		private void cboPaperSize_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			 _cancelChange = true;
			ChangeWH(cboPaperSize.SelectedIndex);
			_cancelChange = false;
		}

		private void cmdPrintPreview_Click(object sender, System.EventArgs e)
		{
			_application.cmdFile.PrintPreview();
		}

		private void optVertical_CheckedChanged(object sender, System.EventArgs e)
		{
			SwitchAll();
		}

		#endregion
		
		/// <summary>
		/// Swaps the two values through a temporary copy.
		/// </summary>
		private void SwitchValues(eUpDown first, eUpDown second)
		{
			decimal val = first.Value; 
			first.Value = second.Value;
			second.Value = val;
		}

		private void SwitchAll()
		{
			// Swaps width/height, left/right and top/bottom under the guard flag, so the
			// portrait/landscape toggle only rotates the displayed values.
			_cancelChange = true;
			SwitchValues(eudHeight, eudWidth);
			SwitchValues(eudLeft, eudRight);
			SwitchValues(eudTop, eudBottom);
			_cancelChange = false;
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			
			// In landscape the boxes hold rotated values. Swapping first lets the code below read
			// width, height and margins in portrait order.
			if(optHorizontal.Checked)
			{
				SwitchAll();
			}

			// Copies the box values into the custom entry of _papers before that entry is read
			// below. Nothing changes if a preset is selected.
			RefreshCustomValues();
			Ixnetra.News.PageLayout.PaperSize.IPaperSize size = (Ixnetra.News.PageLayout.PaperSize.IPaperSize) _papers[cboPaperSize.SelectedIndex]; 
			
			// Margins are always written to the document content, whatever is chosen in
			// cboApplyTo.
			_application.ActiveViewPort.Content.Margins.Top = ConvertToUY(eudTop.Value);
			_application.ActiveViewPort.Content.Margins.Bottom = ConvertToUY(eudBottom.Value);
			_application.ActiveViewPort.Content.Margins.Left = ConvertToUX(eudLeft.Value);
			_application.ActiveViewPort.Content.Margins.Right = ConvertToUX(eudRight.Value);
			

			if(cboApplyTo.SelectedItem.ToString() == Ixnetra.News.Resources.Tx.Get("LBL_APPLYALLDOCUMENT"))
			{
				foreach (Page page in _application.ActiveViewPort.Content.Pages)
				{
					SetOptions(page);	
				}
			}
			else
			{
				SetOptions(_application.ActiveViewPort.CurrentPage);
			}

			// A preset is assigned only when its tag differs from the current paper's. Custom
			// paper is always rebuilt from the box values.
			if((size.Kind != PaperKind.Custom) && (_application.ActiveViewPort.Content.PaperSize.Tag != size.Tag))
			{
				_application.ActiveViewPort.Content.PaperSize = size;				
			}
			else if(size.Kind == PaperKind.Custom)
			{
				_application.ActiveViewPort.Content.PaperSize = new Custom(ConvertToUX(eudWidth.Value),ConvertToUY(eudHeight.Value));
			}

			// Refreshes the rulers, rearranges the content with the chosen layout and raises the
			// page-resize notification after all values are written.
			_application.ActiveViewPort.RefreshRullers();
			_application.ActiveViewPort.Content.RearrangeControls(tabOrganizar1.Layout);
			_application.ActiveViewPort.Content.internalRaiseNotify(NotifyEnum.PAGE_RESIZE);

			// Restores the rotated display that the user was looking at.
			if(optHorizontal.Checked)
			{
				SwitchAll();
			}

			
		}

		/// <summary>
		/// Reads the decimal as centimeters or inches, following the user's unit, and converts it
		/// to the layout's horizontal unit. ConvertToUY does the same on the vertical axis.
		/// </summary>
		private Ixnetra.News.PageLayout.UnitX ConvertToUX(decimal val)
		{
			if(_measurementUnit == Ixnetra.UI.Controls.Units.Centimeters)
				return Ixnetra.News.PageLayout.Converter.CmToUnitX((float) val);
			
			return Ixnetra.News.PageLayout.Converter.InchToUnitX((float) val);
		}

		private Ixnetra.News.PageLayout.UnitY ConvertToUY(decimal val)
		{
			if(_measurementUnit  == Ixnetra.UI.Controls.Units.Centimeters)
				return Ixnetra.News.PageLayout.Converter.CmToUnitY((float) val);
			
			return Ixnetra.News.PageLayout.Converter.InchToUnitY((float) val);
		}

		/// <summary>
		/// Writes the page's orientation only when it differs from the checked option.
		/// </summary>
		private void SetOptions(Page p)
		{
			if(optHorizontal.Checked && p.PaperOrientation != Ixnetra.News.PageLayout.PageOrientationEnum.Landscape)
				p.PaperOrientation = Ixnetra.News.PageLayout.PageOrientationEnum.Landscape;
			else if(optVertical.Checked && p.PaperOrientation != Ixnetra.News.PageLayout.PageOrientationEnum.Portrait)
				p.PaperOrientation = Ixnetra.News.PageLayout.PageOrientationEnum.Portrait;
						
		}

		public void Reload()
		{
			if(_application != null)
				InitData();
		}



		private void cmdPrint_Click(object sender, System.EventArgs e)
		{
			_application.cmdFile.Print();
		}

		/// <summary>
		/// Handles both width and height. When the user edits either one, the combo moves to the
		/// custom entry, and the custom paper object takes the new values.
		/// </summary>
		private void eudWidth_ValueChanged(object sender, System.EventArgs e)
		{
			if(!_cancelChange)
			{
				cboPaperSize.SelectedItem = Ixnetra.News.Resources.Tx.Get("LBL_PAPER_CUSTOM");
				RefreshCustomValues();
			}
		}

		/// <summary>
		/// The check compares translated text, so it only acts while the custom entry is selected.
		/// </summary>
		private void RefreshCustomValues()
		{
			if(((string) cboPaperSize.SelectedItem) == Ixnetra.News.Resources.Tx.Get("LBL_PAPER_CUSTOM"))
			{
				((Ixnetra.News.PageLayout.PaperSize.IPaperSize) _papers[cboPaperSize.SelectedIndex]).Width = ConvertToUX(eudWidth.Value);
				((Ixnetra.News.PageLayout.PaperSize.IPaperSize) _papers[cboPaperSize.SelectedIndex]).Height = ConvertToUY(eudHeight.Value);
			}
		}

		/// <summary>
		/// Exports to PDF. On failure it clears the application's wait state and shows the
		/// exception in an error box.
		/// </summary>
		private void nButton1_Click(object sender, System.EventArgs e)
		{
			try
			{
				_application.cmdFile.ExportPDF();
			}
			catch(Exception exc)
			{
				_application.ResetWait();
				Ixnetra.News.UI.ErrorBox.Show(exc);
			}

		}

		/// <summary>
		/// Exports to XLS, handling failures the same way as the PDF handler.
		/// </summary>
		private void cmdXLS_Click(object sender, System.EventArgs e)
		{
			try
			{
				_application.cmdFile.ExportXLS();
			}
			catch(Exception exc)
			{
				_application.ResetWait();
				Ixnetra.News.UI.ErrorBox.Show(exc);
			}

		}

	}
}
