/*
 * Tests of the XMLA connection against the running OLAP server, sharing one server per test class
 * through xUnit's class fixture. Each helper call opens a new connection. Schema queries fetch
 * metadata rowsets by GUID with positional restrictions. Execute runs MDX into a LightCellSet,
 * which Names and Cells flatten into comma-separated strings so that one equality check covers a
 * whole axis or grid.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Ixnetra.News.DataProviders;
using Ixnetra.News.Olap;
using Xunit;
using IDbCommand = Ixnetra.News.Olap.IDbCommand;

namespace Ixnetra.News.DataProviders.Tests
{
	public class XmlaProviderTests : IClassFixture<OlapServerFixture>
	{
		readonly OlapServerFixture olap;

		public XmlaProviderTests(OlapServerFixture olap)
		{
			this.olap = olap;
		}

		/// <summary>
		/// Restrictions are positional, in the order of the schema rowset's restriction columns,
		/// and a null leaves that column open; for example, ("Foodmart", null, "Sales") restricts
		/// the catalog and cube but not the schema.
		/// </summary>
		DataTable Schema(string guid, params object[] restrictions)
		{
			return olap.Open("Foodmart").GetOleDbSchemaTable(new Guid(guid), restrictions);
		}

		/// <summary>Runs the MDX and reads the answer as 006 OlapCubes.Execute does.</summary>
		LightCellSet Execute(string mdx)
		{
			IDbCommand command = olap.Open("Foodmart").CreateCommand();
			command.CommandText = mdx;
			// The cast requires the command to implement IDbCommandEx, otherwise it throws
			// InvalidCastException. The raw XML answer is then parsed into the cell set.
			return new QueryResults(((IDbCommandEx)command).ExecuteXml()).GetCellSet();
		}

		/// <summary>The positions' member unique names, members joined by "/".</summary>
		static string Names(LightAxis axis)
		{
			// Positions are joined with "," and members within a tuple with "/"; a crossjoin
			// position of USA and Drinks becomes "[Geography].[USA]/[Product].[Drinks]". An axis
			// with no positions gives "".
			string names = "";
			for (int i = 0; i < axis.PositionsCount; i++)
			{
				string tuple = "";
				foreach (object member in axis.Positions(i))
					tuple += (tuple == "" ? "" : "/") + member;
				names += (i == 0 ? "" : ",") + tuple;
			}
			return names;
		}

		/// <summary>The cell values row by row, an empty cell as "-".</summary>
		static string Cells(LightCellSet cs)
		{
			string cells = "";
			// Needs at least two axes. Rows (axis 1) form the outer loop and the indexer takes the
			// column first; with 4 columns and 3 rows, the ninth value is row 2, column 0.
			for (int y = 0; y < cs.Axes[1].PositionsCount; y++)
				for (int x = 0; x < cs.Axes[0].PositionsCount; x++)
					cells += (cells == "" ? "" : ",") + (cs[x, y] == null ? "-" : cs[x, y].ToString());
			return cells;
		}

		[Fact]
		public void CatalogsAndCubes()
		{
			// An empty catalog still opens, and with null restrictions every catalog is listed.
			DataTable catalogs = olap.Open("").GetOleDbSchemaTable(new Guid(SchemaGuid.Catalogs), null);
			Assert.Equal("Foodmart", catalogs.Rows[0]["CATALOG_NAME"]);

			DataTable cubes = Schema(SchemaGuid.Cubes, "Foodmart");
			// The comparison fixes the order in which the cubes are returned, not just which cubes
			// exist.
			Assert.Equal(new object[] { "Sales", "Budget" }, new object[] { cubes.Rows[0]["CUBE_NAME"], cubes.Rows[1]["CUBE_NAME"] });
			Assert.True((bool)cubes.Rows[0]["IS_DRILLTHROUGH_ENABLED"]);
			Assert.False((bool)cubes.Rows[1]["IS_DRILLTHROUGH_ENABLED"]);
		}

		[Fact]
		public void DimensionsHierarchiesLevelsMeasuresSets()
		{
			Assert.Equal(4, Schema(SchemaGuid.Dimensions, "Foodmart", null, "Sales").Rows.Count);
			DataRow time = Schema(SchemaGuid.Dimensions, "Foodmart", null, "Sales", "Time").Rows[0];
			// Compared through ToString so the check holds whatever numeric type the column has.
			Assert.Equal("1", time["DIMENSION_TYPE"].ToString());
			Assert.Equal("[Time]", time["DEFAULT_HIERARCHY"]);

			DataRow geography = Schema(SchemaGuid.Hierarchies, "Foodmart", null, "Sales", "Geography").Rows[0];
			Assert.Equal("[Geography].[All Geography]", geography["ALL_MEMBER"]);
			Assert.Equal("[Geography].[All Geography]", geography["DEFAULT_MEMBER"]);

			DataTable levels = Schema(SchemaGuid.Levels, "Foodmart", null, "Sales", "Time", null);
			Assert.Equal("[Time].[(All)] [Time].[Year] [Time].[Quarter] [Time].[Month]", string.Join(" ", Array.ConvertAll(levels.Select(), r => (string)r["LEVEL_UNIQUE_NAME"])));

			Assert.Equal("[Measures].[Budget]", Schema(SchemaGuid.Measures, "Foodmart", null, "Budget").Rows[0]["MEASURE_UNIQUE_NAME"]);
			Assert.Equal("Big Cities", Schema(SchemaGuid.Sets, "Foodmart", null, "Sales").Rows[0]["SET_NAME"]);
			Assert.Equal(4, Schema(SchemaGuid.MemberProperties, "Foodmart", null, "Sales").Rows.Count);
		}

		[Fact]
		public void MembersOfDimensionLevelAndChildren()
		{
			DataTable geography = Schema(SchemaGuid.Members, "Foodmart", null, "Sales", "Geography", null, null, null, null, null, null, null, null);
			Assert.Equal(9, geography.Rows.Count);
			Assert.Equal(DBNull.Value, geography.Rows[0]["PARENT_UNIQUE_NAME"]);
			Assert.Equal(2, (int)geography.Rows[0]["MEMBER_TYPE"]);
			Assert.Equal("[Geography].[All Geography]", geography.Rows[1]["PARENT_UNIQUE_NAME"]);

			// The sixth restriction is the level unique name, so only the members of the Year
			// level come back.
			DataTable years = Schema(SchemaGuid.Members, "Foodmart", null, "Sales", "Time", null, "[Time].[Year]", null, null, null, null, null, null);
			Assert.Equal("2004,2005", years.Rows[0]["MEMBER_CAPTION"] + "," + years.Rows[1]["MEMBER_CAPTION"]);

			// The member unique name goes in the ninth position and 1 in the twelfth; together
			// they return the four quarters under 2005 rather than 2005 itself.
			DataTable quarters = Schema(SchemaGuid.Members, "Foodmart", null, "Sales", null, null, null, null, null, "[Time].[2005]", null, null, 1);
			Assert.Equal(4, quarters.Rows.Count);
			Assert.Equal("[Time].[2005].[Q4]", quarters.Rows[3]["MEMBER_UNIQUE_NAME"]);
		}

		[Fact]
		public void WrongServerOrCatalog()
		{
			// Assert.Throws matches the exact type, so Open must throw a plain Exception. The
			// message fragments are matched exactly as the server words them.
			Exception noCatalog = Assert.Throws<Exception>(() => olap.Open("Nowhere"));
			Assert.Contains("Database", noCatalog.Message);
			Assert.Contains("does not exists", noCatalog.Message);

			// Nothing listens on port 1, so Open fails while connecting, before any catalog check.
			XmlaConnection connection = new XmlaConnection("Data Source=127.0.0.1:1;Initial Catalog=Foodmart");
			Assert.Contains("Unable to connect", Assert.Throws<Exception>(() => connection.Open()).Message);
		}

		[Fact]
		public void OneDimensionOnRowsMeasuresOnColumns()
		{
			LightCellSet cs = Execute("Select \nNON EMPTY  { [Measures].[Sales], [Measures].[Units] } \nOn 0 , \nNON EMPTY  { [Geography].[USA], [Geography].[Canada] } \nOn 1 \nFROM [Sales]\n");
			Assert.Equal("[Measures].[Sales],[Measures].[Units]", Names(cs.Axes[0]));
			Assert.Equal("[Geography].[USA],[Geography].[Canada]", Names(cs.Axes[1]));
			// Read row by row: USA has Sales 1829 and Units 197, Canada has Sales 1177 and Units
			// 115.
			Assert.Equal("1829,197,1177,115", Cells(cs));
		}

		[Fact]
		public void CrossjoinOnRows()
		{
			LightCellSet cs = Execute("Select \nNON EMPTY  { [Measures].[Sales] } \nOn 0 , \nNON EMPTY  Crossjoin( \n { [Geography].[USA], [Geography].[Canada] } \n ,  { [Product].[Drinks], [Product].[Food] } \n)\nOn 1 \nFROM [Sales]\n");
			Assert.Equal("[Geography].[USA]/[Product].[Drinks],[Geography].[USA]/[Product].[Food],[Geography].[Canada]/[Product].[Drinks],[Geography].[Canada]/[Product].[Food]", Names(cs.Axes[1]));
			Assert.Equal("1102,727,560,617", Cells(cs));
		}

		[Fact]
		public void ChildrenAndDescendants()
		{
			LightCellSet cs = Execute("Select \n { [Time].[2004].children } \nOn 0 , \n { DESCENDANTS([Geography].[Canada]) } \nOn 1 \nFROM [Sales]\nWHERE \n ( [Measures].[Units] \n ) \n");
			Assert.Equal("[Time].[2004].[Q1],[Time].[2004].[Q2],[Time].[2004].[Q3],[Time].[2004].[Q4]", Names(cs.Axes[0]));
			Assert.Equal("[Geography].[Canada],[Geography].[Canada].[Toronto],[Geography].[Canada].[Vancouver]", Names(cs.Axes[1]));
			// Without NON EMPTY the empty Vancouver Q1 cell is kept and shows as "-". Every value
			// is Units, taken from the WHERE slicer.
			Assert.Equal("8,14,17,22,8,8,9,12,-,6,8,10", Cells(cs));
		}

		[Fact]
		public void SlicerAndNonEmpty()
		{
			string mdx = "Select \nNON EMPTY  { [Measures].[Sales] } \nOn 0 , \n{0} { [Geography].[USA], [Geography].[Canada], [Geography].[Mexico] } \nOn 1 \nFROM [Sales]\nWHERE \n ( [Time].[2005] \n, [Product].[Food] \n ) \n";
			LightCellSet all = Execute(mdx.Replace("{0}", ""));
			// Without NON EMPTY, Mexico keeps an empty cell; the slicer tuple shows up on
			// FilterAxis, not on axis 1.
			Assert.Equal("343,327,-", Cells(all));
			Assert.Equal("[Time].[2005]/[Product].[Food]", Names(all.FilterAxis));
			Assert.Equal("[Geography].[USA],[Geography].[Canada]", Names(Execute(mdx.Replace("{0}", "NON EMPTY ")).Axes[1]));
		}

		[Fact]
		public void AggregateCalculatedMember()
		{
			LightCellSet cs = Execute("WITH \n   MEMBER [Geography].[North America] as 'AGGREGATE([Geography].[USA], [Geography].[Canada].children)', Format_String='#,##0', Solve_Order=1\n   \nSelect \nNON EMPTY  { [Time].[2004], [Time].[2005] } \nOn 0 , \nNON EMPTY  { [Geography].[North America], [Geography].[USA] } \nOn 1 \nFROM [Sales]\n");
			Assert.Equal("[Geography].[North America],[Geography].[USA]", Names(cs.Axes[1]));
			// North America adds USA to Canada's children, so those children sum to 1424 - 904 =
			// 520 in 2004 and 1582 - 925 = 657 in 2005.
			Assert.Equal("1424,1582,904,925", Cells(cs));
		}

		[Fact]
		public void DrillThroughPage()
		{
			IDbCommand command = olap.Open("Foodmart").CreateCommand();
			command.CommandText = "Select \nNON EMPTY  { [Measures].[Sales] } \nOn 0 , \nNON EMPTY  { [Geography].[USA] } \nOn 1 \nFROM [Sales]\nWHERE \n ( [Product].[Drinks] \n ) \n";
			// The resulting columns are keyed by unique names, such as "[Measures].[Sales]" and
			// "[Geography].[City]", and the row order is checked.
			DataTable page = command.DrillThrough(2, 3, null, "admin", "");
			Assert.Equal(3, page.Rows.Count);
			Assert.Equal("150 40 130", string.Join(" ", Array.ConvertAll(page.Select(), r => r["[Measures].[Sales]"].ToString())));
			Assert.Equal("Boston", page.Rows[0]["[Geography].[City]"]);
		}

		[Fact]
		public void BadMemberIsAnError()
		{
			// ThrowsAny also accepts subclasses, so the exact exception type raised for the
			// unknown member does not matter.
			Exception error = Assert.ThrowsAny<Exception>(() => Execute("Select \nNON EMPTY  { [Measures].[Sales] } \nOn 0 , \nNON EMPTY  { [Geography].[Atlantis] } \nOn 1 \nFROM [Sales]\n"));
			Assert.Contains("Formula error - cannot find dimension member", error.Message);
		}
	}
}
