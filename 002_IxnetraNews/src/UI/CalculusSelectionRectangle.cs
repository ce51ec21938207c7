using System;

namespace Ixnetra.News.UI
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Selection frame drawn on the parent control, with an optional arrow on its right side.
	/// </summary>
	public class CalculusSelectionRectangle : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Polls the mouse position. When the pointer is outside every rectangle in the ring, the
		/// whole ring is hidden and polling stops.
		/// </summary>
		private System.Timers.Timer tChecker = new System.Timers.Timer();
		private CalculusSelectionLine _line1 = new CalculusSelectionLine();
		private CalculusSelectionLine _line3 = new CalculusSelectionLine();
		private CalculusSelectionLine _line4 = new CalculusSelectionLine();
		private CalculusSelectionArrow _arrow = new CalculusSelectionArrow();
		private System.Drawing.Color _color = System.Drawing.Color.Black;
		private string _text;
		private int _start;
		private int _lineWidth = 1;
		private bool _showArrow = true;
		/// <summary>
		/// Next links rectangles into a circular ring. Walks stop on reaching an object with this
		/// Index, so indices must be unique and the ring must close back on itself.
		/// </summary>
		internal CalculusSelectionRectangle Next;
		public int Index;

		public CalculusSelectionRectangle()
		{			
			// The arrow gets all four borders in the selection color, so it reads as the frame's
			// right edge.
			_arrow.TopBorder = true;
			_arrow.BottomBorder = true;
			_arrow.RightBorder = true;
			_arrow.LeftBorder = true;
			this.Visible = false;

			//Set the colors of the arrow
			_arrow.TopBorderColor = _arrow.BottomBorderColor = _arrow.RightBorderColor = _arrow.LeftBorderColor = this.Color;

			tChecker.SynchronizingObject = this;
			tChecker.Elapsed+=new System.Timers.ElapsedEventHandler(tChecker_Elapsed);
		}

		public Color Color
		{
			get { return _color; }
			set { _color = value; }
		}

		public CalculusSelectionArrow Arrow
		{
			get { return _arrow; }
		}

		public string Text
		{
			get { return _text; }
			set { _text = value; }
		}

		public int Start
		{
			get { return _start; }
			set { _start = value; }
		}

		public int End
		{
			// Inclusive index of the last character. With Start 10 and Text "abc", End is 12. A
			// null Text throws.
			get { return Text.Length-1 + _start; }
		}

		public int Length
		{
			get { return Text.Length; }
		}

		public void SetVisible(bool state)
		{
			if (state) Show();
			else Hide();
		}

		// Line width of the borders
		public int LineWidth
		{
			get { return _lineWidth; }
			set { _lineWidth = value; }
		}

		//Return true if the sellection-rectangle is visible.
		//Return false if it's not.
		public bool IsVisible
		{
			// Read from the top line because this control itself stays hidden from construction
			// on.
			get { return _line1.Visible; }
		}

		public bool ShowArrow
		{
			get { return _showArrow; }
			set 
			{
				_showArrow = value;
			}
		}

		// Used in the Show method to only add once the controls
		private void SetControls()
		{
			// Without a parent nothing is added, and Show only sets properties on lines that are
			// not displayed.
			if (this.Parent!=null)
			{
				if (!this.Parent.Controls.Contains(_line1))
				{									
					this.Parent.Controls.Add(_line1);
				}

				if (!this.Parent.Controls.Contains(_line3))
				{					
					this.Parent.Controls.Add(_line3);
				}
					
				if (!this.Parent.Controls.Contains(_line4))
				{					
					this.Parent.Controls.Add(_line4);
				}

				if (!this.Parent.Controls.Contains(_arrow))
				{					
					this.Parent.Controls.Add(_arrow);
				}
			}
		}

		//Paint the selection on the parent control
		public void Show()
		{
			//If not already done the add controls to the parent
			SetControls();
			
			//Setting the test borders
			_line1.Location = new System.Drawing.Point(this.Location.X,this.Location.Y);
			_line1.Width = this.Width;			
			_line1.Height = _lineWidth;
			_line1.BackColor = this.Color;
			_line1.Visible = true;

			// The bottom line sits at Y + Height, so the frame spans Height + LineWidth rows. The
			// arrow height below matches that.
			_line3.Location = new System.Drawing.Point(this.Location.X, this.Location.Y + this.Height);
			_line3.Width = this.Width;			
			_line3.Height = _lineWidth;
			_line3.BackColor = this.Color;
			_line3.Visible = true;

			_line4.Location = new System.Drawing.Point(this.Location.X, this.Location.Y);
			_line4.Width = _lineWidth;			
			_line4.Height = this.Height;
			_line4.BackColor = this.Color;
			_line4.Visible = true;

			if (_showArrow)
			{
				// No right line is drawn. The arrow starts where the top line ends and serves as
				// the right edge.
				_arrow.Location = new System.Drawing.Point(_line1.Right, _line1.Top);
				_arrow.Width	=	11;
				_arrow.Height =	this.Height + _lineWidth;
                _arrow.BackColor = System.Drawing.Color.FromArgb(182, 189, 210);
				_arrow.Visible = true;
			}
			else
			{
				_arrow.Visible = false;
			}
		}

		private void InitializeComponent()
		{
			this.Name = "CalculusSelectionRectangle";
		}

		//Hide this object on the control.
		//It doesn't destroy it nor remove it from its parent.
		public void Hide()
		{			
				_line1.Visible = false;
				_line3.Visible = false;
				_line4.Visible = false;
				_arrow.Visible = false;				
		}

		private void tChecker_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			//Check if you are inside the selection
			if (!IsContained())
			{
				// The do-while runs at least once, so this rectangle is hidden even when Next
				// points to itself.
				CalculusSelectionRectangle obj = this;
				do
				{
					obj.SetVisible(false);
					obj = obj.Next;
				} while (obj.Index != this.Index);
			
				//stop the timer.
				tChecker.Enabled = false;
			}
		}

		private bool IsContained()
		{
			CalculusSelectionRectangle obj = this;
			do
			{
				//Location of the selection on the screen
				Point p = obj.PointToScreen(new Point(0, 0));

				// The bounds are strict, so a pointer exactly on an edge counts as outside.
				if (Control.MousePosition.X > p.X)
				{
					if (Control.MousePosition.X < p.X + obj.Width)
					{
						if (Control.MousePosition.Y > p.Y)
						{ 
							if (Control.MousePosition.Y < p.Y + obj.Height)
							{
								return true;
							}
						}
					}
				}
				obj = obj.Next;
			} while (obj.Index != this.Index);
			return false;
		}
	}

	public class CalculusSelectionLine : System.Windows.Forms.UserControl
	{

		public CalculusSelectionLine()
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
		}

	}

	public class CalculusSelectionArrow : Ixnetra.News.Windows.Forms.nPanelBordered
	{

		public CalculusSelectionArrow()
		{}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			
			//Draw the arrow
            Pen p = new Pen(System.Drawing.Color.Black);
			
			// Draws a small downward mark around the vertical centre, 4 to 8 px from the right
			// edge. At Width 11 it spans x 3 to 7.
			int y = this.Height/2;

			e.Graphics.DrawLine(p, this.Width-8, y, this.Width-4, y);	//One line
			e.Graphics.DrawLine(p, this.Width-7, y+1, this.Width-5, y+1);	//Another
			e.Graphics.DrawLine(p, this.Width-6, y, this.Width-6, y+2);	//Another
		}
				
		protected override void OnMouseHover(EventArgs e)
		{
			base.OnMouseHover (e);
			Cursor.Current = Cursors.Arrow;
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			Cursor.Current = Cursors.Default;
		}

	}
}
