/*
 * Runs the PDF control through its document life cycle: BeginDoc on a file or a stream, StartPage,
 * drawing on Canvas, EndPage and EndDoc. The tests then check the bytes written. A BeginDoc whose
 * file cannot be opened must report through OnError and leave no document to add pages to.
 */
using System;
using System.Drawing;
using System.IO;
using wPDF;
using Xunit;

namespace wPDF.Tests
{
	public class PDFControlTests
	{
		static string Head(byte[] pdf)
		{
			// This throws if the output is shorter than five bytes.
			return System.Text.Encoding.ASCII.GetString(pdf, 0, 5);
		}

		[Fact]
		public void A_page_drawn_as_PrintDocumentPDF_does_ends_in_a_PDF_file()
		{
			string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".pdf");
			PDFControl pdf = new PDFControl();
			pdf.SetLicense("LICENSE-NAME-PLACEHOLDER", "LICENSE-KEY-PLACEHOLDER", 0);
			pdf.PDFMode = eDevMode.ARTWORK;
			pdf.PDFOptions = ePDFOptions.PENSCALE1;
			Assert.True(pdf.BeginDoc(file));
			// 850 * 72 / 100 = 612 and 1100 * 72 / 100 = 792, which is why the MediaBox must read
			// 0 0 612 792.
			pdf.StartPage(850 * 72 / 100, 1100 * 72 / 100, false);
			pdf.Canvas.PageUnit = GraphicsUnit.Inch;
			pdf.Canvas.DrawString("Total", new Font("Arial", 10), Brushes.Black, 1, 1);
			pdf.EndPage();
			pdf.EndDoc();

			string text = File.ReadAllText(file);
			File.Delete(file);
			Assert.StartsWith("%PDF", text);
			Assert.Contains("/MediaBox [0 0 612 792]", text);
		}

		[Fact]
		public void A_document_begun_on_a_stream_arrives_through_the_write_callback()
		{
			MemoryStream stream = new MemoryStream();
			PDFControl pdf = new PDFControl();
			Assert.True(pdf.BeginDoc(stream));
			pdf.StartPage(ePage.DinA4, false);
			pdf.EndDoc();

			Assert.Equal("%PDF-", Head(stream.ToArray()));
		}

		[Fact]
		public void A_file_that_cannot_be_written_is_reported_and_leaves_the_document_closed()
		{
			// The GUID folder is never created, so the file cannot be opened.
			string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "x.pdf");
			string reported = null;
			PDFControl pdf = new PDFControl();
			pdf.OnError += delegate(object sender, int number, string name) { reported = name; };

			Assert.False(pdf.BeginDoc(file));
			Assert.Equal(file, reported);
			// With no document open, StartPage must throw PDFNoPageException.
			Assert.Throws<PDFNoPageException>(() => pdf.StartPage());
		}
	}
}
