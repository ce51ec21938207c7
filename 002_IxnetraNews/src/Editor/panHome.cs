/*
 * Implements the editor's home panel: a left strip image with three round buttons, plus two
 * five-slot lists of report links (recent and top) with bullets. Mouse events on the strip image
 * are hit-tested against circles; a press shows that button's pressed image and a release on the
 * same button runs its action. Callers fill the lists through SetRecent and SetTop, and each link
 * opens the report stored in its Tag. UpdatePermissions can shift the whole layout up by
 * VERTICAL_OFFSET, and ControlsAreUp records that shift so hit-testing can correct for it.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Net.Sockets;
using Ixnetra.News.Resources;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Entities;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Scripting;
namespace Ixnetra.News.Editor {
	/// <summary>
	/// Summary description for panHome.
	/// </summary>
	public class panHome : panBase {
		/// <summary>
		/// Pixels every control in nPanelBordered1 moves up when the explore section is hidden; the
		/// hit test subtracts the same amount from the mouse Y.
		/// </summary>
		private const int VERTICAL_OFFSET=127;
		private Ixnetra.News.Windows.Forms.nPanelBordered nPanelBordered1;
		private Ixnetra.News.Windows.Forms.eLinkLabel eLinkLabel3;
		private Ixnetra.News.Windows.Forms.eLinkLabel eLinkLabel2;
		private Ixnetra.News.Windows.Forms.eLinkLabel eLinkLabel1;
		private System.Windows.Forms.Label lblTop3;
		private System.Windows.Forms.Label lblTop2;
		private System.Windows.Forms.Label lblTop1;
		private System.Windows.Forms.Label lblUltimos3;
		private System.Windows.Forms.Label lblUltimos2;
		private System.Windows.Forms.Label lblUltimos1;
		private System.Windows.Forms.Label LBL_HOME_CONSULTAR;
		private System.Windows.Forms.Label LBL_HOME_CONSULTAR_DESC;
		private System.Windows.Forms.Label LBL_HOME_EXPLORAR_DESC;
		private System.Windows.Forms.Label LBL_HOME_EXPLORAR;
		private Ixnetra.News.Windows.Forms.nPanelBordered nPanelBordered2;
		private Ixnetra.News.Windows.Forms.nPanelBordered nPanelBordered3;
		private System.Windows.Forms.PictureBox bul5;
		private System.Windows.Forms.PictureBox bul4;
		private System.Windows.Forms.PictureBox bul3;
		private System.Windows.Forms.PictureBox bul2;
		private System.Windows.Forms.PictureBox bul1;
		private System.Windows.Forms.PictureBox bul10;
		private System.Windows.Forms.PictureBox bul9;
		private System.Windows.Forms.PictureBox bul8;
		private System.Windows.Forms.PictureBox bul7;
		private System.Windows.Forms.PictureBox bul6;
		private Ixnetra.News.Windows.Forms.eLinkLabel top5;
		private Ixnetra.News.Windows.Forms.eLinkLabel top4;
		private Ixnetra.News.Windows.Forms.eLinkLabel top3;
		private Ixnetra.News.Windows.Forms.eLinkLabel top2;
		private Ixnetra.News.Windows.Forms.eLinkLabel top1;
		private System.Windows.Forms.Label lblNoRecent;
		private System.Windows.Forms.Label LBL_NO_TOP;
		private Ixnetra.News.Windows.Forms.eLinkLabel[] RecientesLabels;
		private Ixnetra.News.Windows.Forms.eLinkLabel[] TopLabels;
		private Ixnetra.News.Windows.Forms.nTile nTile1;
		private Ixnetra.News.Windows.Forms.nTile nTile2;
		private Ixnetra.News.Windows.Forms.nTile nTile3;
		private Ixnetra.News.Windows.Forms.eLinkLabel eLinkLabel5;
		private Ixnetra.News.Windows.Forms.eLinkLabel eLinkLabel4;
		private System.Windows.Forms.PictureBox boton3;
		private System.Windows.Forms.PictureBox boton1;
		/// <summary>
		/// Ten bullets: indexes 0–4 sit beside the recent links and 5–9 beside the top links, which
		/// is why SetTop uses 5+n.
		/// </summary>
		private System.Windows.Forms.PictureBox[] bullets;
		internal System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.PictureBox panCoberturaSuperior;
		private System.Windows.Forms.PictureBox panBotones;
		private System.Windows.Forms.PictureBox boton2;
		private System.Windows.Forms.Label lblTapar;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// True while the controls are shifted up, so UpdatePermissions moves them only when the
		/// state changes and never twice.
		/// </summary>
		private bool ControlsAreUp=false;

		public panHome() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// The buttons are hidden picture boxes drawn over the strip image, so the strip itself
			// receives the mouse and decides which button was hit.
			this.panBotones.MouseMove += new MouseEventHandler(panBotones_MouseMove);
			this.panBotones.MouseDown += new MouseEventHandler(panBotones_MouseDown);
			this.panBotones.MouseUp += new MouseEventHandler(panBotones_MouseUp);
			this.RecientesLabels=new eLinkLabel[] {eLinkLabel1, eLinkLabel2, eLinkLabel3, eLinkLabel4, eLinkLabel5};
			this.TopLabels=new eLinkLabel[] {top1, top2, top3, top4, top5};
			this.bullets=new PictureBox[] {bul1, bul2, bul3, bul4, bul5, bul6, bul7, bul8, bul9, bul10};

			// Both lists share one handler, which takes the report from the clicked label's Tag.
			foreach(eLinkLabel llbl in RecientesLabels) {
				llbl.LinkClicked+=new LinkLabelLinkClickedEventHandler(eLinkLabel_LinkClicked);
			}
			foreach(eLinkLabel llbl in TopLabels) {
				llbl.LinkClicked+=new LinkLabelLinkClickedEventHandler(eLinkLabel_LinkClicked);
			}
		}
		public void UpdatePermissions() {
			bool restarPantalla=false;
			// The explore section is removed if the user can write neither common nor personal
			// reports, cannot explore from home, or the New command is restricted.
			if (!(Application.UserSettings.Permissions.CanWriteCommonReports || Application.UserSettings.Permissions.CanWritePersonalReports) || !Application.UserSettings.Permissions.CanExploreFromHome || Application.cmdView.Cannot(RestrictionsEnum.New)) {
				restarPantalla=true;
			}
			// Shifting happens only on a change of state: a control at Top 277 moves to 150 on the
			// first restricted call and stays there on later ones.
			if (restarPantalla && !ControlsAreUp) {
				foreach(Control ctrl in nPanelBordered1.Controls) {
					ctrl.Top-=VERTICAL_OFFSET;
				}
				LBL_HOME_EXPLORAR_DESC.Visible=false;
			}
			if (!restarPantalla && ControlsAreUp) {
				foreach(Control ctrl in nPanelBordered1.Controls) {
					ctrl.Top+=VERTICAL_OFFSET;
				}
				LBL_HOME_EXPLORAR_DESC.Visible=true;
			}
			// panCoberturaSuperior lives inside nPanelBordered1 and moves with the shift, so it is
			// pinned back to the top afterwards.
			this.panCoberturaSuperior.Top=0;
			ControlsAreUp=restarPantalla;
			// lblTapar covers most of the panel when Open is restricted; BringToFront puts it
			// above the links so they cannot be clicked.
			if (Application.cmdView.Cannot(RestrictionsEnum.Open)) {
				lblTapar.Visible=true;
				lblTapar.BringToFront();
			} else {
				lblTapar.Visible=false;
			}
		}
		/// <summary>
		/// n must be 0–4. A null report hides the slot; the text is left as it was, but Tag is set
		/// to null, so the link no longer carries a report.
		/// </summary>
		public void SetRecent(int n, Ixnetra.News.Entities.Report report) {
			//Los informes son nulos cuando nos lo indica el servidor
			if (report!=null) {
				RecientesLabels[n].Text=report.Name;
				((LinkLabel)RecientesLabels[n]).Links[0].LinkData=report.Name+"...";
			}
			RecientesLabels[n].Tag=report;
			RecientesLabels[n].Visible=report!=null;
			bullets[n].Visible=report!=null;
			// Only an empty slot 0 shows the "no reports" message and keeps its bullet; any call
			// for another slot hides the message again, so it stays only if no later call follows.
			if (n==0 & report==null) {
				bullets[n].Visible=true;
				lblNoRecent.Visible=true;
			} else {
				lblNoRecent.Visible=false;
			}
		}
		/// <summary>
		/// Mirrors SetRecent for the top list; for example, n=2 drives TopLabels[2] and bullets[7].
		/// </summary>
		public void SetTop(int n, Ixnetra.News.Entities.Report report) {
			//Los informes son nulos cuando nos lo indica el servidor
			if (report!=null) {
				TopLabels[n].Text=report.Name;
				((LinkLabel)TopLabels[n]).Links[0].LinkData=report.Name+"...";
			}
			TopLabels[n].Tag=report;
			TopLabels[n].Visible=report!=null;
			bullets[5+n].Visible=report!=null;
			if (n==0 && report==null) {
				bullets[5+n].Visible=true;
				LBL_NO_TOP.Visible=true;
			} else {
				LBL_NO_TOP.Visible=false;
			}
		}
		protected override void OnLoad(EventArgs e) {
			base.OnLoad(e);
			if (!this.DesignMode) {
				foreach(Control ctrl in nPanelBordered1.Controls) {
					// The prefix check is case-insensitive, so the LBL_ labels get their tags
					// replaced as well.
					if (ctrl.Name.ToLower().StartsWith("lbl")) {
						Tx.ReplaceTags(ctrl);
					}
				}
				// This runs after the tags are replaced because the auto-sized header pieces
				// change width; each piece is placed at the right edge of the one before it.
				lblTop2.Left=lblTop1.Right-2;
				lblTop3.Left=lblTop2.Right;
				lblUltimos2.Left=lblUltimos1.Right-2;
				lblUltimos3.Left=lblUltimos2.Right;
			}
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(panHome));
			this.nPanelBordered1 = new Ixnetra.News.Windows.Forms.nPanelBordered();
			this.panCoberturaSuperior = new System.Windows.Forms.PictureBox();
			this.boton3 = new System.Windows.Forms.PictureBox();
			this.boton2 = new System.Windows.Forms.PictureBox();
			this.boton1 = new System.Windows.Forms.PictureBox();
			this.LBL_NO_TOP = new System.Windows.Forms.Label();
			this.lblNoRecent = new System.Windows.Forms.Label();
			this.bul10 = new System.Windows.Forms.PictureBox();
			this.bul9 = new System.Windows.Forms.PictureBox();
			this.bul8 = new System.Windows.Forms.PictureBox();
			this.bul7 = new System.Windows.Forms.PictureBox();
			this.bul6 = new System.Windows.Forms.PictureBox();
			this.bul5 = new System.Windows.Forms.PictureBox();
			this.bul4 = new System.Windows.Forms.PictureBox();
			this.bul3 = new System.Windows.Forms.PictureBox();
			this.bul2 = new System.Windows.Forms.PictureBox();
			this.bul1 = new System.Windows.Forms.PictureBox();
			this.top5 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.top4 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.top3 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.top2 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.top1 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.eLinkLabel5 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.eLinkLabel4 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.eLinkLabel3 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.eLinkLabel2 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.eLinkLabel1 = new Ixnetra.News.Windows.Forms.eLinkLabel();
			this.lblTop2 = new System.Windows.Forms.Label();
			this.lblTop1 = new System.Windows.Forms.Label();
			this.lblUltimos3 = new System.Windows.Forms.Label();
			this.lblUltimos2 = new System.Windows.Forms.Label();
			this.LBL_HOME_CONSULTAR = new System.Windows.Forms.Label();
			this.lblUltimos1 = new System.Windows.Forms.Label();
			this.LBL_HOME_CONSULTAR_DESC = new System.Windows.Forms.Label();
			this.LBL_HOME_EXPLORAR_DESC = new System.Windows.Forms.Label();
			this.LBL_HOME_EXPLORAR = new System.Windows.Forms.Label();
			this.panBotones = new System.Windows.Forms.PictureBox();
			this.lblTop3 = new System.Windows.Forms.Label();
			this.nTile2 = new Ixnetra.News.Windows.Forms.nTile();
			this.nTile1 = new Ixnetra.News.Windows.Forms.nTile();
			this.nTile3 = new Ixnetra.News.Windows.Forms.nTile();
			this.nPanelBordered2 = new Ixnetra.News.Windows.Forms.nPanelBordered();
			this.nPanelBordered3 = new Ixnetra.News.Windows.Forms.nPanelBordered();
			this.lblTapar = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.nPanelBordered1.SuspendLayout();
			this.SuspendLayout();
			// 
			// nPanelBordered1
			// 
			this.nPanelBordered1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.nPanelBordered1.BottomBorder = false;
			this.nPanelBordered1.BottomBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered1.Controls.Add(this.panCoberturaSuperior);
			this.nPanelBordered1.Controls.Add(this.boton3);
			this.nPanelBordered1.Controls.Add(this.boton2);
			this.nPanelBordered1.Controls.Add(this.boton1);
			this.nPanelBordered1.Controls.Add(this.LBL_NO_TOP);
			this.nPanelBordered1.Controls.Add(this.lblNoRecent);
			this.nPanelBordered1.Controls.Add(this.bul10);
			this.nPanelBordered1.Controls.Add(this.bul9);
			this.nPanelBordered1.Controls.Add(this.bul8);
			this.nPanelBordered1.Controls.Add(this.bul7);
			this.nPanelBordered1.Controls.Add(this.bul6);
			this.nPanelBordered1.Controls.Add(this.bul5);
			this.nPanelBordered1.Controls.Add(this.bul4);
			this.nPanelBordered1.Controls.Add(this.bul3);
			this.nPanelBordered1.Controls.Add(this.bul2);
			this.nPanelBordered1.Controls.Add(this.bul1);
			this.nPanelBordered1.Controls.Add(this.top5);
			this.nPanelBordered1.Controls.Add(this.top4);
			this.nPanelBordered1.Controls.Add(this.top3);
			this.nPanelBordered1.Controls.Add(this.top2);
			this.nPanelBordered1.Controls.Add(this.top1);
			this.nPanelBordered1.Controls.Add(this.eLinkLabel5);
			this.nPanelBordered1.Controls.Add(this.eLinkLabel4);
			this.nPanelBordered1.Controls.Add(this.eLinkLabel3);
			this.nPanelBordered1.Controls.Add(this.eLinkLabel2);
			this.nPanelBordered1.Controls.Add(this.eLinkLabel1);
			this.nPanelBordered1.Controls.Add(this.lblTop2);
			this.nPanelBordered1.Controls.Add(this.lblTop1);
			this.nPanelBordered1.Controls.Add(this.lblUltimos3);
			this.nPanelBordered1.Controls.Add(this.lblUltimos2);
			this.nPanelBordered1.Controls.Add(this.LBL_HOME_CONSULTAR);
			this.nPanelBordered1.Controls.Add(this.lblUltimos1);
			this.nPanelBordered1.Controls.Add(this.LBL_HOME_CONSULTAR_DESC);
			this.nPanelBordered1.Controls.Add(this.LBL_HOME_EXPLORAR_DESC);
			this.nPanelBordered1.Controls.Add(this.LBL_HOME_EXPLORAR);
			this.nPanelBordered1.Controls.Add(this.panBotones);
			this.nPanelBordered1.Controls.Add(this.lblTop3);
			this.nPanelBordered1.Controls.Add(this.nTile2);
			this.nPanelBordered1.Controls.Add(this.nTile1);
			this.nPanelBordered1.Controls.Add(this.nTile3);
			this.nPanelBordered1.Controls.Add(this.nPanelBordered2);
			this.nPanelBordered1.Controls.Add(this.nPanelBordered3);
			this.nPanelBordered1.Controls.Add(this.lblTapar);
			this.nPanelBordered1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nPanelBordered1.LeftBorder = false;
			this.nPanelBordered1.LeftBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered1.Location = new System.Drawing.Point(1, 1);
			this.nPanelBordered1.Name = "nPanelBordered1";
			this.nPanelBordered1.RightBorder = false;
			this.nPanelBordered1.RightBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered1.Size = new System.Drawing.Size(638, 478);
			this.nPanelBordered1.TabIndex = 0;
			this.nPanelBordered1.TopBorder = false;
			this.nPanelBordered1.TopBorderColor = System.Drawing.Color.Empty;
			// 
			// panCoberturaSuperior
			// 
			this.panCoberturaSuperior.Image = ((System.Drawing.Image)(resources.GetObject("panCoberturaSuperior.Image")));
			this.panCoberturaSuperior.Location = new System.Drawing.Point(0, 0);
			this.panCoberturaSuperior.Name = "panCoberturaSuperior";
			this.panCoberturaSuperior.Size = new System.Drawing.Size(122, 13);
			this.panCoberturaSuperior.TabIndex = 73;
			this.panCoberturaSuperior.TabStop = false;
			// 
			// boton3
			// 
			this.boton3.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.boton3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.boton3.Image = ((System.Drawing.Image)(resources.GetObject("boton3.Image")));
			this.boton3.Location = new System.Drawing.Point(2, 251);
			this.boton3.Name = "boton3";
			this.boton3.Size = new System.Drawing.Size(108, 109);
			this.boton3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.boton3.TabIndex = 71;
			this.boton3.TabStop = false;
			this.boton3.Visible = false;
			// 
			// boton2
			// 
			this.boton2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.boton2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.boton2.Image = ((System.Drawing.Image)(resources.GetObject("boton2.Image")));
			this.boton2.Location = new System.Drawing.Point(2, 130);
			this.boton2.Name = "boton2";
			this.boton2.Size = new System.Drawing.Size(110, 110);
			this.boton2.TabIndex = 70;
			this.boton2.TabStop = false;
			this.boton2.Visible = false;
			// 
			// boton1
			// 
			this.boton1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.boton1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.boton1.Image = ((System.Drawing.Image)(resources.GetObject("boton1.Image")));
			this.boton1.Location = new System.Drawing.Point(2, 2);
			this.boton1.Name = "boton1";
			this.boton1.Size = new System.Drawing.Size(109, 118);
			this.boton1.TabIndex = 69;
			this.boton1.TabStop = false;
			this.boton1.Visible = false;
			// 
			// LBL_NO_TOP
			// 
			this.LBL_NO_TOP.Font = new System.Drawing.Font("Tahoma", 7.5F);
			this.LBL_NO_TOP.ForeColor = System.Drawing.Color.DimGray;
			this.LBL_NO_TOP.Location = new System.Drawing.Point(392, 297);
			this.LBL_NO_TOP.Name = "LBL_NO_TOP";
			this.LBL_NO_TOP.Size = new System.Drawing.Size(191, 12);
			this.LBL_NO_TOP.TabIndex = 67;
			this.LBL_NO_TOP.Text = "LBL_NO_REPORTS.";
			// 
			// lblNoRecent
			// 
			this.lblNoRecent.Font = new System.Drawing.Font("Tahoma", 7.5F);
			this.lblNoRecent.ForeColor = System.Drawing.Color.DimGray;
			this.lblNoRecent.Location = new System.Drawing.Point(153, 297);
			this.lblNoRecent.Name = "lblNoRecent";
			this.lblNoRecent.Size = new System.Drawing.Size(191, 12);
			this.lblNoRecent.TabIndex = 67;
			this.lblNoRecent.Text = "LBL_NO_REPORTS.";
			// 
			// bul10
			// 
			this.bul10.Image = ((System.Drawing.Image)(resources.GetObject("bul10.Image")));
			this.bul10.Location = new System.Drawing.Point(380, 363);
			this.bul10.Name = "bul10";
			this.bul10.Size = new System.Drawing.Size(8, 8);
			this.bul10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul10.TabIndex = 63;
			this.bul10.TabStop = false;
			this.bul10.Visible = false;
			// 
			// bul9
			// 
			this.bul9.Image = ((System.Drawing.Image)(resources.GetObject("bul9.Image")));
			this.bul9.Location = new System.Drawing.Point(380, 347);
			this.bul9.Name = "bul9";
			this.bul9.Size = new System.Drawing.Size(8, 8);
			this.bul9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul9.TabIndex = 62;
			this.bul9.TabStop = false;
			this.bul9.Visible = false;
			// 
			// bul8
			// 
			this.bul8.Image = ((System.Drawing.Image)(resources.GetObject("bul8.Image")));
			this.bul8.Location = new System.Drawing.Point(380, 331);
			this.bul8.Name = "bul8";
			this.bul8.Size = new System.Drawing.Size(8, 8);
			this.bul8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul8.TabIndex = 61;
			this.bul8.TabStop = false;
			this.bul8.Visible = false;
			// 
			// bul7
			// 
			this.bul7.Image = ((System.Drawing.Image)(resources.GetObject("bul7.Image")));
			this.bul7.Location = new System.Drawing.Point(380, 315);
			this.bul7.Name = "bul7";
			this.bul7.Size = new System.Drawing.Size(8, 8);
			this.bul7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul7.TabIndex = 60;
			this.bul7.TabStop = false;
			this.bul7.Visible = false;
			// 
			// bul6
			// 
			this.bul6.Image = ((System.Drawing.Image)(resources.GetObject("bul6.Image")));
			this.bul6.Location = new System.Drawing.Point(380, 299);
			this.bul6.Name = "bul6";
			this.bul6.Size = new System.Drawing.Size(8, 8);
			this.bul6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul6.TabIndex = 59;
			this.bul6.TabStop = false;
			// 
			// bul5
			// 
			this.bul5.Image = ((System.Drawing.Image)(resources.GetObject("bul5.Image")));
			this.bul5.Location = new System.Drawing.Point(140, 363);
			this.bul5.Name = "bul5";
			this.bul5.Size = new System.Drawing.Size(8, 8);
			this.bul5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul5.TabIndex = 58;
			this.bul5.TabStop = false;
			this.bul5.Visible = false;
			// 
			// bul4
			// 
			this.bul4.Image = ((System.Drawing.Image)(resources.GetObject("bul4.Image")));
			this.bul4.Location = new System.Drawing.Point(140, 347);
			this.bul4.Name = "bul4";
			this.bul4.Size = new System.Drawing.Size(8, 8);
			this.bul4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul4.TabIndex = 57;
			this.bul4.TabStop = false;
			this.bul4.Visible = false;
			// 
			// bul3
			// 
			this.bul3.Image = ((System.Drawing.Image)(resources.GetObject("bul3.Image")));
			this.bul3.Location = new System.Drawing.Point(140, 331);
			this.bul3.Name = "bul3";
			this.bul3.Size = new System.Drawing.Size(8, 8);
			this.bul3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul3.TabIndex = 56;
			this.bul3.TabStop = false;
			this.bul3.Visible = false;
			// 
			// bul2
			// 
			this.bul2.Image = ((System.Drawing.Image)(resources.GetObject("bul2.Image")));
			this.bul2.Location = new System.Drawing.Point(140, 315);
			this.bul2.Name = "bul2";
			this.bul2.Size = new System.Drawing.Size(8, 8);
			this.bul2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul2.TabIndex = 55;
			this.bul2.TabStop = false;
			this.bul2.Visible = false;
			// 
			// bul1
			// 
			this.bul1.Image = ((System.Drawing.Image)(resources.GetObject("bul1.Image")));
			this.bul1.Location = new System.Drawing.Point(140, 299);
			this.bul1.Name = "bul1";
			this.bul1.Size = new System.Drawing.Size(8, 8);
			this.bul1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.bul1.TabIndex = 54;
			this.bul1.TabStop = false;
			// 
			// top5
			// 
			this.top5.ActiveLinkColor = System.Drawing.Color.Purple;
			this.top5.AutoSize = true;
			this.top5.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.top5.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.top5.LinkColor = System.Drawing.Color.DimGray;
			this.top5.Location = new System.Drawing.Point(392, 361);
			this.top5.Name = "top5";
			this.top5.Size = new System.Drawing.Size(57, 16);
			this.top5.TabIndex = 53;
			this.top5.TabStop = true;
			this.top5.Text = "eLinkLabel6";
			this.top5.Visible = false;
			// 
			// top4
			// 
			this.top4.ActiveLinkColor = System.Drawing.Color.Purple;
			this.top4.AutoSize = true;
			this.top4.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.top4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.top4.LinkColor = System.Drawing.Color.DimGray;
			this.top4.Location = new System.Drawing.Point(392, 345);
			this.top4.Name = "top4";
			this.top4.Size = new System.Drawing.Size(57, 16);
			this.top4.TabIndex = 52;
			this.top4.TabStop = true;
			this.top4.Text = "eLinkLabel7";
			this.top4.Visible = false;
			// 
			// top3
			// 
			this.top3.ActiveLinkColor = System.Drawing.Color.Purple;
			this.top3.AutoSize = true;
			this.top3.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.top3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.top3.LinkColor = System.Drawing.Color.DimGray;
			this.top3.Location = new System.Drawing.Point(392, 329);
			this.top3.Name = "top3";
			this.top3.Size = new System.Drawing.Size(57, 16);
			this.top3.TabIndex = 51;
			this.top3.TabStop = true;
			this.top3.Text = "eLinkLabel8";
			this.top3.Visible = false;
			// 
			// top2
			// 
			this.top2.ActiveLinkColor = System.Drawing.Color.Purple;
			this.top2.AutoSize = true;
			this.top2.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.top2.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.top2.LinkColor = System.Drawing.Color.DimGray;
			this.top2.Location = new System.Drawing.Point(392, 313);
			this.top2.Name = "top2";
			this.top2.Size = new System.Drawing.Size(57, 16);
			this.top2.TabIndex = 50;
			this.top2.TabStop = true;
			this.top2.Text = "eLinkLabel9";
			this.top2.Visible = false;
			// 
			// top1
			// 
			this.top1.ActiveLinkColor = System.Drawing.Color.Purple;
			this.top1.AutoSize = true;
			this.top1.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.top1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.top1.LinkColor = System.Drawing.Color.DimGray;
			this.top1.Location = new System.Drawing.Point(392, 297);
			this.top1.Name = "top1";
			this.top1.Size = new System.Drawing.Size(63, 16);
			this.top1.TabIndex = 49;
			this.top1.TabStop = true;
			this.top1.Text = "eLinkLabel10";
			this.top1.Visible = false;
			// 
			// eLinkLabel5
			// 
			this.eLinkLabel5.ActiveLinkColor = System.Drawing.Color.Purple;
			this.eLinkLabel5.AutoSize = true;
			this.eLinkLabel5.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eLinkLabel5.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.eLinkLabel5.LinkColor = System.Drawing.Color.DimGray;
			this.eLinkLabel5.Location = new System.Drawing.Point(153, 361);
			this.eLinkLabel5.Name = "eLinkLabel5";
			this.eLinkLabel5.Size = new System.Drawing.Size(57, 16);
			this.eLinkLabel5.TabIndex = 48;
			this.eLinkLabel5.TabStop = true;
			this.eLinkLabel5.Text = "eLinkLabel5";
			this.eLinkLabel5.Visible = false;
			// 
			// eLinkLabel4
			// 
			this.eLinkLabel4.ActiveLinkColor = System.Drawing.Color.Purple;
			this.eLinkLabel4.AutoSize = true;
			this.eLinkLabel4.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eLinkLabel4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.eLinkLabel4.LinkColor = System.Drawing.Color.DimGray;
			this.eLinkLabel4.Location = new System.Drawing.Point(153, 345);
			this.eLinkLabel4.Name = "eLinkLabel4";
			this.eLinkLabel4.Size = new System.Drawing.Size(57, 16);
			this.eLinkLabel4.TabIndex = 47;
			this.eLinkLabel4.TabStop = true;
			this.eLinkLabel4.Text = "eLinkLabel4";
			this.eLinkLabel4.Visible = false;
			// 
			// eLinkLabel3
			// 
			this.eLinkLabel3.ActiveLinkColor = System.Drawing.Color.Purple;
			this.eLinkLabel3.AutoSize = true;
			this.eLinkLabel3.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eLinkLabel3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.eLinkLabel3.LinkColor = System.Drawing.Color.DimGray;
			this.eLinkLabel3.Location = new System.Drawing.Point(153, 329);
			this.eLinkLabel3.Name = "eLinkLabel3";
			this.eLinkLabel3.Size = new System.Drawing.Size(57, 16);
			this.eLinkLabel3.TabIndex = 46;
			this.eLinkLabel3.TabStop = true;
			this.eLinkLabel3.Text = "eLinkLabel3";
			this.eLinkLabel3.Visible = false;
			// 
			// eLinkLabel2
			// 
			this.eLinkLabel2.ActiveLinkColor = System.Drawing.Color.Purple;
			this.eLinkLabel2.AutoSize = true;
			this.eLinkLabel2.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eLinkLabel2.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.eLinkLabel2.LinkColor = System.Drawing.Color.DimGray;
			this.eLinkLabel2.Location = new System.Drawing.Point(153, 313);
			this.eLinkLabel2.Name = "eLinkLabel2";
			this.eLinkLabel2.Size = new System.Drawing.Size(57, 16);
			this.eLinkLabel2.TabIndex = 45;
			this.eLinkLabel2.TabStop = true;
			this.eLinkLabel2.Text = "eLinkLabel2";
			this.eLinkLabel2.Visible = false;
			// 
			// eLinkLabel1
			// 
			this.eLinkLabel1.ActiveLinkColor = System.Drawing.Color.Purple;
			this.eLinkLabel1.AutoSize = true;
			this.eLinkLabel1.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eLinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
			this.eLinkLabel1.LinkColor = System.Drawing.Color.DimGray;
			this.eLinkLabel1.Location = new System.Drawing.Point(153, 297);
			this.eLinkLabel1.Name = "eLinkLabel1";
			this.eLinkLabel1.Size = new System.Drawing.Size(57, 16);
			this.eLinkLabel1.TabIndex = 44;
			this.eLinkLabel1.TabStop = true;
			this.eLinkLabel1.Text = "eLinkLabel1";
			this.eLinkLabel1.Visible = false;
			// 
			// lblTop2
			// 
			this.lblTop2.AutoSize = true;
			this.lblTop2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTop2.ForeColor = System.Drawing.Color.Black;
			this.lblTop2.Location = new System.Drawing.Point(444, 277);
			this.lblTop2.Name = "lblTop2";
			this.lblTop2.Size = new System.Drawing.Size(154, 17);
			this.lblTop2.TabIndex = 42;
			this.lblTop2.Text = "LBL_HOME_TOP5_2_de_3";
			// 
			// lblTop1
			// 
			this.lblTop1.AutoSize = true;
			this.lblTop1.ForeColor = System.Drawing.Color.Black;
			this.lblTop1.Location = new System.Drawing.Point(372, 277);
			this.lblTop1.Name = "lblTop1";
			this.lblTop1.Size = new System.Drawing.Size(135, 17);
			this.lblTop1.TabIndex = 41;
			this.lblTop1.Text = "LBL_HOME_TOP5_1_de_3";
			// 
			// lblUltimos3
			// 
			this.lblUltimos3.AutoSize = true;
			this.lblUltimos3.ForeColor = System.Drawing.Color.Black;
			this.lblUltimos3.Location = new System.Drawing.Point(249, 277);
			this.lblUltimos3.Name = "lblUltimos3";
			this.lblUltimos3.Size = new System.Drawing.Size(159, 17);
			this.lblUltimos3.TabIndex = 40;
			this.lblUltimos3.Text = "LBL_HOME_ULTIMOS_3_de_3:";
			// 
			// lblUltimos2
			// 
			this.lblUltimos2.AutoSize = true;
			this.lblUltimos2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblUltimos2.ForeColor = System.Drawing.Color.Black;
			this.lblUltimos2.Location = new System.Drawing.Point(201, 277);
			this.lblUltimos2.Name = "lblUltimos2";
			this.lblUltimos2.Size = new System.Drawing.Size(177, 17);
			this.lblUltimos2.TabIndex = 39;
			this.lblUltimos2.Text = "LBL_HOME_ULTIMOS_2_de_3";
			// 
			// LBL_HOME_CONSULTAR
			// 
			this.LBL_HOME_CONSULTAR.AutoSize = true;
			this.LBL_HOME_CONSULTAR.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.LBL_HOME_CONSULTAR.ForeColor = System.Drawing.Color.Black;
			this.LBL_HOME_CONSULTAR.Location = new System.Drawing.Point(133, 157);
			this.LBL_HOME_CONSULTAR.Name = "LBL_HOME_CONSULTAR";
			this.LBL_HOME_CONSULTAR.Size = new System.Drawing.Size(157, 18);
			this.LBL_HOME_CONSULTAR.TabIndex = 38;
			this.LBL_HOME_CONSULTAR.Text = "LBL_HOME_CONSULTAR";
			// 
			// lblUltimos1
			// 
			this.lblUltimos1.AutoSize = true;
			this.lblUltimos1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.lblUltimos1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblUltimos1.ForeColor = System.Drawing.Color.Black;
			this.lblUltimos1.Location = new System.Drawing.Point(133, 277);
			this.lblUltimos1.Name = "lblUltimos1";
			this.lblUltimos1.Size = new System.Drawing.Size(155, 17);
			this.lblUltimos1.TabIndex = 37;
			this.lblUltimos1.Text = "LBL_HOME_ULTIMOS_1_de_3";
			// 
			// LBL_HOME_CONSULTAR_DESC
			// 
			this.LBL_HOME_CONSULTAR_DESC.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right));
			this.LBL_HOME_CONSULTAR_DESC.ForeColor = System.Drawing.Color.Black;
			this.LBL_HOME_CONSULTAR_DESC.Location = new System.Drawing.Point(133, 177);
			this.LBL_HOME_CONSULTAR_DESC.Name = "LBL_HOME_CONSULTAR_DESC";
			this.LBL_HOME_CONSULTAR_DESC.Size = new System.Drawing.Size(478, 99);
			this.LBL_HOME_CONSULTAR_DESC.TabIndex = 36;
			this.LBL_HOME_CONSULTAR_DESC.Text = "LBL_HOME_CONSULTAR_DESC";
			// 
			// LBL_HOME_EXPLORAR_DESC
			// 
			this.LBL_HOME_EXPLORAR_DESC.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right));
			this.LBL_HOME_EXPLORAR_DESC.ForeColor = System.Drawing.Color.Black;
			this.LBL_HOME_EXPLORAR_DESC.Location = new System.Drawing.Point(133, 57);
			this.LBL_HOME_EXPLORAR_DESC.Name = "LBL_HOME_EXPLORAR_DESC";
			this.LBL_HOME_EXPLORAR_DESC.Size = new System.Drawing.Size(478, 99);
			this.LBL_HOME_EXPLORAR_DESC.TabIndex = 35;
			this.LBL_HOME_EXPLORAR_DESC.Text = "LBL_HOME_EXPLORAR_DESC";
			// 
			// LBL_HOME_EXPLORAR
			// 
			this.LBL_HOME_EXPLORAR.AutoSize = true;
			this.LBL_HOME_EXPLORAR.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.LBL_HOME_EXPLORAR.ForeColor = System.Drawing.Color.Black;
			this.LBL_HOME_EXPLORAR.Location = new System.Drawing.Point(133, 37);
			this.LBL_HOME_EXPLORAR.Name = "LBL_HOME_EXPLORAR";
			this.LBL_HOME_EXPLORAR.Size = new System.Drawing.Size(148, 18);
			this.LBL_HOME_EXPLORAR.TabIndex = 34;
			this.LBL_HOME_EXPLORAR.Text = "LBL_HOME_EXPLORAR";
			// 
			// panBotones
			// 
			this.panBotones.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.panBotones.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.panBotones.Image = ((System.Drawing.Image)(resources.GetObject("panBotones.Image")));
			this.panBotones.Location = new System.Drawing.Point(0, 0);
			this.panBotones.Name = "panBotones";
			this.panBotones.Size = new System.Drawing.Size(126, 525);
			this.panBotones.TabIndex = 33;
			this.panBotones.TabStop = false;
			// 
			// lblTop3
			// 
			this.lblTop3.AutoSize = true;
			this.lblTop3.ForeColor = System.Drawing.Color.Black;
			this.lblTop3.Location = new System.Drawing.Point(476, 277);
			this.lblTop3.Name = "lblTop3";
			this.lblTop3.Size = new System.Drawing.Size(139, 17);
			this.lblTop3.TabIndex = 43;
			this.lblTop3.Text = "LBL_HOME_TOP5_3_de_3:";
			// 
			// nTile2
			// 
			this.nTile2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.nTile2.Image = ((System.Drawing.Image)(resources.GetObject("nTile2.Image")));
			this.nTile2.Location = new System.Drawing.Point(164, 166);
			this.nTile2.Name = "nTile2";
			this.nTile2.Size = new System.Drawing.Size(448, 12);
			this.nTile2.TabIndex = 68;
			this.nTile2.Text = "nTile1";
			this.nTile2.Vertical = false;
			// 
			// nTile1
			// 
			this.nTile1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.nTile1.Image = ((System.Drawing.Image)(resources.GetObject("nTile1.Image")));
			this.nTile1.Location = new System.Drawing.Point(172, 46);
			this.nTile1.Name = "nTile1";
			this.nTile1.Size = new System.Drawing.Size(440, 12);
			this.nTile1.TabIndex = 68;
			this.nTile1.Text = "nTile1";
			this.nTile1.Vertical = false;
			// 
			// nTile3
			// 
			this.nTile3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.nTile3.Image = ((System.Drawing.Image)(resources.GetObject("nTile3.Image")));
			this.nTile3.Location = new System.Drawing.Point(384, 286);
			this.nTile3.Name = "nTile3";
			this.nTile3.Size = new System.Drawing.Size(228, 12);
			this.nTile3.TabIndex = 68;
			this.nTile3.Text = "nTile1";
			this.nTile3.Vertical = false;
			// 
			// nPanelBordered2
			// 
			this.nPanelBordered2.BottomBorder = false;
			this.nPanelBordered2.BottomBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered2.Dock = System.Windows.Forms.DockStyle.Left;
			this.nPanelBordered2.LeftBorder = true;
			this.nPanelBordered2.LeftBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(189)), ((System.Byte)(189)), ((System.Byte)(189)));
			this.nPanelBordered2.Location = new System.Drawing.Point(0, 2);
			this.nPanelBordered2.Name = "nPanelBordered2";
			this.nPanelBordered2.RightBorder = true;
			this.nPanelBordered2.RightBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(221)), ((System.Byte)(221)), ((System.Byte)(221)));
			this.nPanelBordered2.Size = new System.Drawing.Size(2, 476);
			this.nPanelBordered2.TabIndex = 65;
			this.nPanelBordered2.TopBorder = false;
			this.nPanelBordered2.TopBorderColor = System.Drawing.Color.Empty;
			// 
			// nPanelBordered3
			// 
			this.nPanelBordered3.BottomBorder = true;
			this.nPanelBordered3.BottomBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(221)), ((System.Byte)(221)), ((System.Byte)(221)));
			this.nPanelBordered3.Dock = System.Windows.Forms.DockStyle.Top;
			this.nPanelBordered3.LeftBorder = false;
			this.nPanelBordered3.LeftBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered3.Location = new System.Drawing.Point(0, 0);
			this.nPanelBordered3.Name = "nPanelBordered3";
			this.nPanelBordered3.RightBorder = false;
			this.nPanelBordered3.RightBorderColor = System.Drawing.Color.Empty;
			this.nPanelBordered3.Size = new System.Drawing.Size(638, 2);
			this.nPanelBordered3.TabIndex = 66;
			this.nPanelBordered3.TopBorder = true;
			this.nPanelBordered3.TopBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(189)), ((System.Byte)(189)), ((System.Byte)(189)));
			// 
			// lblTapar
			// 
			this.lblTapar.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblTapar.ForeColor = System.Drawing.Color.Black;
			this.lblTapar.Location = new System.Drawing.Point(2, 124);
			this.lblTapar.Name = "lblTapar";
			this.lblTapar.Size = new System.Drawing.Size(634, 340);
			this.lblTapar.TabIndex = 74;
			this.lblTapar.Visible = false;
			// 
			// lblVersion
			// 
			this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblVersion.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(240)), ((System.Byte)(240)), ((System.Byte)(240)));
			this.lblVersion.Font = new System.Drawing.Font("Tahoma", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblVersion.ForeColor = System.Drawing.Color.Black;
			this.lblVersion.Location = new System.Drawing.Point(3, 463);
			this.lblVersion.Name = "lblVersion";
			this.lblVersion.Size = new System.Drawing.Size(129, 16);
			this.lblVersion.TabIndex = 37;
			this.lblVersion.Text = "4.00.1235";
			this.lblVersion.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// panHome
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.Controls.Add(this.lblVersion);
			this.Controls.Add(this.nPanelBordered1);
			this.DockPadding.All = 1;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "panHome";
			this.Size = new System.Drawing.Size(640, 480);
			this.nPanelBordered1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		private void eLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
			// The Tag is cast to Report, and MustSaveChanges is set only when the open succeeds.
			if (Application.cmdFile.Open((Ixnetra.News.Entities.Report)((Control)sender).Tag, null, false, null)) {
				Application.MustSaveChanges=true;
			}
		}
		/// <summary>
		/// Each button is a circle of radius 42 centred at Left+56, Top+offset+42. Example: boton1
		/// at (2,2) has its centre at (58,67); the point (60,70) is about 3.6 away, which rounds to
		/// 4, so boton1 is hit. The first match wins, and the cursor is set as a side effect.
		/// </summary>
		private PictureBox GetButtonUnderMouse(int X, int Y) {
			PictureBox[] botones=new PictureBox[] {boton1, boton2, boton3};
			int[] topsOffset=new int[] {23, 15, 15};
			int ix=-1;
			// When shifted, panBotones sits VERTICAL_OFFSET higher, so the Y relative to the strip
			// is converted into panel coordinates, where the buttons' Top values are measured.
			if (ControlsAreUp) Y-=VERTICAL_OFFSET;

			for(int i=0;i<3;i++) {
				Point cen=new Point(botones[i].Left+14+42, botones[i].Top+topsOffset[i]+42);
				int d=(int)(Math.Sqrt((X-cen.X) * (X-cen.X) + (Y-cen.Y) * (Y-cen.Y)) + 0.5);
				if (d<=42) {
					ix=i;
					break;
				}
			}
			if (ix>-1) {
				Cursor.Current=Cursors.Hand;
				return botones[ix];
			} else {
				Cursor.Current=Cursors.Default;
				return null;
			}
		}
		private void panBotones_MouseDown(object sender, MouseEventArgs e) {
			PictureBox boton=GetButtonUnderMouse(e.X, e.Y);
			if (boton==null) return;
			// Only the left button shows the pressed image, and boton2 stays hidden when Open is
			// restricted, so no action follows on release.
			if (e.Button==MouseButtons.Left) {
				if (boton==this.boton2 && Application.cmdView.Cannot(RestrictionsEnum.Open)) return;
				boton.Visible=true;
			}
		}
		private void panBotones_MouseMove(object sender, MouseEventArgs e) {
			GetButtonUnderMouse(e.X, e.Y);
		}
		private void panBotones_MouseUp(object sender, MouseEventArgs e) {
			PictureBox boton=GetButtonUnderMouse(e.X, e.Y);

			// An action runs only if the release lands on the button made visible by the press;
			// pressing one button and releasing on another does nothing.
			if (boton!=null && boton.Visible) {
				boton.Visible=false;
				Boton_Clicked(boton);
			}

			boton1.Visible=false;
			boton2.Visible=false;
			boton3.Visible=false;
		}
		/// <summary>
		/// boton1 opens the panel bar on its first item, or blinks the tree cover if the bar is
		/// already open; boton2 opens a report; boton3 blinks every visible report link.
		/// </summary>
		private void Boton_Clicked(PictureBox Boton) {
			if (Boton==this.boton1) {
				Application.cmdView.SetControlView();
				Application.nPanelBar.SetSelectedIndex(0);
				if (!Application.nPanelBar.Visible) {
					Application.nPanelBar.Open();
					Application.cmdView.ShowPanels();
				} else if (!Application.nPanelBar.IsOpen) {
					Application.nPanelBar.Open();
				} else {
					Blink(new Control[]{Application.panExploring.cubeTreeView.treeCover});
				}
			} else if (Boton==this.boton2) {
				if (Application.cmdView.Cannot(RestrictionsEnum.Open)) return;
				if (Application.cmdFile.Open()) {
					Application.MustSaveChanges=true;
				}
			} else if (Boton==this.boton3) {
				ArrayList lista=new ArrayList();
				foreach (Control lbl in RecientesLabels) {
					if (lbl.Visible) lista.Add(lbl);
				}
				foreach (Control lbl in TopLabels) {
					if (lbl.Visible) lista.Add(lbl);
				}
				Blink(lista.ToArray(typeof(Control)) as Control[]);
			}
		}
		/// <summary>
		/// Visibility is toggled four times, an even count, so the controls end as they began.
		/// Thread.Sleep blocks the UI thread for about 1.2 seconds, which is why each control is
		/// refreshed to repaint immediately.
		/// </summary>
		private void Blink(Control[] controls) {
			int blinkInterval=300; // 0.3 seconds
			for (int f=0; f<4; f++) {
				foreach (Control ctrl in controls) {
					ctrl.Visible=!ctrl.Visible;
					ctrl.Refresh();
				}
				System.Threading.Thread.Sleep(blinkInterval);
			}
		}
	}
}
