using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.Windows.Forms;
using Xunit;

namespace Ixnetra.News.Scripting.Tests
{
	/// <summary>
	/// Scripts through the editor's script host (Console, Parser, Commands) against the service and the
	/// OLAP stand-in; every value is checked against stubs/OlapServer/sales.csv (sales of 2005 by quarter,
	/// USA: Q1 200, Q2 193, Q3 384, Q4 148; drinks only: Q1 140, Q2 160, Q3 234, Q4 48).
	/// </summary>
	public class ScriptingTests : IClassFixture<Editor>
	{
		/// <summary>
		/// Pause View waits for the drilled, sorted and filtered view before Echo reads it, and
		/// Pause Export lets the XLS export finish before the TXT export starts.
		/// </summary>
		const string ReportScript =
			"// open a report, drill down, sort, top 3, filter, export to xls and txt, save as\n"
			+ "User '%server%/Foodmart/Sales' alice pw\n"
			+ "Open '%folder%Sales by year'\n"
			+ "DrillDown [Time].[2005]\n"
			+ "Sort DESC {[Geography].[USA]}\n"
			+ "Top 3 {[Geography].[USA]}\n"
			+ "Filter [Product].[Drinks]\n"
			+ "Pause View\n"
			+ "Echo Value(1,1) Value(2,1) Value(3,1)\n"
			+ "Export XLS '%files%top.xls' /Y\n"
			+ "Pause Export\n"
			+ "Export TXT '%files%top.txt' /Y\n"
			+ "SaveAs '%folder%Top quarters' /Y\n";

		readonly Editor editor;

		public ScriptingTests(Editor editor)
		{
			this.editor = editor;
		}

		void AssertReportScriptRan(string results)
		{
			// Sorted descending with Q4 48 cut by Top 3, the first column echoes as 234 160 140.
			Assert.Equal("234 160 140\r\n", results);
			string text = File.ReadAllText(editor.Files + "top.txt");
			Assert.Contains("Product:\tDrinks", text);
			Assert.Contains("\tUSA\tCanada\tMexico\t\r\nQ3\t234\t70\t\t\r\nQ2\t160\t\t\t\r\nQ1\t140\t160\t\t\r\n", text);
			byte[] xls = File.ReadAllBytes(editor.Files + "top.xls");
			Assert.Equal(new byte[] { 0xD0, 0xCF, 0x11, 0xE0 }, new byte[] { xls[0], xls[1], xls[2], xls[3] });
			Assert.True(editor.ReportExists("Top quarters"));
			// The exports are removed so that a later run of the same script writes new files.
			File.Delete(editor.Files + "top.txt");
			File.Delete(editor.Files + "top.xls");
		}

		[Fact]
		public void The_console_is_behind_the_feature_and_plays_the_report_script()
		{
			string[] run = editor.On(() =>
			{
				ToolBarButton cmdScript = (ToolBarButton)Editor.Get(editor.App, "cmdScript");
				// A feature counts as on when its key is present; the null value is enough.
				Assert.False(Features.Current.ContainsKey(FeaturesEnum.RecordAndPlayback));
				Assert.False(cmdScript.Visible);

				Features.Current[FeaturesEnum.RecordAndPlayback] = null;
				// LoadScriptButton is called again so that the button's visibility reflects the
				// new feature.
				Editor.Call(editor.App, "LoadScriptButton");
				Assert.True(cmdScript.Visible);
				Editor.Call(editor.App, "SimulatedButtonClick", Editor.Get(editor.App, "toolBar1"), new ToolBarButtonClickEventArgs(cmdScript));
				Console c = editor.App.GetConsole();
				Assert.True(c.Visible);
				c.Script = editor.Script(ReportScript);
				try
				{
					Editor.Call(c, "toolBarra_ButtonClick", null, new ToolBarButtonClickEventArgs((ToolBarButton)Editor.Get(c, "btnPlay")));
				}
				finally
				{
					// Quiet is set in the finally block, so it is applied whether or not playing
					// the script throws.
					c.Quiet = true;
				}
				return new string[] { c.Results, c.Errors };
			});

			Assert.Equal("", run[1]);
			AssertReportScriptRan(run[0]);
		}

		[Fact]
		public void NewsControl_runs_the_report_script_and_gives_back_results_and_the_parser_errors()
		{
			// With Resume off, the run stops at the first failing line.
			string[] run = editor.Run("Resume off\n" + ReportScript);

			Assert.Equal("", run[1]);
			AssertReportScriptRan(run[0]);
			// Control.Script holds the script after its %server%, %folder% and %files%
			// placeholders are filled in.
			Assert.Equal(editor.Script("Resume off\n" + ReportScript), editor.On(() => editor.Control.Script));

			run = editor.Run("Quiet on\nEcho before\nBogus 1\nEcho after\n");
			Assert.Equal("before\r\n", run[0]);
			Assert.Equal(Resources.Tx.Get("LBL_ERROR") + ": " + Resources.Tx.Get("ERR_EXECUTION_INVALID_COMMAND", "Bogus", "3", "Bogus 1") + "\r\n", run[1]);
		}

		/// <summary>
		/// Formats an error as the runner writes it: the localized label, a colon, the message and
		/// CRLF.
		/// </summary>
		static string Error(string message)
		{
			return Resources.Tx.Get("LBL_ERROR") + ": " + message + "\r\n";
		}

		[Fact]
		public void The_parser_takes_commands_by_name_and_argument_count_and_names_the_failing_line()
		{
			object[] got = editor.On(() =>
			{
				Host host = new Host(editor.App);
				// The Parser constructor is not public, so it is created through Activator with
				// the fixture's Any binding flags.
				Parser p = (Parser)Activator.CreateInstance(typeof(Parser), Editor.Any, null, new object[] { host }, null);
				// The comment and blank lines are skipped, the command name is matched in any
				// case, and quoted text stays as one argument.
				p.ParseBlock("// a comment\r\n\r\n  eChO 'a b' \"c, d\" [All Time].[2005]\r\nECHO x");
				p.Execute();
				string results = ((Console)Editor.Get(host, "Console")).Results;
				// The offset is added to line numbers in this block: "Bogus 1" is its third line,
				// so it is reported as 10 + 3 = 13.
				p.SetNLineaOffset(10);
				p.ParseBlock("Echo ok\n\nBogus 1");
				// Too many arguments for Echo gives a parameter-count error, and "many" in place
				// of Top's record count gives an invalid-parameter error.
				return new object[] { results, Record.Exception(() => p.Execute()),
					Record.Exception(() => p.ExecuteCommand("Echo a b c d")), Record.Exception(() => p.ExecuteCommand("Top many {[Geography].[USA]}")) };
			});

			Assert.Equal("a b c, d [All Time].[2005]\r\nx\r\n", got[0]);
			ExecuteExceptionInvalidCommand unknown = Assert.IsType<ExecuteExceptionInvalidCommand>(got[1]);
			Assert.Equal("Bogus", unknown.Word);
			Assert.Equal(13, unknown.Line);
			Assert.Equal("Bogus 1", unknown.Command);
			Assert.Equal("Echo a b c d", Assert.IsType<ExecuteExceptionInvalidParameterCount>(got[2]).Command);
			ExecuteExceptionInvalidParameter type = Assert.IsType<ExecuteExceptionInvalidParameter>(got[3]);
			Assert.Equal("records", type.Parameter);
			Assert.Equal("many", type.Valor);
		}

		[Fact]
		public void Do_Repeat_Loop_IF_and_End_steer_the_run()
		{
			// Do 2 around Repeat 3 prints outer followed by three inners, twice. End stops the run
			// before "Echo unreachable". Reset Timer just before the check keeps Timer under 60.
			string[] run = editor.Run("Resume off\nDo 2\nEcho outer\nRepeat 3\nEcho inner\nEnd Repeat\nLoop\n"
				+ "IF 10>9 Echo numeric\nIF 10a > 9 Echo text Else Echo 'not text'\nIF 'a b' = 'a b' Echo same\n"
				+ "Reset Timer\nIF Timer < 60 Echo fast\nEnd\nEcho unreachable\n");

			Assert.Equal("", run[1]);
			// "10a > 9" takes its Else branch, so "not text" is printed.
			Assert.Equal("outer\r\ninner\r\ninner\r\ninner\r\nouter\r\ninner\r\ninner\r\ninner\r\nnumeric\r\nnot text\r\nsame\r\nfast\r\n", run[0]);
		}

		[Fact]
		public void Do_closed_by_Repeat_runs_its_lines_again()
		{
			// A Repeat with no count closes Do 2, so its single line runs twice.
			string[] run = editor.Run("Resume off\nDo 2\nEcho twice\nRepeat\n");

			Assert.Equal("", run[1]);
			Assert.Equal("twice\r\ntwice\r\n", run[0]);
		}

		[Fact]
		public void With_Resume_on_each_bad_line_gives_its_error_and_the_run_goes_on()
		{
			string[] run = editor.Run("Quiet on\nResume on\nEcho one\nBogus\nEcho a b c d\nTop many {[Geography].[USA]}\nEnd Forever\nEcho two\n");
			// Resume is turned off again so that later facts stop at their first error.
			editor.Run("Resume off\n");

			Assert.Equal("one\r\ntwo\r\n", run[0]);
			// Tx.Get is given three values here, so the %4 placeholder is filled with the failing
			// line by hand.
			Assert.Equal(Error(Resources.Tx.Get("ERR_EXECUTION_INVALID_COMMAND", "Bogus", "4", "Bogus"))
				+ Error(Resources.Tx.Get("ERR_EXECUTION_INVALID_PARAMETERCOUNT", "5", "Echo a b c d"))
				+ Error(Resources.Tx.Get("ERR_EXECUTION_INVALID_PARAMETER", "records", "many", "6").Replace("%4", "Top many {[Geography].[USA]}"))
				+ Error(Resources.Tx.Get("ERR_EXECUTION_INVALID_COMMAND", "End Forever", "7", "End Forever")), run[1]);
		}

		[Fact]
		public void Pivot_commands_drill_navigate_rank_remove_add_calculate_and_filter()
		{
			// Trace: the 2005 drill echoes Q1 200 and Q4 148 for USA. Back restores years 904 925,
			// and Forward shows 148 again. Bottom 1 after the drill-up keeps 904. After USA is
			// removed, Canada gives 520 657, so Twice = 520 * 2 = 1040. Filtering on Food gives
			// 290 327.
			string[] run = editor.Run("Resume off\nQuiet on\nUser '%server%/Foodmart/Sales' alice pw\nOpen '%folder%Sales by year'\n"
				+ "DrillDown [Time].[2005]\nEcho Value(1,1) Value(4,1)\nBack\nEcho Value(1,1) Value(2,1)\nForward\nEcho Value(4,1)\n"
				+ "DrillUp [Time].[2005].[Q1]\nBottom 1 {[Geography].[USA]}\nEcho Value(1,1)\n"
				+ "Open '%folder%Sales by year'\nRemove Member [Geography].[USA]\nEcho Value(1,1) Value(2,1)\n"
				+ "Add Columns [Product]\nRemove Dimension [Product]\n"
				+ "Calculus [Geography].[Twice] Twice \"[Geography].[Canada]*2\"\nEcho Value(1,3)\n"
				+ "Traffic [Geography].[Twice] 500 1000\nTraffic [Geography].[Twice]\n"
				+ "Filter [Product].[Food]\nEcho Value(1,1) Value(2,1)\n");

			Assert.Equal("", run[1]);
			Assert.Equal("200 148\r\n904 925\r\n148\r\n904\r\n520 657\r\n1040\r\n290 327\r\n", run[0]);
		}

		[Fact]
		public void File_commands_save_export_import_and_delete()
		{
			// Save after the drill writes the drilled state into Copy, and Export REPORT writes
			// the report to a file.
			string[] saved = editor.Run("Resume off\nQuiet on\nUser '%server%/Foodmart/Sales' alice pw\nOpen '%folder%Sales by year'\n"
				+ "SaveAs '%folder%Copy' /Y\nDrillDown [Time].[2004]\nSave\nExport REPORT '%files%copy.new'\n");
			// Both checks run before the second script, which deletes the report and the file.
			bool savedExists = editor.ReportExists("Copy"), fileExists = File.Exists(editor.Files + "copy.new");
			// "New /N" clears the editor before each source, so Open shows the saved report and
			// Import shows the exported file.
			string[] imported = editor.Run("New /N\nOpen '%folder%Copy'\nEcho Value(1,1)\nNew /N\n"
				+ "Import '%files%copy.new'\nEcho Value(4,1)\nDeleteFile '%files%copy.new'\nDelete '%folder%Copy'\n");
			// an export to a name the XLS export does not write is reported, and the run goes on
			string[] unsupported = editor.Run("Quiet on\nExport XLS '%files%copy.csv' /Y\nPause Export\nEcho done\n");

			Assert.Equal("", saved[1] + imported[1]);
			Assert.True(savedExists && fileExists);
			Assert.Equal("245\r\n255\r\n", imported[0]);
			Assert.False(File.Exists(editor.Files + "copy.new"));
			Assert.False(editor.ReportExists("Copy"));
			Assert.Equal(new[] { "done\r\n", Error("Extension not supported") }, unsupported);
		}

		[Fact]
		public void View_commands_restrict_page_show_drill_through_explore_merge_and_activate()
		{
			// PageSize 999 lets every cell show, so Value(2,1) reads 925. DrillThrough 2 1 lists
			// the source rows of that cell, whose first row starts with 2005 and USA.
			string[] run = editor.Run("Resume off\nQuiet on\nUser '%server%/Foodmart/Sales' alice pw\nOpen '%folder%Sales by year'\n"
				+ "Disable Save\nPageSize 999 999 999 999\nPageSizeHeaders 50 50\nPageSizeContent 999 999\nEcho Value(2,1)\nPageSize 100 100 70 20\n"
				+ "Hide Chart\nShow Chart\nHide Table\nShow Table\nHide Panels\nShow Panels\n"
				+ "Show DrillThrough\nDrillThrough 2 1\nEcho DrillThroughValue(1,1) DrillThroughValue(1,4)\nHide DrillThrough\nUpdate\n"
				+ "Explore '%server%/Foodmart/Budget'\nEcho Value(1,1)\nActivate 1\nEcho Value(1,1)\n"
				+ "Merge '%server%/Foodmart/Budget'\nEcho Value(1,1) Value(2,1)\n");
			// AllowSave is read before "Enable Save" restores it for later facts.
			string allowSave = editor.On(() => editor.Control.AllowSave);
			editor.Run("Enable Save\n");

			Assert.Equal("", run[1]);
			Assert.Equal("no", allowSave);
			Assert.Equal("yes", editor.On(() => editor.Control.AllowSave));
			// budget 2004 (the explored view's first column, all geography) 500 + 300 + 150; merged with sales: 904 + 500, 925 + 950
			Assert.Equal("925\r\n2005 USA\r\n950\r\n904\r\n1404 1875\r\n", run[0]);
		}

		[Fact]
		public void Message_commands_echo_clear_show_boxes_and_read_files()
		{
			File.WriteAllText(editor.Files + "note.txt", "from a file");
			// One queued OK answers MsgBox and one answers Alert, so an empty queue afterwards
			// shows that both boxes were shown.
			nMessageBox.AddToAnswerQueue(DialogResult.OK);
			nMessageBox.AddToAnswerQueue(DialogResult.OK);
			// Clear wipes "gone" from the results. "Values Timeout" is echoed as plain text, and
			// File() reads the note's contents.
			string[] run = editor.Run("Quiet on\nEcho gone\nClear\nEcho kept\nMsgBox 'a message'\nAlert Timer\nPause 0.1\n"
				+ "Echo Values Timeout\nEcho File('%files%note.txt')\n");
			int left = ((System.Collections.ArrayList)typeof(nMessageBox).GetField("answers", Editor.Any).GetValue(null)).Count;
			nMessageBox.ClearAnswersQueue();

			Assert.Equal("", run[1]);
			Assert.Equal(0, left);
			Assert.Equal("kept\r\nValues Timeout\r\nfrom a file\r\n", run[0]);
		}

		/// <summary>
		/// Scans the grid row by row and returns the first cell whose text matches; it throws if
		/// there is none.
		/// </summary>
		static Ixnetra.UI.Controls.Grid.Cell Cell(Ixnetra.UI.Controls.Grid.GridContent grid, string text)
		{
			for (int r = 0; r < grid.Rows; r++)
				for (int c = 0; c < grid.Cols; c++)
					if (grid[r, c] != null && grid[r, c].ValueText == text) return grid[r, c];
			throw new Exception(text + " is not in the grid");
		}

		/// <summary>
		/// Searches depth-first for the first visible PivotTableView, descending into child
		/// controls.
		/// </summary>
		static UI.Controls.PivotTableView View(Control parent)
		{
			foreach (Control c in parent.Controls)
			{
				UI.Controls.PivotTableView v = c as UI.Controls.PivotTableView ?? View(c);
				if (v != null && v.Visible) return v;
			}
			return null;
		}

		[Fact]
		public void Recording_writes_the_clicks_as_lines_that_play_back_to_the_same_table()
		{
			const string values = "Echo Value(1,1) Value(2,1)\n";
			// The report is opened by script first, so the recording starts from the plain years
			// table.
			editor.Run("Resume off\nQuiet on\nUser '%server%/Foodmart/Sales' alice pw\nOpen '%folder%Sales by year'\n");
			string recorded = editor.On(() =>
			{
				Console console = editor.App.GetConsole();
				console.Script = "";
				ToolBarButton back = null;
				// The toolbar's Back button is found by its Tag, not by its position.
				foreach (ToolBarButton b in ((ToolBar)Editor.Get(editor.App, "toolBar1")).Buttons)
					if ((string)b.Tag == "cmdBack") back = b;
				Editor.Call(console, "toolBarra_ButtonClick", null, new ToolBarButtonClickEventArgs((ToolBarButton)Editor.Get(console, "btnRecord")));

				UI.Controls.PivotTableView view = View(editor.App);
				UI.Controls.PivotTable table = editor.App.ActiveViewPort.Content.ActivePivotTable;
				// the link of a row member drills it down; the header menu sorts and ranks by the column
				Editor.Call(view, "gridHeadersView_CellLinkClicked", Cell(table.gridRowHeaders, "2005"), EventArgs.Empty);
				// The header menu acts on the active cell, so it is set to the USA header before
				// each menu item.
				Editor.Set(table, "_activeCell", Cell(table.gridColumnHeaders, "USA"));
				((MenuItem)Editor.Get(view, "mnuSortDesc")).PerformClick();
				Editor.Set(table, "_activeCell", Cell(table.gridColumnHeaders, "USA"));
				((MenuItem)Editor.Get(view, "mnuTop10")).PerformClick();
				Editor.Call(editor.App, "SimulatedButtonClick", null, new ToolBarButtonClickEventArgs(back));

				// Stopping the recorder leaves the recorded lines in Control.Script.
				Editor.Call(console, "toolBarra_ButtonClick", null, new ToolBarButtonClickEventArgs((ToolBarButton)Editor.Get(console, "btnStop")));
				return editor.Control.Script;
			});
			string[] clicked = editor.Run(values);
			// Reopening the report resets the view, so replaying the recorded lines must lead to
			// the same values as the clicks.
			string[] played = editor.Run("Open '%folder%Sales by year'\n" + recorded + values);

			Assert.Equal("DrillDown [Time].[2005]\r\nSort DESC {[Geography].[USA]}\r\nTop 10 {[Geography].[USA]}\r\nBack\r\n", recorded);
			Assert.Equal("", clicked[1] + played[1]);
			// back out of the drill, still sorted by USA: 2005 (925) before 2004 (904)
			Assert.Equal("925 904\r\n", clicked[0]);
			Assert.Equal(clicked[0], played[0]);
		}
	}
}
