/*
 * A modal dialog for choosing PDF output settings, whose controls are public or internal fields so
 * calling code can preset them before showing the form and read them after it closes. OK and
 * Cancel end the dialog through their DialogResult values. Event handlers keep paired controls
 * consistent: each option checkbox mirrors whether its combo box has a selection, the 128-bit
 * option gates low-resolution printing, and the browse button fills the filename box from a save
 * dialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace wPDF
{
	public class ConfigPDF : System.Windows.Forms.Form
	{

		public System.Windows.Forms.Button OKBtn;
		public System.Windows.Forms.Button CancelBtn;
		internal System.Windows.Forms.TextBox eFileName;
		public System.Windows.Forms.TabControl Pages;
		public System.Windows.Forms.TabPage CommonPage;
		public System.Windows.Forms.CheckBox cembedfonts;
		public System.Windows.Forms.CheckBox cthumbnails;
		public System.Windows.Forms.CheckBox cjpeg;
		public System.Windows.Forms.CheckBox ccompresstext;
		internal System.Windows.Forms.TextBox einfokeywords;
		public System.Windows.Forms.Label linfokeywords;
		internal System.Windows.Forms.TextBox einfoauthor;
		public System.Windows.Forms.Label linfoauthor;
		internal System.Windows.Forms.TextBox einfosubject;
		public System.Windows.Forms.Label linfosubject;
		public System.Windows.Forms.Label lfilename;
		public System.Windows.Forms.TabPage AdditionalPage;
		internal System.Windows.Forms.ComboBox cfontmode;
		public System.Windows.Forms.Label lfontmode;
		public System.Windows.Forms.TabPage SecurityPage;
		internal System.Windows.Forms.ComboBox cpagemode;
		public System.Windows.Forms.Label lpagemode;
		internal System.Windows.Forms.ComboBox cjpegmode;
		public System.Windows.Forms.Label ljpegmode;
		public System.Windows.Forms.LinkLabel linklabel;
		public System.Windows.Forms.CheckBox cnoclip;
		public System.Windows.Forms.CheckBox cignorecharplace;
		public System.Windows.Forms.TextBox euserpassword;
		public System.Windows.Forms.Label luserpassword;
		public System.Windows.Forms.TextBox eownerpassword;
		public System.Windows.Forms.Label lownerpassword;
		public System.Windows.Forms.RadioButton r40bit;
		public System.Windows.Forms.RadioButton r128bit;
		public System.Windows.Forms.CheckBox callowprint;
		public System.Windows.Forms.CheckBox callowcopy;
		public System.Windows.Forms.CheckBox clowresprint;
		private System.Windows.Forms.Button BrowseFile;
		private System.Windows.Forms.SaveFileDialog saveFileDialog1;
		public System.Windows.Forms.CheckBox cactivateencryption;


		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ConfigPDF()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// InitializeComponent never assigns components, so it stays null here and this
				// check is what prevents a null dereference.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ConfigPDF));
			this.Pages = new System.Windows.Forms.TabControl();
			this.CommonPage = new System.Windows.Forms.TabPage();
			this.BrowseFile = new System.Windows.Forms.Button();
			this.cembedfonts = new System.Windows.Forms.CheckBox();
			this.cthumbnails = new System.Windows.Forms.CheckBox();
			this.cjpeg = new System.Windows.Forms.CheckBox();
			this.ccompresstext = new System.Windows.Forms.CheckBox();
			this.einfokeywords = new System.Windows.Forms.TextBox();
			this.linfokeywords = new System.Windows.Forms.Label();
			this.einfoauthor = new System.Windows.Forms.TextBox();
			this.linfoauthor = new System.Windows.Forms.Label();
			this.einfosubject = new System.Windows.Forms.TextBox();
			this.linfosubject = new System.Windows.Forms.Label();
			this.eFileName = new System.Windows.Forms.TextBox();
			this.lfilename = new System.Windows.Forms.Label();
			this.AdditionalPage = new System.Windows.Forms.TabPage();
			this.cignorecharplace = new System.Windows.Forms.CheckBox();
			this.cnoclip = new System.Windows.Forms.CheckBox();
			this.cjpegmode = new System.Windows.Forms.ComboBox();
			this.ljpegmode = new System.Windows.Forms.Label();
			this.cpagemode = new System.Windows.Forms.ComboBox();
			this.lpagemode = new System.Windows.Forms.Label();
			this.cfontmode = new System.Windows.Forms.ComboBox();
			this.lfontmode = new System.Windows.Forms.Label();
			this.SecurityPage = new System.Windows.Forms.TabPage();
			this.cactivateencryption = new System.Windows.Forms.CheckBox();
			this.clowresprint = new System.Windows.Forms.CheckBox();
			this.callowcopy = new System.Windows.Forms.CheckBox();
			this.callowprint = new System.Windows.Forms.CheckBox();
			this.r128bit = new System.Windows.Forms.RadioButton();
			this.r40bit = new System.Windows.Forms.RadioButton();
			this.eownerpassword = new System.Windows.Forms.TextBox();
			this.lownerpassword = new System.Windows.Forms.Label();
			this.euserpassword = new System.Windows.Forms.TextBox();
			this.luserpassword = new System.Windows.Forms.Label();
			this.OKBtn = new System.Windows.Forms.Button();
			this.CancelBtn = new System.Windows.Forms.Button();
			this.linklabel = new System.Windows.Forms.LinkLabel();
			this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
			this.Pages.SuspendLayout();
			this.CommonPage.SuspendLayout();
			this.AdditionalPage.SuspendLayout();
			this.SecurityPage.SuspendLayout();
			this.SuspendLayout();
			// 
			// Pages
			// 
			this.Pages.Controls.AddRange(new System.Windows.Forms.Control[] {
																				this.CommonPage,
																				this.AdditionalPage,
																				this.SecurityPage});
			this.Pages.Location = new System.Drawing.Point(8, 8);
			this.Pages.Name = "Pages";
			this.Pages.SelectedIndex = 0;
			this.Pages.Size = new System.Drawing.Size(376, 280);
			this.Pages.TabIndex = 0;
			// 
			// CommonPage
			// 
			this.CommonPage.Controls.AddRange(new System.Windows.Forms.Control[] {
																					 this.BrowseFile,
																					 this.cembedfonts,
																					 this.cthumbnails,
																					 this.cjpeg,
																					 this.ccompresstext,
																					 this.einfokeywords,
																					 this.linfokeywords,
																					 this.einfoauthor,
																					 this.linfoauthor,
																					 this.einfosubject,
																					 this.linfosubject,
																					 this.eFileName,
																					 this.lfilename});
			this.CommonPage.Location = new System.Drawing.Point(4, 25);
			this.CommonPage.Name = "CommonPage";
			this.CommonPage.Size = new System.Drawing.Size(368, 251);
			this.CommonPage.TabIndex = 0;
			this.CommonPage.Text = "Common";
			// 
			// BrowseFile
			// 
			this.BrowseFile.Location = new System.Drawing.Point(336, 29);
			this.BrowseFile.Name = "BrowseFile";
			this.BrowseFile.Size = new System.Drawing.Size(24, 23);
			this.BrowseFile.TabIndex = 24;
			this.BrowseFile.Text = "...";
			this.BrowseFile.Click += new System.EventHandler(this.BrowseFile_Click);
			// 
			// cembedfonts
			// 
			this.cembedfonts.Location = new System.Drawing.Point(168, 221);
			this.cembedfonts.Name = "cembedfonts";
			this.cembedfonts.Size = new System.Drawing.Size(184, 16);
			this.cembedfonts.TabIndex = 23;
			this.cembedfonts.Text = "Embed Fonts";
			this.cembedfonts.CheckedChanged += new System.EventHandler(this.cembedfonts_CheckedChanged);
			// 
			// cthumbnails
			// 
			this.cthumbnails.Location = new System.Drawing.Point(16, 221);
			this.cthumbnails.Name = "cthumbnails";
			this.cthumbnails.Size = new System.Drawing.Size(144, 16);
			this.cthumbnails.TabIndex = 22;
			this.cthumbnails.Text = "Create Thumbnails";
			// 
			// cjpeg
			// 
			this.cjpeg.Location = new System.Drawing.Point(168, 197);
			this.cjpeg.Name = "cjpeg";
			this.cjpeg.Size = new System.Drawing.Size(184, 16);
			this.cjpeg.TabIndex = 21;
			this.cjpeg.Text = "JPEG compression";
			this.cjpeg.CheckedChanged += new System.EventHandler(this.cjpeg_CheckedChanged);
			// 
			// ccompresstext
			// 
			this.ccompresstext.Location = new System.Drawing.Point(16, 197);
			this.ccompresstext.Name = "ccompresstext";
			this.ccompresstext.Size = new System.Drawing.Size(136, 16);
			this.ccompresstext.TabIndex = 20;
			this.ccompresstext.Text = "Compress Text";
			// 
			// einfokeywords
			// 
			this.einfokeywords.Location = new System.Drawing.Point(8, 157);
			this.einfokeywords.Name = "einfokeywords";
			this.einfokeywords.Size = new System.Drawing.Size(352, 22);
			this.einfokeywords.TabIndex = 19;
			this.einfokeywords.Text = "";
			// 
			// linfokeywords
			// 
			this.linfokeywords.Location = new System.Drawing.Point(8, 141);
			this.linfokeywords.Name = "linfokeywords";
			this.linfokeywords.Size = new System.Drawing.Size(96, 16);
			this.linfokeywords.TabIndex = 18;
			this.linfokeywords.Text = "Keywords";
			// 
			// einfoauthor
			// 
			this.einfoauthor.Location = new System.Drawing.Point(8, 117);
			this.einfoauthor.Name = "einfoauthor";
			this.einfoauthor.Size = new System.Drawing.Size(352, 22);
			this.einfoauthor.TabIndex = 17;
			this.einfoauthor.Text = "";
			// 
			// linfoauthor
			// 
			this.linfoauthor.Location = new System.Drawing.Point(8, 101);
			this.linfoauthor.Name = "linfoauthor";
			this.linfoauthor.Size = new System.Drawing.Size(96, 16);
			this.linfoauthor.TabIndex = 16;
			this.linfoauthor.Text = "Author";
			// 
			// einfosubject
			// 
			this.einfosubject.Location = new System.Drawing.Point(8, 77);
			this.einfosubject.Name = "einfosubject";
			this.einfosubject.Size = new System.Drawing.Size(352, 22);
			this.einfosubject.TabIndex = 15;
			this.einfosubject.Text = "";
			// 
			// linfosubject
			// 
			this.linfosubject.Location = new System.Drawing.Point(8, 61);
			this.linfosubject.Name = "linfosubject";
			this.linfosubject.Size = new System.Drawing.Size(96, 16);
			this.linfosubject.TabIndex = 14;
			this.linfosubject.Text = "Subject";
			// 
			// eFileName
			// 
			this.eFileName.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.eFileName.Location = new System.Drawing.Point(8, 29);
			this.eFileName.Name = "eFileName";
			this.eFileName.Size = new System.Drawing.Size(320, 22);
			this.eFileName.TabIndex = 13;
			this.eFileName.Text = "";
			// 
			// lfilename
			// 
			this.lfilename.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lfilename.Location = new System.Drawing.Point(8, 13);
			this.lfilename.Name = "lfilename";
			this.lfilename.Size = new System.Drawing.Size(96, 16);
			this.lfilename.TabIndex = 12;
			this.lfilename.Text = "Filename";
			// 
			// AdditionalPage
			// 
			this.AdditionalPage.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.cignorecharplace,
																						this.cnoclip,
																						this.cjpegmode,
																						this.ljpegmode,
																						this.cpagemode,
																						this.lpagemode,
																						this.cfontmode,
																						this.lfontmode});
			this.AdditionalPage.Location = new System.Drawing.Point(4, 25);
			this.AdditionalPage.Name = "AdditionalPage";
			this.AdditionalPage.Size = new System.Drawing.Size(368, 251);
			this.AdditionalPage.TabIndex = 1;
			this.AdditionalPage.Text = "Enhanced";
			// 
			// cignorecharplace
			// 
			this.cignorecharplace.Location = new System.Drawing.Point(16, 192);
			this.cignorecharplace.Name = "cignorecharplace";
			this.cignorecharplace.Size = new System.Drawing.Size(264, 24);
			this.cignorecharplace.TabIndex = 7;
			this.cignorecharplace.Text = "Ignore character placement";
			// 
			// cnoclip
			// 
			this.cnoclip.Location = new System.Drawing.Point(16, 168);
			this.cnoclip.Name = "cnoclip";
			this.cnoclip.Size = new System.Drawing.Size(264, 24);
			this.cnoclip.TabIndex = 6;
			this.cnoclip.Text = "Ignore Clipping";
			// 
			// cjpegmode
			// 
			this.cjpegmode.Items.AddRange(new object[] {
														   "10",
														   "25",
														   "50",
														   "75",
														   "100"});
			this.cjpegmode.Location = new System.Drawing.Point(8, 128);
			this.cjpegmode.Name = "cjpegmode";
			this.cjpegmode.Size = new System.Drawing.Size(288, 24);
			this.cjpegmode.TabIndex = 5;
			this.cjpegmode.SelectedValueChanged += new System.EventHandler(this.cjpegmode_SelectedValueChanged);
			// 
			// ljpegmode
			// 
			this.ljpegmode.Location = new System.Drawing.Point(8, 112);
			this.ljpegmode.Name = "ljpegmode";
			this.ljpegmode.Size = new System.Drawing.Size(192, 16);
			this.ljpegmode.TabIndex = 4;
			this.ljpegmode.Text = "JPEG Quality";
			// 
			// cpagemode
			// 
			this.cpagemode.Items.AddRange(new object[] {
														   "Default",
														   "Outlines",
														   "Thumbnails",
														   "FullScreen"});
			this.cpagemode.Location = new System.Drawing.Point(8, 80);
			this.cpagemode.Name = "cpagemode";
			this.cpagemode.Size = new System.Drawing.Size(288, 24);
			this.cpagemode.TabIndex = 3;
			// 
			// lpagemode
			// 
			this.lpagemode.Location = new System.Drawing.Point(8, 64);
			this.lpagemode.Name = "lpagemode";
			this.lpagemode.Size = new System.Drawing.Size(192, 16);
			this.lpagemode.TabIndex = 2;
			this.lpagemode.Text = "Pagemode for PDF";
			// 
			// cfontmode
			// 
			this.cfontmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cfontmode.ForeColor = System.Drawing.SystemColors.WindowText;
			this.cfontmode.Items.AddRange(new object[] {
														   "all fonts",
														   "symbol fonts only",
														   "subset: only used charsets",
														   "subset: only used chars"});
			this.cfontmode.Location = new System.Drawing.Point(8, 32);
			this.cfontmode.Name = "cfontmode";
			this.cfontmode.Size = new System.Drawing.Size(288, 24);
			this.cfontmode.TabIndex = 1;
			this.cfontmode.SelectedIndexChanged += new System.EventHandler(this.cfontmode_SelectedIndexChanged);
			// 
			// lfontmode
			// 
			this.lfontmode.Location = new System.Drawing.Point(8, 16);
			this.lfontmode.Name = "lfontmode";
			this.lfontmode.Size = new System.Drawing.Size(192, 16);
			this.lfontmode.TabIndex = 0;
			this.lfontmode.Text = "Font embedding Mode";
			// 
			// SecurityPage
			// 
			this.SecurityPage.Controls.AddRange(new System.Windows.Forms.Control[] {
																					   this.cactivateencryption,
																					   this.clowresprint,
																					   this.callowcopy,
																					   this.callowprint,
																					   this.r128bit,
																					   this.r40bit,
																					   this.eownerpassword,
																					   this.lownerpassword,
																					   this.euserpassword,
																					   this.luserpassword});
			this.SecurityPage.Location = new System.Drawing.Point(4, 25);
			this.SecurityPage.Name = "SecurityPage";
			this.SecurityPage.Size = new System.Drawing.Size(368, 251);
			this.SecurityPage.TabIndex = 2;
			this.SecurityPage.Text = "Security";
			// 
			// cactivateencryption
			// 
			this.cactivateencryption.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.cactivateencryption.Location = new System.Drawing.Point(16, 16);
			this.cactivateencryption.Name = "cactivateencryption";
			this.cactivateencryption.Size = new System.Drawing.Size(320, 24);
			this.cactivateencryption.TabIndex = 25;
			this.cactivateencryption.Text = "Activate Encryption";
			// 
			// clowresprint
			// 
			this.clowresprint.Enabled = false;
			this.clowresprint.Location = new System.Drawing.Point(200, 176);
			this.clowresprint.Name = "clowresprint";
			this.clowresprint.Size = new System.Drawing.Size(160, 24);
			this.clowresprint.TabIndex = 24;
			this.clowresprint.Text = "only low res printing";
			// 
			// callowcopy
			// 
			this.callowcopy.Location = new System.Drawing.Point(176, 208);
			this.callowcopy.Name = "callowcopy";
			this.callowcopy.Size = new System.Drawing.Size(168, 24);
			this.callowcopy.TabIndex = 23;
			this.callowcopy.Text = "Allow Copying";
			// 
			// callowprint
			// 
			this.callowprint.Location = new System.Drawing.Point(176, 152);
			this.callowprint.Name = "callowprint";
			this.callowprint.Size = new System.Drawing.Size(168, 24);
			this.callowprint.TabIndex = 22;
			this.callowprint.Text = "Allow Printing";
			// 
			// r128bit
			// 
			this.r128bit.Location = new System.Drawing.Point(16, 200);
			this.r128bit.Name = "r128bit";
			this.r128bit.Size = new System.Drawing.Size(152, 24);
			this.r128bit.TabIndex = 21;
			this.r128bit.Text = "128 bit security";
			this.r128bit.CheckedChanged += new System.EventHandler(this.r128bit_CheckedChanged);
			// 
			// r40bit
			// 
			this.r40bit.Checked = true;
			this.r40bit.Location = new System.Drawing.Point(16, 176);
			this.r40bit.Name = "r40bit";
			this.r40bit.Size = new System.Drawing.Size(152, 24);
			this.r40bit.TabIndex = 20;
			this.r40bit.TabStop = true;
			this.r40bit.Text = "40 bit security";
			// 
			// eownerpassword
			// 
			this.eownerpassword.Location = new System.Drawing.Point(8, 112);
			this.eownerpassword.Name = "eownerpassword";
			this.eownerpassword.Size = new System.Drawing.Size(352, 22);
			this.eownerpassword.TabIndex = 19;
			this.eownerpassword.Text = "";
			// 
			// lownerpassword
			// 
			this.lownerpassword.Location = new System.Drawing.Point(8, 96);
			this.lownerpassword.Name = "lownerpassword";
			this.lownerpassword.Size = new System.Drawing.Size(256, 16);
			this.lownerpassword.TabIndex = 18;
			this.lownerpassword.Text = "Owner Password";
			// 
			// euserpassword
			// 
			this.euserpassword.Location = new System.Drawing.Point(8, 64);
			this.euserpassword.Name = "euserpassword";
			this.euserpassword.Size = new System.Drawing.Size(352, 22);
			this.euserpassword.TabIndex = 17;
			this.euserpassword.Text = "";
			// 
			// luserpassword
			// 
			this.luserpassword.Location = new System.Drawing.Point(8, 48);
			this.luserpassword.Name = "luserpassword";
			this.luserpassword.Size = new System.Drawing.Size(184, 16);
			this.luserpassword.TabIndex = 16;
			this.luserpassword.Text = "User Password";
			// 
			// OKBtn
			// 
			this.OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OKBtn.Location = new System.Drawing.Point(312, 296);
			this.OKBtn.Name = "OKBtn";
			this.OKBtn.Size = new System.Drawing.Size(72, 24);
			this.OKBtn.TabIndex = 1;
			this.OKBtn.Text = "OK";
			// 
			// CancelBtn
			// 
			this.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelBtn.Location = new System.Drawing.Point(232, 296);
			this.CancelBtn.Name = "CancelBtn";
			this.CancelBtn.Size = new System.Drawing.Size(72, 24);
			this.CancelBtn.TabIndex = 2;
			this.CancelBtn.Text = "Cancel";
			// 
			// linklabel
			// 
			this.linklabel.Location = new System.Drawing.Point(16, 304);
			this.linklabel.Name = "linklabel";
			this.linklabel.Size = new System.Drawing.Size(176, 16);
			this.linklabel.TabIndex = 3;
			this.linklabel.TabStop = true;
			this.linklabel.Text = "http://www.vendor.example";
			this.linklabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// saveFileDialog1
			// 
			this.saveFileDialog1.DefaultExt = "*.PDF";
			this.saveFileDialog1.Filter = "PDF Files|*.PDF";
			// 
			// ConfigPDF
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 15);
			this.ClientSize = new System.Drawing.Size(392, 329);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.linklabel,
																		  this.CancelBtn,
																		  this.OKBtn,
																		  this.Pages});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimizeBox = false;
			this.Name = "ConfigPDF";
			this.ShowInTaskbar = false;
			this.Text = "PDF Properties";
			this.Pages.ResumeLayout(false);
			this.CommonPage.ResumeLayout(false);
			this.AdditionalPage.ResumeLayout(false);
			this.SecurityPage.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void BrowseFile_Click(object sender, System.EventArgs e)
		{
			// Seeding the dialog with the typed path opens it there. If the user cancels, the text
			// box keeps its old value.
			saveFileDialog1.FileName = eFileName.Text;
			if (saveFileDialog1.ShowDialog() == DialogResult.OK)
			{
				eFileName.Text=saveFileDialog1.FileName;
			};
		}

		private void r128bit_CheckedChanged(object sender, System.EventArgs e)
		{
			// Low-resolution printing starts disabled in the designer because the 40-bit option is
			// checked by default. Only the 128-bit choice makes it available.
			clowresprint.Enabled =r128bit.Checked; 
		}

		private void cjpegmode_SelectedValueChanged(object sender, System.EventArgs e)
		{
			// Any quality entry ticks the JPEG box. Clearing the selection to -1 unticks it.
			cjpeg.Checked = cjpegmode.SelectedIndex>=0;	
		}

		private void cfontmode_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Setting Checked raises cembedfonts_CheckedChanged. That handler only changes the
			// index when it is unticked or the index is -1. For example, picking index 3 ticks the
			// box and leaves 3 selected, so the two handlers do not loop.
			cembedfonts.Checked = cfontmode.SelectedIndex>=0;	
			
		}

		private void cembedfonts_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!cembedfonts.Checked)
			{
				// Clearing the combo re-enters cfontmode_SelectedIndexChanged. It sets Checked to
				// false again, which is already false, so no further event fires.
				cfontmode.SelectedIndex=-1;
			}
			if ((cembedfonts.Checked) && (cfontmode.SelectedIndex==-1))
			{
				// A ticked box with no mode defaults to index 0, the "all fonts" entry.
				cfontmode.SelectedIndex=0;
			}
		}

		private void cjpeg_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!cjpeg.Checked)
			{
				cjpegmode.SelectedIndex=-1;
			}
			if ((cjpeg.Checked) && (cjpegmode.SelectedIndex==-1))
			{
				// Ticking JPEG with no quality chosen selects index 1, the "25" entry.
				cjpegmode.SelectedIndex=1;
			}

		}
	}
}
