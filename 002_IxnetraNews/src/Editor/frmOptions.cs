/*
 * A modal dialog that picks the measurement unit. On OK, the chosen unit is first sent to the
 * remote UserOptions.SetOption rule under "/Page". Only after that call succeeds is it copied into
 * app.UserSettings and the dialog closed with OK. The caller must set app and would normally
 * preselect cboUnits before showing the dialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// The user's options: the measurement unit of rulers and page setup (centimetres first,
	/// inches second). OK applies it and stores it with the user's options on the service.
	/// </summary>
	public class frmOptions : System.Windows.Forms.Form
	{
		/// <summary>
		/// Must be assigned before OK is pressed, because btnOK_Click writes the unit into
		/// app.UserSettings.
		/// </summary>
		public ApplicationEditor app;
		private System.Windows.Forms.Label lblUnits;
		public System.Windows.Forms.ComboBox cboUnits;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmOptions()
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
			this.lblUnits = new System.Windows.Forms.Label();
			this.cboUnits = new System.Windows.Forms.ComboBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblUnits
			// 
			this.lblUnits.Location = new System.Drawing.Point(16, 20);
			this.lblUnits.Name = "lblUnits";
			this.lblUnits.Size = new System.Drawing.Size(80, 16);
			this.lblUnits.TabIndex = 0;
			this.lblUnits.Text = "Units";
			// 
			// cboUnits
			// 
			this.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboUnits.Items.AddRange(new object[] {
														  "Centimeters",
														  "Inches"});
			this.cboUnits.Location = new System.Drawing.Point(104, 16);
			this.cboUnits.Name = "cboUnits";
			this.cboUnits.Size = new System.Drawing.Size(136, 21);
			this.cboUnits.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(84, 56);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(165, 56);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmOptions
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(256, 90);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.cboUnits);
			this.Controls.Add(this.lblUnits);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmOptions";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Options";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The unit is stored as its number, which the startup settings read back as the unit.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			// Only index 1 means inches. Any other index, including -1 when nothing is selected,
			// gives centimetres.
			Ixnetra.UI.Controls.Units units = cboUnits.SelectedIndex == 1 ? Ixnetra.UI.Controls.Units.Inches : Ixnetra.UI.Controls.Units.Centimeters;
			try
			{
				// The remote store runs before the local update. If it throws, the error box is
				// shown, app.UserSettings keeps the old unit and the dialog stays open.
				Ixnetra.Remoter.Rules.Call("UserOptions.SetOption", "/Page", "units", (int)units);
				app.UserSettings.Units = units;
				this.DialogResult = DialogResult.OK;
			}
			catch (Exception ex)
			{
				ErrorBox.Show(ex);
			}
		}
	}
}
