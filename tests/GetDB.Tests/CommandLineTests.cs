using System;
using System.Diagnostics;
using System.IO;
using Ixnetra.News.DataProviders.Tests;
using Xunit;

namespace GetDB.Tests
{
	public class CommandLineTests
	{
		// GetDB parses its raw command line (Environment.CommandLine), so it runs as its own process.
		static string Run(string line)
		{
			string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GetDB.exe");
			ProcessStartInfo si = new ProcessStartInfo("mono", "\"" + exe + "\" " + line) { UseShellExecute = false, RedirectStandardOutput = true };
			using (Process p = Process.Start(si))
			{
				string output = p.StandardOutput.ReadToEnd();
				p.WaitForExit();
				Assert.Equal(0, p.ExitCode);
				return output;
			}
		}

		[Theory]
		[InlineData("out")]              // no "::"
		[InlineData("out::datasource")]  // "::" but no ":;"
		public void LineWithoutCacheAndSourceEndsQuietly(string line)
		{
			Assert.Equal("", Run(line));
		}

		[Fact]
		public void CatalogsOfTheSourceAreStoredInTheCache()
		{
			using (OlapServerFixture olap = new OlapServerFixture())
			using (MemoryMappedCache.Cache cache = new MemoryMappedCache.Cache("getdbtest" + Process.GetCurrentProcess().Id))
			{
				// the OLAP manager is pointed at the stand-in by the program's setting
				File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GetDB.exe.config"),
					"<configuration><appSettings><add key='OlapServer' value='" + olap.Server + "'/></appSettings></configuration>");
				// as on Windows, the cache lives while a process holds it: this one holds "db"
				cache.Assign("db", new string(' ', 100));
				Assert.Equal("", Run("\":;getdbtest" + Process.GetCurrentProcess().Id + "::provider=msolap; Data Source=olap; Catalog=;\""));
				Assert.Equal("Foodmart\n", cache.Contents("db"));
			}
		}
	}
}
