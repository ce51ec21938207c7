/*
 * A small strip with a 9×9 remove icon. Clicking the icon raises DimensionRemove_Click, passing
 * this control as the only argument so the owner can tell which dimension's strip was used.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Summary description for DimensionTools.
	/// </summary>
	public class DimensionTools : System.Windows.Forms.UserControl
	{
			#region Controls

		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.PictureBox imgRemove;
		private System.ComponentModel.IContainer components;

		#endregion

		#region Events

		/// <summary>
		/// Event signature carrying only the sender, with no EventArgs.
		/// </summary>
		public delegate void VoidEventHandler(object sender);
		
		public event VoidEventHandler MemberSelect_Click = null;	
		public event VoidEventHandler DimensionRemove_Click = null;	

		#endregion
		
		public DimensionTools()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		
		#region Form Dispose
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
		#endregion

		#region Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DimensionTools));
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.imgRemove = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// imgRemove
			// 
			this.imgRemove.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.imgRemove.Cursor = System.Windows.Forms.Cursors.Hand;
			this.imgRemove.Image = ((System.Drawing.Image)(resources.GetObject("imgRemove.Image")));
			this.imgRemove.Location = new System.Drawing.Point(4, 3);
			this.imgRemove.Name = "imgRemove";
			this.imgRemove.Size = new System.Drawing.Size(9, 9);
			this.imgRemove.TabIndex = 2;
			this.imgRemove.TabStop = false;
			this.imgRemove.Click += new System.EventHandler(this.imgRemove_Click);
			// 
			// DimensionTools
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.imgRemove);
			this.Name = "DimensionTools";
			this.Size = new System.Drawing.Size(20, 12);
			this.ResumeLayout(false);

		}
		#endregion

		private void imgMembers_Click(object sender, EventArgs e)
		{
			if(MemberSelect_Click != null) 
			{
				MemberSelect_Click(this);
			}
		}

		/// <summary>
		/// Does nothing when no handler is attached.
		/// </summary>
		private void imgRemove_Click(object sender, EventArgs e)
		{
			if(DimensionRemove_Click != null) 
			{
				DimensionRemove_Click(this);
			}
		}
	}
}
