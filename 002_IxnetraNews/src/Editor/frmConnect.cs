/*
 * Lets the user edit the server address kept in AppSettings. The box starts with the stored value,
 * and OK trims the entry and stores it unless it is empty. Cancel closes through its own
 * DialogResult and stores nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;
using Ixnetra.Remoter.Interception;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Shows the address of the service the editor calls; OK points every later call at the
	/// address entered.
	/// </summary>
	public class frmConnect : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblServer;
		private System.Windows.Forms.TextBox txtServer;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmConnect()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			// The designer sets these texts to keys such as CMD_OK, and Tx.Get swaps each key for
			// the text that is shown.
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
			this.txtServer.Text = AppSettings.GetHttpServer();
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
			this.lblServer = new System.Windows.Forms.Label();
			this.txtServer = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblServer
			// 
			this.lblServer.Location = new System.Drawing.Point(16, 20);
			this.lblServer.Name = "lblServer";
			this.lblServer.Size = new System.Drawing.Size(80, 16);
			this.lblServer.TabIndex = 0;
			this.lblServer.Text = "Server";
			// 
			// txtServer
			// 
			this.txtServer.Location = new System.Drawing.Point(104, 16);
			this.txtServer.Name = "txtServer";
			this.txtServer.Size = new System.Drawing.Size(296, 20);
			this.txtServer.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(244, 56);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(325, 56);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmConnect
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(416, 90);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtServer);
			this.Controls.Add(this.lblServer);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmConnect";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = Constants.APP_NAME;
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// An empty address is not taken.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			// btnOK has no DialogResult of its own, so the dialog stays open until this handler
			// sets one. A blank entry keeps it open and puts focus back in the box.
			string server = txtServer.Text.Trim();
			if (server.Length == 0)
			{
				txtServer.Focus();
				return;
			}
			AppSettings.SetHttpServer(server);
			this.DialogResult = DialogResult.OK;
		}
	}
}
