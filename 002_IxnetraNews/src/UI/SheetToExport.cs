using System;

namespace Ixnetra.News.UI
{
    /// <summary>
    /// a single worksheet to export.
    /// </summary>
    [Serializable]
    public class SheetToExport
    {
        /// <summary>
        /// the cells of the worksheet.
        /// </summary>
        public CellToExport[][] Cells;
        /// <summary>
        /// the name.
        /// </summary>
        public string Name = "";

        /// <summary>
        /// Construsts a worksheet to export.
        /// </summary>
        public SheetToExport()
        {
        }

        /// <summary>
        /// Construsts a worksheet to export.
        /// </summary>
        public SheetToExport(string name)
        {
            // Name defaults to an empty string when the parameterless constructor is used; Cells
            // stays null until assigned.
            this.Name = name;
        }
    }
}
