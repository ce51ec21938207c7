/*
 * Exercises the OLAP types with no server. XMLA answers written as SOAP text are parsed into
 * QueryResults. Objects are pushed through Serializator or FullCubePersistance the way they
 * travel. Member trees, selections, calculation functions, name encoding and MDX text are built by
 * hand and checked. Add and Ids build and read member trees with parent links and ArrayList
 * children, and Dimension builds a report-node dimension with one member.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Serializing;
using Xunit;

namespace Ixnetra.News.Types.Tests
{
	public class OlapTests
	{
		/// <summary>
		/// Two measures on axis 0, two products on axis 1 and one slicer member. Cells are given
		/// only for ordinals 0, 1 and 3, so ordinal 2 is an empty cell.
		/// </summary>
		const string MDDataSet =
			"<soap:Envelope xmlns:soap='http://schemas.xmlsoap.org/soap/envelope/'><soap:Body><ExecuteResponse xmlns='urn:schemas-microsoft-com:xml-analysis'><return>" +
			"<root xmlns='urn:schemas-microsoft-com:xml-analysis:mddataset' xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:xsd='http://www.w3.org/2001/XMLSchema'>" +
			"<OlapInfo><CubeInfo><Cube><CubeName>Sales</CubeName></Cube></CubeInfo></OlapInfo><Axes>" +
			"<Axis name='Axis0'><Tuples>" +
			"<Tuple><Member Hierarchy='Measures'><UName>[Measures].[Units]</UName><Caption>Units</Caption></Member></Tuple>" +
			"<Tuple><Member Hierarchy='Measures'><UName>[Measures].[Cost]</UName><Caption>Cost</Caption></Member></Tuple>" +
			"</Tuples></Axis>" +
			"<Axis name='Axis1'><Tuples>" +
			"<Tuple><Member Hierarchy='Product'><UName>[Product].[Bikes]</UName><Caption>Bikes</Caption></Member></Tuple>" +
			"<Tuple><Member Hierarchy='Product'><UName>[Product].[Cars]</UName><Caption>Cars</Caption></Member></Tuple>" +
			"</Tuples></Axis>" +
			"<Axis name='SlicerAxis'><Tuples><Tuple><Member Hierarchy='Time'><UName>[Time].[2004]</UName><Caption>2004</Caption></Member></Tuple></Tuples></Axis>" +
			"</Axes><CellData>" +
			"<Cell CellOrdinal='0'><Value xsi:type='xsd:double'>12</Value></Cell>" +
			"<Cell CellOrdinal='1'><Value xsi:type='xsd:double'>30.5</Value></Cell>" +
			"<Cell CellOrdinal='3'><Value xsi:type='xsd:double'>40</Value></Cell>" +
			"</CellData></root></return></ExecuteResponse></soap:Body></soap:Envelope>";

		static XmlReader Reader(string xml)
		{
			return new XmlTextReader(new StringReader(xml));
		}

		[Fact]
		public void QueryResultsReadTheMDDataSetAndTravel()
		{
			// The constructor does the parsing. The result is serialized and read back before
			// GetCellSet, so the asserts check the copy that traveled.
			QueryResults read = new QueryResults(Reader(MDDataSet));
			// the server sends it to the editor as the call's result
			MemoryStream wire = new MemoryStream();
			new Serializator().Serialize(wire, read);
			wire.Position = 0;
			LightCellSet cs = ((QueryResults)new Serializator().Deserialize(wire)).GetCellSet();

			Assert.Equal(2, cs.Axes[0].PositionsCount);
			Assert.Equal(2, cs.Axes[1].PositionsCount);
			Assert.Equal("[Measures].[Cost]", cs.Axes[0].Positions(1)[0]);
			Assert.Equal("[Product].[Cars]", cs.Axes[1].Positions(1)[0]);
			Assert.Equal("[Time].[2004]", cs.FilterAxis.Positions(0)[0]);
			// The indexer is [column, row] with ordinal = column + row × 2 columns. [1,0] is
			// ordinal 1 (30.5), [1,1] is ordinal 3 (40), and [0,1] is ordinal 2, absent from the
			// answer, so null.
			Assert.Equal("30.5", cs[1, 0]);
			Assert.Equal("40", cs[1, 1]);
			Assert.Null(cs[0, 1]);
		}

		[Fact]
		public void ServerErrorIsThrownWithItsDescription()
		{
			// A SOAP fault whose detail holds an Error element; the thrown message comes from its
			// Description, not from faultstring.
			string fault = "<soap:Envelope xmlns:soap='http://schemas.xmlsoap.org/soap/envelope/'><soap:Body><soap:Fault>" +
				"<faultcode>XMLAnalysisError.0xc10a0004</faultcode><faultstring>x</faultstring><detail>" +
				"<Error ErrorCode='3238658052' Description='Formula error - cannot find dimension member' Source='MDX'/>" +
				"</detail></soap:Fault></soap:Body></soap:Envelope>";

			AdomdException e = Assert.Throws<AdomdException>(() => new QueryResults(Reader(fault)));
			Assert.Equal("Formula error - cannot find dimension member", e.Message);
			// The code attribute is above int.MaxValue, so it is compared as the int with the same
			// bits.
			Assert.Equal(unchecked((int)3238658052), e.ErrorCode);

			// The server sends it to the client inside its own error: the errors travel with it.
			MemoryStream m = new MemoryStream();
			// Wrapped as the inner exception of a plain Exception, the XMLA error still survives
			// serialization.
			new Serializator().Serialize(m, new Exception("cannot find member", e));
			m.Position = 0;
			Exception back = (Exception)new Serializator().Deserialize(m);
			Assert.Equal("Formula error - cannot find dimension member", back.InnerException.Message);
		}

		[Fact]
		public void ACredentialErrorTravelsWithoutTheServersPassword()
		{
			OlapCube cube = new OlapCube("Sales", "Q1");
			cube.Server = new OlapServer();
			cube.Server.Username = "alice";
			cube.Server.Password = "secret";
			MemoryStream m = new MemoryStream();
			// The deserialized copy's server password is empty, while the original object keeps
			// its password.
			new Serializator().Serialize(m, new CredentialException(new Exception("login failed"), cube));
			m.Position = 0;

			Assert.Equal("", ((CredentialException)new Serializator().Deserialize(m)).Cube.Server.Password);
			Assert.Equal("secret", cube.Server.Password);
		}

		[Fact]
		public void FullCubeSurvivesThePackedTransfer()
		{
			// A five-member tree: Product with Bikes (Road, Mountain) and Cars.
			FullCube cube = new FullCube();
			cube.OlapCube = new OlapCube();
			cube.OlapCube.Server = new OlapServer();
			Dimension d = new Dimension(cube);
			d.Name = "Product";
			d.DimensionType = DimensionTypeEnum.StandardDimension;
			Member root = Add(null, "[Product]", "Product");
			root.MemberType = MemberType.GenericMember;
			Member bikes = Add(root, "[Product].[Bikes]", "Bikes");
			Add(bikes, "[Product].[Bikes].[Road]", "Road");
			Add(bikes, "[Product].[Bikes].[Mountain]", "Mountain");
			Add(root, "[Product].[Cars]", "Cars");
			d.Root = root;
			d.TotalMembers = 5;
			cube.Dimensions.Add(d);

			MemoryStream packed = new MemoryStream();
			// Saved into a stream and loaded back from position 0.
			new FullCubePersistance().Save(packed, cube, false);
			packed.Position = 0;
			Dimension back = (Dimension)new FullCubePersistance().Load(packed, true).Dimensions[0];

			Assert.Equal(DimensionTypeEnum.StandardDimension, back.DimensionType);
			Assert.Equal(MemberType.GenericMember, back.Root.MemberType);
			Assert.Equal(new[] { "[Product].[Bikes]", "[Product].[Cars]" }, Ids(back.Root));
			Member backBikes = (Member)back.Root.Children[0];
			Assert.Equal(new[] { "[Product].[Bikes].[Road]", "[Product].[Bikes].[Mountain]" }, Ids(backBikes));
			Assert.Equal("Mountain", ((Member)backBikes.Children[1]).Name);
			// Cars never got a child, so Add never created its list, and it comes back null rather
			// than as an empty list.
			Assert.Null(((Member)back.Root.Children[1]).Children);
		}

		/// <summary>
		/// Creates a member and, for a non-null parent, appends it and sets its Parent, creating
		/// the parent's list on its first child.
		/// </summary>
		static Member Add(Member parent, string id, string name)
		{
			Member m = new Member(id);
			m.Name = name;
			if (parent != null)
			{
				if (parent.Children == null) parent.Children = new System.Collections.ArrayList();
				parent.Children.Add(m);
				m.Parent = parent;
			}
			return m;
		}

		/// <summary>
		/// Lists the child ids in order; a member whose Children is null throws
		/// NullReferenceException here.
		/// </summary>
		static string[] Ids(Member m)
		{
			string[] ids = new string[m.Children.Count];
			for (int i = 0; i < ids.Length; i++)
				ids[i] = ((Member)m.Children[i]).ID;
			return ids;
		}

		[Fact]
		public void DefaultSortFollowsTheDimensionOrder()
		{
			Member root = Add(null, "[P]", "P");
			Member a = Add(root, "[P].[A]", "A");
			Member b = Add(root, "[P].[B]", "B");
			Member c = Add(root, "[P].[C]", "C");
			// Members are selected in the order c, a, b; sorting must put them by
			// PositionInDimension as a, b, c.
			root.PositionInDimension = 0; a.PositionInDimension = 1; b.PositionInDimension = 2; c.PositionInDimension = 3;
			DimensionSelection ds = new DimensionSelection();
			ds.SetSelected(c, true);
			ds.SetSelected(a, true);
			ds.SetSelected(b, true);

			SorterDefault sorter = new SorterDefault();
			sorter.DimensionSelection = ds;
			sorter.Sort();

			Assert.Equal(3, ds.SelectedMembersCount);
			Assert.Same(a, ds.GetMemberByPosition(0).Member);
			Assert.Same(b, ds.GetMemberByPosition(1).Member);
			Assert.Same(c, ds.GetMemberByPosition(2).Member);

			// n counts the places before the item is taken out: the count itself moves it last
			Func<string[]> order = () => ds.Root.Children.Cast<DimensionSelectionItem>().Select(i => i.Member.ID).ToArray();
			// If the children read a, b, c, the expected order is b, c, a, and MoveTo(3) must
			// produce it.
			string[] expected = order().Where(id => id != a.ID).Concat(new[] { a.ID }).ToArray();
			ds.SafeGetByMember(a).MoveTo(3);
			Assert.Equal(expected, order());
		}

		[Fact]
		public void AnEmptySelectionRebindsToTheDefaultMember()
		{
			FullCube cube = new FullCube();
			Dimension d = new Dimension(cube);
			d.Name = "P";
			d.Root = Add(null, "[P]", "P");
			// The dimension's default member is a child of its root, and the selection starts with
			// nothing selected.
			d.DefaultMember = Add(d.Root, "[P].[A]", "A");
			cube.Dimensions.Add(d);
			DimensionSelection ds = new DimensionSelection();
			ds.SetDimension(d);

			// Rebind reports true and selects the default member in place of the empty selection.
			Assert.True(ds.Rebind(cube));
			Assert.True(ds.GetSelected(d.DefaultMember));
		}

		[Fact]
		public void FunctionsSolveTheirArguments()
		{
			// Scalar takes int or decimal: Sum gives 2 + 4.5 = 6.5 and Average gives (2 + 4 + 9) /
			// 3 = 5.
			Sum sum = new Sum();
			sum.AddArgument(new Scalar(2));
			sum.AddArgument(new Scalar(4.5m));
			Assert.Equal(6.5m, sum.Solve(new DimensionContext(0)).Value);

			Average avg = new Average();
			avg.AddArgument(new Scalar(2));
			avg.AddArgument(new Scalar(4));
			avg.AddArgument(new Scalar(9));
			Assert.Equal(5m, avg.Solve(new DimensionContext(0)).Value);

			// a missing value makes the whole result missing
			Sum withNull = new Sum();
			withNull.AddArgument(new Scalar(2));
			withNull.AddArgument(new NullElement());
			// Solve gives null for the whole sum, not a partial 2.
			Assert.Null(withNull.Solve(new DimensionContext(0)));
		}

		[Fact]
		public void IntTakesTheIntegerPart()
		{
			Int i = new Int();
			i.AddArgument(new Scalar(2.7m));
			// 2.7 gives 2.
			Assert.Equal(2m, i.Solve(new DimensionContext(0)).Value);
		}

		[Fact]
		public void EncodedNamesDecodeAsTheyWere()
		{
			// Features.Current is reached statically, so the feature is removed in finally and
			// later tests don't see it even if the assert fails.
			Features.Current[FeaturesEnum.SupportNewLineChars] = null;
			try { Assert.Equal("100%total\n", TextEncoding.Decode(TextEncoding.Encode("100%total\n"))); }
			finally { Features.Current.Remove(FeaturesEnum.SupportNewLineChars); }
		}

		[Fact]
		public void MdxGeneratorWritesTheQuery()
		{
			ReportNodeRoot root = new ReportNodeRoot();
			root.UniqueName = "Sales";
			root.ColumnsAxis.ChildrenArray.Add(Dimension("Measures", "[Measures].[Units]"));
			root.RowsAxis.ChildrenArray.Add(Dimension("Product", "[Product].[Bikes]"));
			root.FilterAxis.ChildrenArray.Add(Dimension("Time", "[Time].[2004]"));

			// The text must match exactly, spaces and newlines included. Columns go On 0 and rows
			// On 1, FROM takes the root's UniqueName in brackets, and the filter axis becomes the
			// WHERE tuple.
			Assert.Equal("Select \nNON EMPTY  { [Measures].[Units] } \n\nOn 0 , \nNON EMPTY  { [Product].[Bikes] } \n\nOn 1 \nFROM [Sales]\n" +
				"WHERE \n ( [Time].[2004] \n ) \n", new Ixnetra.News.Server.MDX.MDX().GetQueryString(root));
		}

		/// <summary>
		/// Builds a report-node dimension whose UniqueName is the name in brackets, with one member
		/// child.
		/// </summary>
		static ReportNodeDimension Dimension(string name, string member)
		{
			ReportNodeDimension d = new ReportNodeDimension();
			d.Name = name;
			d.UniqueName = "[" + name + "]";
			ReportNodeMember m = new ReportNodeMember();
			m.UniqueName = member;
			d.Children.Add(m);
			return d;
		}
	}
}
