/*
 * Implements the product's OLAP connection interface over XMLA. The connection string is parsed
 * into a url, catalog, user and password, and each request is built as SOAP text: StartEnvelope,
 * then the method's own body, then WriteProperties, then EndEnvelope. Open and GetOleDbSchemaTable
 * send Discover requests this way, and XmlaCommand builds Execute requests with the same helpers.
 * SendAndRead loads the whole answer and turns SOAP faults and XMLA errors into exceptions, and
 * ReadRowset turns a rowset answer into a DataTable typed from the answer's inline schema. State
 * is only a flag: the class keeps no client between calls, because Send makes a new XmlaClient
 * each time.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

using Ixnetra.News.Olap;
using IDbConnection = Ixnetra.News.Olap.IDbConnection;
using IDbCommand = Ixnetra.News.Olap.IDbCommand;
using IDbTransaction = Ixnetra.News.Olap.IDbTransaction;

namespace Ixnetra.News.DataProviders
{
	/// <summary>
	/// OLAP provider over XMLA (SOAP Discover and Execute over HTTP), as a provider record names it:
	/// "Ixnetra.News.DataProviders.XmlaConnection, Ixnetra.News.DataProviders". The connection string
	/// is "Data Source=url;Initial Catalog=catalog;User Id=user;Password=password"; a Data Source
	/// without a scheme gets "http://".
	/// </summary>
	public class XmlaConnection : IDbConnection
	{
		/// <summary>
		/// These are the namespaces of the SOAP envelope, of the XMLA methods and properties, and
		/// of the rowset root that ReadRowset looks for.
		/// </summary>
		internal const string SOAP = "http://schemas.xmlsoap.org/soap/envelope/";
		internal const string XMLA = "urn:schemas-microsoft-com:xml-analysis";
		internal const string ROWSET = "urn:schemas-microsoft-com:xml-analysis:rowset";

		private string connectionString = "";
		private string url = "";
		private string database = "";
		private string user = "";
		private string password = "";
		private int timeout = 30;
		private ConnectionState state = ConnectionState.Closed;

		public XmlaConnection()
		{
		}

		public XmlaConnection(string connectionString)
		{
			ConnectionString = connectionString;
		}

		#region IDbConnection

		public string ConnectionString
		{
			get { return connectionString; }
			set
			{
				DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
				builder.ConnectionString = value;
				url = Value(builder, "Data Source");
				if (url.IndexOf("://") == -1) url = "http://" + url;
				database = Value(builder, "Initial Catalog");
				user = Value(builder, "User Id");
				password = Value(builder, "Password");
				connectionString = value;
			}
		}

		private static string Value(DbConnectionStringBuilder builder, string key)
		{
			object value;
			// Values are trimmed, so a key that is present with a blank value reads the same as a
			// missing one.
			return builder.TryGetValue(key, out value) ? Convert.ToString(value).Trim() : "";
		}

		public int ConnectionTimeout
		{
			get { return timeout; }
		}

		public string Database
		{
			get { return database; }
		}

		public ConnectionState State
		{
			get { return state; }
		}

		/// <summary>
		/// Asks the server for its catalogs: a server that does not answer gives "Unable to connect to
		/// the remote server", an Initial Catalog it does not have "Database '...' does not exists".
		/// </summary>
		public void Open()
		{
			// The request passes no restrictions and an empty catalog, so no Catalog property is
			// sent. The catalog is checked on this side against the returned rows. Quotes are
			// doubled for DataTable.Select syntax, so O'Brien becomes CATALOG_NAME='O''Brien', and
			// the comparison ignores case because the table's CaseSensitive is left false.
			DataTable catalogs = Discover("DBSCHEMA_CATALOGS", new string[] { "CATALOG_NAME" }, new object[0], "");
			if (database != "" && catalogs.Select("CATALOG_NAME='" + database.Replace("'", "''") + "'").Length == 0)
				throw new Exception("Database '" + database + "' does not exists on " + url);
			// State changes only after both the request and the catalog check succeed, so a
			// failing Open leaves the state as it was.
			state = ConnectionState.Open;
		}

		public void Close()
		{
			state = ConnectionState.Closed;
		}

		public void ChangeDatabase(string dbName)
		{
			// Nothing is checked here. The new name is sent as the Catalog property by the next
			// Discover or XmlaCommand request, which read it through Database.
			database = dbName;
		}

		public IDbCommand CreateCommand()
		{
			return new XmlaCommand(this);
		}

		public IDbTransaction BeginTransaction()
		{
			throw new NotSupportedException("An OLAP connection has no transactions.");
		}

		public IDbTransaction BeginTransaction(IsolationLevel level)
		{
			throw new NotSupportedException("An OLAP connection has no transactions.");
		}

		public void Dispose()
		{
			Close();
		}

		/// <summary>
		/// The schema rowset as a typed DataTable with the OLE DB for OLAP column names. Restrictions
		/// go by position, in the rowset's restriction order; a null one restricts nothing.
		/// </summary>
		public DataTable GetOleDbSchemaTable(Guid schema, params object[] restrictions)
		{
			string[] names;
			// An unsupported GUID throws ArgumentException before any request is sent.
			string requestType = RequestType(schema, out names);
			// A null restriction array counts as empty, so the connection's own database is used
			// and no restrictions are written.
			if (restrictions == null) restrictions = new object[0];
			// the catalog asked for wins over the connection's own
			string catalog = restrictions.Length > 0 && restrictions[0] != null ? restrictions[0].ToString() : database;
			return Discover(requestType, names, restrictions, catalog);
		}

		#endregion

		#region Schema rowsets

		private static string RequestType(Guid schema, out string[] restrictions)
		{
			string restrictionsText;
			string requestType;
			// Each branch pairs a request type with the XMLA names of its restrictions, in
			// positional order. For example, Cubes with {null, null, "Sales"} writes only
			// CUBE_NAME Sales.
			if (schema == new Guid(SchemaGuid.Catalogs)) { requestType = "DBSCHEMA_CATALOGS"; restrictionsText = "CATALOG_NAME"; }
			else if (schema == new Guid(SchemaGuid.Cubes)) { requestType = "MDSCHEMA_CUBES"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME"; }
			else if (schema == new Guid(SchemaGuid.Dimensions)) { requestType = "MDSCHEMA_DIMENSIONS"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_NAME,DIMENSION_UNIQUE_NAME"; }
			else if (schema == new Guid(SchemaGuid.Hierarchies)) { requestType = "MDSCHEMA_HIERARCHIES"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_NAME,HIERARCHY_UNIQUE_NAME"; }
			else if (schema == new Guid(SchemaGuid.Levels)) { requestType = "MDSCHEMA_LEVELS"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_NAME,LEVEL_UNIQUE_NAME"; }
			else if (schema == new Guid(SchemaGuid.Measures)) { requestType = "MDSCHEMA_MEASURES"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,MEASURE_NAME,MEASURE_UNIQUE_NAME"; }
			else if (schema == new Guid(SchemaGuid.Members)) { requestType = "MDSCHEMA_MEMBERS"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_UNIQUE_NAME,LEVEL_NUMBER,MEMBER_NAME,MEMBER_UNIQUE_NAME,MEMBER_TYPE,MEMBER_CAPTION,TREE_OP"; }
			else if (schema == new Guid(SchemaGuid.MemberProperties)) { requestType = "MDSCHEMA_PROPERTIES"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_UNIQUE_NAME,MEMBER_UNIQUE_NAME,PROPERTY_NAME,PROPERTY_TYPE,PROPERTY_CONTENT_TYPE"; }
			else if (schema == new Guid(SchemaGuid.Sets)) { requestType = "MDSCHEMA_SETS"; restrictionsText = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,SET_NAME,SCOPE"; }
			else if (schema == new Guid(SchemaGuid.DataSources)) { requestType = "DISCOVER_DATASOURCES"; restrictionsText = "DataSourceName,URL,ProviderName,ProviderType,AuthenticationMode"; }
			else throw new ArgumentException("Schema rowset not supported by the XMLA provider: " + schema, "schema");
			// The split keeps the listed order, and Discover pairs restrictions[i] with names[i]
			// in that order.
			restrictions = restrictionsText.Split(',');
			return requestType;
		}

		private DataTable Discover(string requestType, string[] names, object[] restrictions, string catalog)
		{
			StringWriter text = new StringWriter();
			XmlWriter w = StartEnvelope(text, "Discover");
			w.WriteElementString("RequestType", XMLA, requestType);
			w.WriteStartElement("Restrictions", XMLA);
			w.WriteStartElement("RestrictionList", XMLA);
			// Restrictions beyond the known names are dropped. A null one is skipped without
			// shifting the positions after it. The invariant culture writes numbers such as
			// LEVEL_NUMBER the same way on every machine.
			for (int i = 0; i < restrictions.Length && i < names.Length; i++)
				if (restrictions[i] != null)
					w.WriteElementString(names[i], XMLA, Convert.ToString(restrictions[i], CultureInfo.InvariantCulture));
			w.WriteEndElement();
			w.WriteEndElement();
			// Discover answers are requested as Tabular rowsets. An empty catalog writes no
			// Catalog property.
			WriteProperties(w, catalog, "Tabular");
			// SendAndRead throws on faults and errors, so ReadRowset only sees answers without
			// them.
			XmlDocument response = SendAndRead(EndEnvelope(w, text), "Discover", user, password);
			DataTable table = ReadRowset(response);
			// The table is named after the request, for example "MDSCHEMA_CUBES".
			table.TableName = requestType;
			return table;
		}

		/// <summary>
		/// The rowset of an XMLA answer: columns and their types from its inline XSD (sql:field
		/// holds a name that is not an XML name), one DataRow per row element.
		/// </summary>
		internal static DataTable ReadRowset(XmlDocument response)
		{
			XmlNamespaceManager ns = new XmlNamespaceManager(response.NameTable);
			ns.AddNamespace("r", ROWSET);
			ns.AddNamespace("xsd", "http://www.w3.org/2001/XMLSchema");
			ns.AddNamespace("sql", "urn:schemas-microsoft-com:xml-sql");
			// "//" searches the whole document, so the SOAP Envelope, Body and method-response
			// elements around the rowset are skipped.
			XmlNode root = response.SelectSingleNode("//r:root", ns);
			if (root == null) throw new Exception("The XMLA answer holds no rowset.");

			DataTable table = new DataTable();
			// With the invariant locale, string comparison and sorting in the table do not depend
			// on the machine's culture.
			table.Locale = CultureInfo.InvariantCulture;
			// Columns come from the row type of the inline XSD, in schema order.
			foreach (XmlElement column in root.SelectNodes("xsd:schema/xsd:complexType[@name='row']/xsd:sequence/xsd:element", ns))
			{
				string name = column.GetAttribute("field", "urn:schemas-microsoft-com:xml-sql");
				if (name == "") name = XmlConvert.DecodeName(column.GetAttribute("name"));
				string type = column.GetAttribute("type");
				// A type such as "xsd:int" loses its prefix and becomes "int". With no colon,
				// IndexOf gives -1 and the whole text is kept. A name repeated in the schema makes
				// Columns.Add throw.
				DataColumn dc = table.Columns.Add(name, ColumnType(type.Substring(type.IndexOf(':') + 1)));
				dc.Caption = name;
			}
			// Only row elements in the rowset namespace become rows, and they are read in document
			// order.
			foreach (XmlElement row in root.SelectNodes("r:row", ns))
			{
				DataRow dr = table.NewRow();
				foreach (XmlNode field in row.ChildNodes)
				{
					// Whitespace, text and comment nodes between fields are skipped.
					if (!(field is XmlElement)) continue;
					// A field not described in the schema gets a new string column, so the rows
					// read before it hold DBNull there, as does any row that lacks a field.
					string name = XmlConvert.DecodeName(field.LocalName);
					if (!table.Columns.Contains(name)) table.Columns.Add(name, typeof(string));
					DataColumn dc = table.Columns[name];
					// A value that does not parse as its column's type throws, and the whole table
					// is lost.
					dr[dc] = ColumnValue(dc.DataType, field.InnerText);
				}
				table.Rows.Add(dr);
			}
			return table;
		}

		/// <summary>
		/// Type names arrive without their prefix. "string", and any name not listed, give a string
		/// column.
		/// </summary>
		private static Type ColumnType(string xsdType)
		{
			switch (xsdType)
			{
				case "boolean": return typeof(bool);
				case "int": return typeof(int);
				case "short": return typeof(short);
				case "long": return typeof(long);
				case "unsignedInt": return typeof(uint);
				case "unsignedShort": return typeof(ushort);
				case "unsignedLong": return typeof(ulong);
				case "unsignedByte": return typeof(byte);
				case "double": return typeof(double);
				case "float": return typeof(float);
				case "decimal": return typeof(decimal);
				case "dateTime": return typeof(DateTime);
				case "uuid": return typeof(Guid);
				default: return typeof(string);
			}
		}

		private static object ColumnValue(Type type, string text)
		{
			if (type == typeof(string)) return text;
			// XmlConvert accepts "true", "false", "1" and "0".
			if (type == typeof(bool)) return XmlConvert.ToBoolean(text);
			// Unspecified keeps the clock time as written, without conversion to local time.
			if (type == typeof(DateTime)) return XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.Unspecified);
			if (type == typeof(Guid)) return new Guid(text);
			// Numbers are parsed in the invariant culture, so "1.5" reads as 1.5 whatever the
			// machine's locale. Empty text for a number type throws.
			return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
		}

		#endregion

		#region XMLA over HTTP

		/// <summary>
		/// Three elements are opened here: soap:Envelope, soap:Body, and the method element in the
		/// XMLA namespace. The caller writes the method's body, then must call EndEnvelope, which
		/// closes exactly those three.
		/// </summary>
		internal static XmlWriter StartEnvelope(StringWriter text, string method)
		{
			// no declaration: the text is sent as UTF-8, not as the StringWriter's UTF-16
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.OmitXmlDeclaration = true;
			XmlWriter w = XmlWriter.Create(text, settings);
			w.WriteStartElement("soap", "Envelope", SOAP);
			w.WriteStartElement("soap", "Body", SOAP);
			w.WriteStartElement(method, XMLA);
			return w;
		}

		/// <summary>
		/// DataSourceInfo is always the connection's url. Catalog is written only when it is
		/// non-empty. AxisFormat TupleFormat is added only for the Multidimensional format that
		/// ExecuteXml asks for.
		/// </summary>
		internal void WriteProperties(XmlWriter w, string catalog, string format)
		{
			w.WriteStartElement("Properties", XMLA);
			w.WriteStartElement("PropertyList", XMLA);
			w.WriteElementString("DataSourceInfo", XMLA, url);
			if (catalog != null && catalog != "") w.WriteElementString("Catalog", XMLA, catalog);
			w.WriteElementString("Format", XMLA, format);
			if (format == "Multidimensional") w.WriteElementString("AxisFormat", XMLA, "TupleFormat");
			w.WriteEndElement();
			w.WriteEndElement();
		}

		internal static string EndEnvelope(XmlWriter w, StringWriter text)
		{
			// These close the method element, Body and Envelope, in that order. Close flushes the
			// writer, so the StringWriter holds the full text before ToString.
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndElement();
			w.Close();
			return text.ToString();
		}

		/// <summary>
		/// Posts one SOAP request through the product's XmlaClient and returns its reader over the
		/// answer. A server that can't be reached gives "Unable to connect to the remote server".
		/// </summary>
		internal XmlReader Send(string envelope, string method, string user, string password)
		{
			try
			{
				// An empty or null user sends no credentials.
				return new XmlaClient(url).Send(method, envelope, user != null && user != "" ? new NetworkCredential(user, password) : null);
			}
			catch (WebException ex)
			{
				// A WebException for a refused connection or an unresolved name becomes a plain
				// Exception that carries the url and keeps the original as its inner exception.
				// Any other WebException, such as an HTTP error status, is rethrown unchanged.
				if (ex.Status == WebExceptionStatus.ConnectFailure || ex.Status == WebExceptionStatus.NameResolutionFailure)
					throw new Exception("Unable to connect to the remote server " + url + " (" + ex.Message + ")", ex);
				throw;
			}
		}

		/// <summary>
		/// The whole answer; a SOAP Fault, or an Exception with Error messages, is thrown with the
		/// server's description.
		/// </summary>
		internal XmlDocument SendAndRead(string envelope, string method, string user, string password)
		{
			XmlDocument doc = new XmlDocument();
			// The caller owns the reader that Send returns. Here it is closed in finally, even
			// when Load throws.
			XmlReader reader = Send(envelope, method, user, password);
			try
			{
				doc.Load(reader);
			}
			finally
			{
				reader.Close();
			}
			// This matches Error elements anywhere under a Fault, plus the Error children of a
			// Messages element in an answer that otherwise succeeded. local-name() ignores
			// namespaces; faultstring is matched only without a namespace.
			XmlNodeList errors = doc.SelectNodes("//*[local-name()='Fault']//*[local-name()='Error'] | //*[local-name()='Messages']/*[local-name()='Error']");
			XmlNode fault = doc.SelectSingleNode("//*[local-name()='Fault']/faultstring");
			if (errors.Count > 0 || fault != null)
			{
				StringBuilder message = new StringBuilder();
				foreach (XmlElement error in errors)
					message.Append(message.Length > 0 ? "\n" : "").Append(error.GetAttribute("Description"));
				throw new Exception(message.Length > 0 ? message.ToString() : fault.InnerText);
			}
			return doc;
		}

		/// <summary>
		/// XmlaCommand sends these as the default credentials for its Execute requests.
		/// </summary>
		internal string User
		{
			get { return user; }
		}

		internal string Password
		{
			get { return password; }
		}

		#endregion
	}
}
