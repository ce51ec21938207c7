/*
 * Drives one shared editor through its pivot jobs on the Sales and Budget cubes, and checks each
 * outcome through the exported table, the query tree the pivot builds, or the bounds and
 * visibility of the view's panels. Every action runs on the editor's UI thread through ed.Ui.
 * Dialogs are answered by setting ed.OnDialog before the call that opens them: the fixture's timer
 * hands each open modal form to that delegate from the message loop while the opening call is
 * still blocked. Helpers reach private fields, handlers and methods by reflection through
 * EditorOnService.Field and Call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Ixnetra.News.Editor;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Ixnetra.Remoter;
using Ixnetra.UI.Controls.Grid;
using Xunit;

namespace Ixnetra.News.Client.Tests
{
	/// <summary>
	/// The editor's pivot jobs on the Foodmart cubes of the OLAP stand-in. Every expected number
	/// is a sum over stubs/OlapServer/sales.csv or budget.csv (e.g. Sales 2004 = 1424, the 16 rows
	/// of 2004; Canada 2004 Q2 = Toronto May 200 + Vancouver Jun 60 = 260).
	/// </summary>
	[Collection("Pivot jobs")]
	public class PivotJobsTests : IClassFixture<EditorOnService>
	{
		/// <summary>
		/// A cube's full id as InsertView takes it and GetFullId returns it: server name, catalog
		/// and cube, joined by "/".
		/// </summary>
		const string Sales = EditorOnService.ServerName + "/Foodmart/Sales";
		readonly EditorOnService ed;

		/// <summary>
		/// xUnit builds a new instance for each test but keeps one fixture for the class, so a
		/// handler or listed dialogs left by an earlier test are cleared here.
		/// </summary>
		public PivotJobsTests(EditorOnService ed)
		{
			this.ed = ed;
			ed.OnDialog = null;
			ed.Unexpected.Clear();
		}

		[Fact]
		public void ClickingACubeOfTheTreeExploresIt()
		{
			// An empty report, so the tree's click has no earlier view to act on.
			ed.Ui(() => ed.App.cmdFile.New());
			ed.Ui(() =>
			{
				// The tree is reached through two private fields: the exploring panel, then its
				// cube tree control.
				CubeTree tree = EditorOnService.Field<CubeTree>(EditorOnService.Field<panExploring>(ed.App, "panExploring"), "cubeTreeView");
				TreeView nodes = EditorOnService.Field<TreeView>(tree, "treeView1");
				TreeNode sales = nodes.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == EditorOnService.ServerName).Nodes[0].Nodes[0];
				// The click handler runs first and the selection moves afterwards; the cube check
				// below shows that this pair opens a view of the selected node.
				EditorOnService.Call(tree, "treeView1_Click", nodes, EventArgs.Empty);
				nodes.SelectedNode = sales;
			});

			// GetOlapCube(0) is the first cube of the active pivot.
			Assert.Equal("Sales", ed.Ui(() => Pivot.GetOlapCube(0).CubeName));
			// OnScreen compares the view's screen rectangle with the form's client area, on the UI
			// thread.
			Assert.True(ed.OnScreen(View));
			// Exported rows: the filter dimensions with their members, an empty row, the column
			// headers, then one row per measure.
			Assert.Equal(new[] { "Geography:|All Geography|Product:|All Products", "", "|2004|2005", "Sales|1424|1582", "Units|156|156" }, Table());
			Assert.Empty(ed.Unexpected);
		}

		[Fact]
		public void EnterOnACubeReachedWithTheArrowKeysExploresIt()
		{
			ed.Ui(() => ed.App.cmdFile.New());
			ed.Ui(() =>
			{
				CubeTree tree = EditorOnService.Field<CubeTree>(EditorOnService.Field<panExploring>(ed.App, "panExploring"), "cubeTreeView");
				TreeView nodes = EditorOnService.Field<TreeView>(tree, "treeView1");
				TreeNode sales = nodes.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == EditorOnService.ServerName).Nodes[0].Nodes[0];
				// OnKeyDown is protected; Call finds non-public methods up the type hierarchy
				// whose parameter types fit the arguments.
				EditorOnService.Call(nodes, "OnKeyDown", new KeyEventArgs(Keys.Home));
				// The limit of 100 presses ends the loop if the selection never reaches the node,
				// instead of hanging the UI thread.
				for (int i = 0; i < 100 && nodes.SelectedNode != sales; i++)
					EditorOnService.Call(nodes, "OnKeyDown", new KeyEventArgs(Keys.Down));
				// '\r' is the character Enter produces in a KeyPress event.
				EditorOnService.Call(tree, "treeView1_KeyPress", nodes, new KeyPressEventArgs('\r'));
			});

			Assert.Equal("Sales", ed.Ui(() => Pivot.GetOlapCube(0).CubeName));
			Assert.Empty(ed.Unexpected);
		}

		[Fact]
		public void MergingTheBudgetCubeAddsItsMeasure()
		{
			// The Budget cube is merged with true, so it joins the active Sales view; Explore
			// passes false to get a fresh view instead.
			Explore();
			ed.Ui(() => ed.App.cmdPivot.InsertView(EditorOnService.ServerName + "/Foodmart/Budget", true));
			// Only the two measures stay checked, one from each cube.
			PickMembers("Measures", "[Measures].[Sales]", "[Measures].[Budget]");

			// Skip(3) drops the filter, empty and column header rows; the rows are sorted because
			// this test does not fix the order of measures from two cubes.
			Assert.Equal(new[] { "Budget|950|1695", "Sales|1424|1582" }, Table().Skip(3).OrderBy(r => r));
			Assert.Equal("Sales + Budget", ed.Ui(() => Pivot.GetTitle()));
		}

		[Fact]
		public void MergingACubeTheViewAlreadyHasOpensANewView()
		{
			Explore();
			// Pivot reads the active pivot again on every access, so the earlier one has to be
			// kept here.
			PivotTable first = Pivot;
			ed.Ui(() => ed.App.cmdPivot.InsertView(Sales, true));

			Assert.NotSame(first, Pivot);
			// Each pivot holds a single cube: Sales was not merged into the view that already had
			// it.
			Assert.Equal(new[] { 1, 1 }, ed.Ui(() => new[] { first.OlapCubeCount, Pivot.OlapCubeCount }));
		}

		[Fact]
		public void AReportWhoseCubeIsGoneIsMatchedToAnotherWhenOpened()
		{
			OlapServer old = new OlapServer();
			old.Name = "PivotJobs old";
			old.Server = ed.OlapAddress;
			old.Provider = "MS Analysis Services";
			old.SelectAllCubes = true;
			Rules.Call("OlapServers.AddServer", old);
			// The tree is refreshed so its servers match the stored records.
			ed.Ui(() => CubeTree.Update());
			string file = System.IO.Path.GetTempFileName();
			try
			{
				ed.Ui(() => { ed.App.cmdFile.New(); ed.App.cmdPivot.InsertView("PivotJobs old/Foodmart/Sales", false); ed.App.cmdFile.SaveAsFile(file); });
				// Once the server is removed, the saved report refers to a cube id that no stored
				// server has.
				Rules.Call("OlapServers.RemoveServer", Rules.Call("OlapServers.GetServer", "PivotJobs old"));
				ed.Ui(() => CubeTree.Update());
				string[] offered = null;
				ed.OnDialog = f =>
				{
					// The matching dialog holds one row per missing cube, so Single expects
					// exactly one.
					MatchCubes row = EditorOnService.Field<Panel>((frmMatchCubes)f, "panCubes").Controls.Cast<MatchCubes>().Single();
					ComboBox cubes = EditorOnService.Field<ComboBox>(row, "cmbCubeList");
					offered = cubes.Items.Cast<string>().Skip(1).Where(c => c.StartsWith(EditorOnService.ServerName + "/")).ToArray(); // other servers may be stored too
					// The row is given the index of the Sales cube's full id in its combo.
					row.SetSelectedIndex(cubes.Items.IndexOf(Sales));
					EditorOnService.Click(f, "btnOK");
					return true;
				};

				// OpenFromFile blocks until the matching dialog has been answered by the handler
				// above.
				Assert.True(ed.Ui(() => ed.App.cmdFile.OpenFromFile(file)));
				Assert.Equal(new[] { Sales, EditorOnService.ServerName + "/Foodmart/Budget" }, offered);
				Assert.Equal(Sales, ed.Ui(() => Pivot.GetOlapCube(0).GetFullId()));
				// Row 3 is the first measure row; the figures match the earlier Sales view, so the
				// report reads from the matched cube.
				Assert.Equal("Sales|1424|1582", Table()[3]);
			}
			finally { System.IO.File.Delete(file); }
		}

		[Fact]
		public void ThePickerChoosesMembersAndTheSearchFindsThem()
		{
			Explore();
			// The columns become the two Q1 members, one per year.
			PickMembers("Time", "[Time].[2004].[Q1]", "[Time].[2005].[Q1]");
			// The same delegate serves two dialogs. Clicking btnFind opens a search form modally
			// inside the picker's answer; a later tick hands that form to this delegate through
			// the else branch, and after f.Close the picker's answer goes on to btnOK. The
			// fixture's answering list keeps the picker from being answered twice meanwhile.
			ed.OnDialog = f =>
			{
				if (f is DimensionPickerForm)
				{
					// Pick with no members expands everything and unchecks it all, so only what
					// the search selects stays checked.
					Pick(f);
					EditorOnService.Click(f, "btnFind");
					EditorOnService.Click(f, "btnOK");
				}
				else
				{
					// The expected table shows that "uni" leaves only the Units measure selected.
					EditorOnService.Field<TextBox>(f, "txtSearch").Text = "uni";
					EditorOnService.Click(f, "btnFindAll");
					EditorOnService.Click(f, "btnSelect");
					f.Close();
				}
				return true;
			};
			ed.Ui(() => EditorOnService.Call(View, "PopUpDimensionSelection", Pivot.GetDimensionSelectionByName("Measures"), true));

			// Skip(2) keeps the column header row and the single measure row.
			Assert.Equal(new[] { "|Q1|Q1", "Units|45|50" }, Table().Skip(2));
			Assert.Empty(ed.Unexpected);
		}

		[Fact]
		public void HierarchyEditsGroupCopyRenameAndDeleteMembers()
		{
			FeaturesEnum[] features = { FeaturesEnum.DimensionHierarchyEdition, FeaturesEnum.DimensionHierarchyNewMembers, FeaturesEnum.DimensionHierarchyDeleteMembers };
			// The three hierarchy features are added for this test only; the finally block removes
			// them because the editor and its features outlive each test in the shared fixture.
			foreach (FeaturesEnum feature in features) Features.Current[feature] = null;
			try
			{
				ExploreSalesByGeography();
				string message = null;
				// Besides the picker itself (the last branch), the cmdNew click opens an InputBox
				// for the group's name and the Delete key opens an nMessageBox; both go through
				// this delegate while the picker's answer is still running.
				ed.OnDialog = f =>
				{
					if (f is InputBox)
					{
						EditorOnService.Field<TextBox>(f, "txtValue").Text = "North America";
						EditorOnService.Click(f, "btnOK");
						return true;
					}
					if (f is Ixnetra.News.Windows.Forms.nMessageBox)
					{
						message = EditorOnService.Field<Label>(f, "lblMessage").Text;
						EditorOnService.Click(f, "btnYes");
						return true;
					}
					Focus(f, "[Geography].[All Geography]");
					// The new group appears under the id [Geography].[All Geography].[North
					// America_1], as the calls below use it.
					EditorOnService.Click(f, "cmdNew");
					// With the group and Mexico unchecked, the members that stay checked are what
					// cmdCopy takes; the paste puts their shadows (USA_1, Canada_1) under the
					// group.
					Check(f, "[Geography].[All Geography].[North America_1]", false);
					Check(f, "[Geography].[Mexico]", false);
					EditorOnService.Click(f, "cmdCopy");
					Check(f, "[Geography].[Mexico]", true);
					Focus(f, "[Geography].[All Geography].[North America_1]");
					EditorOnService.Click(f, "cmdPaste");
					Focus(f, "[Geography].[Mexico]");
					// Mexico is renamed in place through the tree's edit box; the final table
					// shows it as Mexico City.
					EditorOnService.Click(f, "cmdRename");
					EditorOnService.Field<TextBox>(Tree(f), "backupTextbox").Text = "Mexico City";
					EditorOnService.Click(f, "btnOK");
					// USA_1 is unchecked before the Delete key acts on the focused Canada_1 row,
					// then checked again together with the group.
					Check(f, "[Geography].[USA_1]", false);
					Focus(f, "[Geography].[Canada_1]");
					EditorOnService.Call(Picker(f), "tree_KeyDown", null, new KeyEventArgs(Keys.Delete));
					Check(f, "[Geography].[USA_1]", true);
					Check(f, "[Geography].[All Geography].[North America_1]", true);
					EditorOnService.Click(f, "btnOK");
					return true;
				};
				ed.Ui(() => EditorOnService.Call(View, "PopUpDimensionSelection", Pivot.GetDimensionSelectionByName("Geography"), true));

				// The confirmation counts a single member: only Canada_1 was deleted.
				Assert.Equal("Delete 1 members?", message);
				// the group holds a shadow of USA (its numbers), the shadow of Canada was deleted
				Assert.Equal(new[] { "USA|904|925", "Canada|520|657", "Mexico City||", "USA|904|925", "North America||" }, Table().Skip(3));
				// Errors raised in event handlers would be listed here by the fixture's
				// ThreadException handler.
				Assert.Empty(ed.Unexpected);
			}
			finally { foreach (FeaturesEnum feature in features) Features.Current.Remove(feature); }
		}

		[Fact]
		public void WithoutTheHierarchyFeaturesThePickerOffersNoEdits()
		{
			ExploreSalesByGeography();
			int items = 0;
			ed.OnDialog = f =>
			{
				Focus(f, "[Geography].[USA]");
				EditorOnService.Click(f, "cmdNew");
				EditorOnService.Click(f, "cmdCopy");
				EditorOnService.Call(Picker(f), "tree_KeyDown", null, new KeyEventArgs(Keys.Delete));
				// The count is read after the three edits; the assertion below expects the
				// unedited tree's count, so nothing was added or removed.
				items = Tree(f).Items.Count;
				EditorOnService.Click(f, "btnOK");
				return true;
			};
			ed.Ui(() => EditorOnService.Call(View, "PopUpDimensionSelection", Pivot.GetDimensionSelectionByName("Geography"), true));

			Assert.Equal(9, items);
			Assert.Empty(ed.Unexpected);
			// The clipboard may hold nothing or another owner's list, but not a member list copied
			// from this pivot.
			Assert.False(ClipboardNews.IsClipboardTypeAvailableToPaste(ClipboardContentType.MemberList) && ((MemberListStruct)ClipboardNews.GetClipboardContentByType(ClipboardContentType.MemberList)).Owner == ed.Ui(() => Pivot));
		}

		[Fact]
		public void PivotCommandsDrillSortRankFilterAndGoBack()
		{
			Explore();
			ed.Ui(() =>
			{
				// 2004 drills into its quarters and Geography goes on the rows, in one UI call.
				ed.App.cmdPivot.DrillDown(E("[Time].[2004]"));
				ed.App.cmdPivot.Add("Geography", FillDirection.ROWS);
			});
			// the row headers show both levels (measure, country) and the values all fit in the view
			GridView rows = ed.Ui(() => EditorOnService.Field<GridView>(View, "gridRowHeadersView"));
			GridView values = ed.Ui(() => EditorOnService.Field<GridView>(View, "gridContentView"));
			// No scrolling is needed: the row header grid is as wide as its content and the value
			// grid as tall as its content.
			Assert.True(ed.Ui(() => rows.ClientSize.Width >= rows.CustomScrollArea.Width && values.ClientSize.Height >= values.CustomScrollArea.Height));
			// With Measures removed, Sales stays as a filter, so the rows are countries and the
			// columns are the 2004 quarters.
			ed.Ui(() => ed.App.cmdPivot.RemoveDimension("Measures"));
			Assert.Equal(new[] { "|Q1|Q2|Q3|Q4", "USA|245|189|215|255", "Canada|24|260|170|66", "Mexico||||" }, Table().Skip(2));

			// Descending on Q2: Canada 260, then USA 189, then the empty Mexico row.
			ed.Ui(() => ed.App.cmdPivot.Sort(SortOrder.Descending, new[] { E("[Time].[2004].[Q2]") }));
			Assert.Equal(new[] { "Canada", "USA", "Mexico" }, RowHeaders());
			// Keeping the single bottom row on Q2 leaves USA (189) and not the empty Mexico row.
			ed.Ui(() => ed.App.cmdPivot.Bottom(1, new[] { E("[Time].[2004].[Q2]") }));
			Assert.Equal(new[] { "USA" }, RowHeaders());
			// The ranking applies to USA's cities too: Seattle has 39 in Q2 against Boston's 150,
			// so only Seattle remains.
			ed.Ui(() => ed.App.cmdPivot.DrillDown(E("[Geography].[USA]")));
			Assert.Equal(new[] { "Seattle|200|39|175|130" }, Table().Skip(3));
			// Back returns to the ranked countries; Forward restores the drilled cities.
			ed.Ui(() => ed.App.cmdView.Back());
			Assert.Equal(new[] { "USA" }, RowHeaders());
			ed.Ui(() => ed.App.cmdView.Forward());
			Assert.Equal(new[] { "Seattle" }, RowHeaders());

			ed.Ui(() =>
			{
				// Time goes back to its top member and Product is filtered to Drinks.
				ed.App.cmdPivot.DrillUp(E("[Time].[2004]"));
				ed.App.cmdPivot.Filter(E("[Product].[Drinks]"));
			});
			// the ranking went with the Q2 tuple; Drinks in Seattle over both years: 120+80+130+140+64
			Assert.Equal(new[] { "Product:|Drinks|Measures:|Sales", "", "|All Time", "Seattle|534", "Boston|568" }, Table());
		}

		[Fact]
		public void TheViewsContextMenuSortsRanksDrillsAndRemoves()
		{
			ExploreSalesByGeography();
			ed.Ui(() => ed.App.cmdPivot.DrillDown(E("[Time].[2004]")));
			// RightClick makes the Q2 header the cell the context menu acts on.
			RightClick("Q2");
			Menu("mnuSortDesc");
			Assert.Equal(new[] { "Canada", "USA", "Mexico" }, RowHeaders());
			RightClick("Q2");
			// mnuTopN asks for a count in frmNumberSelection; with 1 the top row on Q2 is Canada
			// with 260.
			ed.OnDialog = f =>
			{
				EditorOnService.Field<TextBox>((frmNumberSelection)f, "txtNumber").Text = "1";
				EditorOnService.Click(f, "btnOK");
				return true;
			};
			Menu("mnuTopN");
			Assert.Equal(new[] { "Canada|24|260|170|66" }, Table().Skip(3));
			RightClick("Q2");
			// mnuTopAll lifts the ranking, so all countries come back before USA is drilled.
			Menu("mnuTopAll");
			RightClick("USA");
			Menu("mnuDrillDown");
			Assert.Equal(new[] { "Boston|45|150|40|125", "Seattle|200|39|175|130" }, Table().Skip(3));
			RightClick("Seattle");
			// Drilling up from Seattle returns to the countries; Mexico is then removed, leaving
			// the descending order Canada, USA.
			Menu("mnuDrillUp");
			RightClick("Mexico");
			Menu("mnuRemoveMember");
			Assert.Equal(new[] { "Canada", "USA" }, RowHeaders());
			RightClick("Q1");
			// Removing Time through its Q1 header moves Time to the filters at All Time.
			Menu("mnuRemoveDimension");
			Assert.Equal("Product:|All Products|Measures:|Sales|Time:|All Time", Table()[0]);
		}

		[Fact]
		public void TotalsOnTopHeadTheQuartersOfADrilledYear()
		{
			// ShowTotal is added for this test only and removed in finally, as the fixture is
			// shared.
			Features.Current[FeaturesEnum.ShowTotal] = null;
			try
			{
				Explore();
				// 2004 over its quarters: a header level per generation (not drilled to the bottom)
				ed.OnDialog = f =>
				{
					// The year and two of its quarters are checked; with chDrillBottom unchecked
					// the picker keeps the year as a level of its own.
					Pick(f, "[Time].[2004]", "[Time].[2004].[Q1]", "[Time].[2004].[Q2]");
					((DimensionPickerForm)f).chDrillBottom.Checked = false;
					EditorOnService.Click(f, "btnOK");
					return true;
				};
				ed.Ui(() => EditorOnService.Call(View, "PopUpDimensionSelection", Pivot.GetDimensionSelectionByName("Time"), true));

				// The first column of each header row is empty; the 2004 total comes first, over
				// its quarters Q1 and Q2.
				GridContent g = ed.Ui(() => Pivot.gridColumnHeaders);
				Assert.Equal(new[] { "|All Time|All Time|All Time", "|2004|2004|2004", "|2004|Q1|Q2" },
					ed.Ui(() => Enumerable.Range(0, g.Rows).Select(r => string.Join("|", Enumerable.Range(0, g.Cols).Select(c => g[r, c] == null ? "" : g[r, c].ValueText))).ToArray()));
			}
			finally { Features.Current.Remove(FeaturesEnum.ShowTotal); }
		}

		[Fact]
		public void DroppingDimensionsOnTheOtherAxesSwapsThem()
		{
			Explore();
			ed.Ui(() =>
			{
				// The drop data is the dimension name followed by a tab; dropping Time on the rows
				// and Measures on the columns swaps the two axes.
				EditorOnService.Call(View, "gridRowHeadersView_DragDrop", null, Drop("Time\t"));
				EditorOnService.Call(View, "gridColumnHeadersView_DragDrop", null, Drop("Measures\t"));
			});

			Assert.Equal(new[] { "|Sales|Units", "2004|1424|156", "2005|1582|156" }, Table().Skip(2));
		}

		[Fact]
		public void TheDrillThroughGridShowsTheFactsOfACellAndHides()
		{
			Explore();
			// Button flips a toggle button's Pushed state first, so this call shows the drill
			// panel and the second call hides it.
			ed.Button("vwViewDrill");
			// Cell (0, 0) is the first value cell, Sales in 2004.
			ed.Ui(() => ed.App.cmdPivot.DrillThrough(0, 0));

			Assert.True(ed.Ui(() => EditorOnService.Field<Panel>(View, "panContenedorDrill").Visible));
			GridContent grid = ed.Ui(() => Pivot.gridDrillThrough);
			// the 16 fact rows of 2004 under Sales/2004, one column per level and measure
			Assert.Equal(17, ed.Ui(() => grid.Rows));
			Assert.Equal("[Time].[Year]|[Time].[Quarter]|[Time].[Month]|[Geography].[Country]|[Geography].[City]|[Product].[Category]|[Product].[Product]|[Measures].[Sales]|[Measures].[Units]", GridRow(grid, 0));
			Assert.Equal("2004|Q1|Jan|USA|Seattle|Drinks|Coffee|120|12", GridRow(grid, 1));

			ed.Button("vwViewDrill");
			Assert.False(ed.Ui(() => EditorOnService.Field<Panel>(View, "panContenedorDrill").Visible));
		}

		[Fact]
		public void TheViewButtonsShowTheTableTheChartOrBoth()
		{
			Explore();
			ed.Button("vwViewChart");
			// Shown gives the pivot's ShowMethod followed by the panels that are visible.
			Assert.Equal("Chart: chart", Shown());
			DataTable data = ed.Ui(() => ((PivotChart)Pivot).chartContent.DataTable);
			// One row per measure: its name in the first column, then one value per year.
			Assert.Equal("Sales:1424,1582 Units:156,156", string.Join(" ", data.Rows.Cast<DataRow>().Select(r => r[0] + ":" + string.Join(",", r.ItemArray.Skip(1)))));
			ed.Button("vwViewBoth");
			Assert.Equal("Both: table chart", Shown());
			ed.Button("vwViewTable");
			Assert.Equal("Table: table", Shown());
		}

		[Fact]
		public void OptionsHideEmptyRowsAndAddTheChart()
		{
			// Food in 2005 by country and quarter: Canada has nothing in Q1 and Q3, Mexico nothing at all
			ExploreSalesByGeography();
			ed.Ui(() =>
			{
				ed.App.cmdPivot.Add("Time", FillDirection.ROWS);
				ed.App.cmdPivot.Add("Measures", FillDirection.COLUMNS);
				ed.App.cmdPivot.Filter(E("[Product].[Food]"));
				ed.App.cmdPivot.RemoveMember(E("[Time].[2004]"));
				ed.App.cmdPivot.DrillDown(E("[Time].[2005]"));
			});
			bool previewOk = false;
			ed.OnDialog = f =>
			{
				PivotTableOptionsForm options = (PivotTableOptionsForm)f;
				options.chRowMissing.Checked = true;
				options.chkShowGraph.Checked = true;
				// Index 3 is the right side, in the order top, bottom, left, right; the last
				// assertion checks for LayoutPosition.Right.
				EditorOnService.Field<ComboBox>(f, "cmbGraphPosition").SelectedIndex = 3;
				// The preview is read while the dialog is still open, before OK closes it.
				previewOk = EditorOnService.Field<PivotPreview>(f, "pivotPreview1").IsOK;
				EditorOnService.Click(f, "btnOK");
				return true;
			};
			ed.Ui(() => ((IOptionable)View).ShowOptions());

			Assert.True(previewOk);
			// With empty rows hidden, Canada's Q1 and Q3 and all of Mexico drop out; each row is
			// country, quarter, Sales and Units.
			Assert.Equal(new[] { "USA|Q1|60|20", "USA|Q2|33|11", "USA|Q3|150|6", "USA|Q4|100|4", "Canada|Q2|300|12", "Canada|Q4|27|9" }, Table().Skip(3));
			Assert.Equal("Both: table chart", Shown());
			Assert.Equal(Ixnetra.UI.Controls.LayoutPosition.Right, ed.Ui(() => Pivot.GraphPosition));
		}

		[Fact]
		public void TheChartTakesTheSideOfTheTableChosenInTheOptions()
		{
			Explore();
			// The indexes follow the order of the graph position combo, so side doubles as its
			// selected index.
			string[] sides = { "top", "bottom", "left", "right" }; // as the dialog offers them
			for (int side = 0; side < sides.Length; side++)
			{
				string preview = null;
				ed.OnDialog = f =>
				{
					((PivotTableOptionsForm)f).chkShowGraph.Checked = true;
					// the table stays on the left unless the chart takes that side (one part a side)
					EditorOnService.Field<ComboBox>(f, "cmbTablePosition").SelectedIndex = side == 2 ? 3 : 2;
					EditorOnService.Field<ComboBox>(f, "cmbGraphPosition").SelectedIndex = side;
					// The preview's chart side is read inside the dialog and compared with the
					// laid-out view below.
					preview = ChartSide(EditorOnService.Field<PivotPreview>(f, "pivotPreview1"));
					EditorOnService.Click(f, "btnOK");
					return true;
				};
				ed.Ui(() => ((IOptionable)View).ShowOptions());

				Rectangle table = ed.Ui(() => EditorOnService.Field<Panel>(View, "panContenedorTabla").Bounds);
				Rectangle chart = ed.Ui(() => EditorOnService.Field<Panel>(View, "panContenedorGrafico").Bounds);
				// The chart's rectangle is classed by where it lies next to the table; any overlap
				// gives "over" and fails the assertion.
				Assert.Equal(sides[side], chart.Bottom <= table.Top ? "top" : chart.Top >= table.Bottom ? "bottom" : chart.Right <= table.Left ? "left" : chart.Left >= table.Right ? "right" : "over");
				Assert.Equal(sides[side], preview);
			}
		}

		[Fact]
		public void TheInstantChartButtonAddsAChartOfTheTable()
		{
			Explore();
			PivotTable table = ed.Ui(() => Pivot);
			// The active pivot is kept first, so the new chart can be told apart from the table on
			// the page.
			ed.Button("cmdCreateInstantChart");

			// a second view on the page: the table's axes, each dimension at its first level
			PivotChart chart = ed.Ui(() => ed.App.ActiveViewPort.Content.Pages[0].Controls.Cast<BaseControl>().OfType<PivotChart>().Single(c => c != table));
			// Skip(2) drops the filter and empty rows; the chart repeats the table's cells.
			Assert.Equal(new[] { "|2004|2005", "Sales|1424|1582", "Units|156|156" }, ed.Ui(() => chart.GetCellsToExport().Skip(2).Select(r => string.Join("|", r.Select(c => c == null ? "" : c.Value))).ToArray()));
		}

		[Fact]
		public void ClickingAHeaderLinkDrillsAndTheMouseMovesOn()
		{
			ExploreSalesByGeography();
			GridView rows = ed.Ui(() => EditorOnService.Field<GridView>(View, "gridRowHeadersView"));
			ed.Ui(() =>
			{
				// The mouse is moved onto the USA header before its click, as a real click on a
				// header link would come.
				Cell usa = HeaderCell("USA");
				rows.ChangeCellUnderMouse(usa);
				usa.InvokeClick();
				// the mouse goes on to a header of the rebuilt table
				rows.ChangeCellUnderMouse(HeaderCell("Boston"));
			});

			// Drilling USA leaves its cities, with the yearly sums Seattle 544/337 and Boston
			// 360/588.
			Assert.Equal(new[] { "Seattle|544|337", "Boston|360|588" }, Table().Skip(3));
			Assert.Empty(ed.Unexpected);
		}

		[Fact]
		public void TheExploredViewAsksItsAxesAndFilters()
		{
			Explore();

			// Queries lists each cube's filters, rows and columns, with the members that the pivot
			// asks for.
			Assert.Equal(new[] { "Sales: filters Geography [Geography].[All Geography] Product [Product].[All Products]; rows Measures [Measures].[Sales] [Measures].[Units]; columns Time [Time].[2004] [Time].[2005]" }, Queries());
		}

		[Fact]
		public void DrillFilterAndRemoveChangeTheQuery()
		{
			ExploreSalesByGeography();
			ed.Ui(() =>
			{
				ed.App.cmdPivot.DrillDown(E("[Time].[2005]"));
				ed.App.cmdPivot.Filter(E("[Product].[Food]"));
				ed.App.cmdPivot.RemoveMember(E("[Geography].[Mexico]"));
			});

			// Members are sorted in Queries, so Canada comes before USA; Mexico is gone and
			// Measures has become a filter at Sales.
			Assert.Equal(new[] { "Sales: filters Measures [Measures].[Sales] Product [Product].[Food]; rows Geography [Geography].[Canada] [Geography].[USA]; columns Time [Time].[2005].[Q1] [Time].[2005].[Q2] [Time].[2005].[Q3] [Time].[2005].[Q4]" }, Queries());
		}

		[Fact]
		public void AMergedViewAsksEachCubeForItsOwnMembers()
		{
			Explore();
			ed.Ui(() => ed.App.cmdPivot.InsertView(EditorOnService.ServerName + "/Foodmart/Budget", true));
			PickMembers("Measures", "[Measures].[Sales]", "[Measures].[Budget]");

			// The Budget query asks only for Budget and has no Product filter, while the Sales
			// query keeps its own dimensions.
			Assert.Equal(new[] {
				"Sales: filters Geography [Geography].[All Geography] Product [Product].[All Products]; rows Measures [Measures].[Sales]; columns Time [Time].[2004] [Time].[2005]",
				"Budget: filters Geography [Geography].[All Geography]; rows Measures [Measures].[Budget]; columns Time [Time].[2004] [Time].[2005]" }, Queries());
		}

		// ---- the editor as the tests drive it (one editor, so the service address and the features stay its own)

		PivotTable Pivot { get { return ed.Ui(() => ed.App.ActiveViewPort.Content.ActivePivotTable); } }

		/// <summary>The pivot's view: the control of the report view's current tab.</summary>
		Control View { get { return ed.Ui(() => EditorOnService.Field<TabControl>(ed.App.ActiveViewPort, "tabViews").SelectedTab.Controls[0]); } }

		/// <summary>
		/// Read without ed.Ui, so it is only used from inside UI calls.
		/// </summary>
		CubeTree CubeTree { get { return EditorOnService.Field<CubeTree>(EditorOnService.Field<panExploring>(ed.App, "panExploring"), "cubeTreeView"); } }

		/// <summary>
		/// Commands take unique names in this encoded form; Index and Queries decode them back with
		/// TextEncoding.Decode.
		/// </summary>
		static string E(string uniqueName) { return TextEncoding.Encode(uniqueName); }

		/// <summary>A new report with a view of the Sales cube (Time on columns, Measures on rows).</summary>
		void Explore()
		{
			// New and InsertView run in the same UI call, so the view goes into the new report.
			ed.Ui(() => { ed.App.cmdFile.New(); ed.App.cmdPivot.InsertView(Sales, false); });
		}

		/// <summary>Sales by country (rows) and year (columns).</summary>
		void ExploreSalesByGeography()
		{
			Explore();
			// Measures is removed after Geography is added, leaving Sales as a filter.
			ed.Ui(() => { ed.App.cmdPivot.Add("Geography", FillDirection.ROWS); ed.App.cmdPivot.RemoveDimension("Measures"); });
		}

		/// <summary>The table as exported: one string per row, cells joined by "|".</summary>
		string[] Table()
		{
			// A null cell becomes an empty string, so an empty cell shows as nothing between two
			// "|".
			return ed.Ui(() => Pivot.GetCellsToExport().Select(r => string.Join("|", r.Select(c => c == null ? "" : c.Value))).ToArray());
		}

		string[] RowHeaders()
		{
			// After the filter, empty and column header rows, each row's first cell is its header.
			return Table().Skip(3).Select(r => r.Split('|')[0]).ToArray();
		}

		static string GridRow(GridContent grid, int row)
		{
			// Every cell is read with no null check, unlike in Table.
			return string.Join("|", Enumerable.Range(0, grid.Cols).Select(c => grid[row, c].ValueText));
		}

		/// <summary>
		/// The half of the options' preview the chart's letter is drawn in (the table's and the
		/// drill's letters blanked; the lines through the middle and along the border left out).
		/// </summary>
		static string ChartSide(PivotPreview preview)
		{
			// Only the chart's letter is drawn, as "G", so any dark pixel belongs to it.
			foreach (string letter in new[] { "_letterTable", "_letterGraph", "_letterDrill" })
				typeof(PivotPreview).GetField(letter, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(preview, letter == "_letterGraph" ? "G" : "");
			using (Bitmap b = new Bitmap(preview.Width, preview.Height))
			{
				preview.DrawToBitmap(b, preview.ClientRectangle);
				int w = b.Width, h = b.Height;
				int[] ink = new int[4];
				// Two pixels along each border are skipped, and one pixel on either side of the
				// middle lines.
				for (int x = 2; x < w - 2; x++)
					for (int y = 2; y < h - 2; y++)
						if (Math.Abs(x - w / 2) > 1 && Math.Abs(y - h / 2) > 1 && b.GetPixel(x, y).R < 128)
						{
							// Each ink pixel is counted twice: once in the top or bottom half, and
							// once in the left or right half.
							ink[y < h / 2 ? 0 : 1]++;
							ink[x < w / 2 ? 2 : 3]++;
						}
				string[] sides = { "top", "bottom", "left", "right" };
				// i ^ 1 pairs top with bottom and left with right; a side is named when it has ink
				// and its opposite has none. A letter drawn across the middle line on the right
				// gives ink on both top and bottom, so the result is just "right".
				return string.Join(" ", Enumerable.Range(0, 4).Where(i => ink[i] > 0 && ink[i ^ 1] == 0).Select(i => sides[i]));
			}
		}

		/// <summary>The pivot's view mode and the panels its view shows.</summary>
		string Shown()
		{
			// For example "Both: table chart", or "Chart: chart" when the table panel is hidden.
			return ed.Ui(() => ((PivotChart)Pivot).ShowMethod + ":"
				+ (EditorOnService.Field<Panel>(View, "panContenedorTabla").Visible ? " table" : "")
				+ (EditorOnService.Field<Panel>(View, "panContenedorGrafico").Visible ? " chart" : ""));
		}

		/// <summary>Opens the member picker on a dimension (as a header double click does) and checks only these members.</summary>
		void PickMembers(string dimension, params string[] members)
		{
			// The handler is set only while the Ui call below blocks on the modal picker; it is
			// reset afterwards so that later dialogs are not given these members.
			ed.OnDialog = f =>
			{
				Pick(f, members);
				EditorOnService.Click(f, "btnOK");
				return true;
			};
			ed.Ui(() => EditorOnService.Call(View, "PopUpDimensionSelection", Pivot.GetDimensionSelectionByName(dimension), true));
			ed.OnDialog = null;
		}

		static DimensionPicker Picker(Form f) { return EditorOnService.Field<DimensionPicker>(f, "dimensionPicker1"); }

		static eTreeView Tree(Form f) { return EditorOnService.Field<eTreeView>(Picker(f), "tree"); }

		static void Pick(Form f, params string[] members)
		{
			// Expanding first puts every member in the tree's items, so each one can be found by
			// its index.
			EditorOnService.Call(Picker(f), "ExpandAll");
			EditorOnService.Call(Picker(f), "DeselectAll");
			foreach (string m in members)
				Check(f, m, true);
		}

		static int Index(Form f, string uniqueName)
		{
			EditorOnService.Call(Picker(f), "ExpandAll");
			eTreeView tree = Tree(f);
			// Single fails when the member is missing or occurs twice in the expanded tree.
			return Enumerable.Range(0, tree.Items.Count).Single(i => TextEncoding.Decode(((eTreeViewItem)tree.Items[i]).Member.ID) == uniqueName);
		}

		/// <summary>A click on the member's box in the picker's tree.</summary>
		static void Check(Form f, string uniqueName, bool check)
		{
			// SetSelected takes the row's index in the expanded tree and the new checked state.
			EditorOnService.Call(Picker(f), "SetSelected", Index(f, uniqueName), check);
		}

		/// <summary>The member's row in the picker's tree gets the focus (the row the hierarchy buttons act on).</summary>
		static void Focus(Form f, string uniqueName)
		{
			Tree(f).SelectedIndex = Index(f, uniqueName);
		}

		Cell HeaderCell(string text)
		{
			// Column headers are searched before row headers, and the first cell whose text
			// matches is returned.
			foreach (GridContent g in new[] { Pivot.gridColumnHeaders, Pivot.gridRowHeaders })
				for (int r = 0; r < g.Rows; r++)
					for (int c = 0; c < g.Cols; c++)
						if (g[r, c] != null && g[r, c].ValueText == text)
							return g[r, c];
			throw new Exception("no header " + text);
		}

		/// <summary>A right click on a header cell: it is selected and becomes the cell the context menu acts on.</summary>
		void RightClick(string header)
		{
			ed.Ui(() =>
			{
				Cell cell = HeaderCell(header);
				cell.Grid.Selection.Clear();
				cell.Grid.Selection.Add(cell);
				// The context menu acts on the pivot's private active cell, which is set directly
				// here.
				typeof(PivotTable).GetField("_activeCell", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(Pivot, cell);
			});
		}

		void Menu(string item)
		{
			// The menu items are fields of the view; PerformClick raises their Click handlers.
			ed.Ui(() => EditorOnService.Field<MenuItem>(View, item).PerformClick());
		}

		static DragEventArgs Drop(string data)
		{
			// A drag with no key state at point (0, 0), with Move both allowed and chosen.
			return new DragEventArgs(new DataObject(data), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move);
		}

		/// <summary>
		/// The query trees the pivot builds for its headers, one per cube, as the query generator
		/// gets them: "cube: filters dim members; rows dim members; columns dim members", members sorted.
		/// </summary>
		string[] Queries()
		{
			return ed.Ui(() =>
			{
				object[] args = { new System.Drawing.Rectangle(0, 0, 100, 100), true, null };
				Query q = (Query)typeof(PivotTable).GetMethod("BuildQuery", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(Pivot, args);
				// Each entry of MultipleExecuteParams is an array whose second element is one
				// cube's root node. Dimensions are sorted by name and members are decoded and
				// sorted, so the strings do not depend on the order in the grid.
				return q.MultipleExecuteParams.Cast<object[]>().Select(p => (ReportNodeRoot)p[1]).Select(root => root.UniqueName + ": "
					+ string.Join("; ", new[] { "filters", "rows", "columns" }.Select(axis => axis + " " + string.Join(" ",
						((IChildrenArray)root.Children[axis]).ChildrenArray.Cast<ReportNodeDimension>().OrderBy(d => d.Name).Select(d => d.Name + " "
							+ string.Join(" ", Enumerable.Range(0, d.Children.Count).Select(i => TextEncoding.Decode(d.Children[i].UniqueName)).OrderBy(m => m))))))).ToArray();
			});
		}
	}

	/// <summary>
	/// All tests in this collection drive the one editor, so the collection is kept from running in
	/// parallel with the others.
	/// </summary>
	[CollectionDefinition("Pivot jobs", DisableParallelization = true)]
	public class PivotJobsCollection { }
}
