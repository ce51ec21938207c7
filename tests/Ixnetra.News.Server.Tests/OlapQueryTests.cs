/*
 * Builds pivot-style query trees in code, sends them through the service dispatch to OlapCubes,
 * and checks single cells of the returned cell sets against totals worked out by hand. Sales makes
 * one OlapSetup per query generator type on first use and keeps it in a static dictionary, so each
 * generator gets its own provider and server for the whole run. Query, Add, M and Ms assemble a
 * ReportNodeRoot axis by axis. MultipleExecute wraps one cube and query in the batch shape the
 * service expects, and Cells and Rows flatten the result into keyed strings. The two last tests
 * call the generators directly and look only at the query text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>
	/// The pivot table's queries (ReportNodeRoot trees built as 002 PivotTable builds them) through
	/// OlapCubes as the service dispatches them; the query generator 010 turns them into MDX and
	/// the OLAP server stand-in computes every cell from stubs/OlapServer/sales.csv.
	/// </summary>
	[Collection("Server")]
	public class OlapQueryTests : IClassFixture<OlapServerStandIn>
	{
		/// <summary>
		/// An assembly-qualified type name, the form Type.GetType resolves in the generator test
		/// below.
		/// </summary>
		const string MDX = "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX";
		readonly Service service;
		readonly OlapServerStandIn olap;
		/// <summary>
		/// Static and keyed by generator type, so each provider and server pair is made once for
		/// the class, not once per test instance.
		/// </summary>
		static Dictionary<string, OlapSetup> setups = new Dictionary<string, OlapSetup>();

		public OlapQueryTests(Service service, OlapServerStandIn olap)
		{
			this.service = service;
			this.olap = olap;
		}

		/// <summary>The Sales cube of a server whose provider record names the query generator.</summary>
		OlapCube Sales(string queryGenType = MDX)
		{
			// A theory run with three generator names leaves three entries here, each with its own
			// uniquely named records.
			if (!setups.ContainsKey(queryGenType)) setups[queryGenType] = new OlapSetup(service, olap, queryGenType);
			return setups[queryGenType].Cube("Sales");
		}

		static ReportNodeRoot Query()
		{
			// Starts from a new ReportDef's query tree, so ColumnsAxis, RowsAxis, FilterAxis and
			// CalculatedMembers already exist; the root's UniqueName is the cube name, which the
			// Essbase test sees as "FROM:Sales".
			ReportNodeRoot root = new ReportDef().QueryDef;
			root.UniqueName = "Sales";
			return root;
		}

		/// <summary>A dimension node holding the given nodes, added to the axis.</summary>
		static ReportNodeDimension Add(IChildrenArray axis, string dimension, params ReportNode[] nodes)
		{
			ReportNodeDimension d = new ReportNodeDimension();
			// Name and UniqueName are both the plain dimension name, e.g. "Geography", not the
			// bracketed form used for members.
			d.Name = d.UniqueName = dimension;
			foreach (ReportNode node in nodes)
				d.Children.Add(node);
			// Each call appends another dimension node, so two Adds on one axis crossjoin those
			// dimensions in the result.
			axis.ChildrenArray.Add(d);
			return d;
		}

		static ReportNodeMember M(string uniqueName)
		{
			ReportNodeMember m = new ReportNodeMember();
			// Name and UniqueName both take the full bracketed unique name, which is also how the
			// member shows in cell keys.
			m.Name = m.UniqueName = uniqueName;
			return m;
		}

		static ReportNodeMember[] Ms(params string[] uniqueNames)
		{
			return uniqueNames.Select(M).ToArray();
		}

		static ReportNodeRoot SalesUnitsBy(string dimension, params string[] members)
		{
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", Ms("[Measures].[Sales]", "[Measures].[Units]"));
			Add(q.RowsAxis, dimension, Ms(members));
			return q;
		}

		/// <summary>Cells by "row tuple|column tuple" (members joined by "/"); empty cells left out.</summary>
		static Dictionary<string, string> Cells(LightCellSet cs)
		{
			Dictionary<string, string> cells = new Dictionary<string, string>();
			// Axis 1 is the rows and axis 0 the columns; the cell indexer takes the column first,
			// cs[x, y].
			for (int y = 0; y < cs.Axes[1].PositionsCount; y++)
				for (int x = 0; x < cs.Axes[0].PositionsCount; x++)
					if (cs[x, y] != null)
						cells[Tuple(cs.Axes[1].Positions(y)) + "|" + Tuple(cs.Axes[0].Positions(x))] = Convert.ToString(cs[x, y]);
			return cells;
		}

		static string Tuple(IList members)
		{
			return string.Join("/", members.Cast<object>());
		}

		static string[] Rows(LightCellSet cs)
		{
			// Row tuples are sorted, so the check does not depend on the order the server returns
			// rows: Canada comes before USA.
			return Enumerable.Range(0, cs.Axes[1].PositionsCount).Select(y => Tuple(cs.Axes[1].Positions(y))).OrderBy(t => t).ToArray();
		}

		/// <summary>OlapCubes.MultipleExecute for one cube, as the pivot table asks it (no calculus).</summary>
		LightCellSet MultipleExecute(OlapCube cube, ReportNodeRoot query)
		{
			// One triple of cube, query and null calculus makes the batch, followed by a null
			// second argument.
			object[] results = (object[])service.Go("OlapCubes.MultipleExecute", new object[] { new object[] { cube, query, null } }, null);
			// One cube in the batch still yields two results; only the first, a QueryResults, is
			// read.
			Assert.Equal(2, results.Length);
			return ((QueryResults)results[0]).GetCellSet();
		}

		[Fact]
		public void OneDimensionOnRowsMeasuresOnColumns()
		{
			OlapCube sales = Sales();
			ReportNodeRoot q = SalesUnitsBy("Geography", "[Geography].[USA]", "[Geography].[Canada]");
			Dictionary<string, string> cells = Cells(MultipleExecute(sales, q));
			Assert.Equal("1829", cells["[Geography].[USA]|[Measures].[Sales]"]);
			Assert.Equal("197", cells["[Geography].[USA]|[Measures].[Units]"]);
			Assert.Equal("1177", cells["[Geography].[Canada]|[Measures].[Sales]"]);
			// Execute with just the cube and query must give the same cells as the batch call.
			Assert.Equal(cells, Cells(((QueryResults)service.Go("OlapCubes.Execute", sales, q)).GetCellSet()));

			object[] timer = (object[])service.Go("OlapCubes.MultipleExecuteTimer", new object[] { new object[] { sales, q, null } }, null);
			// The timer variant returns three values, each a double, instead of cell sets.
			Assert.Equal(3, timer.Length);
			Assert.All(timer, t => Assert.IsType<double>(t));
		}

		[Fact]
		public void TwoDimensionsCrossjoinedOnRows()
		{
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Measures].[Sales]"));
			Add(q.RowsAxis, "Geography", Ms("[Geography].[USA]", "[Geography].[Canada]"));
			Add(q.RowsAxis, "Product", Ms("[Product].[Drinks]", "[Product].[Food]"));
			Dictionary<string, string> cells = Cells(MultipleExecute(Sales(), q));
			// 2 countries by 2 products with one measure gives four cells.
			Assert.Equal(4, cells.Count);
			Assert.Equal("1102", cells["[Geography].[USA]/[Product].[Drinks]|[Measures].[Sales]"]);
			Assert.Equal("617", cells["[Geography].[Canada]/[Product].[Food]|[Measures].[Sales]"]);
		}

		[Fact]
		public void ChildrenAndDescendantsOfAMember()
		{
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Measures].[Units]"));
			// drilling down on 2004 adds a ReportNodeChilds to the dimension, as the pivot table does
			ReportNodeDimension time = Add(q.RowsAxis, "Time", M("[Time].[2004]"));
			// DoDrill is checked to return true, so a drill that added nothing fails here rather
			// than at the cell assertions.
			Assert.True(time.DoDrill("[Time].[2004]", "[Time].[2004]"));
			ReporNodeDescendants canada = new ReporNodeDescendants();
			canada.UniqueName = "descendants of Canada";
			// The member whose descendants are wanted goes in as the "member" parameter, not as
			// the node's UniqueName.
			canada.ParameterValues["member"] = "[Geography].[Canada]";
			Add(q.FilterAxis, "Product", M("[Product].[Food]"));
			// Geography is added to ColumnsAxis after Measures, so column keys read Measures then
			// the Geography member.
			Add(q.ColumnsAxis, "Geography", canada);
			Dictionary<string, string> cells = Cells(MultipleExecute(Sales(), q));
			// Q2 2004, Canada, Food: Toronto Cheese 8
			Assert.Equal("8", cells["[Time].[2004].[Q2]|[Measures].[Units]/[Geography].[Canada]"]);
			Assert.Equal("8", cells["[Time].[2004].[Q2]|[Measures].[Units]/[Geography].[Canada].[Toronto]"]);
			// 2004, Canada, Food: 8 + 8 + 10 + 12
			Assert.Equal("38", cells["[Time].[2004]|[Measures].[Units]/[Geography].[Canada]"]);
			Assert.Equal("22", cells["[Time].[2004].[Q4]|[Measures].[Units]/[Geography].[Canada]"]);
			// That cell comes back empty, and Cells leaves empty cells out, so the key must be
			// absent.
			Assert.False(cells.ContainsKey("[Time].[2004].[Q3]|[Measures].[Units]/[Geography].[Canada].[Vancouver]"));
		}

		[Fact]
		public void SlicerAndNonEmptyDroppingAnEmptyRow()
		{
			OlapCube sales = Sales();
			ReportNodeRoot q = SalesUnitsBy("Geography", "[Geography].[USA]", "[Geography].[Canada]", "[Geography].[Mexico]");
			Add(q.FilterAxis, "Time", M("[Time].[2005]"));
			Add(q.FilterAxis, "Product", M("[Product].[Food]"));
			// the pivot table's plain query keeps empty rows: Mexico sold nothing
			LightCellSet all = MultipleExecute(sales, q);
			// All three rows stay with the plain query, Mexico included, though it has no cells.
			Assert.Equal(3, all.Axes[1].PositionsCount);
			// The two slicer members form the one position of the filter axis, in the order they
			// were added.
			Assert.Equal("[Time].[2005]/[Product].[Food]", Tuple(all.FilterAxis.Positions(0)));
			Dictionary<string, string> cells = Cells(all);
			Assert.Equal("343", cells["[Geography].[USA]|[Measures].[Sales]"]);
			Assert.Equal("327", cells["[Geography].[Canada]|[Measures].[Sales]"]);
			Assert.False(cells.Keys.Any(k => k.StartsWith("[Geography].[Mexico]")));

			// hiding missing rows ([zeros, missing]): the generator writes NON EMPTY, Mexico goes
			QueryResults hidden = (QueryResults)service.Go("OlapCubes.Execute", sales, q, new bool[] { false, true }, new bool[] { false, false });
			Assert.Equal(new[] { "[Geography].[Canada]", "[Geography].[USA]" }, Rows(hidden.GetCellSet()));
		}

		[Fact]
		public void AggregateCalculatedMember()
		{
			ReportNodeRoot q = Query();
			ReporNodeAggregate northAmerica = new ReporNodeAggregate();
			northAmerica.UniqueName = "[Geography].[North America]";
			northAmerica.Children.Add(M("[Geography].[USA]"));
			ReportNodeChilds canadaCities = new ReportNodeChilds();
			canadaCities.Name = "[Geography].[Canada]";
			// Name holds the parent member and UniqueName carries the __CHILDS__ prefix; the 2004
			// total counts Toronto and Vancouver through this node.
			canadaCities.UniqueName = "__CHILDS__[Geography].[Canada]";
			northAmerica.Children.Add(canadaCities);
			// The cell checks read "1424", not "1,424", so this format string does not show in the
			// raw values Cells reads.
			northAmerica.FormatString = "#,##0";
			northAmerica.SolveOrder = "1";
			// The calculated member lives in CalculatedMembers and is then placed on the rows axis
			// by its UniqueName.
			q.CalculatedMembers.Children.Add(northAmerica);
			Add(q.ColumnsAxis, "Time", Ms("[Time].[2004]", "[Time].[2005]"));
			Add(q.RowsAxis, "Geography", Ms("[Geography].[North America]", "[Geography].[USA]"));
			Dictionary<string, string> cells = Cells(MultipleExecute(Sales(), q));
			// 2004: USA 904 + Toronto 350 + Vancouver 170
			Assert.Equal("1424", cells["[Geography].[North America]|[Time].[2004]"]);
			Assert.Equal("1582", cells["[Geography].[North America]|[Time].[2005]"]);
			Assert.Equal("904", cells["[Geography].[USA]|[Time].[2004]"]);
		}

		[Fact]
		public void HeadersAndSortValues()
		{
			ReportNodeRoot q = SalesUnitsBy("Product", "[Product].[Drinks]", "[Product].[Food]");
			// The trailing arguments give [Measures].[Units] as the row sort key and
			// [Product].[Food] as the column sort key, plus two empty two-slot string arrays.
			object[] results = (object[])service.Go("OlapCubes.MultipleExecuteHeaders", new object[] { new object[] { Sales(), q, null } }, null,
				true, true, new[] { "[Measures].[Units]" }, new[] { "[Product].[Food]" }, new string[2], new string[2]);
			ArrayList rows, cols, rowSort, colSort;
			((QueryResults)results[0]).GetHeaders(out rows, out cols, out rowSort, out colSort);
			// With headers asked for, the result carries no cell set.
			Assert.Null(((QueryResults)results[0]).GetCellSet());
			// each row's Units, each column's value in the Food row
			Dictionary<string, object> byRow = rows.Cast<string[]>().Select((t, i) => new { t, i }).ToDictionary(p => p.t[0], p => rowSort[p.i]);
			// Sort values come back as doubles, so the expected numbers are written 172.0 and
			// 140.0.
			Assert.Equal(new object[] { 172.0, 140.0 }, new[] { byRow["[Product].[Drinks]"], byRow["[Product].[Food]"] });
			Dictionary<string, object> byCol = cols.Cast<string[]>().Select((t, i) => new { t, i }).ToDictionary(p => p.t[0], p => colSort[p.i]);
			// The Units value 140 in the Food row matches Food's entry in the row sort above.
			Assert.Equal(new object[] { 1344.0, 140.0 }, new[] { byCol["[Measures].[Sales]"], byCol["[Measures].[Units]"] });
		}

		[Fact]
		public void DrillThroughOfOneCellWithPaging()
		{
			OlapCube sales = Sales();
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Measures].[Sales]"));
			Add(q.RowsAxis, "Geography", M("[Geography].[USA]"));
			Add(q.FilterAxis, "Product", M("[Product].[Drinks]"));
			// USA drinks: 10 fact rows; rows 2..4 of them
			DataTable[] pages = (DataTable[])service.Go("OlapCubes.MultipleDrillThrough", new object[] { new object[] { sales, q }, null }, 2, 3, new string[2]);
			Assert.Null(pages[1]);
			// Drill-through columns are keyed by unique names, the measure as [Measures].[Sales]
			// and the city level as [Geography].[City].
			Assert.Equal("150 40 130", string.Join(" ", pages[0].Rows.Cast<DataRow>().Select(r => r["[Measures].[Sales]"].ToString())));
			Assert.Equal("Boston", pages[0].Rows[0]["[Geography].[City]"]);
			// One page from 0 of up to 100 rows covers all ten fact rows.
			DataTable all = (DataTable)service.Go("OlapCubes.DrillThrough", sales, q, 0, 100, null);
			Assert.Equal(10, all.Rows.Count);
		}

		[Fact]
		public void BadMemberNameIsTheCodesError()
		{
			ReportNodeRoot q = SalesUnitsBy("Geography", "[Geography].[Atlantis]");
			Exception error = Assert.ThrowsAny<Exception>(() => MultipleExecute(Sales(), q));
			// The message is the code string, and the provider's AdomdException with the server's
			// formula error text is kept as the InnerException.
			Assert.Equal("ERR_CANNOT_FIND_MEMBER", error.Message);
			Assert.IsType<AdomdException>(error.InnerException);
			Assert.Contains("Formula error - cannot find dimension member (\"[Geography].[Atlantis]\")", error.InnerException.Message);
		}

		[Theory]
		[InlineData(MDX)]
		[InlineData("Ixnetra.News.Server.MDXCompression.MDX, Ixnetra.News.Server.MDXCompression")]
		[InlineData("Ixnetra.News.Server.oldMDXCompression.MDX, Ixnetra.News.Server.oldMDXCompression")]
		public void EachMdxGeneratorAProviderNames(string queryGenType)
		{
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Measures].[Units]"));
			Add(q.RowsAxis, "Time", M("[Time].[2005]"));
			Add(q.RowsAxis, "Geography", Ms("[Geography].[USA]", "[Geography].[Canada]"));
			Add(q.RowsAxis, "Product", M("[Product].[Drinks]"));
			Dictionary<string, string> cells = Cells(MultipleExecute(Sales(queryGenType), q));
			// Time and Product have one member each, so only USA and Canada make rows: two cells.
			Assert.Equal(2, cells.Count);
			// 2005 USA drinks: 14 + 16 + 17 + 8 + 6
			Assert.Equal("61", cells["[Time].[2005]/[Geography].[USA]/[Product].[Drinks]|[Measures].[Units]"]);
			Assert.Equal("33", cells["[Time].[2005]/[Geography].[Canada]/[Product].[Drinks]|[Measures].[Units]"]);
		}

		[Theory]
		[InlineData(MDX)]
		[InlineData("Ixnetra.News.Server.MDXCompression.MDX, Ixnetra.News.Server.MDXCompression")]
		[InlineData("Ixnetra.News.Server.oldMDXCompression.MDX, Ixnetra.News.Server.oldMDXCompression")]
		public void MdxGeneratorsWriteAQueryWithoutARowsAxis(string queryGenType)
		{
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Measures].[Units]"));
			// With RowsAxis removed from the root only the columns remain, so no axis 1 clause may
			// be written.
			q.Children.Remove(q.RowsAxis);
			// The generator is loaded by its type name and called directly, with no provider or
			// server record.
			string text = ((IQueryGen)Activator.CreateInstance(Type.GetType(queryGenType, true))).GetQueryString(q);
			Assert.Contains("[Measures].[Units]", text);
			Assert.DoesNotContain("On 1", text);
		}

		[Fact]
		public void EssbaseGeneratorWritesAReportScript()
		{
			// Essbase is not to be had: its generator's text is what a provider record naming it would send
			ReportNodeRoot q = Query();
			Add(q.ColumnsAxis, "Measures", M("[Sales]"));
			Add(q.RowsAxis, "Market", M("[East]"));
			Add(q.FilterAxis, "Year", M("[Qtr1]"));
			// The Essbase generator writes a report script: a FROM comment naming the cube, then
			// PAGE, COLUMN and ROW sections with their members quoted and the brackets dropped.
			string text = new Ixnetra.News.Server.EssBase.QueryGen().GetQueryString(q);
			Assert.Contains("// FROM:Sales\n", text);
			Assert.Contains("<PAGE(\"Year\")\n\"Qtr1\"\n<COLUMN(\"Measures\")\n\"Sales\"\n<ROW(\"Market\")\n\"East\"\n", text);
			Assert.EndsWith("!\n\n// End of Report\n", text);
		}
	}
}
