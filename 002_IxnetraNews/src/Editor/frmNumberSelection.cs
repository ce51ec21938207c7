/*
 * A fixed-size modal dialog that collects one number as text. Its title and button captions come
 * from Tx.Get. OK closes it with DialogResult.OK only once the trimmed text parses as a
 * floating-point number in the current culture. The caller then reads the value back through
 * Number as a string.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Asks for a number (a constant of a formula, a Top/Bottom count). OK is taken only for text
	/// that reads as a number.
	/// </summary>
	public class frmNumberSelection : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblNumber;
		private System.Windows.Forms.TextBox txtNumber;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmNumberSelection()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.Text = Tx.Get("LBL_MENU_NUMBER");
			// The designer sets the captions to the tags CMD_OK and CMD_CANCEL, so translation
			// must happen after InitializeComponent.
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
		}

		/// <summary>
		/// The text entered, trimmed.
		/// </summary>
		public string Number
		{
			get { return txtNumber.Text.Trim(); }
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
			this.lblNumber = new System.Windows.Forms.Label();
			this.txtNumber = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblNumber
			// 
			this.lblNumber.Location = new System.Drawing.Point(16, 16);
			this.lblNumber.Name = "lblNumber";
			this.lblNumber.Size = new System.Drawing.Size(80, 16);
			this.lblNumber.TabIndex = 0;
			this.lblNumber.Text = "Number";
			// 
			// txtNumber
			// 
			this.txtNumber.Location = new System.Drawing.Point(104, 12);
			this.txtNumber.Name = "txtNumber";
			this.txtNumber.Size = new System.Drawing.Size(136, 20);
			this.txtNumber.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(84, 48);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(165, 48);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmNumberSelection
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(256, 82);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtNumber);
			this.Controls.Add(this.lblNumber);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmNumberSelection";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion

		private void btnOK_Click(object sender, EventArgs e)
		{
			double value;
			// NumberStyles.Float allows a sign, a decimal point and an exponent, but no thousands
			// separator, so "2.5e3" passes and "1,000" fails in an English culture. The parsed
			// value is thrown away, so callers parse Number again.
			if (!double.TryParse(Number, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out value))
			{
				// On failure DialogResult stays unset, so the dialog remains open, and the whole
				// text is selected so that typing replaces it.
				txtNumber.Focus();
				txtNumber.SelectAll();
				return;
			}
			this.DialogResult = DialogResult.OK;
		}
	}
}
