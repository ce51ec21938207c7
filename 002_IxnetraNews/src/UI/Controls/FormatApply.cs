/*
 * Copies a Format's settings, and those of its Border, Negatives, Zeros and Traffic parts, into
 * the Format already held by a cell's visual properties.
 */
namespace Ixnetra.News.UI.Controls
{
    using System;
    using System.Windows.Forms;
    using Ixnetra.News.UI.Controls;

    public class FormatApply
    {

        public static void Apply(Ixnetra.UI.Controls.Grid.CellVisualProperties cellVisualProperties, Ixnetra.UI.Controls.Format format)
        {
            // A null format leaves the cell's current format untouched; when present, the target
            // Format and its parts are filled in place rather than replaced.
            if (format != null)
            {
                Ixnetra.UI.Controls.Format.CopyFormat(format, cellVisualProperties.Format);
                format.Border.CopyTo(cellVisualProperties.Format.Border);
                format.Negatives.CopyTo(cellVisualProperties.Format.Negatives);
                format.Zeros.CopyTo(cellVisualProperties.Format.Zeros);
                format.Traffic.CopyTo(cellVisualProperties.Format.Traffic);
            }
        }
    }

}
