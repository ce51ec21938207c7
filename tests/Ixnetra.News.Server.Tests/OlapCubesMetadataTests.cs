/*
 * Registers one XMLA provider and one OLAP server aimed at the OlapServerStandIn address. The
 * tests then ask the service for catalogs, cubes, dimensions, levels, members and the full cube,
 * and compare the answers with the Foodmart catalog it serves. OlapSetup makes that state through
 * the same service calls an admin would make. The static setup field shares it across the class,
 * so every test reads the same Server and its Cubes. Most results come back as DataTables, and
 * Column flattens one column into a comma list so one string comparison also checks row order.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>
	/// An XMLA provider record (with the query generator given), a server record on the OLAP
	/// server stand-in and the user's saved login, as the admin and the editor leave them; the
	/// cubes come back from OlapServers.GetServers as the editor gets them.
	/// </summary>
	public class OlapSetup
	{
		/// <summary>
		/// Taken from GetServers after the add, not from the object that was sent, so its Cubes
		/// list is what the service reports for this server.
		/// </summary>
		public readonly OlapServer Server;

		public OlapSetup(Service service, OlapServerStandIn olap, string queryGenType)
		{
			// Six hex characters from a new GUID keep provider and server names distinct when
			// several setups share one storage, as OlapQueryTests makes one per query generator.
			string suffix = Guid.NewGuid().ToString("N").Substring(0, 6);
			OlapProvider provider = new OlapProvider();
			provider.Name = "XMLA" + suffix;
			provider.Type = "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders";
			provider.QueryGenType = queryGenType;
			// The {$...} placeholders are left unfilled here; the server record below supplies the
			// address, user name and password they name.
			provider.ConnectionTemplate = "Data Source={$SERVER};Initial Catalog={$CATALOG};User Id={$USER};Password={$PASSWORD}";
			service.Go("OlapProviders.AddProvider", provider);
			OlapServer server = new OlapServer();
			server.Name = "Olap" + suffix;
			server.Server = olap.Address;
			server.Provider = provider.Name;
			server.Username = "admin";
			server.Password = "secret";
			service.Go("OlapServers.AddServer", server);
			// Single throws if the name is missing or listed twice, so a failed add stops the
			// setup here rather than in a later assertion.
			Server = ((OlapServer[])service.Go("OlapServers.GetServers")).Single(s => s.Name == server.Name);
			// Cube("Sales") reads Server, so this credential save must come after the lookup
			// above; it stores a user login against the Sales cube.
			service.Go("UserCredentials.SaveCredential", Cube("Sales"), "alice", "pw");
		}

		public OlapCube Cube(string name)
		{
			// Throws unless exactly one cube of the server has that CubeName, so a misspelt cube
			// name fails at once.
			return Server.Cubes.Single(c => c.CubeName == name);
		}
	}

	/// <summary>OLAP catalogs, cubes and cube metadata through the service's dispatch (007 Call.Go).</summary>
	[Collection("Server")]
	public class OlapCubesMetadataTests : IClassFixture<OlapServerStandIn>
	{
		readonly Service service;
		readonly OlapServerStandIn olap;
		/// <summary>
		/// Static because xUnit builds a new instance for each test: the first constructor call
		/// makes the provider and server, and every later test in the class reuses them.
		/// </summary>
		static OlapSetup setup;

		public OlapCubesMetadataTests(Service service, OlapServerStandIn olap)
		{
			this.service = service;
			this.olap = olap;
			if (setup == null) setup = new OlapSetup(service, olap, "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX");
		}

		static string Column(DataTable table, string column)
		{
			// Joins the column's values in row order: rows Sales then Budget give "Sales,Budget",
			// so a different server order fails the comparison.
			return string.Join(",", table.Rows.Cast<DataRow>().Select(r => r[column].ToString()));
		}

		[Fact]
		public void CatalogsCubesAndSets()
		{
			OlapServer server = setup.Server;
			// The test-connection call and the plain catalog call must both list Foodmart as the
			// only catalog.
			Assert.Equal("Foodmart", Column((DataTable)service.Go("OlapServers.GetCatalogsTestConn", server), "CATALOG_NAME"));
			Assert.Equal("Foodmart", Column((DataTable)service.Go("OlapServers.GetCatalogs", server), "CATALOG_NAME"));
			Assert.Equal("Sales,Budget", Column((DataTable)service.Go("OlapServers.GetAllCubes", server), "CUBE_NAME"));
			Assert.Equal("Sales,Budget", Column((DataTable)service.Go("OlapServers.GetActiveCubes", server, "Foodmart"), "CUBE_NAME"));
			Assert.Equal("Big Cities", Column((DataTable)service.Go("OlapServers.GetCubeSets", setup.Cube("Sales")), "SET_NAME"));
			Assert.True((bool)setup.Cube("Sales").Properties["TH"]);
			Assert.False((bool)setup.Cube("Budget").Properties["TH"]);
		}

		[Fact]
		public void WrongServerOrCatalogGivesTheAdminsError()
		{
			OlapServer wrong = new OlapServer();
			// Port 1 on the loopback address has no OLAP server behind it, so the connection
			// attempt fails and its message must say so.
			wrong.Server = "127.0.0.1:1";
			wrong.Provider = setup.Server.Provider;
			wrong.Username = "admin";
			Assert.Contains("Unable to connect", Assert.ThrowsAny<Exception>(() => service.Go("OlapServers.GetCatalogsTestConn", wrong)).Message);

			// a catalog the server does not have: the pool's "no such database" label, which the admin shows
			Exception noCatalog = Assert.ThrowsAny<Exception>(() => service.Go("OlapServers.GetAllCubes", setup.Server, "Nowhere", true));
			// The outer message is the error code the admin shows, and the server's own text
			// travels as the InnerException, so both layers are checked.
			Assert.Equal("ERR_DB_DOES_NOT_EXISTS", noCatalog.Message);
			Assert.Contains("'Nowhere' does not exists", noCatalog.InnerException.Message);
		}

		[Fact]
		public void DimensionsHierarchiesLevelsMeasuresAndProperties()
		{
			OlapCube sales = setup.Cube("Sales");
			Assert.Equal("Measures,Time,Geography,Product", Column((DataTable)service.Go("OlapCubes.GetCubeDimensions", sales), "DIMENSION_NAME"));
			Assert.Equal("[Time]", ((DataTable)service.Go("OlapCubes.GetCubeDimension", sales, "Time")).Rows[0]["DIMENSION_UNIQUE_NAME"]);
			Assert.Equal("[Geography].[All Geography]", ((DataTable)service.Go("OlapCubes.GetDimensionHierarchies", sales, "Geography")).Rows[0]["ALL_MEMBER"]);
			Assert.Equal("(All),Year,Quarter,Month", Column((DataTable)service.Go("OlapCubes.GetDimensionLevels", sales, "Time", ""), "LEVEL_NAME"));
			// the default hierarchy is the dimension itself: none to name
			Assert.Null(service.Go("OlapCubes.GetDimensionDefaultHierarchy", sales, "Time"));
			ReportNodeMember defaultMember = (ReportNodeMember)service.Go("OlapCubes.GetDimensionDefaultMember", sales, "Product");
			Assert.Equal("[Product].[All Products]/All Products", defaultMember.UniqueName + "/" + defaultMember.Caption);
			ReportNodeMember all = (ReportNodeMember)service.Go("OlapCubes.GetDimensionAllMember", sales, "Geography");
			Assert.Equal("[Geography].[All Geography]/All Geography", all.UniqueName + "/" + all.Caption);
			Assert.Equal("Sales,Units", Column((DataTable)service.Go("OlapCubes.GetCubeMeasures", sales), "MEASURE_NAME"));
			Assert.Equal(4, ((DataTable)service.Go("OlapCubes.GetCubeProperties", sales)).Rows.Count);
			Assert.Equal(4, ((DataTable)service.Go("OlapCubes.GetMemberProperties", sales, "Time", null, null)).Rows.Count);
		}

		[Fact]
		public void MembersLevelMembersAndChildren()
		{
			OlapCube sales = setup.Cube("Sales");
			Assert.Equal(9, ((DataTable)service.Go("OlapCubes.GetMembers", sales, "Geography", null, null, null, null, null)).Rows.Count);
			Assert.Equal("USA,Canada,Mexico", Column((DataTable)service.Go("OlapCubes.GetDimensionLevelMembers", sales, "Geography", null, "[Geography].[Country]"), "MEMBER_CAPTION"));
			Assert.Equal("Q1,Q2,Q3,Q4", Column((DataTable)service.Go("OlapCubes.GetChildren", sales, "[Time].[2005]"), "MEMBER_CAPTION"));
			Assert.Equal("Coffee,Tea", Column((DataTable)service.Go("OlapCubes.GetChildren", sales, "Product", null, "Drinks"), "MEMBER_CAPTION"));
		}

		[Fact]
		public void FullCubePackedReadsBackAndCachesClear()
		{
			OlapCube sales = setup.Cube("Sales");
			FullCube cube = (FullCube)service.Go("OlapCubes.GetFullCube", sales);
			Dimension time = cube.GetDimension("Time");
			// Time counts every member at every level: 1 All member, 2 years, 8 quarters and 24
			// months, 35 in all.
			Assert.Equal(1 + 2 + 8 + 24, (int)time.TotalMembers);
			Assert.Equal("2004,2005", string.Join(",", time.Root.Children.Cast<Member>().Select(m => m.Name)));

			byte[] packed = (byte[])service.Go("OlapCubes.GetFullCubePacked", sales);
			// The packed bytes are read back in the test process with FullCubePersistance, so the
			// service's packing and this reader must agree on the format.
			FullCube read = new FullCubePersistance().Load(new MemoryStream(packed));
			// Dimensions are compared in order as name joined with member count, e.g. "Time35".
			Assert.Equal(cube.Dimensions.Cast<Dimension>().Select(d => d.Name + d.TotalMembers), read.Dimensions.Cast<Dimension>().Select(d => d.Name + d.TotalMembers));
			// Index path: the first child of the Geography root, then that member's second child,
			// which must be Boston.
			Member boston = (Member)((Member)read.GetDimension("Geography").Root.Children[0]).Children[1];
			Assert.Equal("Boston", boston.Name);

			// After the cube cache and the connection pool are cleared, GetFullCube must build the
			// cube again with the same number of dimensions.
			service.Go("OlapCubes.ClearCubeCache");
			service.Go("OlapCubes.ClearConnectionsPool");
			Assert.Equal(cube.Dimensions.Count, ((FullCube)service.Go("OlapCubes.GetFullCube", sales)).Dimensions.Count);
		}
	}
}
