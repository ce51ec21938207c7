// Stand-in for Microsoft Analysis Services' XMLA endpoint (not the product's code), which can't be
// had here: XMLA over HTTP (SOAP Discover and Execute) on 127.0.0.1, serving the cubes of the data
// file beside it (cube.xml). Start: mono OlapServer.exe [port] [data file]; without them the
// appSettings Port and DataFile of OlapServer.exe.config are used. Errors answer as a SOAP Fault.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

namespace OlapServer
{
	class Program
	{
		const string SOAP = "http://schemas.xmlsoap.org/soap/envelope/";
		const string XMLA = "urn:schemas-microsoft-com:xml-analysis";

		static int Main(string[] args)
		{
			string port = args.Length > 0 ? args[0] : ConfigurationManager.AppSettings["Port"];
			string file = args.Length > 1 ? args[1] : ConfigurationManager.AppSettings["DataFile"];
			if (string.IsNullOrEmpty(port))
			{
				Console.Error.WriteLine("usage: OlapServer.exe port [data file]  (or appSettings Port, DataFile)");
				return 2;
			}
			if (string.IsNullOrEmpty(file)) file = "cube.xml";
			if (!Path.IsPathRooted(file) && !File.Exists(file))
				file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file);
			CubeData.Load(file);   // a data file that does not load stops the start

			HttpListener listener = new HttpListener();
			string prefix = "http://127.0.0.1:" + port + "/";
			listener.Prefixes.Add(prefix);
			listener.Start();
			Console.WriteLine("OlapServer listening on " + prefix + " with " + file);
			while (true)
			{
				HttpListenerContext context = listener.GetContext();
				try
				{
					Answer(context, file, prefix);
				}
				catch (Exception ex)
				{
					Console.Error.WriteLine(ex);
				}
				finally
				{
					context.Response.Close();
				}
			}
		}

		/// One SOAP request: the data file is read again each time, so a change shows at once.
		static void Answer(HttpListenerContext context, string file, string url)
		{
			MemoryStream body = new MemoryStream();
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Encoding = new UTF8Encoding(false);
			XmlWriter w = XmlWriter.Create(body, settings);
			w.WriteStartElement("soap", "Envelope", SOAP);
			w.WriteStartElement("soap", "Body", SOAP);
			int status = 200;
			try
			{
				XmlDocument request = new XmlDocument();
				request.Load(context.Request.InputStream);
				XmlNamespaceManager ns = new XmlNamespaceManager(request.NameTable);
				ns.AddNamespace("x", XMLA);
				XmlElement method = (XmlElement)request.SelectSingleNode("//x:Discover | //x:Execute", ns);
				if (method == null) throw new XmlaException("The request is neither Discover nor Execute.");
				Dictionary<string, string> properties = Children(method.SelectSingleNode("x:Properties/x:PropertyList", ns));
				string catalog;
				properties.TryGetValue("Catalog", out catalog);
				CubeData data = CubeData.Load(file);

				MemoryStream result = new MemoryStream();
				XmlWriter rw = XmlWriter.Create(result, settings);
				if (method.LocalName == "Discover")
				{
					string type = method.SelectSingleNode("x:RequestType", ns).InnerText.Trim();
					Console.WriteLine("Discover " + type);
					Rowset.Discover(data, type, Children(method.SelectSingleNode("x:Restrictions/x:RestrictionList", ns)), catalog, url, rw);
				}
				else
				{
					string statement = method.SelectSingleNode("x:Command/x:Statement", ns).InnerText;
					Console.WriteLine("Execute " + statement.Replace('\n', ' '));
					Mdx.Execute(data.FindCatalog(catalog), statement, rw);
				}
				rw.Close();

				w.WriteStartElement(method.LocalName + "Response", XMLA);
				w.WriteStartElement("return", XMLA);
				XmlReader rr = XmlReader.Create(new MemoryStream(result.ToArray()));
				rr.MoveToContent();
				w.WriteNode(rr, false);
				w.WriteEndElement();
				w.WriteEndElement();
			}
			catch (Exception ex)
			{
				// the server's error: a SOAP Fault with the XMLA Error element in its detail
				if (!(ex is XmlaException)) Console.Error.WriteLine(ex);
				status = 500;
				w.WriteStartElement("soap", "Fault", SOAP);
				w.WriteElementString("faultcode", "XMLAnalysisError.0xc10a0004");
				w.WriteElementString("faultstring", ex.Message);
				w.WriteStartElement("detail");
				w.WriteStartElement("Error");
				w.WriteAttributeString("ErrorCode", "3238658052");
				w.WriteAttributeString("Description", ex.Message);
				w.WriteAttributeString("Source", "OlapServer");
				w.WriteAttributeString("HelpFile", "");
				w.WriteEndElement();
				w.WriteEndElement();
				w.WriteEndElement();
			}
			w.WriteEndElement();
			w.WriteEndElement();
			w.Close();

			byte[] bytes = body.ToArray();
			context.Response.StatusCode = status;
			context.Response.ContentType = "text/xml; charset=utf-8";
			context.Response.ContentLength64 = bytes.Length;
			context.Response.OutputStream.Write(bytes, 0, bytes.Length);
		}

		/// The child elements of a PropertyList or RestrictionList, by local name.
		static Dictionary<string, string> Children(XmlNode list)
		{
			Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			if (list != null)
				foreach (XmlNode n in list.ChildNodes)
					if (n is XmlElement) values[n.LocalName] = n.InnerText;
			return values;
		}
	}
}
