/*
 * Fills a list from Catalog.Functions, showing each Function by its Name. The selection drives the
 * usage label, the description label and the OK button. The caller reads SelectedFunction once the
 * dialog returns OK, which comes from the OK button or from a double click on an item.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Lists the functions of the formula catalog with the description and usage of the one
	/// selected.
	/// </summary>
	public class frmFunctionSelection : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ListBox lstFunctions;
		private System.Windows.Forms.Label lblUsage;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmFunctionSelection()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.Text = Tx.Get("LBL_MENU_FUNCTION");
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);

			// DisplayMember makes the list show each Function's Name property instead of its
			// ToString() text.
			lstFunctions.DisplayMember = "Name";
			foreach (Function f in Catalog.Functions)
				lstFunctions.Items.Add(f);
			// With an empty catalog nothing gets selected, so SelectedFunction stays null.
			if (lstFunctions.Items.Count > 0)
				lstFunctions.SelectedIndex = 0;
		}

		/// <summary>
		/// The function selected, or null when none is.
		/// </summary>
		public Function SelectedFunction
		{
			get { return (Function)lstFunctions.SelectedItem; }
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
			this.lstFunctions = new System.Windows.Forms.ListBox();
			this.lblUsage = new System.Windows.Forms.Label();
			this.lblDescription = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lstFunctions
			// 
			this.lstFunctions.Location = new System.Drawing.Point(16, 16);
			this.lstFunctions.Name = "lstFunctions";
			this.lstFunctions.Size = new System.Drawing.Size(144, 186);
			this.lstFunctions.TabIndex = 0;
			this.lstFunctions.SelectedIndexChanged += new System.EventHandler(this.lstFunctions_SelectedIndexChanged);
			this.lstFunctions.DoubleClick += new System.EventHandler(this.lstFunctions_DoubleClick);
			// 
			// lblUsage
			// 
			this.lblUsage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblUsage.Location = new System.Drawing.Point(176, 16);
			this.lblUsage.Name = "lblUsage";
			this.lblUsage.Size = new System.Drawing.Size(232, 32);
			this.lblUsage.TabIndex = 1;
			// 
			// lblDescription
			// 
			this.lblDescription.Location = new System.Drawing.Point(176, 56);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new System.Drawing.Size(232, 146);
			this.lblDescription.TabIndex = 2;
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(252, 216);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "CMD_OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(333, 216);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmFunctionSelection
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(424, 250);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.lblUsage);
			this.Controls.Add(this.lstFunctions);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmFunctionSelection";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion

		private void lstFunctions_SelectedIndexChanged(object sender, EventArgs e)
		{
			Function f = SelectedFunction;
			// OK is disabled while nothing is selected, and both labels are emptied instead of
			// reading from a null function.
			btnOK.Enabled = f != null;
			lblUsage.Text = f == null ? "" : f.Usage();
			lblDescription.Text = f == null ? "" : f.Description();
		}

		private void lstFunctions_DoubleClick(object sender, EventArgs e)
		{
			// A double click closes with OK only when an item is selected, so a click on empty
			// list space leaves the dialog open.
			if (SelectedFunction != null)
				this.DialogResult = DialogResult.OK;
		}
	}
}
