using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Ixnetra.News.Serializing;
using Ixnetra.News.Server.Complus;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Ixnetra.News.Server.Tests
{
	/// <summary>
	/// The service's side of a call: an application folder laid out like the web app's (bin\ holds
	/// the build output: Ixnetra.News.Server.dll, news.resource.dat, ...), FILESYSTEM storage in a
	/// folder of it, and Go called as 005 RemoteServer.Common.DoCall calls 007 Call.Go.
	/// </summary>
	public class Service : IDisposable
	{
		public const string User = @"DOMAIN\alice";
		const int MaxUncompressedSize = 10;	// as 014 ClientProxy sends it
		public readonly string Root;
		public readonly string Storage;

		public Service()
		{
			Root = Path.Combine(Path.GetTempPath(), "news-app-" + Guid.NewGuid().ToString("N"));
			Storage = Path.Combine(Root, "storage");
			Directory.CreateDirectory(Path.Combine(Root, "bin"));
			Directory.CreateDirectory(Storage);
			foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
				if (file.EndsWith(".dll") || file.EndsWith(".dat"))
					File.Copy(file, Path.Combine(Path.Combine(Root, "bin"), Path.GetFileName(file)));
		}

		public object Go(string call, params object[] args)
		{
			return GoAs(User, call, args);
		}

		/// <summary>Packs the arguments as 014 ClientProxy does and unpacks the answer the same way.</summary>
		public object GoAs(string user, string call, params object[] args)
		{
			Serializator ser = new Serializator();
			MemoryStream ms = new MemoryStream();
			ser.Serialize(ms, args);
			byte[] inBuffer = ms.ToArray();
			int compressed = -1;
			if (inBuffer.Length > MaxUncompressedSize * 1024)
			{
				MemoryStream packed = new MemoryStream();
				DeflaterOutputStream deflater = new DeflaterOutputStream(packed);
				deflater.Write(inBuffer, 0, inBuffer.Length);
				deflater.Close();
				compressed = inBuffer.Length;
				inBuffer = packed.ToArray();
			}

			byte[] outBuffer = new Call().Go(Root, call, inBuffer, ref compressed, MaxUncompressedSize, user, "file://" + Storage, false, "", new string[0], false, false);
			if (outBuffer.Length == 0)
				return null;
			Stream s = compressed != -1 ? (Stream)new InflaterInputStream(new MemoryStream(outBuffer)) : new MemoryStream(outBuffer);
			object o = ser.Deserialize(s);
			if (o is Exception)
				throw (Exception)o;
			return o;
		}

		public void Dispose()
		{
			Directory.Delete(Root, true);
		}
	}

	[CollectionDefinition("Server")]
	public class ServerCollection : ICollectionFixture<Service>
	{
	}

	/// <summary>The OLAP server stand-in (stubs/OlapServer) on a free port, serving its cube.xml.</summary>
	public class OlapServerStandIn : IDisposable
	{
		public readonly string Address;
		readonly Process process;

		public OlapServerStandIn()
		{
			TcpListener free = new TcpListener(IPAddress.Loopback, 0);
			free.Start();
			int port = ((IPEndPoint)free.LocalEndpoint).Port;
			free.Stop();
			string exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/OlapServer/bin/Debug/net48/OlapServer.exe"));
			ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" " + port);
			start.UseShellExecute = false;
			start.RedirectStandardOutput = true;
			process = Process.Start(start);
			string line = process.StandardOutput.ReadLine();
			if (line == null || line.IndexOf("listening") == -1) throw new Exception("The OLAP server stand-in did not start: " + line);
			// drains what else it writes (Mono refuses BeginOutputReadLine after a ReadLine)
			Thread drain = new Thread(() => process.StandardOutput.ReadToEnd());
			drain.IsBackground = true;
			drain.Start();
			Address = "127.0.0.1:" + port;
		}

		public void Dispose()
		{
			process.Kill();
			process.WaitForExit();
		}
	}
}
