#region Using...

using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

#endregion

namespace Ixnetra.News.Olap
{
	/// <summary>
	/// Posts one XMLA SOAP request over HTTP and hands back the reply as an XmlaXmlTextReader.
	/// The reply stays open until the reader is closed.
	/// </summary>
	public class XmlaClient
	{
		private string url;
		private HttpWebRequest request = null;
		private HttpWebResponse response = null;

		public XmlaClient(string url)
		{
			this.url = url;
		}

		/// <summary>
		/// method is "Discover" or "Execute". A server error with an HTTP error status still
		/// carries a SOAP fault, so its body is read the same way as a normal reply.
		/// </summary>
		public XmlReader Send(string method, string envelope, ICredentials credentials)
		{
			byte[] data = Encoding.UTF8.GetBytes(envelope);
			request = (HttpWebRequest)WebRequest.Create(url);
			request.Method = "POST";
			request.ContentType = "text/xml; charset=utf-8";
			request.Headers.Add("SOAPAction", "\"urn:schemas-microsoft-com:xml-analysis:" + method + "\"");
			if (credentials != null)
				request.Credentials = credentials;
			request.ContentLength = data.Length;
			using (Stream s = request.GetRequestStream())
				s.Write(data, 0, data.Length);
			try
			{
				response = (HttpWebResponse)request.GetResponse();
			}
			catch (WebException ex)
			{
				response = ex.Response as HttpWebResponse;
				if (response == null)
					throw;
			}
			XmlaXmlTextReader reader = new XmlaXmlTextReader(this, response.GetResponseStream());
			reader.DetachReader();
			return reader;
		}

		/// <summary>
		/// Called by the reader when it is given back. A reply that was not read to its end is
		/// aborted instead of drained.
		/// </summary>
		internal void EndReceival(bool completed)
		{
			if (!completed && request != null)
				request.Abort();
			if (response != null)
				response.Close();
			response = null;
			request = null;
		}
	}

	/// <summary>
	/// One error reported by the server, in a SOAP fault, an Exception/Messages block or a cell.
	/// </summary>
	[Serializable]
	public class XmlaError
	{
		public int ErrorCode;
		public string Source;
		public string Description;
		public string HelpFile;

		internal XmlaError(string errorCode, string source, string description, string helpFile)
		{
			// Codes are unsigned on the wire (e.g. 3238658052); they keep their bits as an int.
			long code = 0;
			if (errorCode != null && errorCode.Length > 0)
				long.TryParse(errorCode, out code);
			ErrorCode = unchecked((int)code);
			Source = source;
			Description = description;
			HelpFile = helpFile;
		}
	}

	/// <summary>
	/// The server answered with errors instead of a result.
	/// </summary>
	public class ServerResponseException : Exception
	{
		private ArrayList errors;

		internal ServerResponseException(ArrayList errors)
			: base(errors.Count > 0 ? ((XmlaError)errors[0]).Description : "XMLA error")
		{
			this.errors = errors;
		}

		public ArrayList Errors
		{
			get { return errors; }
		}
	}
}
