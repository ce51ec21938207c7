using System;
using System.Diagnostics;
using System.IO;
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
		public void EmptyLineGoesOnWithTheDefaultSourceToTheOlapManager()
		{
			// Without a pOLAPManager.OlapManager class the program ends with its error line.
			Assert.StartsWith("ERR: ", Run(""));
		}
	}
}
