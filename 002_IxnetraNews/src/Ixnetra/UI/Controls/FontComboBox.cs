using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixnetra.UI.Controls
{
	/// <summary>
	/// Lists the installed font families; with an owner-drawn mode each name is drawn in its own
	/// font.
	/// </summary>
	public class FontComboBox : System.Windows.Forms.ComboBox
	{
		public FontComboBox()
		{
		}

		/// <summary>
		/// Appends the family names in alphabetical order. With clear true the list is emptied
		/// first; otherwise entries already added (such as a blank one) stay in front.
		/// </summary>
		public void Populate(bool clear)
		{
			BeginUpdate();
			try
			{
				if (clear)
					Items.Clear();
				foreach (FontFamily family in FontFamily.Families)
				{
					if (!Items.Contains(family.Name))
						Items.Add(family.Name);
				}
			}
			finally
			{
				EndUpdate();
			}
		}

		protected override void OnMeasureItem(MeasureItemEventArgs e)
		{
			e.ItemHeight = ItemHeight;
			base.OnMeasureItem(e);
		}

		/// <summary>
		/// A family that cannot make a regular font (or the blank entry) is drawn in the control's
		/// font.
		/// </summary>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();
			if (e.Index >= 0 && e.Index < Items.Count)
			{
				string name = Items[e.Index].ToString();
				Font font = null;
				try
				{
					if (name.Length > 0)
						font = new Font(name, Font.Size);
				}
				catch (ArgumentException)
				{
					font = null;
				}
				Color color = (e.State & DrawItemState.Selected) != 0 ? SystemColors.HighlightText : ForeColor;
				using (Brush brush = new SolidBrush(color))
					e.Graphics.DrawString(name, font != null ? font : Font, brush, e.Bounds);
				if (font != null)
					font.Dispose();
			}
			e.DrawFocusRectangle();
			base.OnDrawItem(e);
		}
	}
}
