/*
 * A control that shows only a one-pixel rectangular frame. On each size change its window region
 * is cut down to four edge strips, so everything inside the frame shows what lies beneath it.
 * Painting draws a solid white outline and then a black outline over it. The black line is dashed
 * unless CreatingNewControl is set.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace Ixnetra.News.UI.Controls
{
	public class SelectionMovingRectangle : Control
	{
		public bool CreatingNewControl = false;
		public SelectionMovingRectangle()
		{
			Region R = new Region();
			Region = R;
		}

		/// <summary>
		/// Create a true transparent region
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath();
			// Strips for the left, top, bottom and right edges. For a 10x5 control, the left strip
			// covers x 0 and y 1 to 3, and the right strip covers x 9 and y 0 to 4.
			path.AddRectangle(new Rectangle(0,1,1,Height-2));
			path.AddRectangle(new Rectangle(1,0,Width-2,1));
			path.AddRectangle(new Rectangle(0,Height-1,Width+1,1));
			path.AddRectangle(new Rectangle(Width-1,0,1,Height));
			System.Drawing.Region R = new Region(path);
			Region = R;
		}

		protected override void OnPaint(PaintEventArgs pe)
		{
			Pen p = new Pen(Color.White);
			p.DashStyle =  System.Drawing.Drawing2D.DashStyle.Solid;
			p.Width = 1;
			pe.Graphics.DrawRectangle(p, 0,0,Width-1,Height-1);

			Pen p2 = new Pen(Color.Black);
			// When this is set, the black line stays solid. Otherwise, 3-pixel dashes with 3-pixel
			// gaps let the white line show through between them.
			if (!CreatingNewControl)
			{
				p2.DashStyle =  System.Drawing.Drawing2D.DashStyle.Custom;
				p2.DashPattern= new float[]{3,3};
			}
			p2.Width = 1;
			pe.Graphics.DrawRectangle(p2, 0,0,Width-1, Height-1);
		}
	}
}
