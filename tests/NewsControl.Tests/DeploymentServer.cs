/*
 * Imitates the service's SOAP Go endpoint on a loopback HttpListener. A background thread hands
 * each request to Answer. Answer pulls the Call name and the Base64 serialized argument array out
 * of the envelope and lets Call compute a result from Files. It then serializes that result, or
 * the exception Call threw, into a GoResponse. Each test sets Files to alternating names and byte
 * arrays before it starts a download.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using Ixnetra.News.Serializing;

namespace NewsControl.Tests
{
	/// <summary>
	/// Test stand-in for the service's Call.asmx on 127.0.0.1: answers the SOAP Go calls of the client
	/// download the way 006 Deployment does (GetClientFileCount, GetClientSize, GetClientFile(i) over name/bytes
	/// pairs, GetLabel gives the tag itself), answers serialized and uncompressed.
	/// </summary>
	public class DeploymentServer : IDisposable
	{
		readonly HttpListener listener = new HttpListener();
		readonly Thread loop;
		volatile bool closed;
		public readonly string HttpServer;
		public object[] Files = new object[0];

		public DeploymentServer()
		{
			// Binding to port 0 makes the system choose a free port. The probe only learns that
			// number and then releases the port for the HttpListener.
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			HttpServer = "http://127.0.0.1:" + port + "/NewsService";
			listener.Prefixes.Add(HttpServer + "/");
			listener.Start();
			// Every failure is swallowed, including GetContext failing once the listener is
			// closed, so the loop ends only when closed is set. As a background thread it does not
			// keep the process alive.
			loop = new Thread(() => { while (!closed) try { Answer(listener.GetContext()); } catch (Exception) { } }) { IsBackground = true };
			loop.Start();
		}

		void Answer(HttpListenerContext ctx)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(ctx.Request.InputStream);
			XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
			ns.AddNamespace("t", "http://tempuri.org/");
			Func<string, string> arg = name => doc.SelectSingleNode("//t:Go/t:" + name, ns).InnerText;
			object[] args = (object[])new Serializator().Deserialize(new MemoryStream(Convert.FromBase64String(arg("ParametersArray")), false));

			object ret;
			// A thrown exception becomes the answer itself, so the caller receives the exception
			// object instead of a SOAP fault.
			try { ret = Call(arg("Call"), args); }
			catch (Exception ex) { ret = ex; }

			MemoryStream ms = new MemoryStream();
			new Serializator().Serialize(ms, ret);
			// An ExpandedSize of -1 marks the answer as not compressed.
			string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
				+ "<GoResponse xmlns=\"http://tempuri.org/\"><GoResult>" + Convert.ToBase64String(ms.ToArray()) + "</GoResult><ExpandedSize>-1</ExpandedSize></GoResponse></soap:Body></soap:Envelope>";
			byte[] bytes = System.Text.Encoding.UTF8.GetBytes(body);
			ctx.Response.ContentType = "text/xml; charset=utf-8";
			ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
			ctx.Response.Close();
		}

		object Call(string call, object[] args)
		{
			switch (call)
			{
				case "Deployment.GetLabel":
					return args[0];
				case "Deployment.GetClientFileCount":
					// Each file takes two entries, so four entries give a count of 2.
					return Files.Length / 2;
				case "Deployment.GetClientSize":
					int size = 0;
					// This sums the byte arrays at the odd indices. For { name, {1,2,3}, name, {4}
					// } the size is 4.
					for (int i = 1; i < Files.Length; i += 2)
						size += ((byte[])Files[i]).Length;
					return size;
				case "Deployment.GetClientFile":
					int index = (int)args[0];
					// File i is the pair at indices 2i and 2i+1. An index past the end throws, and
					// that exception is sent back as the answer.
					return new object[] { Files[index * 2], Files[index * 2 + 1] };
				default:
					throw new MissingMethodException("Could not find method " + call);
			}
		}

		public void Dispose()
		{
			// closed is set before Close, so the loop sees it after GetContext fails and exits,
			// which lets Join return.
			closed = true;
			listener.Close();
			loop.Join();
		}
	}
}
