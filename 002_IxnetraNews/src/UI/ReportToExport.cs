using System;
using System.Collections;

namespace Ixnetra.News.UI
{
    /// <summary>
    /// Represents a report to export, each report is a workbook, and contains one or more sheets
    /// </summary>
    [Serializable]
    public class ReportToExport
    {
        /// <summary>
        /// The report name
        /// </summary>
        public string Name = "";
        /// <summary>
        /// Determines if we can have multiple sheets with the same names
        /// </summary>
        public bool CanRepeatSheetNames = false;
        /// <summary>
        /// The collection of sheets in this report/workbook
        /// </summary>
        public ArrayList Sheets = new ArrayList();
        /// <summary>
        /// Constructor
        /// </summary>
        public ReportToExport()
        { }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="name">Initializes the <see cref="Name"/> property</param>
        public ReportToExport(string name)
        {
            Name = name;
        }
        /// <summary>
        /// Adds a new sheet to the document of the specified name.
        /// </summary>
        /// <param name="name">The name of the new sheet.</param>
        /// <returns>The <see cref="SheetToExport"/> object added to the document.</returns>
        public SheetToExport AddSheet(string name)
        {
            SheetToExport sheet = new SheetToExport(name);
            return AddSheet(sheet);
        }
        /// <summary>
        /// Adds a new sheet to the document of the specified name.
        /// </summary>
        /// <param name="sheet">The sheet.</param>
        /// <returns>The specified sheet</returns>
        public SheetToExport AddSheet(SheetToExport sheet)
        {
            // The name is rewritten before the sheet joins Sheets, so the sheet never collides
            // with itself during the uniqueness check.
            sheet.Name = GetAvailableName(sheet.Name);
            Sheets.Add(sheet);
            return sheet;
        }
        /// <summary>
        /// Removes the specified worksheet from the collection.
        /// </summary>
        /// <param name="name">The worksheet name</param>
        public void RemoveSheet(string name)
        {
            // Walks backwards because RemoveSheet(sheet) shrinks Sheets, and every sheet with a
            // matching name is removed, not just the first.
            for (int i = Sheets.Count - 1; i >= 0; i--)
            {
                SheetToExport sp = (SheetToExport)Sheets[i];
                if (sp.Name == name)
                {
                    RemoveSheet(sp);
                }
            }
        }
        /// <summary>
        /// Removes the specified worksheet from the collection.
        /// </summary>
        /// <param name="sheet">The worksheet</param>
        public void RemoveSheet(SheetToExport sheet)
        {
            // Removes only the first entry equal to the sheet; if the sheet is absent, nothing
            // changes.
            Sheets.Remove(sheet);
        }

        /// <summary>
        /// Returns the name unchanged when repeats are allowed. Otherwise it returns the first of
        /// name, name_1, name_2 and so on that no sheet in Sheets currently has.
        /// </summary>
        private string GetAvailableName(string name)
        {
            if (CanRepeatSheetNames) return name;
            string retAvail = name;
            bool retry = true;
            int i = 1;
            while (retry == true)
            {
                retry = false;
                foreach (SheetToExport sheet in Sheets)
                {
                    if (sheet.Name == retAvail)
                    {
                        // Each clash restarts the scan with the next suffix, built from the
                        // requested name rather than the last candidate. If "Data" and "Data_1"
                        // already exist, adding "Data" gives "Data_2".
                        retAvail = name + "_" + i.ToString();
                        i++;
                        retry = true;
                        break;
                    }
                }
            }
            return retAvail;
        }

    }
}
