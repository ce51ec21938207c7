using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.Resources;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Asks the user and password for a cube whose server refused the stored ones; OK saves them
	/// on the service for that cube.
	/// </summary>
	public class frmCredentials : System.Windows.Forms.Form
	{
		public System.Windows.Forms.Label errMessage;
		private System.Windows.Forms.Label lblCube;
		private System.Windows.Forms.Label lblUser;
		private System.Windows.Forms.Label lblPassword;
		private System.Windows.Forms.TextBox txtUser;
		private System.Windows.Forms.TextBox txtPassword;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private OlapCube _cube;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmCredentials(OlapCube cube)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			_cube = cube;
			this.Icon = Constants.NewsIcon;
			this.lblCube.Text = cube.GetFullId();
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
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.errMessage = new System.Windows.Forms.Label();
			this.lblCube = new System.Windows.Forms.Label();
			this.lblUser = new System.Windows.Forms.Label();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtUser = new System.Windows.Forms.TextBox();
			this.txtPassword = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// errMessage
			// 
			this.errMessage.Location = new System.Drawing.Point(16, 12);
			this.errMessage.Name = "errMessage";
			this.errMessage.Size = new System.Drawing.Size(304, 32);
			this.errMessage.TabIndex = 0;
			// 
			// lblCube
			// 
			this.lblCube.Location = new System.Drawing.Point(16, 48);
			this.lblCube.Name = "lblCube";
			this.lblCube.Size = new System.Drawing.Size(304, 16);
			this.lblCube.TabIndex = 1;
			// 
			// lblUser
			// 
			this.lblUser.Location = new System.Drawing.Point(16, 76);
			this.lblUser.Name = "lblUser";
			this.lblUser.Size = new System.Drawing.Size(80, 16);
			this.lblUser.TabIndex = 2;
			this.lblUser.Text = "User";
			// 
			// txtUser
			// 
			this.txtUser.Location = new System.Drawing.Point(104, 72);
			this.txtUser.Name = "txtUser";
			this.txtUser.Size = new System.Drawing.Size(216, 20);
			this.txtUser.TabIndex = 3;
			// 
			// lblPassword
			// 
			this.lblPassword.Location = new System.Drawing.Point(16, 104);
			this.lblPassword.Name = "lblPassword";
			this.lblPassword.Size = new System.Drawing.Size(80, 16);
			this.lblPassword.TabIndex = 4;
			this.lblPassword.Text = "Password";
			// 
			// txtPassword
			// 
			this.txtPassword.Location = new System.Drawing.Point(104, 100);
			this.txtPassword.Name = "txtPassword";
			this.txtPassword.PasswordChar = '*';
			this.txtPassword.Size = new System.Drawing.Size(216, 20);
			this.txtPassword.TabIndex = 5;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(164, 136);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(245, 136);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmCredentials
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(336, 170);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtPassword);
			this.Controls.Add(this.lblPassword);
			this.Controls.Add(this.txtUser);
			this.Controls.Add(this.lblUser);
			this.Controls.Add(this.lblCube);
			this.Controls.Add(this.errMessage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmCredentials";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = Constants.APP_NAME;
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The credential is stored for the cube before the dialog closes, so the caller's retry
		/// runs with it; a failure to store is shown and the dialog stays open.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			try
			{
				Ixnetra.Remoter.Rules.Call("UserCredentials.SaveCredential", _cube, txtUser.Text, txtPassword.Text);
				this.DialogResult = DialogResult.OK;
			}
			catch (System.Exception ex)
			{
				Windows.Forms.nMessageBox.Show(ex.Message, Constants.APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}
	}
}
