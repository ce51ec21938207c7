/*
 * Reads and writes SOAP messages by hand for the CallEx page. ParseSOAPInput pulls the call name,
 * base64 parameters, expanded size and limit from the request body. RenderSOAPOutput writes the Go
 * result back inside a SOAP envelope, and neither method keeps any state.
 */
using System;
using System.Xml;
using System.IO;
using System.Web;
using System.Web.UI; 



namespace Ixnetra.News.RemoteServer
{
	public class ProcessRequest
	{
		public static void ParseSOAPInput( Stream input,
			out string Call,
			out int ExpandedSize,
			out byte [] parameterArray,
			out int C_MAX_UNCOMPRESSED)
		{
			XmlTextReader reader=new XmlTextReader (input);
			reader.XmlResolver=null;
			// External resources are not resolved, and any DTD is skipped rather than processed.
			reader.DtdProcessing=DtdProcessing.Ignore;
			// These are the defaults for absent elements: an empty call, ExpandedSize -1, a limit
			// of 5 and null parameters.
			Call="";
			ExpandedSize=-1;
			C_MAX_UNCOMPRESSED=5;
			parameterArray=null;
			
			while (reader.Read ())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					// Matching uses reader.Name, which keeps any prefix, so only unprefixed
					// elements match. The following Read steps onto the text node, and a repeated
					// element overwrites the earlier value.
					switch (reader.Name)
					{
						case "Call":
							reader.Read ();
							Call= reader.Value;
							break;
						case "ParametersArray":
						
							reader.Read ();
							parameterArray=Convert.FromBase64String(reader.Value);
							break;
						
						case "ExpandedSize":
							reader.Read ();
							// An empty or non-numeric value makes int.Parse throw, which ends the
							// parse.
							ExpandedSize=int.Parse(reader.Value);
							break;

						case "C_MAX_UNCOMPRESSED":
							reader.Read ();
							C_MAX_UNCOMPRESSED=int.Parse(reader.Value);
							break;
					}
				}
				
			}			
		


		}

		public static void RenderSOAPOutput (HttpResponse Response, HtmlTextWriter  writer, byte [] ret,int ExpandedSize)
		{
			

				//protect your page against caching
				Response.AddHeader( "Pragma", "no-cache");
				Response.AddHeader( "Cache-Control", "no-cache");

				//tell the client that we are returning xml, not html
				Response.ContentType = "text/xml";					
				

				// It writes through the page's own HtmlTextWriter, so the envelope goes into the
				// rendered response.
				XmlTextWriter xMLWriter =new XmlTextWriter(writer);

				
				xMLWriter.WriteStartElement("soap:Envelope");
				xMLWriter.WriteAttributeString("xmlns:xsi","http://www.w3.org/2001/XMLSchema-instance");
				xMLWriter.WriteAttributeString("xmlns:xsd","http://www.w3.org/2001/XMLSchema");
				xMLWriter.WriteAttributeString("xmlns:soap","http://schemas.xmlsoap.org/soap/envelope/");
				xMLWriter.WriteStartElement("soap:Body");
				xMLWriter.WriteStartElement("GoResponse");
				xMLWriter.WriteAttributeString("xmlns","http://tempuri.org/");
				xMLWriter.WriteStartElement("GoResult");
				xMLWriter.WriteString(System.Convert.ToBase64String(ret));
				xMLWriter.WriteEndElement();
				xMLWriter.WriteStartElement("ExpandedSize");
				xMLWriter.WriteString(ExpandedSize.ToString());
				xMLWriter.WriteEndElement();
				// These close GoResponse, soap:Body and soap:Envelope in turn.
				xMLWriter.WriteEndElement();
				xMLWriter.WriteEndElement();
				xMLWriter.WriteEndElement();
			
				
				xMLWriter.Flush();
				xMLWriter.Close();


		}

		
	}
}
