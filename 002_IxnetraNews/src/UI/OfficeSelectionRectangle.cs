/*
 * A panel that draws a separator line and a small drop-down arrow at its right edge, and hides
 * itself once the pointer leaves it. SetVisible pairs visibility with the polling timer, and the
 * timer's Elapsed handler turns both off.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Timers;

using Ixnetra.News.Windows.Forms;

namespace Ixnetra.News.UI
{
	public class OfficeSelectionRectangle : nPanelBordered
	{
		private System.Timers.Timer tChecker = new System.Timers.Timer();
		public bool CancelSeparatorLine = false;

		public OfficeSelectionRectangle()
		{
			// The Timers.Timer keeps its default interval; Elapsed is marshalled to the UI thread.
			tChecker.SynchronizingObject = this;
			tChecker.Elapsed += new ElapsedEventHandler (tChecker_Elapsed);
		}

		public void SetVisible(bool Value)
		{
			this.Visible = Value;
			if(Value)
			{
				tChecker.Enabled = true;
			}
			else
			{
				tChecker.Enabled = false;
			}
		}
		
		
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint (e);

			Color borderColor;
			if(_bottomBorderColor != Color.Empty)
				borderColor = _bottomBorderColor;
			else
				borderColor = Color.Black;

			// CancelSeparatorLine skips the line for one paint only, because the end of OnPaint
			// resets it to false.
			if(!CancelSeparatorLine)
				e.Graphics.DrawLine(new Pen(borderColor), this.Width - 11,1,this.Width - 11,this.Height - 1);

			Pen p = new Pen(Color.Black);
			// The three lines form a downward arrow centred on Middle. With Width 100 and Height
			// 20, they are x 92 to 96 at y 10, x 93 to 95 at y 11, and x 94 from y 10 to 12.
			int Middle = this.Height / 2;
			e.Graphics.DrawLine(p, Width - 8, Middle, Width - 4, Middle);
			e.Graphics.DrawLine(p, Width - 7, Middle + 1, Width - 5, Middle + 1);
			e.Graphics.DrawLine(p, Width - 6, Middle, Width - 6, Middle + 2);

			this.CancelSeparatorLine = false;
		}

		private void tChecker_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			// Hides only when the pointer is outside on both axes; Location is converted to
			// screen coordinates to match MousePosition.
			Point loc = this.Parent == null ? this.Location : this.Parent.PointToScreen(this.Location);
			if(Control.MousePosition.X < loc.X || Control.MousePosition.X > loc.X + this.Width)
			{
				if(Control.MousePosition.Y < loc.Y || Control.MousePosition.Y > loc.Y + this.Height)
				{
					this.Visible = false;
					tChecker.Enabled = false;
				}
			}
		}
	}
}
