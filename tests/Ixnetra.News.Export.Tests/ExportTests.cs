using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace Ixnetra.News.Export.Tests
{
	/// <summary>
	/// Each export of the editor's File commands (as its buttons and its script commands call them) on the
	/// fixture's report: a Sales view (the years in columns, the measures in rows) and the same view as a chart.
	/// The stand-in computes 2004 1424 / 156 and 2005 1582 / 156 (Sales / Units) from sales.csv.
	/// </summary>
	public class ExportTests : IClassFixture<EditorFixture>
	{
		readonly EditorFixture fx;

		public ExportTests(EditorFixture fx)
		{
			this.fx = fx;
		}

		/// <summary>Pixels of the chart's first series (the blue bars).</summary>
		static int BluePixels(Image image)
		{
			int n = 0;
			using (Bitmap b = new Bitmap(image))
				for (int y = 0; y < b.Height; y++)
					for (int x = 0; x < b.Width; x++)
					{
						Color c = b.GetPixel(x, y);
						if (c.B > c.R + 80 && c.B > c.G + 40) n++;
					}
			return n;
		}

		/// <summary>The box of the blue pixels, as shares of the image's width and height.</summary>
		static RectangleF BlueBox(Image image)
		{
			int left = image.Width, top = image.Height, right = 0, bottom = 0;
			using (Bitmap b = new Bitmap(image))
				for (int y = 0; y < b.Height; y++)
					for (int x = 0; x < b.Width; x++)
					{
						Color c = b.GetPixel(x, y);
						if (c.B > c.R + 80 && c.B > c.G + 40) { left = Math.Min(left, x); top = Math.Min(top, y); right = Math.Max(right, x); bottom = Math.Max(bottom, y); }
					}
			return RectangleF.FromLTRB((float)left / image.Width, (float)top / image.Height, (float)right / image.Width, (float)bottom / image.Height);
		}

		/// <summary>The printed page's chart stands where the preview's does (within 2% of the page).</summary>
		static void SamePlace(Image preview, Image printed)
		{
			RectangleF a = BlueBox(preview), b = BlueBox(printed);
			Assert.True(new[] { a.Left - b.Left, a.Top - b.Top, a.Right - b.Right, a.Bottom - b.Bottom }.All(d => Math.Abs(d) < 0.02), a + " printed " + b);
		}

		/// <summary>Pixels of text (dark ones).</summary>
		static int DarkPixels(Image image)
		{
			int n = 0;
			using (Bitmap b = new Bitmap(image))
				for (int y = 0; y < b.Height; y++)
					for (int x = 0; x < b.Width; x++)
						if (b.GetPixel(x, y).GetBrightness() < 0.3) n++;
			return n;
		}

		/// <summary>The cells of a BIFF8 workbook by "sheet:row,col" (LABEL and NUMBER records).</summary>
		static Dictionary<string, string> XlsCells(string file)
		{
			byte[] data;
			using (OpenMcdf.RootStorage root = OpenMcdf.RootStorage.OpenRead(file, OpenMcdf.StorageModeFlags.None))
			using (Stream s = root.OpenStream("Workbook"))
			using (MemoryStream ms = new MemoryStream())
			{
				s.CopyTo(ms);
				data = ms.ToArray();
			}
			Dictionary<string, string> cells = new Dictionary<string, string>();
			int sheet = -1;
			for (int pos = 0; pos < data.Length; pos += 4 + BitConverter.ToUInt16(data, pos + 2))
			{
				int id = BitConverter.ToUInt16(data, pos), at = pos + 4;
				Func<string> cell = () => sheet + ":" + BitConverter.ToUInt16(data, at) + "," + BitConverter.ToUInt16(data, at + 2);
				if (id == 0x809) sheet++;
				else if (id == 0x204)
				{
					int chars = BitConverter.ToUInt16(data, at + 6);
					cells[cell()] = (data[at + 8] & 1) != 0 ? Encoding.Unicode.GetString(data, at + 9, chars * 2) : Encoding.GetEncoding(28591).GetString(data, at + 9, chars);
				}
				else if (id == 0x203) cells[cell()] = BitConverter.ToDouble(data, at + 6).ToString();
			}
			return cells;
		}

		[Fact]
		public void Text_export_writes_every_view_as_tab_separated_rows()
		{
			string file = Path.Combine(fx.Work, "report.txt");
			fx.Ui(() => fx.Editor.cmdFile.ExportText(file));

			string text = File.ReadAllText(file);
			Assert.Equal(2, Regex.Matches(text, "\t2004\t2005\t\r\nSales\t1424\t1582\t\r\nUnits\t156\t156\t").Count);
		}

		[Fact]
		public void Xls_export_installs_the_excel_module_from_the_service_and_writes_a_sheet_per_view()
		{
			string file = Path.Combine(fx.Work, "report.xls");
			fx.Ui(() => { fx.Editor.cmdFile.ExportXLS(file); fx.Editor.cmdFile.WaitExport(); });

			Assert.True(File.Exists(Path.Combine(fx.ClientFolder, "Excel Filter", "Excel8.dll")));
			Dictionary<string, string> cells = XlsCells(file);
			foreach (int sheet in new int[] { 1, 2 })
			{
				Assert.Equal("All Geography", cells[sheet + ":0,1"]);
				Assert.Equal("2005", cells[sheet + ":2,2"]);
				Assert.Equal("1424", cells[sheet + ":3,1"]);
				Assert.Equal("156", cells[sheet + ":4,2"]);
			}
		}

		[Fact]
		public void Excel_2000_export_writes_the_frameset_and_the_sheet_pages_from_the_server_templates()
		{
			// the file name follows the last backslash, as a Windows save dialog gives it
			fx.Ui(() => fx.Editor.cmdFile.ExportMHT(fx.Work + @"\web.xls"));

			string main = File.ReadAllText(Path.Combine(fx.Work, "web.xls"));
			Assert.Contains("<x:Name>Sales</x:Name><x:WorksheetSource HRef=\"web_Files/sheet001.htm\"/>", main);
			Assert.Contains("<x:Name>Sales_1</x:Name><x:WorksheetSource HRef=\"web_Files/sheet002.htm\"/>", main);
			string sheet = File.ReadAllText(Path.Combine(fx.Work, "web_Files", "sheet002.htm"));
			Assert.Contains(">All Geography</td>", sheet);
			Assert.Contains("<td class=\"xlHeader\" >2005</td>", sheet);
			Assert.Contains("<td class=\"xlNumber\"  x:num=\"1582\">1582</td>", sheet);
			Assert.Contains("<a href=\"sheet002.htm\" target=\"frSheet\">Sales_1</a>", File.ReadAllText(Path.Combine(fx.Work, "web_Files", "tabstrip.htm")));
			Assert.Contains("<o:File HRef=\"sheet002.htm\"/>", File.ReadAllText(Path.Combine(fx.Work, "web_Files", "filelist.xml")));
			Assert.True(File.Exists(Path.Combine(fx.Work, "web_Files", "stylesheet.css")));
		}

		[Fact]
		public void Gif_export_draws_the_page_with_the_table_and_the_chart()
		{
			string file = Path.Combine(fx.Work, "page.gif");
			fx.Ui(() =>
			{
				Type format = ((object)fx.Editor).GetType().Assembly.GetType("Ixnetra.News.UI.Controls.ExportFormatEnum");
				fx.Editor.cmdFile.ExportTable((dynamic)Enum.Parse(format, "GIF"), file);
			});

			using (Image gif = Image.FromFile(file))
			{
				Assert.Equal(System.Drawing.Imaging.ImageFormat.Gif, gif.RawFormat);
				Assert.True(BluePixels(gif) > 1000);
			}
		}

		[Fact]
		public void Pdf_export_installs_the_pdf_module_from_the_service_and_writes_a_pdf_page_per_report_page()
		{
			string file = Path.Combine(fx.Work, "report.pdf");
			fx.Ui(() => fx.Editor.cmdFile.ExportPDF(file));

			Assert.True(File.Exists(Path.Combine(fx.ClientFolder, "PDF Filter", "wPDF.dll")));
			string pdf = File.ReadAllText(file);
			Assert.StartsWith("%PDF-", pdf);
			Assert.Contains("/Type /Pages /Kids [ 3 0 R ] /Count 1", pdf);
			Assert.Contains("/MediaBox [0 0 595 840]", pdf);
		}

		/// <summary>The pages of the editor's print preview, as its preview dialog draws them.</summary>
		PreviewPageInfo[] Preview()
		{
			PreviewPageInfo[] pages = null;
			fx.Ui(() =>
			{
				EditorFixture.WhenOpen("PrintPreviewDialog", f =>
				{
					PrintDocument document = ((PrintPreviewDialog)f).Document;
					PreviewPrintController preview = new PreviewPrintController();
					document.PrintController = preview;
					document.Print();
					pages = preview.GetPreviewPageInfo();
					f.Close();
				});
				fx.Editor.cmdFile.PrintPreview();
			});
			return pages;
		}

		/// <summary>Prints through the print dialog and returns the PDF that CUPS-PDF writes to ~/PDF.</summary>
		string Print()
		{
			DateTime start = DateTime.Now.AddSeconds(-1);
			fx.Ui(() =>
			{
				EditorFixture.WhenOpen("Print", f => f.AcceptButton.PerformClick());
				fx.Editor.cmdFile.Print();
			});
			string pdf = null;
			for (int i = 0; pdf == null && i < 120; i++, Thread.Sleep(500))
				foreach (string printed in Directory.Exists(fx.PrinterFolder) ? Directory.GetFiles(fx.PrinterFolder, "*.pdf") : new string[0])
					if (File.GetLastWriteTime(printed) >= start && File.ReadAllText(printed, Encoding.GetEncoding(28591)).TrimEnd().EndsWith("%%EOF"))
					{
						pdf = File.ReadAllText(printed, Encoding.GetEncoding(28591));
						File.Delete(printed);
					}
			return pdf;
		}

		/// <summary>A page of the printed PDF as pdftoppm draws it.</summary>
		Image PrintedPage(string pdf, int page)
		{
			string file = Path.Combine(fx.Work, "printed.pdf");
			File.WriteAllText(file, pdf, Encoding.GetEncoding(28591));
			Process.Start("pdftoppm", "-f " + page + " -l " + page + " -r 50 -png -singlefile " + file + " " + file).WaitForExit();
			return Image.FromFile(file + ".png");
		}

		[Fact]
		public void Print_preview_shows_the_page_with_the_table_and_the_chart()
		{
			PreviewPageInfo[] pages = Preview();

			Assert.Single(pages);
			Assert.True(BluePixels(pages[0].Image) > 1000);
		}

		[Fact]
		public void Print_to_the_pdf_printer_writes_the_page()
		{
			string pdf = Print();
			Assert.NotNull(pdf);
			Assert.StartsWith("%PDF-", pdf);
			Assert.Matches("/Subtype\\s*/Image", pdf);
		}

		/// <summary>Chooses the orientation (its option's name) in the page setup of the Printing panel and applies it.</summary>
		void PageSetup(string option)
		{
			fx.Ui(() =>
			{
				object editor = fx.Editor;
				Func<object, string, object> field = (o, name) => o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
				fx.Editor.SelectPanelButton((dynamic)Enum.Parse(editor.GetType().GetNestedType("PanelButton"), "Printing"));
				object frm = field(field(editor, "panPrinting"), "frmPageSetup1");
				((RadioButton)field(frm, option)).Checked = true;
				frm.GetType().GetMethod("btnApply_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(frm, new object[] { null, EventArgs.Empty });
			});
		}

		[Fact]
		public void A_landscape_report_prints_and_previews_on_landscape_pages()
		{
			PageSetup("optHorizontal");
			InsertPage("opLandscape");
			InsertChart();
			try
			{
				PreviewPageInfo[] preview = Preview();
				string pdf = Print();
				Match box = Regex.Match(pdf, "/MediaBox \\[0 0 (\\d+) (\\d+)\\]");
				Assert.All(preview, p => Assert.True(p.Image.Width > p.Image.Height, "preview " + p.Image.Size));
				Assert.True(int.Parse(box.Groups[1].Value) > int.Parse(box.Groups[2].Value), box.Value);
				Image printed = PrintedPage(pdf, 2);
				Assert.True(printed.Width > printed.Height, "page 2 " + printed.Size);
				SamePlace(preview[1].Image, printed);
			}
			finally { RemovePage2(); PageSetup("optVertical"); }
		}

		/// <summary>Inserts page 2 (after page 1, the current one) through the editor's new page dialog, in the orientation of that option.</summary>
		dynamic InsertPage(string option)
		{
			dynamic page = null;
			fx.Ui(() =>
			{
				fx.Editor.ActiveViewPort.CurrentPage = fx.Editor.ActiveViewPort.Content.Pages[0];
				EditorFixture.WhenOpen("frmNewPage", f => { ((RadioButton)f.Controls.Find(option, true)[0]).Checked = true; f.AcceptButton.PerformClick(); });
				fx.Editor.cmdInsert.InsertPage();
				page = fx.Editor.ActiveViewPort.Content.Pages[1];
			});
			return page;
		}

		/// <summary>Inserts a view of the Sales cube on the last page, shown as a chart, by the editor's commands.</summary>
		void InsertChart()
		{
			fx.Ui(() =>
			{
				dynamic view = fx.Editor.ActiveViewPort.Content.Pages[0].Controls[0];
				fx.Editor.cmdPivot.InsertView((dynamic)view.OlapCube[0], false);
				fx.Editor.cmdPivot.ShowChart();
				fx.Editor.cmdPivot.HideTable();
			});
		}

		void RemovePage2()
		{
			fx.Ui(() => fx.Editor.ActiveViewPort.Content.RemovePage(2));
		}

		[Fact]
		public void A_landscape_page_after_a_portrait_one_previews_in_its_own_orientation()
		{
			InsertPage("opLandscape");
			InsertChart();
			try
			{
				PreviewPageInfo[] preview = Preview();
				Assert.Equal(new[] { false, true }, preview.Select(p => p.Image.Width > p.Image.Height).ToArray());
				// printed turned onto the first page's portrait sheet: turned back, it is the preview's page
				Image printed = PrintedPage(Print(), 2);
				printed.RotateFlip(RotateFlipType.Rotate270FlipNone);
				SamePlace(preview[1].Image, printed);
			}
			finally { RemovePage2(); }
		}

		[Fact]
		public void The_view_in_front_is_drawn_over_the_one_behind()
		{
			// the chart, the view inserted last and so in front, moved over the table
			object top = null;
			fx.Ui(() => { dynamic views = fx.Editor.ActiveViewPort.Content.Pages[0].Controls; top = views[1].Top; views[1].Top = views[0].Top; });
			try
			{
				Assert.True(BluePixels(Preview()[0].Image) > 1000);
			}
			finally { fx.Ui(() => { fx.Editor.ActiveViewPort.Content.Pages[0].Controls[1].Top = (dynamic)top; }); }
		}

		[Fact]
		public void A_text_box_prints_its_text()
		{
			dynamic page = InsertPage("opPortrait");
			try
			{
				fx.Ui(() =>
				{
					// a text box as a saved report brings it: its text, place and size (8 x 3 cm, 15 cm down)
					Assembly client = ((object)fx.Editor).GetType().Assembly;
					Type converter = client.GetType("Ixnetra.News.PageLayout.Converter");
					Func<string, float, float, object> cm = (type, x, y) => Activator.CreateInstance(client.GetType("Ixnetra.News.PageLayout." + type),
						converter.GetMethod("CmToUnitX").Invoke(null, new object[] { x }), converter.GetMethod("CmToUnitY").Invoke(null, new object[] { y }));
					dynamic box = Activator.CreateInstance(client.GetType("Ixnetra.News.UI.Controls.Textbox"));
					box.RTFText = @"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs40 Sales by year\par}";
					box.Location = (dynamic)cm("PointUnit", 2, 15);
					box.Size = (dynamic)cm("SizeUnit", 8, 3);
					page.Controls.Add(box);
				});
				Assert.True(DarkPixels(Preview()[1].Image) > 50);
				// the spreadsheet export takes the tables and passes the text box over
				string file = Path.Combine(fx.Work, "with-box.xls");
				fx.Ui(() => { fx.Editor.cmdFile.ExportXLS(file); fx.Editor.cmdFile.WaitExport(); });
				Assert.Equal("1424", XlsCells(file)["1:3,1"]);
			}
			finally { RemovePage2(); }
		}
	}
}
