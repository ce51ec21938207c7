/*
 * Rich-text box control whose content is held as a raw RTF string. Setting the content notifies
 * listeners, and export emits that string as a single cell.
 */
using System;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Description résumée de Textbox.
	/// </summary>
    [Serializable]
    [ControlView(typeof(TextboxView))]
    public class Textbox : BaseControl
	{
        /// <summary>
        /// Default content is an empty Arial paragraph.
        /// </summary>
        private string _RTFText = @"{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fswiss\fcharset0 Arial;}}{\*\generator Msftedit 5.41.21.2500;}\viewkind4\uc1\pard\f0\fs18\fs20\par}";

        public string RTFText
        {
            get { return this._RTFText; }
            set
            {
                _RTFText = value;
                // Raised on every assignment, even when the value is unchanged.
                this.RaiseNotify(NotifyEnum.CONTROL_CHANGED);
            }
        }

        #region ExportManager
        public override short Version
        {
            get
            {
                return 100;
            }
        }
        public override CellToExport[][] GetCellsToExport()
        {
            CellToExport cell = new CellToExport();
            cell.IsHeader = false;
            cell.Value = this.RTFText;
            CellToExport[] line = new CellToExport[] {cell};
            // One row holding one non-header cell that carries the raw RTF markup, not plain text.
            return new CellToExport[][] {line};
        }

        public override void RefreshForExport()
        {
        }
        #endregion

	}
}
