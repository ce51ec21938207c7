/*
 * Starts the OLAP server executable under mono on a free loopback port and waits for it to report
 * that it is listening, so the tests have a live server to talk to. The constructor sets Server,
 * which Open reads to build each connection string, and Dispose stops the process. The
 * output-reading thread must keep running for the server's whole life.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Ixnetra.News.DataProviders;

namespace Ixnetra.News.DataProviders.Tests
{
	/// <summary>The OLAP server stand-in (stubs/OlapServer) on a free port, serving its cube.xml.</summary>
	public class OlapServerFixture : IDisposable
	{
		public readonly string Server;
		readonly Process process;

		public OlapServerFixture()
		{
			// Port 0 lets the operating system pick an unused port; the listener is stopped again
			// right away so the server can bind that port itself.
			TcpListener free = new TcpListener(IPAddress.Loopback, 0);
			free.Start();
			int port = ((IPEndPoint)free.LocalEndpoint).Port;
			free.Stop();
			string exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/OlapServer/bin/Debug/net48/OlapServer.exe"));
			ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" " + port);
			start.UseShellExecute = false;
			start.RedirectStandardOutput = true;
			process = Process.Start(start);
			// its output is read to the end, so that its log never fills the pipe
			ManualResetEvent listening = new ManualResetEvent(false);
			new Thread(delegate()
			{
				string line;
				while ((line = process.StandardOutput.ReadLine()) != null)
					if (line.IndexOf("listening") != -1) listening.Set();
			}).Start();
			// If the process exits without printing "listening", ReadLine returns null, the reader
			// thread ends, and this wait runs out after 60 seconds.
			if (!listening.WaitOne(60000))
			{
				process.Kill();
				throw new Exception("The OLAP server stand-in did not start: " + exe);
			}
			Server = "127.0.0.1:" + port;
		}

		/// <summary>Opened as 006 OlapProviders.BuildConnectionString fills the template.</summary>
		public XmlaConnection Open(string catalog)
		{
			XmlaConnection connection = new XmlaConnection();
			connection.ConnectionString = "Data Source=" + Server + ";Initial Catalog=" + catalog + ";User Id=admin;Password=";
			connection.Open();
			return connection;
		}

		public void Dispose()
		{
			process.Kill();
			// Waiting after Kill makes sure the process has ended before the fixture is gone.
			process.WaitForExit();
		}
	}
}
