using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Summary description for GraphicsContainer.
	/// </summary>
     public class GraphicsContainer : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button button12;

		public GraphicsContainer()
		{
		}

		/// <summary>
		/// The control is added before its position is set. A control that already belongs to
		/// another container is moved here.
		/// </summary>
		public void AddControl (Control ctrl, int x, int y)
		{
			//Add the new control to the Controls collection:
			Controls.Add (ctrl);

			//Set its location using the 'Location' property:
			ctrl.Location = new Point (x, y);
		}

		private void InitializeComponent()
		{ 
			this.button12 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// button12
			// 
			this.button12.Location = new System.Drawing.Point(0, 0);
			this.button12.Name = "button12";
			this.button12.TabIndex = 0;
			this.button12.Text = "adadsasdas";
			this.button12.Click+=new EventHandler(button1_Click);
			// 
			// GraphicsContainer
			// 
			this.Controls.Add(this.button12);
			this.Name = "GraphicsContainer";
			this.Load += new System.EventHandler(this.GraphicsContainer_Load);
			this.ResumeLayout(false);

		}	
	
	//Methods:
	
	public void CreateMetafile()		//Create a metafile
	{
	   this.Text = "create metafile";		
	
	   //Create a graphics object from the window handle:
	   Graphics g = this.CreateGraphics();
	   // The window's device context only serves as the reference device for the metafile's size
	   // and resolution. It is released before drawing, because a Graphics object cannot draw
	   // while its HDC is held.
	   IntPtr hdc = g.GetHdc();
	
	   //Create the metafile using a temporary HDC:
	   System.Drawing.Imaging.Metafile tempMetafile = new System.Drawing.Imaging.Metafile (@"c:\test.emf", hdc);
	
	   //Release resources:
	   g.ReleaseHdc (hdc);
	   g.Dispose();
	
	   //Create a graphics object to draw to the metafile:
	   g = Graphics.FromImage (tempMetafile);
	
	   //Draw some graphics:
	   g.DrawEllipse (Pens.Green, 0, 0, 100, 100);
	
	   // Iterate over the collection and thereby draw each control:
	   PaintEventArgs pe;
	
	   foreach (Control ctrl in Controls) 
	   {
	      // The drawing origin is moved to each control's position in the container, so every control
	      // paints at its place within the metafile.
	      System.Drawing.Drawing2D.GraphicsState state = g.Save();
	      g.TranslateTransform (ctrl.Left, ctrl.Top);
	      pe = new PaintEventArgs (g, new Rectangle (Point.Empty, ctrl.Size));
	      InvokePaint (ctrl, pe);
	      g.Restore (state);
	   }
	
	   //Release the graphics object:
	   g.Dispose();
	   tempMetafile.Dispose();
	}
		private void button1_Click(object sender, System.EventArgs e)
		{
		}

		private void GraphicsContainer_Load(object sender, System.EventArgs e)
		{
		}
		}
}
