using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Summary description for HorizontalScrollbar.
	/// </summary>
	public class HorizontalScrollbar : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// The scroll bar is added before the picture box. Docking then lays out the picture box's
		/// Left dock first, and the Fill scroll bar takes the remaining width (188 - 48 = 140).
		/// </summary>
		private System.Windows.Forms.PictureBox pictureBox1;
		/// <summary>
		/// The scroll bar starts disabled. Callers enable and configure it through this public
		/// field.
		/// </summary>
		public System.Windows.Forms.HScrollBar hScroll;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public HorizontalScrollbar()
		{
			// This call is required by the Windows.Forms Designer.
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.hScroll = new System.Windows.Forms.HScrollBar();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// hScroll
			// 
			this.hScroll.Dock = System.Windows.Forms.DockStyle.Fill;
			this.hScroll.Enabled = false;
			this.hScroll.Location = new System.Drawing.Point(48, 0);
			this.hScroll.Name = "hScroll";
			this.hScroll.Size = new System.Drawing.Size(140, 16);
			this.hScroll.TabIndex = 0;
			// 
			// pictureBox1
			// 
			this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Left;
			this.pictureBox1.Location = new System.Drawing.Point(0, 0);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(48, 16);
			this.pictureBox1.TabIndex = 1;
			this.pictureBox1.TabStop = false;
			// 
			// HorizontalScrollbar
			// 
			this.Controls.Add(this.hScroll);
			this.Controls.Add(this.pictureBox1);
			this.Name = "HorizontalScrollbar";
			this.Size = new System.Drawing.Size(188, 16);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
