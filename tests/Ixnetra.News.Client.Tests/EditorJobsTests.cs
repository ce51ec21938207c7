/*
 * Runs the editor's calculus, formatting, chart, page setup, free-form page and options jobs end
 * to end on cube Sales. Each test sets the panels' private controls through EditorSession.Field
 * and invokes their handlers through EditorSession.Call, then reads back the pivot grid, chart,
 * report pages or user settings. All tests share one EditorSession through the "Editor jobs"
 * collection, which runs them one at a time. Most tests start from NewSalesView. Tests that expect
 * a dialog set ed.OnDialog to fill or cancel the form it receives.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Ixnetra.News.Editor;
using Ixnetra.News.Entities;
using Ixnetra.News.PageLayout;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls;
using Xunit;

namespace Ixnetra.News.Client.Tests
{
	/// <summary>
	/// The editor's calculus, formatting, page setup and free-form page jobs on cube Sales of the
	/// OLAP stand-in, through the panels and commands its buttons call. Expected numbers are sums over
	/// stubs/OlapServer/sales.csv: Sales 2004 = 1424, 2005 = 1582; Units 156 in both years.
	/// </summary>
	[Collection("Editor jobs")]
	public class EditorJobsTests
	{
		readonly EditorSession ed;

		/// <summary>
		/// xUnit builds a new instance for each test, so this runs before every test. It clears the
		/// dialog handler and the Unexpected list that an earlier test left on the shared session.
		/// </summary>
		public EditorJobsTests(EditorSession ed)
		{
			this.ed = ed;
			ed.OnDialog = null;
			ed.Unexpected.Clear();
		}

		/// <summary>
		/// Read anew on each use, so after NewSalesView or cmdViewChart it gives the view that is
		/// active at that moment.
		/// </summary>
		PivotTable Pivot { get { return ed.Ui(() => ed.App.ActiveViewPort.Content.ActivePivotTable); } }

		/// <summary>A new report holding the default view of cube Sales (years across, measures down).</summary>
		PivotTable NewSalesView()
		{
			ed.Ui(() =>
			{
				ed.App.cmdFile.New();
				ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Explore);
				ed.App.cmdPivot.InsertView(EditorSession.Field<panExploring>(ed.App, "panExploring").FindCube(EditorSession.ServerName, "Foodmart", "Sales"), false);
			});
			return Pivot;
		}

		/// <summary>The values of the row headed name, once the pivot shows it.</summary>
		decimal[] Row(string name)
		{
			// The pivot can fill after the command returns, so the grid is polled up to 101 times,
			// 200 ms apart, and null comes back if the row never shows. A row counts only when its
			// last header column holds the name and its first cell is not empty. Values are
			// rounded to 6 places to match the expectations, e.g. 1424/156 = 9.128205.
			for (int tries = 0; ; tries++)
			{
				decimal[] row = ed.Ui(() =>
				{
					PivotTable p = Pivot;
					for (int i = 0; i < p.gridContent.Rows; i++)
						if (p.gridRowHeaders[i, p.gridRowHeaders.Cols - 1] != null && p.gridRowHeaders[i, p.gridRowHeaders.Cols - 1].Value.ToString() == name
							&& p.gridContent[i, 0] != null && p.gridContent[i, 0].Value.ToString() != "")
							return Enumerable.Range(0, p.gridContent.Cols).Select(j => decimal.Round(Convert.ToDecimal(p.gridContent[i, j].Value), 6)).ToArray();
					return null;
				});
				if (row != null || tries == 100) return row;
				System.Threading.Thread.Sleep(200);
			}
		}

		/// <summary>Types a named formula into the calculus panel and presses its Apply (=).</summary>
		void Calculate(frmCalculus frm, string name, string formula)
		{
			// Each handler gets a null sender. btnNew_Click runs before the name and formula are
			// set, and Apply runs after them.
			ed.Ui(() =>
			{
				EditorSession.Call(frm, "btnNew_Click", null, EventArgs.Empty);
				EditorSession.Field<TextBox>(frm, "txtName").Text = name;
				frm.formulaTextBox.Text = formula;
				EditorSession.Call(frm, "btnApplyCalculated_Click", null, EventArgs.Empty);
			});
		}

		frmCalculus CalculusPanel()
		{
			// Both features are set before the Calculus panel is selected, since the formulas
			// below use calculated members and Bound.
			Features.Current[FeaturesEnum.CalculatedMembers] = null;
			Features.Current[FeaturesEnum.Bound] = null;
			ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Calculus));
			return ed.Ui(() => EditorSession.Field<frmCalculus>(EditorSession.Field<panCalculus>(ed.App, "panCalculus"), "frmCalculus1"));
		}

		[Fact]
		public void CalculatedMembersAreWorkedOutOnTheQueryResultsAndBadFormulasRefused()
		{
			NewSalesView();
			frmCalculus frm = CalculusPanel();

			// For each year, Price is Sales/Units. Spread is the standard deviation of the pair:
			// for 2004, |1424−156|/√2 = 634√2.
			Calculate(frm, "Price", "[Sales] / [Units]");
			Calculate(frm, "Spread", "StdDev([Sales], [Units])");
			// RatioP gives the second value over the first, times 100: 156/1424×100 ≈ 10.955056
			// for 2004.
			Calculate(frm, "Units %", "RatioP([Sales], [Units])");
			// 2004 has 1424 sales, which is not above 1500, so it gives 2. 2005 has 1582, so it
			// gives 1. The assertion below expects {2, 1}.
			Calculate(frm, "Big year", "If([Sales] > 1500, 1, 2)");
			// √156 ≈ 12.489996, which rounds to 12.49 in both years because Units is 156 in each.
			Calculate(frm, "Root", "Round(Sqrt([Units]), 2)");
			// Bound fixes Sales at member 2004, so both year columns show 1424.
			Calculate(frm, "Sales 2004", "Bound([Sales], [2004])");

			Assert.Equal(new[] { decimal.Round(1424m / 156, 6), decimal.Round(1582m / 156, 6) }, Row("Price"));
			Assert.Equal(new[] { decimal.Round((decimal)(634 * Math.Sqrt(2)), 6), decimal.Round((decimal)(713 * Math.Sqrt(2)), 6) }, Row("Spread"));
			Assert.Equal(new[] { decimal.Round(156m / 1424 * 100, 6), decimal.Round(156m / 1582 * 100, 6) }, Row("Units %"));
			Assert.Equal(new[] { 2m, 1m }, Row("Big year"));
			Assert.Equal(new[] { 12.49m, 12.49m }, Row("Root"));
			Assert.Equal(new[] { 1424m, 1424m }, Row("Sales 2004"));

			string refused = null;
			// Gathers all text on the refused dialog into one string, then cancels the dialog. A
			// null SearchForMember result then shows that "Bad" was not added to the pivot.
			ed.OnDialog = f => { refused = string.Join(" ", Texts(f)); f.DialogResult = DialogResult.Cancel; return true; };
			Calculate(frm, "Bad", "[Sales] + * 2");
			Assert.Contains("ERR_FORMULA_NOT_VALID", refused);
			Assert.Null(ed.Ui(() => Pivot.SearchForMember("Bad", out Ixnetra.News.Olap.Helper.DimensionSelection ds)));
		}

		[Fact]
		public void AMemberUsedTwiceInAFormulaIsNoCircularReference()
		{
			NewSalesView();
			frmCalculus frm = CalculusPanel();
			string refused = null;
			ed.OnDialog = f => { refused = string.Join(" ", Texts(f)); f.DialogResult = DialogResult.Cancel; return true; };

			// Price is used twice, which is not a cycle, so no dialog may open. For 2004: 2 ×
			// 1424/156 = 18.256410.
			Calculate(frm, "Price", "[Sales] / [Units]");
			Calculate(frm, "Twice", "[Price] + [Price]");

			Assert.Null(refused);
			Assert.Equal(decimal.Round(1424m / 156 * 2, 6), Row("Twice")[0]);
		}

		/// <summary>
		/// Depth-first walk over a control's text and the texts of all its descendants, so a
		/// message on any child label is found.
		/// </summary>
		static System.Collections.Generic.IEnumerable<string> Texts(Control c)
		{
			yield return c.Text;
			foreach (Control child in c.Controls)
				foreach (string s in Texts(child))
					yield return s;
		}

		/// <summary>The colour a content cell is painted with.</summary>
		static Color Back(Ixnetra.UI.Controls.Grid.Cell c)
		{
			// GetColors has two out parameters, and their values land in args; the second is the
			// background colour.
			object[] args = { null, null };
			EditorSession.Call(c, "GetColors", args);
			return (Color)args[1];
		}

		[Fact]
		public void TrafficLightsColourTheValuesOfAMeasure()
		{
			PivotTable p = NewSalesView();
			frmCalculus frm = CalculusPanel();

			// Above 1500 is green and below 1450 is salmon. Sales 2004 (1424) turns salmon and
			// 2005 (1582) turns green. The Units row stays white even though 156 is below 1450,
			// because the rule was set only on the selected Sales row.
			ed.Ui(() =>
			{
				// the user clicks the Sales row header, then fills the traffic tab
				p.gridRowHeaders.Selection.Update(p.gridRowHeaders[0, p.gridRowHeaders.Cols - 1]);
				ed.App.ActiveViewPort.Content.RefreshFormattingWindow();
				frm.tabControl1.SelectedTab = EditorSession.Field<TabPage>(frm, "tabTraffic");
				EditorSession.Field<TextBox>(frm, "txtAbove").Text = "1500";
				EditorSession.Field<TextBox>(frm, "txtBelow").Text = "1450";
				EditorSession.Field<ColorPicker>(frm, "pckAboveBack").Color = Color.LightGreen;
				EditorSession.Field<ColorPicker>(frm, "pckBelowBack").Color = Color.Salmon;
				EditorSession.Call(frm, "btnApply_Click_1", null, EventArgs.Empty);
			});

			Assert.Equal(new[] { Color.Salmon, Color.LightGreen, Color.White, Color.White },
				ed.Ui(() => new[] { Back(p.gridContent[0, 0]), Back(p.gridContent[0, 1]), Back(p.gridContent[1, 0]), Back(p.gridContent[1, 1]) }));
		}

		[Fact]
		public void FormattingAppliesToTheCellsAndToTheChart()
		{
			PivotChart p = (PivotChart)NewSalesView();
			ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Formatting));
			frmFormat frm = ed.Ui(() => EditorSession.Field<frmFormat>(EditorSession.Field<panFormatting>(ed.App, "panFormatting"), "frmFormat1"));

			ed.Ui(() =>
			{
				frm.cmbApplyTo.SelectedItem = "LBL_CONTENT";
				EditorSession.Field<CheckBox>(frm, "chkBold").Checked = true;
				EditorSession.Field<ColorPicker>(frm, "pctBackColor").Color = Color.LightYellow;
				EditorSession.Field<NumericUpDown>(frm, "udDecimalPositions").Value = 2;
				EditorSession.Field<TextBox>(frm, "txtPrefix").Text = "$";
				EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
			});
			// The content cells take bold, back colour, 2 decimals and the "$" prefix. The next
			// assertion checks that the row headers do not turn bold.
			Format cell = ed.Ui(() => p.gridContent[0, 0].VisualProperties.Format);
			Assert.Equal(new object[] { TriState.True, Color.LightYellow, 2, "$" }, new object[] { cell.Bold, cell.BackColor, cell.Decimals, cell.Prefix });
			Assert.NotEqual(TriState.True, ed.Ui(() => p.gridRowHeaders[0, 0].VisualProperties.Format.Bold));

			// the chart: bars of 2005 green and every text dark red
			ed.Ui(() => EditorSession.Call(ed.App, "cmdViewChart"));
			ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Formatting));
			// Once the chart is shown, the panel offers only the chart's targets in place of the
			// content/header choices.
			Assert.Equal(new object[] { "LBL_AXIS", "LBL_BARS", "LBL_REFERENCE", "LBL_ALL" }, ed.Ui(() => frm.cmbApplyTo.Items.Cast<object>().ToArray()));
			ed.Ui(() =>
			{
				// The multi-colour picker holds a colour picker for each series, found by the
				// column name "2005".
				frm.cmbApplyTo.SelectedItem = "LBL_ALL";
				((ColorPicker)EditorSession.Field<Control>(frm, "multiColorPicker1").Controls.Find("2005", true)[0]).Color = Color.SeaGreen;
				EditorSession.Field<ColorPicker>(frm, "pctFontColor").Color = Color.DarkRed;
				EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
			});
			Assert.Equal(Color.SeaGreen, ed.Ui(() => p.chartContent.Format.BarColors["2005"]));
			Assert.Equal(Color.DarkRed, ed.Ui(() => p.chartContent.AxisFormat.FontColor));
		}

		[Fact]
		public void AStackedChartKeepsItsSeriesItemSoItsTypeCanBeSetBack()
		{
			PivotChart p = (PivotChart)NewSalesView();
			ed.Ui(() => EditorSession.Call(ed.App, "cmdViewChart"));
			// Types 2 and 3, then 0 again. On each pass the panel is reopened and must still offer
			// LBL_BARS. The 2005 bar colour's green part is type×40 (80, 120, 0), so each pass's
			// colour can be told apart.
			foreach (int type in new[] { 2, 3, 0 })
			{
				ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Formatting));
				frmFormat frm = ed.Ui(() => EditorSession.Field<frmFormat>(EditorSession.Field<panFormatting>(ed.App, "panFormatting"), "frmFormat1"));
				Assert.Contains("LBL_BARS", ed.Ui(() => frm.cmbApplyTo.Items.Cast<object>().ToArray()));
				ed.Ui(() =>
				{
					frm.cmbApplyTo.SelectedItem = "LBL_ALL";
					EditorSession.Field<ComboBox>(frm, "cmbType").SelectedIndex = type;
					((ColorPicker)EditorSession.Field<Control>(frm, "multiColorPicker1").Controls.Find("2005", true)[0]).Color = Color.FromArgb(255, 0, type * 40, 0);
					EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
				});
				Assert.Equal((ChartType)type, ed.Ui(() => p.chartContent.Type));
				Assert.Equal(Color.FromArgb(255, 0, type * 40, 0), ed.Ui(() => p.chartContent.Format.BarColors["2005"]));
			}
		}

		[Fact]
		public void SwitchingFromPercentageToNumberKeepsOnlyTheMinusSign()
		{
			PivotTable p = NewSalesView();
			ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Formatting));
			frmFormat frm = ed.Ui(() => EditorSession.Field<frmFormat>(EditorSession.Field<panFormatting>(ed.App, "panFormatting"), "frmFormat1"));

			ed.Ui(() =>
			{
				frm.cmbApplyTo.SelectedItem = "LBL_CONTENT";
				// the user picks the minus-sign style, then Percentage, then Number again
				EditorSession.Field<ListView>(frm, "lstvExamples").Items[0].Focused = true;
				// Focusing the first example and calling the handler stands in for the user's
				// click on that example.
				EditorSession.Call(frm, "lstvExamples_SelectedIndexChanged", null, EventArgs.Empty);
				EditorSession.Field<ListBox>(frm, "lstCategory").SelectedItem = "LBL_PERCENTAGE";
				EditorSession.Field<ListBox>(frm, "lstCategory").SelectedItem = "LBL_NUMBER";
				EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
			});
			Format cell = ed.Ui(() => p.gridContent[0, 0].VisualProperties.Format);
			// After the category goes to Percentage and back to Number, only the "-" prefix on
			// negatives remains: no suffix on negatives or zeros is left over.
			Assert.Equal(new[] { "-", "", "" }, new[] { cell.Negatives.Prefix, cell.Negatives.Suffix, cell.Zeros.Suffix });
		}

		frmPageSetup PageSetup()
		{
			ed.Ui(() => ed.App.SelectPanelButton(ApplicationEditor.PanelButton.Printing));
			return ed.Ui(() => EditorSession.Field<frmPageSetup>(EditorSession.Field<panPrinting>(ed.App, "panPrinting"), "frmPageSetup1"));
		}

		[Fact]
		public void PageSetupSetsPaperMarginsOrientationAndViewsPerPage()
		{
			NewSalesView();
			// Adds a second Sales view by its path, server/catalog/cube, so the layout has two
			// views to arrange.
			ed.Ui(() => ed.App.cmdPivot.InsertView(EditorSession.ServerName + "/Foodmart/Sales", false));
			frmPageSetup frm = PageSetup();

			ed.Ui(() =>
			{
				EditorSession.Field<ComboBox>(frm, "cboPaperSize").SelectedItem = "LBL_PAPER_LEGAL";
				EditorSession.Field<NumericUpDown>(frm, "eudTop").Value = 2;
				EditorSession.Field<NumericUpDown>(frm, "eudLeft").Value = 1.5m;
				EditorSession.Field<tabOrganizar>(frm, "tabOrganizar1").Layout = Layout.One;
				EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
			});
			Ixnetra.News.UI.Controls.Report r = ed.Ui(() => ed.App.ActiveViewPort.Content);
			Assert.Equal("LBL_PAPER_LEGAL", r.PaperSize.Tag);
			Assert.Equal(new[] { 2.0, 1.5 }, new[] { Math.Round(Converter.UnitToCmY(r.Margins.Top), 2), Math.Round(Converter.UnitToCmX(r.Margins.Left), 2) });
			// Layout.One puts one view on each page, so there are two pages with one control
			// apiece. Margins are read back in centimetres, rounded to 2 places.
			Assert.Equal(new[] { 1, 1 }, ed.Ui(() => r.Pages.Cast<Page>().Select(pg => pg.Controls.Count).ToArray()));

			ed.Ui(() =>
			{
				EditorSession.Field<RadioButton>(frm, "optHorizontal").Checked = true;
				EditorSession.Field<tabOrganizar>(frm, "tabOrganizar1").Layout = Layout.Two;
				EditorSession.Call(frm, "btnApply_Click", null, EventArgs.Empty);
			});
			Page page = ed.Ui(() => (Page)r.Pages[0]);
			// Landscape with Layout.Two puts both views on one page, and the second must start to
			// the right of the first's right edge.
			Assert.Equal(new object[] { 1, PageOrientationEnum.Landscape, 2 }, ed.Ui(() => new object[] { r.Pages.Count, page.PaperOrientation, page.Controls.Count }));
			Assert.True(ed.Ui(() => page.Controls[1].Left > page.Controls[0].Left + page.Controls[0].Width), "side by side");

		}

		[Fact]
		public void AnInchOfThePageIsAsManyPixelsAsTheDeviceHasPerInch()
		{
			using (Bitmap b = new Bitmap(1, 1))
			{
				b.SetResolution(96, 96);
				Converter c = new Converter(Graphics.FromImage(b));
				// At 96 dpi one inch is 96 pixels each way, and 96 pixels convert back to 10000
				// units, the units of one inch.
				Assert.Equal(new[] { 96, 96, 10000, 10000 }, new int[] { c.UnitToPixelX(Converter.InchToUnitX(1)), c.UnitToPixelY(Converter.InchToUnitY(1)), c.PixelToUnitX(96), c.PixelToUnitY(96) });
			}
		}

		/// <summary>Presses the text box button and clicks into the last page at (x, y) pixels of its printable area.</summary>
		Textbox DrawTextbox(int x, int y)
		{
			// Pushes the text box tool, then clicks on the last page. The point is offset by
			// PageContentLocation inside the page content, mapped through the screen to the view,
			// and made relative to dummyFocus, which receives the mouse events. The new box is the
			// last control on that page.
			return ed.Ui(() =>
			{
				ReportView view = ed.App.ActiveViewPort;
				ToolBarButton b = EditorSession.Field<ToolBarButton>(ed.App, "cmdCreateTextbox");
				b.Pushed = true;
				EditorSession.Call(ed.App, "SimulatedButtonClick", null, new ToolBarButtonClickEventArgs(b));
				PageView pv = EditorSession.Field<ArrayList>(view, "PageViews").Cast<PageView>().Last();
				Point at = EditorSession.Field<Point>(pv, "PageContentLocation");
				at = view.PointToClient(EditorSession.Field<Control>(pv, "PageContent").PointToScreen(new Point(at.X + x, at.Y + y)));
				Control dummy = EditorSession.Field<Control>(view, "dummyFocus");
				MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, at.X - dummy.Left, at.Y - dummy.Top, 0);
				EditorSession.Call(view, "dummyFocus_MouseMove", dummy, e);
				EditorSession.Call(view, "dummyFocus_MouseDown", dummy, e);
				return (Textbox)pv.Content.Controls[pv.Content.Controls.Count - 1];
			});
		}

		[Fact]
		public void AFreeFormPageTakesTextBoxesInZOrder()
		{
			NewSalesView();
			frmPageSetup setup = PageSetup();
			// A custom layout lets the inserted page be free-form. The dialog that InsertPage
			// opens is answered with landscape.
			ed.Ui(() => { EditorSession.Field<tabOrganizar>(setup, "tabOrganizar1").Layout = Layout.Custom; EditorSession.Call(setup, "btnApply_Click", null, EventArgs.Empty); });
			ed.OnDialog = f =>
			{
				EditorSession.Field<RadioButton>(f, "opLandscape").Checked = true;
				EditorSession.Call(f, "btnOK_Click", null, EventArgs.Empty);
				return true;
			};
			ed.Ui(() => ed.App.cmdInsert.InsertPage());
			Page page = ed.Ui(() => ed.App.ActiveViewPort.CurrentPage);
			Assert.Equal(new object[] { 2, 2, PageOrientationEnum.Landscape }, ed.Ui(() => new object[] { ed.App.ActiveViewPort.Content.Pages.Count, page.Number, page.PaperOrientation }));

			Textbox first = DrawTextbox(40, 40), second = DrawTextbox(50, 50);
			// PageViews[1] is the view of the second, inserted page. The rich text box is the one
			// whose TextboxView holds the first box.
			RichTextBox text = ed.Ui(() => EditorSession.Field<RichTextBox>(EditorSession.Field<ArrayList>(EditorSession.Field<ArrayList>(ed.App.ActiveViewPort, "PageViews")[1], "ControlViews").Cast<TextboxView>().First(x => x.Content == first), "richTextBox1"));
			ed.Ui(() => text.SelectedText = "Sales by year");  // the user types into the first box
			Assert.Equal(new BaseControl[] { first, second }, ed.Ui(() => page.Controls.Cast<BaseControl>().ToArray()));
			Assert.Equal("Sales by year", ed.Ui(() => text.Text.Trim()));
			Assert.Contains("Sales by year", ed.Ui(() => first.RTFText));
			ed.Ui(() => { first.RTFText = @"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0 Totals\par}"; });  // changed from outside the box
			Assert.Equal("Totals", ed.Ui(() => text.Text.Trim()));

			// The first box is put in the selection, so BringToFront moves it to the end of the
			// page's Controls (the top), and SendToBack moves it back to the start.
			ed.Ui(() => { ed.App.ActiveViewPort.Content.ActiveSelection.Controls.Add(first, false); ed.App.cmdEdit.BringToFront(); });
			Assert.Equal(new BaseControl[] { second, first }, ed.Ui(() => page.Controls.Cast<BaseControl>().ToArray()));
			ed.Ui(() => ed.App.cmdEdit.SendToBack());
			Assert.Equal(new BaseControl[] { first, second }, ed.Ui(() => page.Controls.Cast<BaseControl>().ToArray()));

			// zoom from 75% to 150%: the page and the boxes on it (the first still selected) double
			int before = ed.Ui(() => text.Parent.Width);
			ed.Ui(() => ed.App.cmbZoom.SelectedItem = "150%");
			Assert.Equal(1.5f, ed.Ui(() => ed.App.ActiveViewPort.Zoom));
			// 150% is twice 75%, so the width doubles within ±4 pixels of rounding.
			Assert.InRange(ed.Ui(() => text.Parent.Width), before * 2 - 4, before * 2 + 4);

			// the tab menu's Rename names the selected box
			ed.OnDialog = f => { EditorSession.Field<TextBox>(f, "txtValue").Text = "Notes"; f.DialogResult = DialogResult.OK; return true; };
			ed.Ui(() =>
			{
				// A new tab button set as the active tab takes the place of the right click.
				// Rename then applies to the first box, which is still selected.
				ReportView v = EditorSession.Field<ReportView>(ed.App, "reportViewCenter");
				// as a right click on the tab sets it, without its popup menu
				typeof(ReportView).GetField("_activeTab", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(v, new Ixnetra.News.Windows.Forms.nTabButton());
				EditorSession.Call(v, "mnuTabRenombrar_Click", null, EventArgs.Empty);
			});
			Assert.Equal("Notes", ed.Ui(() => first.Name));
		}

		[Fact]
		public void TheDeleteKeyKeepsTheLastView()
		{
			NewSalesView();
			ed.Ui(() =>
			{
				// With nothing selected, Delete must leave the report's only view in place.
				ed.App.ActiveViewPort.Content.ActiveSelection.Clear();
				EditorSession.Call(ed.App.ActiveViewPort, "dummyFocus_KeyDown", null, new KeyEventArgs(Keys.Delete));
			});
			Assert.Equal(1, ed.Ui(() => ed.App.ActiveViewPort.Content.ControlQuantity));
		}

		[Fact]
		public void TheOptionsSetTheUnitsOfTheRulers()
		{
			NewSalesView();
			ed.Ui(() => ed.App.cmdView.SetPageView());
			// The dialog handler calls choose when the dialog opens, so the same handler serves
			// both runs: index 1 for inches, 0 otherwise.
			Func<Units> choose = null;
			ed.OnDialog = f =>
			{
				((frmOptions)f).cboUnits.SelectedIndex = choose() == Units.Inches ? 1 : 0;
				EditorSession.Call(f, "btnOK_Click", null, EventArgs.Empty);
				return true;
			};
			choose = () => Units.Inches;
			ed.Ui(() => ed.App.cmdView.Options());
			Assert.Equal(new[] { Units.Inches, Units.Inches }, ed.Ui(() => new[] { ed.App.UserSettings.Units, EditorSession.Field<RulerTop>(ed.App.ActiveViewPort, "rulerTop").Units }));
			// The units are also kept in the stored startup settings, read here as the Value of
			// the second entry. The test ends back on centimetres.
			Assert.Equal(Units.Inches, (Units)((ValuePair)((object[])Ixnetra.Remoter.Rules.Call("UserOptions.GetStartupSettings"))[1]).Value);
			choose = () => Units.Centimeters;
			ed.Ui(() => ed.App.cmdView.Options());
			Assert.Equal(Units.Centimeters, ed.Ui(() => ed.App.UserSettings.Units));
		}
	}

	/// <summary>
	/// One EditorSession is created for the whole collection and shared by its tests.
	/// DisableParallelization keeps the collection from running alongside others.
	/// </summary>
	[CollectionDefinition("Editor jobs", DisableParallelization = true)]
	public class EditorJobsCollection : ICollectionFixture<EditorSession> { }
}
