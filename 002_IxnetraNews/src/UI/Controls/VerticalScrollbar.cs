using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// A vertical scroll bar with a filler box below it.
	/// </summary>
    public class VerticalScrollbar : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Public so owners can set range and value and handle scrolling directly.
        /// </summary>
        public System.Windows.Forms.VScrollBar vScroll;
        /// <summary>
        /// The docked bottom box fills the corner square that a horizontal bar would leave.
        /// </summary>
        private System.Windows.Forms.PictureBox pictureBox1;

        private System.ComponentModel.Container components = null;

		public VerticalScrollbar()
		{
			InitializeComponent();
        }

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
            this.vScroll = new System.Windows.Forms.VScrollBar();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();

            this.SuspendLayout();

            // vScroll
            this.vScroll.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vScroll.LargeChange = 1;
            this.vScroll.Location = new System.Drawing.Point(0, 0);
            this.vScroll.Maximum = 0;
            this.vScroll.Name = "vScroll";
            this.vScroll.Size = new System.Drawing.Size(16, 134);
            this.vScroll.TabIndex = 2;

            // pictureBox1
            this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pictureBox1.Location = new System.Drawing.Point(0, 134);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(16, 16);
            this.pictureBox1.TabIndex = 3;
            this.pictureBox1.TabStop = false;

            // VerticalScrollbar
            this.Controls.Add(this.vScroll);
            this.Controls.Add(this.pictureBox1);
            this.Name = "VerticalScrollbar";
            this.Size = new System.Drawing.Size(16, 150);

            this.ResumeLayout(false);
		}
		#endregion
	}
}
