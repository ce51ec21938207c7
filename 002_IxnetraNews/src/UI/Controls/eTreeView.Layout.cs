using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixnetra.News.UI.Controls
{
	public partial class eTreeView
	{
		/// <summary>
		/// Width of one indentation level, of the expander box and of the member icon.
		/// </summary>
		private const int LEVEL_WIDTH = 16;

		/// <summary>
		/// Splits a row into its parts, left to right: the expander (indented one step per level),
		/// the icon when images are shown, and the text as wide and high as it measures in the
		/// row's font (bold rows measured bold). Without a Graphics one is made for the
		/// measurement.
		/// </summary>
		private void GetItemRectangles(int ListIndex, String text, out Rectangle expanderRectangle, out Rectangle imageRectangle, out Rectangle textRectangle, Graphics g)
		{
			Rectangle totalRect = GetItemRectangle(ListIndex);
			eTreeViewItem item = this[ListIndex];

			expanderRectangle = new Rectangle(totalRect.X + item.Level * LEVEL_WIDTH, totalRect.Y, LEVEL_WIDTH, LEVEL_WIDTH);
			imageRectangle = new Rectangle(expanderRectangle.Right, totalRect.Y, UseImages ? LEVEL_WIDTH : 0, LEVEL_WIDTH);

			bool ownGraphics = (g == null);
			if (ownGraphics)
				g = CreateGraphics();
			Font font = item.Bold ? new Font(Font, Font.Style | FontStyle.Bold) : Font;
			SizeF size = g.MeasureString(text, font);
			if (item.Bold)
				font.Dispose();
			if (ownGraphics)
				g.Dispose();

			textRectangle = new Rectangle(imageRectangle.Right + 1, totalRect.Y, (int)Math.Ceiling(size.Width) + 2, (int)Math.Ceiling(size.Height));
		}
	}
}
