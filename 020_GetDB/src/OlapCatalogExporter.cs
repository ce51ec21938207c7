/*
 * Reads a data source and a cache name from the command line, asks an OLAP manager COM object for
 * its catalogs, and stores the resulting text under "db" in a named memory-mapped cache.
 */
using System;
using System.Reflection;

namespace GetDB
{
	class OlapCatalogExporter
	{
		[STAThread]
		static void Main(string[] args)
		{
			try
			{

				string CMD = System.Environment.CommandLine;
				if (args.Length == 0)
					CMD = @":;out::provider=msolap; Data Source=127.0.0.1; Catalog=;";

				int z = CMD.IndexOf("::");
				if (z == -1)
					return;
				int z1 = CMD.IndexOf(":;");
				if (z1 == -1) return;
				string datasource = CMD.Substring(z+2);
				// With the default, ":;" is at 0 and "::" at 5, so the cache name is "out". If
				// ":;" follows "::", the length is negative and Substring throws.
				string cachename = CMD.Substring(z1 + 2, z - z1 - 2);
				// Create a proxy type.
				Type proxyType = Microsoft.VisualBasic.Interaction.CreateObject(@"pOLAPManager.OlapManager").GetType(); // Mono has no Type.GetTypeFromProgID
				// Then use it to create an instance
				object o = Activator.CreateInstance(proxyType);
				object oRC = proxyType.InvokeMember("GetCatalogs", BindingFlags.InvokeMethod, null, o, new object[] { datasource });
				string s = oRC.ToString();

				MemoryMappedCache.Cache c = new MemoryMappedCache.Cache(cachename);
			    c.Assign("db",s);
			}
			catch (Exception ex)
			{
				// Any failure is reported on the console with an "ERR: " prefix.
				string s = "ERR: " + ex.Message;
				System.Console.Write(s);
			}
		}
	}
}
