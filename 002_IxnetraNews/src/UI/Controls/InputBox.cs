/*
 * A modal one-line text prompt, used through the static Show. Show builds the dialog, fills the
 * title, description and label from tag translations, and preloads the default text. OK and Cancel
 * close the dialog through their DialogResult values with no check on the text. On OK the trimmed
 * entry is returned; a cancel and an empty entry both give the caller an empty string.
 */
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Resources;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Asks for one line of text. The title, description and field label are label tags.
	/// </summary>
	public class InputBox : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Label lblValue;
		private System.Windows.Forms.TextBox txtValue;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public InputBox()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
		}

		/// <summary>
		/// Returns the trimmed text entered, or an empty string when the dialog is cancelled.
		/// </summary>
		public static string Show(string TitleTag, string DescriptionTag, string LabelTag, string DefaultValue)
		{
			// The form is disposed when the using block ends, so the text must be read inside the
			// block, as the return below does.
			using (InputBox f = new InputBox())
			{
				f.Text = Tx.Get(TitleTag);
				f.lblDescription.Text = Tx.Get(DescriptionTag);
				f.lblValue.Text = Tx.Get(LabelTag);
				// The default is shown untrimmed, but the result is trimmed, so an unchanged "
				// abc " comes back as "abc".
				f.txtValue.Text = DefaultValue;
				if (f.ShowDialog() != DialogResult.OK)
					return "";
				return f.txtValue.Text.Trim();
			}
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
			this.lblDescription = new System.Windows.Forms.Label();
			this.lblValue = new System.Windows.Forms.Label();
			this.txtValue = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblDescription
			// 
			this.lblDescription.Location = new System.Drawing.Point(16, 12);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new System.Drawing.Size(304, 32);
			this.lblDescription.TabIndex = 0;
			// 
			// lblValue
			// 
			this.lblValue.Location = new System.Drawing.Point(16, 56);
			this.lblValue.Name = "lblValue";
			this.lblValue.Size = new System.Drawing.Size(80, 16);
			this.lblValue.TabIndex = 1;
			// 
			// txtValue
			// 
			this.txtValue.Location = new System.Drawing.Point(104, 52);
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(216, 20);
			this.txtValue.TabIndex = 2;
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(164, 88);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "CMD_OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(245, 88);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// InputBox
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(336, 122);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtValue);
			this.Controls.Add(this.lblValue);
			this.Controls.Add(this.lblDescription);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InputBox";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion
	}
}
