/*
 * Drives the editor's File menu: creating, opening, saving and deleting reports kept in personal
 * or common storage through Rules.Call on UserReportStorage or SystemReportStorage, reading and
 * writing .new files, exporting to EMF, text, XLS, MHT and PDF, and printing. Printing goes
 * through DoPrint, which sets up a PrintDocument or PrintDocumentPDF, renders every page to a
 * metafile with GenerateEMFs, and then lets p_QueryPageSettings and p_PrintPage walk the pages
 * through the shared CurrentPage counter. XLS export passes its file name to a separate thread in
 * the static ExportFilename field and signals completion through _exporting, which WaitExport
 * polls. Full names of the form "Common/..." or "Personal/..." are split by
 * GetFileReferenceFromFullFilename into folder, file name and storage kind. Many commands also
 * call Application.Record when the application is recording, and the static UntitledCount is
 * shared by New, Save and GetUntitledName.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.PageLayout;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls.Grid;
using Ixnetra.News.Server.Persistance;
using Ixnetra.Remoter;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Serializing;
using Ixnetra.News;
using Ixnetra.News.Scripting;
using System.Threading;
using Report = Ixnetra.News.UI.Controls.Report;
using SavedReport = Ixnetra.News.Entities.Report;

namespace Ixnetra.News.Editor.Commands
{
    /// <summary>
    /// Holds print state (EMFs, reportViewPrint, CurrentPage), which is reused across print runs,
    /// and export state shared with the export thread; UntitledCount and ExportFilename are static,
    /// so every instance shares them.
    /// </summary>
    public class cmdFile : MenuCommandGroup
    {
        #region Const & var

        /// <summary>
        /// Number used to build default titles; GetUntitledName raises it while a name is taken,
        /// and Save raises it when the saved title equals the label built from the current count,
        /// so a later New gets a fresh number.
        /// </summary>
        private static int UntitledCount = 1;
        private const string AppTitle = "NEWS";

        #endregion

        #region mantenimiento
        public cmdFile(ApplicationEditor app)
            : base(app)
        {
        }
        /// <summary>
        /// Does not change UntitledCount, so two New calls without a save in between both produce
        /// the title built from the same number; the zoom controls are hidden and the caption reset
        /// to AppTitle.
        /// </summary>
        public void New()
        {
            Report rep = new Report();
            rep.Title = Tx.Get("LBL_UNTITLED", UntitledCount.ToString());
            rep.CreatePage();
            this.Application.Bind(rep);

            Application.lblZoom.Visible = false;
            Application.cmbZoom.Visible = false;
            Application.Text = AppTitle;
        }
        /// <summary>
        /// If OriginalTitle is the current untitled label, storage is probed for that name and the
        /// count is raised until the name is free; any other title is returned unchanged. Example:
        /// count 1 with labels 1 and 2 already saved in the folder returns label 3 and leaves
        /// UntitledCount at 3.
        /// </summary>
        private string GetUntitledName(frmFileCommonDialog f, string OriginalTitle)
        {
            string txt = Tx.Get("LBL_UNTITLED", UntitledCount.ToString());
            if (OriginalTitle==txt)
            {
                while (true)
                {
                    string rule;
                    // The folder and its kind are read from the dialog on every pass, so the check
                    // follows what the dialog currently shows.
                    if (f.FolderIsPersonal)
                    {
                        rule = "UserReportStorage";
                    }
                    else
                    {
                        rule = "SystemReportStorage";
                    }

                    // The loop ends only when ExistsReport returns false for the candidate name.
                    if ((bool)Rules.Call(rule + ".ExistsReport", new Object[] { f.Folder, txt }))
                    {
                        UntitledCount++;
                        txt = Tx.Get("LBL_UNTITLED", UntitledCount.ToString());
                        continue;
                    }
                    break;
                }
                return txt;
            }
            else
            {
                return OriginalTitle;
            }
        }
        public void Close()
        {
            Application.CloseReport();
        }
        public void Connect()
        {
            frmConnect frm = new frmConnect();
            frm.ShowDialog();
        }
        public void Disconnect()
        {
            return;
        }
        public void PageSetup()
        {
            return;
        }
        public void Exit()
        {
            this.Application.Exit();
        }
        #endregion

        #region exportacion
        /// <summary>
        /// Passing a null control makes ExportAsImage render page 1 as a whole.
        /// </summary>
        public void ExportMetafile()
        {
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            saveFileDialog1.DefaultExt = "emf";
            saveFileDialog1.DereferenceLinks = true;
            saveFileDialog1.OverwritePrompt = true;
            saveFileDialog1.Filter = "Enhanced metafiles (*.emf)|*.emf";
            if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                return;
            }
            this.ExportAsImage(ExportFormatEnum.EMF,saveFileDialog1.FileName,null);
        }
        /// <summary>
        /// A separate ReportView at zoom 1 in web layout is built over the active content, so the
        /// on-screen view's zoom and layout do not change the output; with a control, the page
        /// holding that control is rendered along with the control.
        /// </summary>
        private void ExportAsImage(ExportFormatEnum format, string filename, BaseControl control)
        {
            ReportView rv = new ReportView(this.Application);
            rv.Zoom = 1.0F;
            rv.ViewStyle = ViewStyleEnum.WebLayout;
            rv.Content = this.Application.ActiveViewPort.Content;
            int pagenum;
            if(control==null)
            {
                pagenum=1;
            }
            else
            {
                pagenum = control.Page.Number;
            }
            rv.SaveToImage(format, filename, pagenum, control);
        }
        /// <summary>
        /// TXT goes to the text export of the active pivot table; every other format renders that
        /// pivot table through ExportAsImage.
        /// </summary>
        public void ExportTable(ExportFormatEnum format,string filename)
        {
            if (format == ExportFormatEnum.TXT)
            {
                this.ExportTableText(filename);
                return;
            }
            this.ExportAsImage(format, filename, this.Application.ActiveViewPort.ReportView.Content.ActivePivotTable);
        }
        public void ExportText(string filename)
        {
            this.Application.ActiveViewPort.ReportView.ExportText(filename);
        }
        /// <summary>
        /// Exports only the active pivot table, unlike ExportText, which exports the whole view.
        /// </summary>
        public void ExportTableText(string filename)
        {
            PivotTable table = this.Application.ActiveViewPort.Content.ActivePivotTable;
            this.Application.ActiveViewPort.ReportView.ExportText(table, filename);
        }
        #endregion
        #region Print

        /// <summary>
        /// Set by Open from the loaded report's parent folder id; it stays Guid.Empty until a
        /// report is opened from storage.
        /// </summary>
        internal System.Guid currentFolderID = System.Guid.Empty;
        /// <summary>
        /// Interactive printing: shows the print dialog and sends the job to the chosen printer.
        /// </summary>
        public void Print()
        {
            this.Application.Record(CommandsEnum.Print, "Print");
            this.DoPrint(true, true, false, null);
        }
        /// <summary>
        /// Uses the default printer's settings without a dialog and shows the job in a preview
        /// window.
        /// </summary>
        public void PrintPreview()
        {
            this.Application.Record(CommandsEnum.PrintPreview, "PrintPreview");
            this.DoPrint(false, false, false, null);
        }

        /// <summary>
        /// Only the first entry of each array is used. Example: ext "xls", description D and title
        /// "Sales" give the default name "Sales.xls" and the filter "D (*.xls)|*.xls"; a cancel
        /// returns "", which callers test for.
        /// </summary>
        private string ShowSaveFileDialog(string dialogTitle, string defaultReportTitle, string[] extension, string[] extensionDescription)
        {
            string ext = extension[0];
            string exts = extensionDescription[0];

            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            saveFileDialog1.OverwritePrompt = true;
            saveFileDialog1.Title = dialogTitle;
            saveFileDialog1.DefaultExt = ext;
            saveFileDialog1.FileName = defaultReportTitle + "." + ext;
            saveFileDialog1.Filter = exts + " (*." + ext + ")|*." + ext;
            if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                return "";
            }
            return saveFileDialog1.FileName;
        }

        public void ExportXLS()
        {
            this.ExportXLS(null);
        }

        /// <summary>
        /// Carries the chosen path to ExportThread, which takes no arguments and reads it once at
        /// its start; being static, a later ExportXLS call on any instance overwrites it.
        /// </summary>
        private static string ExportFilename;

        /// <summary>
        /// A null path opens the save dialog, and a cancel returns without starting anything. The
        /// method returns as soon as the thread has started, so callers that need the file written
        /// must call WaitExport afterwards.
        /// </summary>
        public void ExportXLS(string exportFilename)
        {
            try
            {
                string filename;
                if (exportFilename == null)
                {

                    filename = ShowSaveFileDialog(
                        Tx.Get("LBL_EXPORT_XLS"),
                        this.Application.ActiveViewPort.Content.Title,
                        new string[] { "xls" },
                        new string[] { Tx.Get("LBL_EXCEL_FILES") }
                        );

                    if (filename == "")
                    {
                        return;
                    }
                }
                else
                {
                    filename = exportFilename;
                }
                string realFilename = filename;

                this.Application.Record(CommandsEnum.ExportReport, "Export XLS '" + realFilename + "' /Y");
                ExportFilename = filename;
                Thread t = new Thread(new ThreadStart(this.ExportThread));
                // Set before the thread starts, which clears it on every way out.
                this._exporting = true;
                t.Start();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            
        }

        /// <summary>
        /// True from just before the export thread starts until ExportThread leaves through its
        /// finally block; WaitExport polls it.
        /// </summary>
        private bool _exporting = false;

        /// <summary>
        /// Returns at once when no export is running. Between checks it pumps the Windows message
        /// queue, so the calling UI thread keeps handling events while the export thread works.
        /// </summary>
        public void WaitExport()
        {
            while (_exporting)
            {
                System.Threading.Thread.Sleep(50);
                System.Windows.Forms.Application.DoEvents();
            }    
        }


        /// <summary>
        /// Runs on its own thread. The format is the text after the last dot, compared
        /// case-sensitively: "C:\out\Sales.xls" gives "xls", but "SALES.XLS" gives "XLS" and a name
        /// with no dot gives the whole name, and both end in NotSupportedException shown in an
        /// error box.
        /// </summary>
        public void ExportThread()
        {
            try
            {
                string filename;
                filename = ExportFilename;

                string format = filename.Substring(filename.LastIndexOf(".") + 1);

                // The export works on a clone flagged as an export report, so the report bound to
                // the editor is left untouched.
                Report r = this.Application.ActiveViewPort.Content.Clone();
                r.IsExportReport = true;
                r.ExportFilename = filename;
                ProgressWindow win = new ProgressWindow();
                win.Text = Tx.Get("MSG_TITLE");
                switch (format)
                {
                    case "xls":
                        // If the Excel module cannot be installed, an error is shown and the
                        // thread ends, with _exporting cleared.
                        if (!DeployComponents.InstallModule(new Ixnetra.News.Modules.Excel()))
                        {
                            nMessageBox.Show("ERR_CANNOT_INSTALL_XLS");
                            _exporting = false;
                            return;
                        }
                        // The export itself runs on a thread-pool thread, with the progress window
                        // passed as the callback's state object.
                        System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(r.ExportXLS), win);
                        break;
                    default:
                        throw new NotSupportedException("Extension not supported");
                }
                // ShowDialog blocks this thread until the progress window closes; only then does
                // the finally block clear _exporting and release WaitExport.
                win.ShowDialog();
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (System.Threading.ThreadInterruptedException)
            {
            }
            catch (NotSupportedException ex)
            {
                // Thread abort and interrupt end the thread silently, and other exception types
                // are not caught here, but the finally block still clears _exporting in every
                // case.
                ErrorBox.Show(ex);
            }
            finally
            {
                this._exporting = false;
            }
        }

        /// <summary>
        /// With a null path it shows a save dialog offering .xls in two filter entries, then
        /// records an "Export XLS" command and calls Content.ExportMHT on the calling thread, with
        /// no progress window or separate thread as in ExportXLS.
        /// </summary>
        public void ExportMHT(string exportFilename)
        {
            string filename;
            if (exportFilename == null)
            {
                SaveFileDialog saveFileDialog1 = new SaveFileDialog();
                saveFileDialog1.OverwritePrompt = true;
                saveFileDialog1.Title = Tx.Get("LBL_EXPORT_XLS");
                saveFileDialog1.DefaultExt = "xls";
                saveFileDialog1.FileName = this.Application.ActiveViewPort.Content.Title + "." + saveFileDialog1.DefaultExt;
                saveFileDialog1.Filter =
                    Tx.Get("LBL_EXCEL_FILES") + " (*." + saveFileDialog1.DefaultExt + ")|*." + saveFileDialog1.DefaultExt + "|" +
                    Tx.Get("LBL_EXCEL2000_FILES") + " (*." + saveFileDialog1.DefaultExt + ")|*." + saveFileDialog1.DefaultExt;
                if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
                {
                    return;
                }
                filename = saveFileDialog1.FileName;
            }
            else
            {
                filename = exportFilename;
            }
            string realFilename = filename;

            this.Application.Record(CommandsEnum.ExportReport, "Export XLS '" + realFilename + "' /Y");
            this.Application.ActiveViewPort.Content.ExportMHT(filename);
        }
        public void ExportPDF()
        {
            ExportPDF(null);
        }
        
        /// <summary>
        /// PDF goes through DoPrint with ToPDF set; Interactive is false, so no print dialog is
        /// shown.
        /// </summary>
        public void ExportPDF(string exportFilename)
        {
            this.DoPrint(false, true, true,exportFilename);
        }
        #endregion
        
        #region printing

        /// <summary>
        /// Flag combinations in use: Print passes (true, true, false), PrintPreview (false, false,
        /// false) and ExportPDF (false, true, true). Any exception is caught and shown in an error
        /// box instead of being rethrown to the caller.
        /// </summary>
        public void DoPrint(bool Interactive,bool toPrinter,bool ToPDF, string predefinedFilename)
        {

            try
            {       
                string filename="";
                StreamWriter sw = null;
                if (ToPDF)
                {
                    if (predefinedFilename==null)
                    {
                        SaveFileDialog saveFileDialog1 = new SaveFileDialog();
                        saveFileDialog1.OverwritePrompt = true;
                        saveFileDialog1.Title = Tx.Get("LBL_EXPORT_PDF");
                        saveFileDialog1.DefaultExt = "pdf";
                        saveFileDialog1.FileName = this.Application.ActiveViewPort.Content.Title + "." + saveFileDialog1.DefaultExt;
                        saveFileDialog1.Filter = Tx.Get("LBL_ACROBAT_FILES") + " (*." + saveFileDialog1.DefaultExt + ")|*." + saveFileDialog1.DefaultExt;
                        if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
                        {
                            return;
                        }
                        filename = saveFileDialog1.FileName;
                        try
                        {
                            // Opening the file for append tests that it can be written; when
                            // another process holds it, the English message text is matched to
                            // show the in-use error. The writer is closed before the PDF document
                            // writes the file. A predefined filename skips this test.
                            sw = new StreamWriter(filename, true);
                        }
                        catch (Exception ex)
                        {
                            if (ex.Message.IndexOf("The process cannot access the file")!=-1)
                            {
                                ErrorBox.Show("LBL_CANNOT_EXPORT_FILE_USED");
                                return;
                            }
                            throw ex;
                        }
                    }
                    else
                    {
                        filename = predefinedFilename;
                    }
                    string realFilename = filename;

                    this.Application.Record(CommandsEnum.ExportReport, "Export PDF '" + realFilename + "' /Y");
                }
                
                Report report = this.Application.ActiveViewPort.Content;
                // With no active content, nothing further happens.
                if (report == null) return;

                // Selections are saved in the order the pivot tables appear in
                // ActiveSelection.Controls; the restore loop after printing walks the same
                // collection and matches them by position, so the collection must be unchanged by
                // then.
                ArrayList savedColSelection = new ArrayList();
                ArrayList savedRowSelection = new ArrayList();

                foreach (BaseControl c in report.ActiveSelection.Controls)
                {
                    if (c is PivotTable)
                    {
                        savedColSelection.Add(((PivotTable)c).gridColumnHeaders.Selection.Clone());
                        savedRowSelection.Add(((PivotTable)c).gridRowHeaders.Selection.Clone());
                        ((PivotTable)c).gridColumnHeaders.Selection.Clear();
                        ((PivotTable)c).gridRowHeaders.Selection.Clear();
                    }
                }
                
                PrinterSettings printerSettings;
                PaperSize ps;
                PrintDocument document;
                PageSettings pageSettings;

                if (!ToPDF)
                {
                    // A new PrinterSettings refers to the default printer; with Interactive set,
                    // the print dialog lets the user pick another printer and edit these settings.
                    printerSettings = new PrinterSettings();
                    if (Interactive)
                    {
                        System.Windows.Forms.PrintDialog dlogPrint = new System.Windows.Forms.PrintDialog();
                        dlogPrint.PrinterSettings = printerSettings;
                        if (dlogPrint.ShowDialog() == DialogResult.Cancel)
                        {
                            return;
                        }
                        printerSettings = dlogPrint.PrinterSettings;
                    }
                    else
                    {
                        printerSettings = new PrinterSettings();   
                    }
                    // IsValid is false when the printer named in the settings does not exist, such
                    // as when no default printer is set up.
                    if (!printerSettings.IsValid)
                    {
                        ErrorBox.Show("MSG_NO_DEFAULT_PRINTER");
                        return;
                    }

                    // The report's paper kind is looked up among the printer's sizes, falling back
                    // to the printer's Custom entry; with neither, printing stops with a message.
                    ps = GetPaperSize(printerSettings, report.PaperSize.Kind);
                    if (ps == null)
                    {
                        ps = GetPaperSize(printerSettings, PaperKind.Custom);
                        if (ps == null)
                        {
                            ErrorBox.Show("MSG_NO_POSSIBLE_PAPER");
                            return;
                        }
                    }

                    // A Custom size is replaced by the report's own width and height in hundredths
                    // of an inch; a report 8.5 inches wide gives 850.
                    if (ps.Kind == PaperKind.Custom)
                    {
                        ps = new PaperSize("Custom",
                            (int)(100 * Converter.UnitToInchX(report.PaperSize.Width)),
                            (int)(100 * Converter.UnitToInchY(report.PaperSize.Height)));
                    }

                    document = new PrintDocument();
                    document.PrinterSettings = printerSettings;
                    // pageSettings is the printer settings' own default page settings, so the
                    // paper and margins set below are applied to that object.
                    pageSettings = document.PrinterSettings.DefaultPageSettings;
                }
                else
                {
                    if (sw != null)
                    {
                        sw.Close();
                    }
                    // The PDF path always uses the report's own paper size, whatever the report's
                    // paper kind.
                    document = new PrintDocumentPDF();
                    ((PrintDocumentPDF)document).OutFile = filename;
                    ((PrintDocumentPDF)document).Report = report;

                    pageSettings = new PageSettings();
                    ps = new PaperSize("Custom",
                        (int)(100 * Converter.UnitToInchX(report.PaperSize.Width)),
                        (int)(100 * Converter.UnitToInchY(report.PaperSize.Height)));

                }
                // Orientation is set per page in p_QueryPageSettings by turning the paper; the job
                // starts on the first page's (Mono prints the whole job on it; Landscape would make CUPS turn every page).
                if (report.Pages[0].PaperOrientation == PageOrientationEnum.Landscape)
                    ps = new PaperSize(ps.PaperName, ps.Height, ps.Width);
                // Example: an A4 size of 827 x 1169 with a landscape first page becomes 1169 x
                // 827; Landscape stays false, so orientation is carried only by the width and
                // height.
                pageSettings.PaperSize = ps;
                pageSettings.Landscape = false;
                // The Margins constructor takes left, right, top and bottom in hundredths of an
                // inch; a 1-inch left margin gives 100.
                pageSettings.Margins = new Margins(
                    (int)(100 * Converter.UnitToInchX(report.Margins.Left)),
                    (int)(100 * Converter.UnitToInchX(report.Margins.Right)),
                    (int)(100 * Converter.UnitToInchY(report.Margins.Top)),
                    (int)(100 * Converter.UnitToInchY(report.Margins.Bottom)));

                document.DefaultPageSettings = pageSettings;

                
                // All pages are rendered before printing starts; the handlers read EMFs and
                // reportViewPrint built here.
                this.GenerateEMFs();
                document.PrintPage+= new PrintPageEventHandler(this.p_PrintPage);
                document.QueryPageSettings+=new QueryPageSettingsEventHandler(this.p_QueryPageSettings);
           

                // Resetting to 1 makes the first QueryPageSettings and PrintPage events see page
                // 1, whatever an earlier run left behind.
                this.CurrentPage = 1;
                if (ToPDF)
                {
                    ((PrintDocumentPDF)document).Print();
                }
                else
                {
                    if (toPrinter)
                    {
                        document.Print();
                    }
                    else
                    {
                        // The preview dialog runs the same PrintPage and QueryPageSettings
                        // handlers to build its pages.
                        PrintPreviewDialog preview = new PrintPreviewDialog();
                        preview.Document = document;
                        preview.ShowDialog();
                    }
                }
                // Puts back the header selections cleared before printing, by position among the
                // pivot tables.
                if (savedColSelection.Count>0)
                {
                    int i = 0;
                    foreach (BaseControl c in report.ActiveSelection.Controls)
                    {
                        if (c is PivotTable)
                        {
                            ((PivotTable)c).gridColumnHeaders.Selection = (Ixnetra.UI.Controls.Grid.Selection)savedColSelection[i];
                            ((PivotTable)c).gridRowHeaders.Selection = (Ixnetra.UI.Controls.Grid.Selection)savedRowSelection[i];
                            i++;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }
        
        /// <summary>
        /// Returns the first paper size of the given kind that the printer lists, or null when
        /// there is none.
        /// </summary>
        private PaperSize GetPaperSize(PrinterSettings defaultPrinter,PaperKind kind)
        {
            foreach (PaperSize ps in defaultPrinter.PaperSizes)
            {
                if (kind == ps.Kind)
                {
                    return ps;
                }
            }
            return null;
        }
        private ReportView reportViewPrint;

        /// <summary>
        /// The dedicated print view (IsForPrinting, zoom 1, web layout) is kept in reportViewPrint
        /// because p_PrintPage may draw pages from it. EMFs gets one metafile per page, with page i
        /// at index i - 1.
        /// </summary>
        private void GenerateEMFs()
        {
            this.reportViewPrint = new ReportView(this.Application);
            this.reportViewPrint.IsForPrinting = true;
            this.reportViewPrint.Zoom = 1.0F;
            this.reportViewPrint.ViewStyle = ViewStyleEnum.WebLayout;
            
            this.reportViewPrint.Content = this.Application.ActiveViewPort.Content;
            this.EMFs = new ArrayList();
            for (int i = 1; i <= this.Application.ActiveViewPort.Content.Pages.Count; i++)
            {
                this.EMFs.Add(this.reportViewPrint.GetMetaFile(i));
            }
        }

        /// <summary>
        /// One-based number of the page being printed, shared by both handlers. QueryPageSettings
        /// fires before PrintPage for the same page, so only p_PrintPage advances it.
        /// </summary>
        private int CurrentPage = 1;
        private ArrayList EMFs;

        /// <summary>
        /// Regenerates the metafiles when none exist, chooses the page image, turns it when the
        /// page needs it, draws it into the margin bounds, and then advances or resets CurrentPage.
        /// </summary>
        private void p_PrintPage(object sender, PrintPageEventArgs e)
        {
            if ((this.EMFs == null) || (this.EMFs.Count == 0))
            {
                this.GenerateEMFs();
            }
            int currentPage = this.CurrentPage;
            // Page n reads EMFs[n - 1]; a page count larger than the metafile list would fail
            // here.
            Metafile metafile = (Metafile)this.EMFs[currentPage - 1];
            // Mono's GDI+ records nothing into a metafile: the page is then drawn from the print view.
            Image page = metafile.GetMetafileHeader().MetafileSize > 0 ? (Image)metafile : this.reportViewPrint.GetPageImage(currentPage);
            // Mono prints a whole job on the first page's sheet: a page of the other orientation is turned onto it
            // (the PDF export makes each page its own size).
            if (!(sender is PrintDocumentPDF) && !((PrintDocument)sender).PrintController.IsPreview && e.PageSettings.PaperSize.Width != ((PrintDocument)sender).DefaultPageSettings.PaperSize.Width)
            {
                // the page's paper is the sheet turned: its height is the sheet's width
                e.Graphics.TranslateTransform(e.PageBounds.Height, 0);
                // After shifting right by the page height, a 90-degree turn maps the page's origin
                // to the sheet's top-right corner, so the turned page lands on the sheet. This is
                // skipped for PDF output, for previews, and when this page's paper width matches
                // the document default's.
                e.Graphics.RotateTransform(90);
            }
            // MarginBounds is always in hundredths of an inch; a width of 650 becomes 165.1 mm
            // when the graphics unit is millimetres.
            if (e.Graphics.PageUnit == GraphicsUnit.Millimeter)
            {
                // The margins are in hundredths of an inch: 0.254 mm each.
                RectangleF destRect = new RectangleF(e.MarginBounds.Left * 0.254f, e.MarginBounds.Top * 0.254f, e.MarginBounds.Width * 0.254f, e.MarginBounds.Height * 0.254f);
                e.Graphics.DrawImage(page, destRect);
            }
            else
            {
                // For other page units the margin rectangle is used as it is.
                e.Graphics.DrawImage(page, e.MarginBounds);
            }
            // Example with 3 pages: pages 1 and 2 set HasMorePages and advance the counter; page 3
            // ends the job and resets it to 1, so a reprint from the preview starts over.
            e.HasMorePages = currentPage < this.Application.ActiveViewPort.Content.Pages.Count;
            if (e.HasMorePages)
            {
                this.CurrentPage++;
            }
            else
            {
                this.CurrentPage = 1;
            }
        }
        

        /// <summary>
        /// Swaps the paper's width and height when the page's orientation does not match their
        /// shape; a portrait page handed 1169 x 827 gets 827 x 1169, and a landscape page handed
        /// 827 x 1169 gets 1169 x 827.
        /// </summary>
        private void p_QueryPageSettings(object sender, QueryPageSettingsEventArgs e)
        {
            int currentPage = this.CurrentPage;
            bool landscape = (this.Application.ActiveViewPort.Content.Pages[currentPage - 1].PaperOrientation == PageOrientationEnum.Landscape);
            // Mono's preview makes each page of the paper size as given, whatever the orientation:
            // a page is previewed (and printed, see p_PrintPage) on its paper turned to its orientation.
            if (landscape != (e.PageSettings.PaperSize.Width > e.PageSettings.PaperSize.Height))
            {
                e.PageSettings.PaperSize = new PaperSize(e.PageSettings.PaperSize.PaperName, e.PageSettings.PaperSize.Height, e.PageSettings.PaperSize.Width);
            }
        }
        #endregion

        #region save load

        /// <summary>
        /// A report not yet marked Saved has no storage name, so this goes to SaveAs, which marks
        /// it and calls back here. Otherwise the panel state is stored, the existing record is
        /// looked up by folder and title or a new one is made under the report's folder, the
        /// serialized content is written, and the report is added to the recent list and, the first
        /// time only, to the top list. Errors are shown and return false.
        /// </summary>
        public bool Save(bool CamesFromSaveAs)
        {
            if (this.Application.ActiveViewPort == null) return false;
            if (!this.Application.ActiveViewPort.Content.Saved)
            {
                return this.SaveAs();
            }
            this.Application.StartWait();
            bool ret=true;
			try
			{
				SavedReport savedReport=null;
                Report rep = this.Application.ActiveViewPort.Content;
                rep.PanelsOpened = Application.nPanelBar.IsOpen;
                string rule;
                if (rep.FolderIsPersonal)
                {
                    rule = "UserReportStorage";
                }
                else
                {
                    rule = "SystemReportStorage";
                }
                
                // Looking up by folder and title makes a save under an existing name replace that
                // record instead of adding a second one.
                if ((bool)Rules.Call(rule + ".ExistsReport", new Object[] { rep.Folder, rep.Title }))
                {
                    savedReport = (SavedReport) Rules.Call(rule + ".GetReport", new Object[] { rep.Folder, rep.Title });
				}

			    bool FirstTime = false;
				if (savedReport==null)
				{
                    FirstTime = true;
				    savedReport = new SavedReport();
                    Folder rootFolder = rep.Folder;
					savedReport.Parent = rootFolder.id;
				}
				else
				{
                    
                    Folder rootFolder = (Folder) Rules.Call(rule + ".GetFolder", new object[] {savedReport.Parent});
				}

				savedReport.Name = rep.Title;

                /* save the blob */
                PropertyBag bag = rep.SaveToBag();
                // The report is stored as the byte array of its PropertyBag; Open reads it back
                // with PropertyBag.LoadFromByteArray.
                ReportContent content = new ReportContent();
                content.Blob = bag.ToByteArray();

                // When the saved title is the label built from the current count, the count moves
                // on, so a later New does not reuse a name just saved.
                if (rep.Title==Tx.Get("LBL_UNTITLED",UntitledCount.ToString()))
                {
                    UntitledCount++;
                }

                Rules.Call(rule + ".SaveReport", new object[] { savedReport, content });

                Rules.Call("UserOptions.AddRecent", new object[] { savedReport.id });
                if (FirstTime)
                {
                    Rules.Call("SystemOptions.AddTop",new object[]{savedReport});
                }

                ret = true;
            }
            catch (Exception e)
            {
                // ResetWait runs before the error box; the finally block still calls EndWait.
                Application.ResetWait();
                ErrorBox.Show(e);
                ret = false;
            }
            finally
            {
                Application.EndWait();
            }
			return ret;
        }
        public void Publish()
        {
            this.SaveAs();
        }
        /// <summary>
        /// The dialog starts with a free untitled name when the report still carries the current
        /// untitled label. A cancel returns false without saving; otherwise the full Common/ or
        /// Personal/ path is recorded and the report is saved there.
        /// </summary>
        public bool SaveAs()
        {
            using (frmFileCommonDialog f = new frmFileCommonDialog(this.Application,true))
            {
            
                f.Text = Tx.Get("LBL_SAVE_AS");
                f.Filename = GetUntitledName(f,this.Application.ActiveViewPort.Content.Title);
            
                if (f.ShowDialog()==DialogResult.Cancel)
                {
                    return false;
                }
                if (this.Application.IsRecording)
                {
                    this.Application.Record(CommandsEnum.SaveReportAs, "SaveAs '" + this.GetFolderFullPath(f.Folder, f.FolderIsPersonal) + f.Filename + "' /Y");
                }
                return this.internalSaveAs(f.Filename, f.Folder, f.FolderIsPersonal);
            }
        }
        
        /// <summary>
        /// Saves under a full "Common/..." or "Personal/..." name without a dialog or a recorded
        /// command; a bad name throws from GetFileReferenceFromFullFilename.
        /// </summary>
        public bool SaveAs(string FullFilename)
        {
            bool isPersonal;
            string fileonly;
            Folder folder;
            this.GetFileReferenceFromFullFilename(FullFilename,out folder,out fileonly,out isPersonal);
            return this.internalSaveAs(fileonly, folder, isPersonal);
        }

        /// <summary>
        /// The prefix is matched case-insensitively. Example "Common/Sales/East/Q1": IsPersonal
        /// false, FileOnly "Q1" in its original case, and folder path "sales/east", lowercased
        /// before GetFolder. A name directly under the prefix, such as "Personal/Q1", is rejected,
        /// because at least one folder level is required.
        /// </summary>
        public void GetFileReferenceFromFullFilename(string FullFilename, out Folder folder, out string FileOnly,out bool IsPersonal)
        {
            try
            {
                string fn = FullFilename.ToLower();
                if (fn.StartsWith("common/"))
                {
                    IsPersonal = false;
                }
                else
                {
                    if (fn.StartsWith("personal/"))
                    {
                        IsPersonal = true;
                    }
                    else
                    {
                        throw new Exception(Tx.Get("ERR_INVALID_REPORT_NAME",FullFilename));
                    }
                }
                fn = fn.Substring(fn.IndexOf("/") + 1);
                int iSeparador = FullFilename.LastIndexOf("/");
                // No slash at all, or a trailing slash, leaves no file name and is rejected.
                if (iSeparador == -1 || iSeparador == FullFilename.Length - 1)
                {
                    throw new Exception(Tx.Get("ERR_INVALID_REPORT_NAME", FullFilename));
                }
                FileOnly = FullFilename.Substring(iSeparador + 1);

                // Length of the folder part: for "a/q1" it is 4 - 2 - 1 = 1, so folder "a" is
                // accepted; for "q1" it is negative and rejected.
                if (fn.Length - FileOnly.Length - 1 < 1)
                {
                    throw new Exception(Tx.Get("ERR_INVALID_REPORT_NAME", FullFilename));
                }
                fn = fn.Substring(0, fn.Length - FileOnly.Length - 1);
                /* get the folder */
                string rule;
                if (IsPersonal)
                {
                    rule = "UserReportStorage";
                }
                else
                {
                    rule = "SystemReportStorage";
                }
                folder = (Folder)Rules.Call(rule + ".GetFolder", new object[] { fn });
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Deletes by full "Common/..." or "Personal/..." name after splitting it into folder, file
        /// and storage kind.
        /// </summary>
        public void Delete(string FullFilename)
        {
            bool isPersonal;
            string fileonly;
            Folder folder;
            this.GetFileReferenceFromFullFilename(FullFilename, out folder, out fileonly, out isPersonal);
            this.Delete(fileonly, folder, isPersonal);
        }

        /// <summary>
        /// Works on the local disk rather than report storage; a missing file is ignored.
        /// </summary>
        public void DeleteFile(string FullFilename)
        {
            if (File.Exists(FullFilename))
            {
                File.Delete(FullFilename);
            }
        }

        /// <summary>
        /// The delete is recorded before the storage call, so a recorded delete appears even when
        /// DeleteReport then throws.
        /// </summary>
        public void Delete(string Filename, Folder folder, bool isPersonalFolder)
        {
            string rule;
            if (isPersonalFolder)
            {
                rule = "UserReportStorage";
            }
            else
            {
                rule = "SystemReportStorage";
            }
            if (this.Application.IsRecording)
            {
                this.Application.Record(CommandsEnum.DeleteReport, "Delete '" + this.GetFolderFullPath(folder, isPersonalFolder) + Filename + "'");
            }
            Rules.Call(rule + ".DeleteReport", new object[] { folder, Filename });
        }
        

        /// <summary>
        /// Setting title, folder, kind and Saved before calling Save makes Save take the storage
        /// branch instead of returning to SaveAs.
        /// </summary>
        private bool internalSaveAs(string Filename,Folder folder,bool isPersonalFolder)
        {
            this.Application.ActiveViewPort.Content.Title = Filename;
            this.Application.ActiveViewPort.Content.Folder = folder;
            this.Application.ActiveViewPort.Content.FolderIsPersonal = isPersonalFolder;
            this.Application.ActiveViewPort.Content.Saved = true;
            Application.nTitulo.Text = this.Application.ActiveViewPort.Content.Title;
            return this.Save(true);
        }

        /// <summary>
        /// Serializes the active report to the given disk file; errors are shown rather than
        /// thrown, and the command is recorded only on success.
        /// </summary>
        public void SaveAsFile(string filename)
        {
            try
            {
                PropertyBag bag = this.Application.ActiveViewPort.Content.SaveToBag();
                bag.SaveToFile(filename, true);
                if (this.Application.IsRecording)
                {
                    this.Application.Record(CommandsEnum.ExportReport, "Export REPORT '" + filename + "'");
                }
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }
        /// <summary>
        /// Offers .new files and all files, with the report title as the default name.
        /// </summary>
        public void SaveAsFile()
        {
            try
            {
                SaveFileDialog saveFileDialog1 = new SaveFileDialog();
                saveFileDialog1.OverwritePrompt = true;
                saveFileDialog1.DefaultExt = "new";
                saveFileDialog1.FileName = this.Application.ActiveViewPort.ReportView.Content.Title + "." + saveFileDialog1.DefaultExt;
                saveFileDialog1.Filter = Tx.Get("LBL_NEWS_REPORTS_FILETYPE") + " (*." + saveFileDialog1.DefaultExt + ")|*." + saveFileDialog1.DefaultExt + "|" + Tx.Get("LBL_ALL_FILES") + " (*.*)|*.*";
                if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
                {
                    return;
                }
                this.SaveAsFile(saveFileDialog1.FileName);
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }

        /// <summary>
        /// Exceptions from loading or opening propagate, so OpenFromFile can register a missing
        /// type and retry.
        /// </summary>
        public Report internalOpenFormFile(string filename)
        {
            PropertyBag bag = PropertyBag.LoadFromFile(filename, true);
            Report rep = new Report();
            rep.Open(bag);
            return rep;
        }

        /// <summary>
        /// Retries when AddTypeToManaged registers a new serializable type; it returns true for a
        /// type only once, so the loop ends. The title is the file name without extension
        /// ("C:\r\Sales.new" gives "Sales"). When the cube matching form is needed and not
        /// confirmed with OK, it returns false without opening.
        /// </summary>
        public bool OpenFromFile(string filename)
        {
            while (true)
            {
                try
                {
                    Report rep = internalOpenFormFile(filename);
                    rep.Title = System.IO.Path.GetFileNameWithoutExtension(filename);

                    frmMatchCubes frm = new frmMatchCubes();
                    ArrayList deployed = this.Application.panExploring.cubeTreeView.GetCubeList();
                    if (frm.LoadReport(deployed, rep) == true)
                    {
                        frm.ShowDialog();
                        if (frm.DialogResult != DialogResult.OK)
                        {
                            return false;
                        }
                    }
                    // FromFile is true, so Open uses the report built here and skips the recent
                    // and top lists.
                    this.Open(null, null, true, rep);
                    return true;
                }
                catch (Exception ex)
                {
                    if (AddTypeToManaged(ex)) continue;
                    ErrorBox.Show(ex);
                    return false;
                }
            }
        }


        public void OpenFromFile()
        {
            this.internalOpenFromFile(null);
        }

        /// <summary>
        /// prevAction is appended to the recorded Import command, which is recorded only when the
        /// file opened.
        /// </summary>
        internal void internalOpenFromFile(string prevAction)
        {
            try
            {
                OpenFileDialog openFileDialog1 = new OpenFileDialog();

                openFileDialog1.DefaultExt = "new";
                openFileDialog1.FileName = "*." + openFileDialog1.DefaultExt;
                openFileDialog1.Filter = Tx.Get("LBL_NEWS_REPORTS_FILETYPE") + " (*." + openFileDialog1.DefaultExt + ")|*." + openFileDialog1.DefaultExt + "|" + Tx.Get("LBL_ALL_FILES") + " (*.*)|*.*";
                if (openFileDialog1.ShowDialog() == DialogResult.Cancel)
                {
                    return;
                }
                string filename = openFileDialog1.FileName;
                if (this.OpenFromFile(filename))
                {
                    if (this.Application.IsRecording)
                    {
                        this.Application.Record(CommandsEnum.ImportReport, "Import '" + filename + "' " + prevAction);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }

        public bool Open()
        {
            return internalOpen(null);
        }
        
        public string Browse()
        {
            return this.Browse(null);
        }
        /// <summary>
        /// Returns "" on cancel, otherwise the storage path followed by the file name, such as
        /// "Common/" plus the folder path and the name.
        /// </summary>
        public string Browse(string currentReport)
        {
            Folder folder;
            bool IsPersonalFolder;
            string filename = internalBrowse(currentReport,out folder, out IsPersonalFolder);
            if (filename == null)
            {
                return "";
            }
            return this.GetFolderFullPath(folder, IsPersonalFolder) + filename;

        }

        /// <summary>
        /// On cancel both out parameters are cleared and null is returned.
        /// </summary>
        internal string internalBrowse(string currentReport, out Folder Folder, out bool IsPersonalFolder)
        {
            using (frmFileCommonDialog f = new frmFileCommonDialog(this.Application,false))
            {

                f.Text = Tx.Get("LBL_ABRIR");
                if (f.ShowDialog() == DialogResult.Cancel)
                {
                    Folder = null;
                    IsPersonalFolder = false;
                    return null;
                }
                Folder = f.Folder;
                IsPersonalFolder = f.FolderIsPersonal;
                return f.Filename;
            }

        }
        /// <summary>
        /// Browses, records the Open command with its full path and prevAction, then opens from
        /// storage.
        /// </summary>
        internal bool internalOpen(string prevAction)
        {
            Folder f;
            bool IsPersonalFolder;
            string filename = internalBrowse(null, out f, out IsPersonalFolder);
            
            if (filename == null)
            {
                return false;
            }
            if (this.Application.IsRecording)
            {
                this.Application.Record(CommandsEnum.OpenReport, "Open '" + this.GetFolderFullPath(f, IsPersonalFolder) + filename + "' " + prevAction);
            }
            return Open(filename,f,IsPersonalFolder);
        }
        public bool Open(string FullFilename)
        {
            bool isPersonal;
            string fileonly;
            Folder folder;
            this.GetFileReferenceFromFullFilename(FullFilename, out folder, out fileonly, out isPersonal);
            return this.Open(fileonly, folder, isPersonal);
        }

        /// <summary>
        /// The report and its content come from the storage matching the folder kind.
        /// </summary>
        private bool Open(string Filename,Folder folder,bool folderIsPersonal)
        {
            string rule = "SystemReportStorage.GetFolder";

            Folder rootFolder = (Folder)Rules.Call(rule, new object[] { "/" });

            object[] values;
            if (folderIsPersonal)
            {
                rule = "UserReportStorage.GetReportAndContent";
                values = (object[])Rules.Call(rule, new object[] { folder, Filename });
            }
            else
            {
                rule = "SystemReportStorage.GetReportAndContent";
                values = (object[])Rules.Call(rule, new object[] { folder, Filename });
            }
            // GetReportAndContent returns the saved report at index 0 and its content at index 1.
            SavedReport report = (SavedReport)values[0];
            ReportContent reportContent = (ReportContent)values[1];
            return this.Open(report,reportContent,false,null);
        }
        /// <summary>
        /// For storage opens, the content is fetched when missing, deserialized with the same retry
        /// as file opens, and the title and currentFolderID are taken from the saved record; for
        /// file opens, the given report is used. Both then check cubes, bind, and restore panels
        /// and the panel button. A failure returns false, with a specific message for a missing
        /// catalog.
        /// </summary>
        internal bool Open(SavedReport savedReport,ReportContent savedReportContent,bool FromFile,Report reportFromFile)
        {
            bool ret=true;
            try
            {
                this.Application.StartWait();
                Report rep;

                if (!FromFile)
                {
                    if (savedReportContent == null)
                    {
                        // Reached only when a caller passes null content; the content is then
                        // fetched through SystemReportStorage.
                        string rule = "SystemReportStorage.GetReportContent";
                        savedReportContent = (ReportContent)Rules.Call(rule, new Object[] { savedReport });
                    }
                    if (savedReport == null)
                    {
                        throw new System.IO.FileNotFoundException("Informe no encontrado.");
                    }
                    if (savedReportContent == null)
                    {
                        throw new System.Exception("El contenido del informe es inválido.");
                    }
                    rep = new Report();
                    PropertyBag bag = null;
                    // Each retry needs AddTypeToManaged to register a new type, so the loop ends;
                    // any other failure is rethrown to the outer handler.
                    while (true)
                    {
                        try
                        {
                            bag = PropertyBag.LoadFromByteArray(savedReportContent.Blob);
                            rep.Open(bag);
                            break;
                        }
                        catch (Exception ex)
                        {
                            if (AddTypeToManaged(ex)) continue;
                            throw ex;
                        }
                    }
                    currentFolderID = savedReport.Parent;
                    rep.Title = savedReport.Name;
                }
                else
                {
                    rep = reportFromFile;
                }

                ArrayList deployed = Application.panExploring.cubeTreeView.GetCubeList();
                // The cube matching form is shown only when cubes are missing; its result is not
                // read, and binding continues either way.
                if (frmMatchCubes.HasMissingCubes(deployed, rep))
                {
                    frmMatchCubes frm = new frmMatchCubes();
                    if (frm.LoadReport(deployed, rep) == true)
                    {
                        frm.ShowDialog();
                    }
                }

                // The report binds itself before the application binds to it.
                rep.Bind();
                Application.Bind(rep);

                if (!FromFile)
                {
                    Rules.Call("UserOptions.AddRecent", new Object[] { savedReport });
                    Rules.Call("SystemOptions.AddTop", new Object[] { savedReport });
                }

                this.Application.cmdView.ShowPanels();
                if (rep.PanelsOpened)
                {
                    Application.nPanelBar.Open();
                }
                else
                {
                    Application.nPanelBar.Close();
                }
                this.Application.cmdView.HideHome();
                // A tab layout selects the Explore panel button; any other layout selects
                // Printing.
                if (rep.ActivePageViewLayout == PageViewLayout.TabLayout)
                {
                    this.Application.SelectPanelButton(ApplicationEditor.PanelButton.Explore);
                }
                else
                {
                    this.Application.SelectPanelButton(ApplicationEditor.PanelButton.Printing);
                }
                this.Application.EnableToolbar(true);
                ret = true;
            }
            catch (Exception ex)
            {
                ret = false;
                // The missing-catalog case is recognised by the English text of the exception
                // message.
                if (ex.Message.IndexOf("The specified catalog does not exist")!=-1)
                {
                    ErrorBox.Show("ERR_CATALOG_DOES_NOT_EXISTS");
                    return ret;

                }
                ErrorBox.Show(ex);
            }
            finally
            {
                this.Application.EndWait();
            }
            return ret;
        }

        #endregion

        #region util

        /// <summary>
        /// Handles only a SerializationException whose message contains "possible version
        /// mismatch". The type name runs from 5 characters after the first "Type" up to one before
        /// the first "has", so "...Type A.B has..." gives "A.B". It is resolved case-insensitively
        /// in Ixnetra.News.Client, then Ixnetra.News.UI.Components, and true is returned only when
        /// ManagedTypes grew. Any failure returns false.
        /// </summary>
        private bool AddTypeToManaged(Exception ex)
        {
            try
            {
                if (!(ex is System.Runtime.Serialization.SerializationException)) return false;

                if (ex.Message.ToLower().IndexOf("possible version mismatch") != -1)
                {
                    int count = Serializator.ManagedTypes.Count;
                    int p = ex.Message.IndexOf("Type") + 5;
                    if (p != -1)
                    {
                        string type = ex.Message.Substring(p, ex.Message.IndexOf("has") - p - 1);
                        Type t;
                        t = System.Type.GetType(type + ",Ixnetra.News.Client", false, true);
                        if (t == null)
                        {
                            t = System.Type.GetType(type + ",Ixnetra.News.UI.Components", false, true);
                        }
                        if (t != null)
                        {
                            if (!Serializator.ManagedTypes.Contains(t))
                            {
                                Serializator.ManagedTypes.Add(t);
                            }
                        }
                        if (count != Serializator.ManagedTypes.Count)
                        {
                            return true;
                        }
                    }
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Callers append the file name directly to the returned string; the "Personal/" and
        /// "Common/" prefixes are the ones GetFileReferenceFromFullFilename accepts, in any case.
        /// </summary>
        internal string GetFolderFullPath(Folder f, bool IsPersonal)
        {
            string rule;
            if (IsPersonal)
            {
                rule = "UserReportStorage";
            }
            else
            {
                rule = "SystemReportStorage";
            }
            string fullpath = (string)Rules.Call(rule + ".GetFolderFullPath", new Object[] { f.id});
            if (IsPersonal)
            {
                return "Personal/" + fullpath;
            }
            return "Common/" + fullpath;
        }

        /// <summary>
        /// Parses with the invariant culture and Float style, so "1.5", " -2e3 " and "+7" count as
        /// numbers, while "1,5", "1,000" and null do not.
        /// </summary>
        internal static bool IsNumber(string s)
        {
            double d;

            if (double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out d))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
    }
}
