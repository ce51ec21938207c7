/*
 * Wraps a PushButton whose two texts show a dimension's name and value. The control's height
 * follows BUTTON_HEIGHT scaled by Zoom, and the inner button's clicks are re-raised through this
 * control's own Click event with this control as sender.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Text;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Summary description for DimensionButton.
	/// </summary>
	public class DimensionButton : System.Windows.Forms.UserControl
	{
		#region Controls

		/// <summary>
		/// Unscaled height in pixels; OnResize multiplies it by Zoom.
		/// </summary>
		public static int BUTTON_HEIGHT = 22; 

		private Ixnetra.UI.Controls.PushButton pushButton1;
		private System.Windows.Forms.ImageList imageList1;
		private System.ComponentModel.IContainer components;

		#endregion

		#region Events

		/// <summary>
		/// Hides the inherited Click. It is raised only from the inner button's Click, and only
		/// when there are subscribers.
		/// </summary>
		public event EventHandler Click = null;	
		#endregion

		#region Properties
		public float Zoom 
		{
			get 
			{
				return _zoom;
			}
			// Forwards the zoom to the inner button and calls OnResize so the height is recomputed
			// at once.
			set 
			{
				_zoom = value;
				this.pushButton1.Zoom = value;
				OnResize(new EventArgs());
			}
		}
		public Ixnetra.UI.Controls.PushButton Button 
		{
			get 
			{
				return pushButton1;
			}
		}
		public string DimensionName 
		{
			get 
			{
				return pushButton1.Texto1;
			}
			set 
			{
				pushButton1.Texto1 = value;
			}
		}
		public string DimensionValue 
		{
			get 
			{
				return pushButton1.Texto2;
			}
			set 
			{
				pushButton1.Texto2 = value;
			}
		}

		#endregion

		#region Private Data
		private float _zoom = 1.0f;		
		#endregion
		
		public DimensionButton()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			pushButton1.Click +=new EventHandler(pushButton1_Click);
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DimensionButton));
			this.pushButton1 = new Ixnetra.UI.Controls.PushButton();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// pushButton1
			// 
			this.pushButton1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(202)), ((System.Byte)(202)), ((System.Byte)(202)));
			this.pushButton1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.pushButton1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pushButton1.Font = new System.Drawing.Font("Tahoma", 8.25F);
			this.pushButton1.FontTexto2 = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.pushButton1.Location = new System.Drawing.Point(0, 0);
			this.pushButton1.Name = "pushButton1";
			this.pushButton1.Pushed = false;
			this.pushButton1.Size = new System.Drawing.Size(320, 24);
			this.pushButton1.TabIndex = 0;
			this.pushButton1.Texto1 = "Hola:";
			this.pushButton1.Texto2 = "Que tal ";
			this.pushButton1.Zoom = 1F;
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// DimensionButton
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.Controls.Add(this.pushButton1);
			this.Cursor = System.Windows.Forms.Cursors.Hand;
			this.Name = "DimensionButton";
			this.Size = new System.Drawing.Size(320, 24);
			this.ResumeLayout(false);

		}
		#endregion

		#region Behavior

		protected override void OnResize(EventArgs e)
		{
			// Height is reset on every resize, so callers cannot set it directly. The fraction is
			// truncated: 22 × 1.5 gives 33, and 22 × 0.8 = 17.6 gives 17.
			Height = (int) (BUTTON_HEIGHT * _zoom);
			base.OnResize (e);
		}

		private void pushButton1_Click(object sender, EventArgs e)
		{
			if(Click != null) 
			{
				// Repaints before notifying subscribers.
				Invalidate();
				Click(this, e);
			}
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			// Anti-aliased, grid-fitted text for everything drawn by the base paint.
			e.Graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
			base.OnPaint (e);
		}
		#endregion



	}
}
