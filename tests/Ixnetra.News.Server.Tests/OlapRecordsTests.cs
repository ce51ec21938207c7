/*
 * Exercises adding, reading, listing, updating and removing OLAP provider and server records
 * through the service dispatch, with a GUID suffix keeping names apart between runs. XmlaProvider
 * builds the provider record that a server record then names. Updating a server with
 * SelectAllCubes off fills its explicit cube list from the catalog OlapServerStandIn serves. The
 * last test checks that a call whose arguments do not match the dispatched method throws
 * ArgumentException.
 */
using System;
using System.Linq;
using Ixnetra.News.Entities;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>Provider and OLAP server records; the server's update lists its cubes from the OLAP server stand-in.</summary>
	[Collection("Server")]
	public class OlapRecordsTests : IClassFixture<OlapServerStandIn>
	{
		readonly Service service;
		readonly OlapServerStandIn olap;

		public OlapRecordsTests(Service service, OlapServerStandIn olap)
		{
			this.service = service;
			this.olap = olap;
		}

		OlapProvider XmlaProvider(string name)
		{
			OlapProvider provider = new OlapProvider();
			provider.Name = name;
			provider.Type = "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders";
			provider.QueryGenType = "Ixnetra.News.Server.MDX.MDX, Ixnetra.News.Server.MDX";
			provider.ConnectionTemplate = "Data Source={$SERVER};Initial Catalog={$CATALOG};User Id={$USER};Password={$PASSWORD}";
			return provider;
		}

		[Fact]
		public void AddUpdateGetListAndRemoveProvider()
		{
			string name = "P" + Guid.NewGuid().ToString("N").Substring(0, 6);
			OlapProvider provider = XmlaProvider(name);
			service.Go("OlapProviders.AddProvider", provider);
			OlapProvider got = (OlapProvider)service.Go("OlapProviders.GetProvider", name);
			Assert.Equal(provider.Type, got.Type);

			got.Description = "XMLA over HTTP";
			// Sending the fetched record back to AddProvider updates it rather than adding a
			// second one; the Single below checks that only one record has this name.
			service.Go("OlapProviders.AddProvider", got);
			// GetProvider finds the record by its id here, and by its name elsewhere.
			Assert.Equal("XMLA over HTTP", ((OlapProvider)service.Go("OlapProviders.GetProvider", got.id)).Description);
			Assert.Single(((OlapProvider[])service.Go("OlapProviders.GetProviders")).Where(p => p.Name == name));

			service.Go("OlapProviders.RemoveProvider", got);
			// After removal, the lookup by name returns null rather than throwing.
			Assert.Null(service.Go("OlapProviders.GetProvider", name));
		}

		[Fact]
		public void AddUpdateGetListAndRemoveServer()
		{
			string suffix = Guid.NewGuid().ToString("N").Substring(0, 6);
			service.Go("OlapProviders.AddProvider", XmlaProvider("XMLA" + suffix));
			OlapServer server = new OlapServer();
			server.Name = "Local" + suffix;
			server.Server = olap.Address;
			server.Provider = "XMLA" + suffix;
			server.Username = "admin";
			server.Password = "secret";
			service.Go("OlapServers.AddServer", server);
			Assert.Contains(server.Name, ((OlapServer[])service.Go("OlapServers.GetServersFromStorage")).Select(s => s.Name));

			// switching off "all cubes" turns the (empty) exclusion list into the list of every cube;
			// an empty user name keeps the stored account
			OlapServer got = (OlapServer)service.Go("OlapServers.GetServer", server.Name);
			got.SelectAllCubes = false;
			got.Username = "";
			got.Password = "";
			service.Go("OlapServers.UpdateServer", got);
			OlapServer updated = (OlapServer)service.Go("OlapServers.GetServer", got.id);
			// Cube names read catalog/cube and are sorted first, so the order the service lists
			// them in does not matter.
			Assert.Equal(new[] { "Foodmart/Budget", "Foodmart/Sales" }, updated.ExplicitCubes.Select(c => c.Name).OrderBy(n => n).ToArray());
			Assert.Equal("admin", updated.Username);
			Assert.Equal("", updated.Password);
			OlapServer listed = ((OlapServer[])service.Go("OlapServers.GetServers")).Single(s => s.Name == server.Name);
			// GetServers lists the same two cubes in Cubes as the stored explicit list.
			Assert.Equal(new[] { "Foodmart/Budget", "Foodmart/Sales" }, listed.Cubes.Select(c => c.Name).OrderBy(n => n).ToArray());

			service.Go("OlapServers.RemoveServer", updated);
			Assert.Null(service.Go("OlapServers.GetServer", server.Name));
		}

		[Fact]
		public void ACallWithArgumentsOfTheWrongTypeReturnsTheError()
		{
			// A string where GetAllCubes expects a server record makes the dispatch throw
			// ArgumentException.
			Assert.Throws<ArgumentException>(() => service.Go("OlapServers.GetAllCubes", "Local", null));
		}
	}
}
