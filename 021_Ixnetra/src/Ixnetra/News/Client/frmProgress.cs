using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Ixnetra.News.Client
{
	/// <summary>
	/// Summary description for frmProgress.
	/// </summary>
	internal class frmProgress : System.Windows.Forms.Form
	{
		public System.Windows.Forms.ProgressBar progressBar1;
		public System.Windows.Forms.TextBox lblText;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmProgress()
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
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.lblText = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new System.Drawing.Point(16, 40);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new System.Drawing.Size(304, 23);
			this.progressBar1.TabIndex = 0;
			// 
			// lblText
			// 
			this.lblText.BackColor = System.Drawing.SystemColors.Control;
			this.lblText.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.lblText.Location = new System.Drawing.Point(13, 16);
			this.lblText.Name = "lblText";
			this.lblText.ReadOnly = true;
			this.lblText.Size = new System.Drawing.Size(304, 13);
			this.lblText.TabIndex = 2;
			this.lblText.TabStop = false;
			this.lblText.Text = " textBox1";
			// 
			// frmProgress
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(336, 77);
			this.Controls.Add(this.lblText);
			this.Controls.Add(this.progressBar1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmProgress";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "NEWS";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
