using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Ixnetra.UI.Controls
{
	/// <summary>
	/// The settings of a RulerControl.
	/// </summary>
	public sealed class Ruler
	{
		private Ruler()
		{
		}

		public enum enumOrientation
		{
			Horizontal,
			Vertical
		}

		public enum enumScaleMode
		{
			Inches,
			Centimeters
		}

		/// <summary>
		/// Which edge the marks grow from.
		/// </summary>
		public enum enumRulerAlignment
		{
			Leading,
			Middle,
			Trailing
		}

		/// <summary>
		/// How the numbers of a vertical ruler are written; a horizontal ruler always writes them
		/// across.
		/// </summary>
		public enum enumNumbersOrientation
		{
			HorizontalAndVerticalFromTopLeft,
			HorizontalAndVerticalFromTopRight
		}
	}
}

namespace Ixnetra.UI.Controls
{
	/// <summary>
	/// A ruler in inches or centimetres at the page zoom: a numbered mark every MajorInterval
	/// units, Divisions marks between them, the middle one longer.
	/// </summary>
	public class RulerControl : System.Windows.Forms.Control
	{
		private Border3DStyle _borderStyle = Border3DStyle.Flat;
		private int _divisionMarkFactor = 5;
		private int _divisions = 10;
		private int _majorInterval = 1;
		private float _middleMarkFactor = 3;
		private Ruler.enumNumbersOrientation _numbersOrientation = Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopLeft;
		private Ruler.enumOrientation _orientation = Ruler.enumOrientation.Horizontal;
		private Ruler.enumRulerAlignment _rulerAlignment = Ruler.enumRulerAlignment.Leading;
		private Ruler.enumScaleMode _scaleMode = Ruler.enumScaleMode.Inches;
		private double _startValue = 0;
		private double _zoomFactor = 1;

		public RulerControl()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.UserPaint, true);
		}

		#region Properties
		public Border3DStyle BorderStyle
		{
			get { return _borderStyle; }
			set { _borderStyle = value; Invalidate(); }
		}

		/// <summary>
		/// A division mark is the ruler's depth divided by this factor.
		/// </summary>
		public int DivisionMarkFactor
		{
			get { return _divisionMarkFactor; }
			set { _divisionMarkFactor = value; Invalidate(); }
		}

		public int Divisions
		{
			get { return _divisions; }
			set { _divisions = value; Invalidate(); }
		}

		public int MajorInterval
		{
			get { return _majorInterval; }
			set { _majorInterval = value; Invalidate(); }
		}

		/// <summary>
		/// The middle mark is the ruler's depth divided by this factor.
		/// </summary>
		public float MiddleMarkFactor
		{
			get { return _middleMarkFactor; }
			set { _middleMarkFactor = value; Invalidate(); }
		}

		public Ruler.enumNumbersOrientation NumbersOrientation
		{
			get { return _numbersOrientation; }
			set { _numbersOrientation = value; Invalidate(); }
		}

		public Ruler.enumOrientation Orientation
		{
			get { return _orientation; }
			set { _orientation = value; Invalidate(); }
		}

		public Ruler.enumRulerAlignment RulerAlignment
		{
			get { return _rulerAlignment; }
			set { _rulerAlignment = value; Invalidate(); }
		}

		public Ruler.enumScaleMode ScaleMode
		{
			get { return _scaleMode; }
			set { _scaleMode = value; Invalidate(); }
		}

		/// <summary>
		/// The value, in scale units, at the ruler's leading edge.
		/// </summary>
		public double StartValue
		{
			get { return _startValue; }
			set { _startValue = value; Invalidate(); }
		}

		public double ZoomFactor
		{
			get { return _zoomFactor; }
			set { _zoomFactor = value; Invalidate(); }
		}
		#endregion

		/// <summary>
		/// Pixels per scale unit at the current zoom: the screen resolution per inch, divided by
		/// 2.54 for centimetres.
		/// </summary>
		private double PixelsPerUnit(Graphics g)
		{
			double dpi = _orientation == Ruler.enumOrientation.Horizontal ? g.DpiX : g.DpiY;
			double perUnit = _scaleMode == Ruler.enumScaleMode.Inches ? dpi : dpi / 2.54;
			return perUnit * _zoomFactor;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			Rectangle bounds = ClientRectangle;
			using (Brush back = new SolidBrush(BackColor))
				g.FillRectangle(back, bounds);

			bool horizontal = _orientation == Ruler.enumOrientation.Horizontal;
			int length = horizontal ? bounds.Width : bounds.Height;
			int depth = horizontal ? bounds.Height : bounds.Width;
			double unit = PixelsPerUnit(g);
			int divisions = _divisions > 0 ? _divisions : 1;
			double step = unit * (_majorInterval > 0 ? _majorInterval : 1) / divisions;

			if (step >= 2 && length > 0)
			{
				using (Pen pen = new Pen(ForeColor))
				using (Brush text = new SolidBrush(ForeColor))
				{
					// The first mark at or after the leading edge, counted in divisions from zero.
					long first = (long)Math.Ceiling(_startValue * unit / step);
					for (long n = first; ; n++)
					{
						int pos = (int)Math.Round(n * step - _startValue * unit);
						if (pos > length)
							break;
						int mark;
						if (n % divisions == 0)
							mark = depth;
						else if (divisions % 2 == 0 && n % (divisions / 2) == 0)
							mark = (int)(depth / (_middleMarkFactor > 0 ? _middleMarkFactor : 1));
						else
							mark = depth / (_divisionMarkFactor > 0 ? _divisionMarkFactor : 1);

						if (n % divisions == 0 && n != 0)
						{
							string label = ((n / divisions) * (_majorInterval > 0 ? _majorInterval : 1)).ToString();
							DrawNumber(g, label, text, pos, depth);
						}
						else if (n % divisions != 0)
						{
							DrawMark(g, pen, pos, mark, depth);
						}
					}
				}
			}
			ControlPaint.DrawBorder3D(g, bounds, _borderStyle);
			base.OnPaint(e);
		}

		private void DrawMark(Graphics g, Pen pen, int pos, int mark, int depth)
		{
			int from;
			if (_rulerAlignment == Ruler.enumRulerAlignment.Leading)
				from = 0;
			else if (_rulerAlignment == Ruler.enumRulerAlignment.Trailing)
				from = depth - mark;
			else
				from = (depth - mark) / 2;
			if (_orientation == Ruler.enumOrientation.Horizontal)
				g.DrawLine(pen, pos, from, pos, from + mark);
			else
				g.DrawLine(pen, from, pos, from + mark, pos);
		}

		/// <summary>
		/// A number is centred on its mark; on a vertical ruler it is turned to read from the top
		/// right or top left as NumbersOrientation says.
		/// </summary>
		private void DrawNumber(Graphics g, string label, Brush brush, int pos, int depth)
		{
			SizeF size = g.MeasureString(label, Font);
			if (_orientation == Ruler.enumOrientation.Horizontal)
			{
				g.DrawString(label, Font, brush, pos - size.Width / 2, (depth - size.Height) / 2);
			}
			else
			{
				System.Drawing.Drawing2D.GraphicsState state = g.Save();
				if (_numbersOrientation == Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopRight)
				{
					g.TranslateTransform((depth + size.Height) / 2, pos - size.Width / 2);
					g.RotateTransform(90);
				}
				else
				{
					g.TranslateTransform((depth - size.Height) / 2, pos + size.Width / 2);
					g.RotateTransform(-90);
				}
				g.DrawString(label, Font, brush, 0, 0);
				g.Restore(state);
			}
		}
	}
}
