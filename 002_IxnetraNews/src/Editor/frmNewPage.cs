/*
 * Adds a page to the report shown in MainPage's active view port, using two radio groups for
 * orientation and placement that default to portrait and after. The caller must set MainPage
 * before OK is pressed, because btnOK_Click reads it. Once the page is created, the dialog marks
 * the editor as having unsaved changes and closes with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.PageLayout;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Inserts a page into the active report, portrait or landscape, before or after the current
	/// page.
	/// </summary>
	public class frmNewPage : System.Windows.Forms.Form
	{
		public ApplicationEditor MainPage;
		private System.Windows.Forms.GroupBox grpOrientation;
		private System.Windows.Forms.RadioButton opPortrait;
		private System.Windows.Forms.RadioButton opLandscape;
		private System.Windows.Forms.GroupBox grpPosition;
		private System.Windows.Forms.RadioButton opBefore;
		private System.Windows.Forms.RadioButton opAfter;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmNewPage()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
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
		private void InitializeComponent()
		{
			this.grpOrientation = new System.Windows.Forms.GroupBox();
			this.opPortrait = new System.Windows.Forms.RadioButton();
			this.opLandscape = new System.Windows.Forms.RadioButton();
			this.grpPosition = new System.Windows.Forms.GroupBox();
			this.opBefore = new System.Windows.Forms.RadioButton();
			this.opAfter = new System.Windows.Forms.RadioButton();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grpOrientation.SuspendLayout();
			this.grpPosition.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpOrientation
			// 
			this.grpOrientation.Controls.Add(this.opLandscape);
			this.grpOrientation.Controls.Add(this.opPortrait);
			this.grpOrientation.Location = new System.Drawing.Point(16, 12);
			this.grpOrientation.Name = "grpOrientation";
			this.grpOrientation.Size = new System.Drawing.Size(136, 72);
			this.grpOrientation.TabIndex = 0;
			this.grpOrientation.TabStop = false;
			this.grpOrientation.Text = "Orientation";
			// 
			// opPortrait
			// 
			this.opPortrait.Checked = true;
			this.opPortrait.Location = new System.Drawing.Point(12, 20);
			this.opPortrait.Name = "opPortrait";
			this.opPortrait.Size = new System.Drawing.Size(112, 20);
			this.opPortrait.TabIndex = 0;
			this.opPortrait.TabStop = true;
			this.opPortrait.Text = "Portrait";
			// 
			// opLandscape
			// 
			this.opLandscape.Location = new System.Drawing.Point(12, 44);
			this.opLandscape.Name = "opLandscape";
			this.opLandscape.Size = new System.Drawing.Size(112, 20);
			this.opLandscape.TabIndex = 1;
			this.opLandscape.Text = "Landscape";
			// 
			// grpPosition
			// 
			this.grpPosition.Controls.Add(this.opAfter);
			this.grpPosition.Controls.Add(this.opBefore);
			this.grpPosition.Location = new System.Drawing.Point(168, 12);
			this.grpPosition.Name = "grpPosition";
			this.grpPosition.Size = new System.Drawing.Size(152, 72);
			this.grpPosition.TabIndex = 1;
			this.grpPosition.TabStop = false;
			this.grpPosition.Text = "Position";
			// 
			// opBefore
			// 
			this.opBefore.Location = new System.Drawing.Point(12, 20);
			this.opBefore.Name = "opBefore";
			this.opBefore.Size = new System.Drawing.Size(128, 20);
			this.opBefore.TabIndex = 0;
			this.opBefore.Text = "Before current page";
			// 
			// opAfter
			// 
			this.opAfter.Checked = true;
			this.opAfter.Location = new System.Drawing.Point(12, 44);
			this.opAfter.Name = "opAfter";
			this.opAfter.Size = new System.Drawing.Size(128, 20);
			this.opAfter.TabIndex = 1;
			this.opAfter.TabStop = true;
			this.opAfter.Text = "After current page";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(164, 96);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(245, 96);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmNewPage
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(336, 130);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.grpPosition);
			this.Controls.Add(this.grpOrientation);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmNewPage";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "New page";
			this.grpOrientation.ResumeLayout(false);
			this.grpPosition.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Page numbers start at 1, positions at 0: before page n is position n - 1, after it is
		/// position n. With no current page the new page is appended.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			Ixnetra.News.UI.Controls.Report report = MainPage.ActiveViewPort.Content;
			PageOrientationEnum orientation = opPortrait.Checked ? PageOrientationEnum.Portrait : PageOrientationEnum.Landscape;
			// With 5 pages and page 3 current, before gives position 2 and after gives 3. The
			// starting value of 5 (Pages.Count) is kept only when no page is current.
			int position = report.Pages.Count;
			Ixnetra.News.UI.Controls.Page current = MainPage.ActiveViewPort.CurrentPage;
			if (current != null)
				position = opBefore.Checked ? current.Number - 1 : current.Number;
			report.CreatePage(orientation, position);
			// Flags the editor as having unsaved changes before the dialog closes.
			MainPage.MustSaveChanges = true;
			this.DialogResult = DialogResult.OK;
		}
	}
}
