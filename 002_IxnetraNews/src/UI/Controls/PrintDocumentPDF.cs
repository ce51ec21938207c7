/*
 * Drives the PrintDocument event sequence into a PDF file instead of a printer. Print opens
 * OutFile on a PDF control and raises BeginPrint. For each page it clones the default page
 * settings, raises QueryPageSettings, starts a PDF page sized in points, raises PrintPage with the
 * control's canvas as the Graphics, and ends the page. It loops while the handler sets
 * HasMorePages, then raises EndPrint and closes the document.
 */
using System.Drawing;
using System.Drawing.Printing;
//
using Ixnetra.News.PageLayout;
using Ixnetra.News.UI.Controls;
namespace Ixnetra.News.UI.Controls	
{
    public class PrintDocumentPDF : PrintDocument
	{
		public Report Report;
		public string OutFile = "";
        public void Print()
        {
            wPDF.PDFControl mLicence = new wPDF.PDFControl();
            mLicence.SetLicense("LICENSE-NAME-PLACEHOLDER", "LICENSE-KEY-PLACEHOLDER", 0);
            mLicence.PDFMode = wPDF.eDevMode.ARTWORK;
            mLicence.PDFOptions = wPDF.ePDFOptions.PENSCALE1;
            
            
                mLicence.BeginDoc(OutFile);  

            PrintEventArgs pEvent = new PrintEventArgs();
            OnBeginPrint(pEvent);
			// Iterate to print pages
			bool _bMore = true;
			while(_bMore)
			{

				// Obtenemos la configuración de página
				PageSettings ps = (PageSettings)base.DefaultPageSettings.Clone();

				// Each page gets its own clone, so handler changes to the page settings do not
				// carry into DefaultPageSettings or later pages.
				QueryPageSettingsEventArgs eQueryPageSettings = new QueryPageSettingsEventArgs(ps);



				// Propagamos el cambio y capturamos el QueryPageSettingsEventArgs devuelto (con modificaciones en Cancel
				// o sobre la característica PageSetting
				OnQueryPageSettings(eQueryPageSettings);

				Rectangle r, margins;

				// Calculamos los márgenes y el tamaño reales
				if (!eQueryPageSettings.PageSettings.Landscape)
				{
					// PaperSize is in hundredths of an inch, so multiplying by 72/100 gives
					// points. An A4 width of 827 becomes 595 after integer division, and landscape
					// swaps width and height.
					mLicence.StartPage(eQueryPageSettings.PageSettings.PaperSize.Width * 72 / 100, eQueryPageSettings.PageSettings.PaperSize.Height * 72 / 100, false);
					r = new Rectangle(0, 0, ps.PaperSize.Width, ps.PaperSize.Height);
					margins = new Rectangle(ps.Margins.Left, ps.Margins.Top, r.Width - ps.Margins.Right - ps.Margins.Left, r.Height - ps.Margins.Bottom - ps.Margins.Top);
				}
				else
				{
					mLicence.StartPage(eQueryPageSettings.PageSettings.PaperSize.Height * 72 / 100, eQueryPageSettings.PageSettings.PaperSize.Width * 72 / 100, false);
					r = new Rectangle(0, 0, ps.PaperSize.Height, ps.PaperSize.Width);
					margins = new Rectangle(ps.Margins.Left, ps.Margins.Top, r.Width - ps.Margins.Right - ps.Margins.Left, r.Height - ps.Margins.Bottom - ps.Margins.Top);
				}

				// The canvas is set to inches before the PrintPage handler draws on it.
				mLicence.Canvas.PageUnit = GraphicsUnit.Inch;

                PrintPageEventArgs ePrintPage = new PrintPageEventArgs(
                    (Graphics)mLicence.Canvas          
                    , margins, r, ps);

				OnPrintPage(ePrintPage);
				mLicence.EndPage();

				// The loop stops when the handler leaves HasMorePages false, so at least one page
				// is always produced.
				_bMore = ePrintPage.HasMorePages;
			}

			// Envoltura del evento EndPrint de PrintDocument
            OnEndPrint(new PrintEventArgs());

            mLicence.EndDoc();
		}
	}
}
