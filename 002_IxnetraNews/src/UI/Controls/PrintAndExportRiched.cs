using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Renders the text of a rich text box onto a page, a range of characters at a time, the way
	/// a print loop asks for it: the page and margin rectangles come in twips (1440 per inch).
	/// </summary>
	internal class PrintAndExportRiched
	{
		private RichTextBox _richTextBox;

		public PrintAndExportRiched(RichTextBox richTextBox)
		{
			_richTextBox = richTextBox;
		}

		/// <summary>
		/// Draws (or with measureOnly only measures) the characters from charFrom up to charTo
		/// inside the margin rectangle, and returns the index of the first character that did not
		/// fit, so the next page starts there.
		/// </summary>
		public int FormatRange(bool measureOnly, PrintPageEventArgs e, int charFrom, int charTo)
		{
			string text = _richTextBox.Text;
			if (charTo > text.Length)
				charTo = text.Length;
			if (charFrom >= charTo)
				return charTo;

			Graphics g = e.Graphics;
			Rectangle area = e.MarginBounds;
			RectangleF layout = new RectangleF(
				area.Left * g.DpiX / 1440f, area.Top * g.DpiY / 1440f,
				area.Width * g.DpiX / 1440f, area.Height * g.DpiY / 1440f);

			string part = text.Substring(charFrom, charTo - charFrom);
			// The rectangles are in the device's own coordinates, as a rich edit control prints a
			// range on a device context: the Graphics' transform is left out while drawing. The
			// format is a fresh one: GenericDefault is shared, and the buttons centre it.
			System.Drawing.Drawing2D.Matrix transform = g.Transform;
			g.ResetTransform();
			using (StringFormat format = new StringFormat())
			{
				format.Trimming = StringTrimming.Word;
				int charsFitted, linesFilled;
				g.MeasureString(part, _richTextBox.Font, layout.Size, format, out charsFitted, out linesFilled);
				if (!measureOnly && charsFitted > 0)
				{
					using (Brush brush = new SolidBrush(_richTextBox.ForeColor))
						g.DrawString(part.Substring(0, charsFitted), _richTextBox.Font, brush, layout, format);
				}
				g.Transform = transform;
				return charFrom + charsFitted;
			}
		}

		/// <summary>
		/// Ends a print run; nothing is held between ranges.
		/// </summary>
		public void FormatRangeDone()
		{
		}
	}
}
