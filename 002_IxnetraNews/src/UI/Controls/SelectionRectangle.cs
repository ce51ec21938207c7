/*
 * Draws one hatched strip of the selection grip and turns mouse presses on it into drag actions
 * for the report view. Its three 7-pixel handles get cursors from the orientation, and
 * Circ_MouseDown later reads that cursor back to choose the resize kind. SelectionView places the
 * strip with SmartMove and sizes it through CanvasSize. Drags start only when the report content
 * uses the Custom layout.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;


namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// One hatched border of the selection grip, with its resize handles.
	/// </summary>
	internal class SelectionRectangle : UserControl
	{
		// rectangle width
		private const int RectWidth = 7;

		// parent/children
		public SelectionView SelectionView = null;

		// tlr components
        private PictureBox leftCirc;
        private PictureBox midCirc;
        private PictureBox rightCirc;

		// orientation
		public RectangleOrientationEnum Orientation = RectangleOrientationEnum.LANDSCAPE_TOP;

		private System.ComponentModel.Container components = null;

		// constructor
		public SelectionRectangle(SelectionView selectionView , RectangleOrientationEnum rectOrientation)
		{
			// init tlr
			InitializeComponent();

			// load circles
			leftCirc.Image = new Bitmap(typeof(Ixnetra.News.Client.ResourceLoader), "Ixnetra.News.UI.Resources.Circle.bmp");
			midCirc.Image = leftCirc.Image;
			rightCirc.Image = leftCirc.Image;

			// orientation
			Orientation = rectOrientation;
			SelectionView = selectionView;
			// The top strip's end handles get the top-left and top-right diagonals, and the bottom
			// strip swaps them. Portrait strips set only the middle cursor, because CanvasSize
			// parks their end handles outside the strip.
			switch (rectOrientation)
			{
				case RectangleOrientationEnum.LANDSCAPE_TOP:
					midCirc.Cursor = Cursors.SizeNS;
					leftCirc.Cursor = Cursors.SizeNWSE;
					rightCirc.Cursor = Cursors.SizeNESW;
					break;
				default:
					midCirc.Cursor = Cursors.SizeWE;
					break;
				case RectangleOrientationEnum.LANDSCAPE_BOTTOM:
					midCirc.Cursor = Cursors.SizeNS;
					leftCirc.Cursor = Cursors.SizeNESW;
					rightCirc.Cursor = Cursors.SizeNWSE;
					break;
			}
		}

		// orientation
		public int CanvasSize
		{
			get
			{
				// Landscape strips extend RectWidth past each end so that they cover the corners.
				if (Orientation != RectangleOrientationEnum.PORTRAIT)
					return Width - RectWidth * 2;
				else
					return Height;
			}
			set
			{
				if (Orientation != RectangleOrientationEnum.PORTRAIT)
				{
					// For example, a value of 100 gives a 114 by 7 strip, with the middle handle
					// at 7 + 50 - 3 = 54 and the right handle at 114 - 7 = 107.
					Size = new Size(value + RectWidth * 2, RectWidth);
					midCirc.Left = RectWidth + value / 2 - (midCirc.Width / 2);
					rightCirc.Left = Width - rightCirc.Width;
				}
				else
				{
					// The end handles are moved to a negative Left, outside the 7-pixel strip. A
					// value of 80 puts the middle handle at Top 40 - 3 = 37.
					leftCirc.Left = -leftCirc.Width;
					rightCirc.Left = -rightCirc.Width;
					midCirc.Top = value / 2 - (midCirc.Height / 2);
					Size = new Size(RectWidth, value);
				}
			}
		}

		// orientation
		public int CanvasWidth
		{
			get
			{
				return RectWidth;
			}
		}

		/// <summary>
		/// cleaning up
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// moves the rectangle only when its location really changes
		/// </summary>
		public void SmartMove(Point pt)
		{
			if (pt.X != Left || pt.Y != Top)
				Location = pt;
		}
		
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            leftCirc = new PictureBox();
            midCirc = new PictureBox();
            rightCirc = new PictureBox();
            SuspendLayout();
            // 
            // leftCirc
            // 
            leftCirc.Location = new Point(0, 0);
            leftCirc.Name = "leftCirc";
            leftCirc.Size = new Size(7, 7);
            leftCirc.TabIndex = 0;
            leftCirc.TabStop = false;
            // 
            // midCirc
            // 
            midCirc.Location = new Point(0, 0);
            midCirc.Name = "midCirc";
            midCirc.Size = new Size(7, 7);
            midCirc.TabIndex = 1;
            midCirc.TabStop = false;
            // 
            // rightCirc
            // 
            rightCirc.Location = new Point(137, 0);
            rightCirc.Name = "rightCirc";
            rightCirc.Size = new Size(7, 7);
            rightCirc.TabIndex = 2;
            rightCirc.TabStop = false;
            // 
            // SelectionRectangle
            // 
            BackColor = SystemColors.Menu;
            Controls.Add(rightCirc);
            Controls.Add(midCirc);
            Controls.Add(leftCirc);
            Cursor = Cursors.SizeAll;
            Name = "SelectionRectangle";
            Size = new Size(264, 56);
            leftCirc.MouseDown += new MouseEventHandler(Circ_MouseDown);
            rightCirc.MouseDown += new MouseEventHandler(Circ_MouseDown);
            midCirc.MouseDown += new MouseEventHandler(Circ_MouseDown);
            ResumeLayout(false);
		}
		#endregion

		protected override void OnMouseDown(MouseEventArgs e)
		{
			// layout
			if (SelectionView._ContentView.ReportView.Content.Layout != Ixnetra.News.UI.Controls.Layout.Custom)
				return;
			Point globalPt = PointToScreen(new Point(e.X, e.Y));
			MouseAction Action = new MouseAction(MouseActionTypeEnum.Move);
			Action.StartPoint = globalPt;

			// drag start
			Action.StartDrag(e.Button, SelectionView._ContentView.ReportView);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			
			// right click
			if (e.Button == MouseButtons.Right)
				SelectionView._ContentView.ReportView.OnSelectionRightClick(this, e);
		}

		protected override void OnPaint(PaintEventArgs pevent)
		{
			// colors
			Color secondColor = Color.White;
			Color firstColor = Color.Black;

			// brush
			Graphics gr = pevent.Graphics;
			System.Drawing.Drawing2D.HatchBrush hb = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LightUpwardDiagonal, firstColor, secondColor);
		
			// start origin
			Point origin = PointToClient(new Point(0, 0));
			// Anchoring the hatch to the screen origin, expressed in client coordinates, keeps the
			// pattern continuous across all four strips wherever they sit.
			gr.RenderingOrigin = origin;

			// paint
			gr.FillRectangle(hb, ClientRectangle);
		}

		private void Circ_MouseDown(object sender, MouseEventArgs e)
		{
			// layout
			if (SelectionView._ContentView.ReportView.Content.Layout != Ixnetra.News.UI.Controls.Layout.Custom)
				return;
			
			// corners
			Point globalPt;
			Control _Sender = (Control)sender;
			globalPt = _Sender.PointToScreen(new Point(e.X, e.Y));

			// mouse action
			MouseAction Action = null;
			// The constructor's cursor decides the action: SizeNS gives ResizeV, SizeWE gives
			// ResizeH, and either diagonal gives a two-way Resize.
			if (_Sender.Cursor == Cursors.SizeNS)
				Action = new MouseAction(MouseActionTypeEnum.ResizeV);
			else if (_Sender.Cursor == Cursors.SizeWE)
				Action = new MouseAction(MouseActionTypeEnum.ResizeH);
			else if (_Sender.Cursor == Cursors.SizeNESW || _Sender.Cursor == Cursors.SizeNWSE)
				Action = new MouseAction(MouseActionTypeEnum.Resize);
			
			// top left resizing
			bool top = false;
			bool left = false;
			// Only the top strip lies above the content view. The left flag needs a strip starting
			// left of the view and a handle at Left 0, which holds for the top and bottom strips'
			// left handles and the left strip's middle handle.
			if (Top < SelectionView._ContentView.Top)
				top = true;
			if (Left < SelectionView._ContentView.Left && _Sender.Left == 0)
				left = true;

			// corners
			if (left)
			{
				if (top)
					Action.Corner = MouseActionCornerEnum.TopLeft;
			}
			if (!left)
			{
				if (top)
					Action.Corner = MouseActionCornerEnum.TopRight;
			}
			// For example, the bottom strip's right handle sets neither flag and so gives
			// BottomRight. The top strip's middle handle gives TopRight, but under ResizeV only
			// its vertical half is applied.
			if (!left && !top)
				Action.Corner = MouseActionCornerEnum.BottomRight;
			if (left && !top)
				Action.Corner = MouseActionCornerEnum.BottomLeft;

			// drag start
			Action.StartPoint = globalPt;
			// The content view's width and height scale the mouse delta in
			// SelectionResizeCalc.CalculateTargetRect.
			Action.Control = SelectionView._ContentView;
			Action.StartDrag(e.Button, SelectionView._ContentView.ReportView);
		}
	}
}
