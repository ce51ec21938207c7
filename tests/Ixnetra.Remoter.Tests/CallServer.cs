/*
 * Plays the service end of a remote call for the Remoter tests. An HttpListener on a free loopback
 * port takes each SOAP Go request on a background thread, decodes the parameters and runs one of
 * two built-in calls. It then writes back a SOAP GoResponse. The public fields record what the
 * last request carried and whether the answer was deflated, so tests read them after a call. A
 * request without a user cookie is given a new braced Guid as its user, and requests that send the
 * cookie back keep that value.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Ixnetra.News.Serializing;

namespace Ixnetra.Remoter.Tests
{
	/// <summary>
	/// Test stand-in for the service's Call.asmx on 127.0.0.1: answers the SOAP Go the way 007
	/// Common/CallW2003 do (inflate when ExpandedSize != -1, deserialize, call, answer serialized and
	/// deflated above C_MAX_UNCOMPRESSED KB, a thrown exception as the answer) and keeps a "user" cookie
	/// as 005 GetCurrentUser does. The methods it serves are Echo.Repeat and Echo.Fail.
	/// </summary>
	public class CallServer : IDisposable
	{
		volatile bool closed;
		Thread worker;
		readonly HttpListener listener = new HttpListener();
		public readonly string HttpServer;
		public string SoapAction, UserReceived, UserGiven;
		public int ExpandedSizeReceived;
		public bool AnswerCompressed;

		public CallServer()
		{
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			// Port 0 lets the system pick a free port, which is read and released so the
			// HttpListener prefix can use it.
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			HttpServer = "http://127.0.0.1:" + port + "/NewsService";
			listener.Prefixes.Add(HttpServer + "/");
			listener.Start();
			// GetContext blocks until a request arrives. Exceptions are swallowed so neither a bad
			// request nor the listener closing ends the thread by error; the loop stops once
			// closed is set.
			worker = new Thread(() => { while (!closed) try { Answer(listener.GetContext()); } catch (Exception) { } }) { IsBackground = true };
			worker.Start();
		}

		void Answer(HttpListenerContext ctx)
		{
			SoapAction = ctx.Request.Headers["SOAPAction"];
			Cookie user = ctx.Request.Cookies["user"];
			UserReceived = user == null ? null : user.Value;
			// An existing cookie is kept; only a request without one gets a new value and a
			// Set-Cookie header.
			UserGiven = UserReceived ?? "{" + Guid.NewGuid() + "}";
			if (user == null)
				ctx.Response.AppendHeader("Set-Cookie", "user=" + UserGiven + "; path=/");

			XmlDocument doc = new XmlDocument();
			doc.Load(ctx.Request.InputStream);
			XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
			ns.AddNamespace("t", "http://tempuri.org/");
			// Reads the text of a named child of the Go element in the tempuri namespace.
			Func<string, string> arg = name => doc.SelectSingleNode("//t:Go/t:" + name, ns).InnerText;
			ExpandedSizeReceived = int.Parse(arg("ExpandedSize"));
			int max = int.Parse(arg("C_MAX_UNCOMPRESSED"));

			byte[] parameters = Convert.FromBase64String(arg("ParametersArray"));
			// Any ExpandedSize other than -1 means the parameters were deflated.
			Stream s = ExpandedSizeReceived != -1 ? (Stream)new InflaterInputStream(new MemoryStream(parameters, false)) : new MemoryStream(parameters, false);
			object[] args = (object[])new Serializator().Deserialize(s);

			object ret;
			// A thrown exception becomes the answer and is serialized like any value.
			try { ret = Call(arg("Call"), args); }
			catch (Exception ex) { ret = ex; }

			MemoryStream ms = new MemoryStream();
			new Serializator().Serialize(ms, ret);
			byte[] o = ms.ToArray();
			int expanded = -1;
			// The limit is in whole KB by integer division. With max 10, answers of 10240 to 11263
			// bytes give 10 and stay plain, while 11264 bytes gives 11 and is deflated.
			if (o.Length / 1024 > max)
			{
				MemoryStream ms1 = new MemoryStream();
				DeflaterOutputStream d = new DeflaterOutputStream(ms1);
				d.Write(o, 0, o.Length);
				d.Close();
				// ExpandedSize carries the uncompressed length, or -1 when the answer is not
				// deflated.
				expanded = o.Length;
				o = ms1.ToArray();
			}
			AnswerCompressed = expanded != -1;

			string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
				+ "<GoResponse xmlns=\"http://tempuri.org/\"><GoResult>" + Convert.ToBase64String(o) + "</GoResult><ExpandedSize>" + expanded + "</ExpandedSize></GoResponse></soap:Body></soap:Envelope>";
			byte[] bytes = System.Text.Encoding.UTF8.GetBytes(body);
			ctx.Response.ContentType = "text/xml; charset=utf-8";
			ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
			ctx.Response.Close();
		}

		static object Call(string call, object[] args)
		{
			switch (call)
			{
				case "Echo.Repeat":
					string text = (string)args[0];
					// Repeats args[0] args[1] times: ("ab", 3) gives "ababab", and a count of 0 or
					// 1 gives the text once.
					for (int i = 1; i < (int)args[1]; i++)
						text += (string)args[0];
					return text;
				case "Echo.Fail":
					throw new InvalidOperationException("no report " + args[0]);
				default:
					throw new MissingMethodException("Could not find method " + call);
			}
		}

		public void Dispose()
		{
			closed = true; // on Mono IsListening stays true after Close
			listener.Close();
			// Join waits for the loop to see closed after Close ends the blocked GetContext.
			worker.Join();
		}
	}
}
