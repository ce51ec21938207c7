// Stand-in for Microsoft Analysis Services' XMLA endpoint (not the product's code): the Discover
// schema rowsets (OLE DB for OLAP column names), computed from the cube data, and the rowset writer.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace OlapServer
{
	class Rowset
	{
		public const string ROWSET = "urn:schemas-microsoft-com:xml-analysis:rowset";
		const string XSD = "http://www.w3.org/2001/XMLSchema";

		// column lists, "NAME:xsd type", in the schema rowset's order (restrictions go by these names)
		static readonly Dictionary<string, string> Columns = new Dictionary<string, string>();
		static Rowset()
		{
			Columns["DISCOVER_DATASOURCES"] = "DataSourceName,DataSourceDescription,URL,DataSourceInfo,ProviderName,ProviderType,AuthenticationMode";
			Columns["DBSCHEMA_CATALOGS"] = "CATALOG_NAME,DESCRIPTION,ROLES,DATE_MODIFIED:dateTime";
			Columns["MDSCHEMA_CUBES"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,CUBE_TYPE,CUBE_GUID,CREATED_ON:dateTime,LAST_SCHEMA_UPDATE:dateTime,SCHEMA_UPDATED_BY,LAST_DATA_UPDATE:dateTime,DATA_UPDATED_BY,DESCRIPTION,IS_DRILLTHROUGH_ENABLED:boolean,IS_LINKABLE:boolean,IS_WRITE_ENABLED:boolean,IS_SQL_ENABLED:boolean,CUBE_CAPTION";
			Columns["MDSCHEMA_DIMENSIONS"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_NAME,DIMENSION_UNIQUE_NAME,DIMENSION_GUID,DIMENSION_CAPTION,DIMENSION_ORDINAL:unsignedInt,DIMENSION_TYPE:short,DIMENSION_CARDINALITY:unsignedInt,DEFAULT_HIERARCHY,DESCRIPTION,IS_VIRTUAL:boolean,IS_READWRITE:boolean,DIMENSION_UNIQUE_SETTINGS:int,DIMENSION_MASTER_UNIQUE_NAME,DIMENSION_IS_VISIBLE:boolean";
			Columns["MDSCHEMA_HIERARCHIES"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_NAME,HIERARCHY_UNIQUE_NAME,HIERARCHY_GUID,HIERARCHY_CAPTION,DIMENSION_TYPE:short,HIERARCHY_CARDINALITY:unsignedInt,DEFAULT_MEMBER,ALL_MEMBER,DESCRIPTION,STRUCTURE:short,IS_VIRTUAL:boolean,IS_READWRITE:boolean,DIMENSION_UNIQUE_SETTINGS:int,DIMENSION_MASTER_UNIQUE_NAME,DIMENSION_IS_VISIBLE:boolean,HIERARCHY_ORDINAL:unsignedInt,DIMENSION_IS_SHARED:boolean";
			Columns["MDSCHEMA_LEVELS"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_NAME,LEVEL_UNIQUE_NAME,LEVEL_GUID,LEVEL_CAPTION,LEVEL_NUMBER:unsignedInt,LEVEL_CARDINALITY:unsignedInt,LEVEL_TYPE:int,DESCRIPTION,CUSTOM_ROLLUP_SETTINGS:int,LEVEL_UNIQUE_SETTINGS:int,LEVEL_IS_VISIBLE:boolean";
			Columns["MDSCHEMA_MEASURES"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,MEASURE_NAME,MEASURE_UNIQUE_NAME,MEASURE_CAPTION,MEASURE_GUID,MEASURE_AGGREGATOR:int,DATA_TYPE:unsignedShort,NUMERIC_PRECISION:unsignedShort,NUMERIC_SCALE:short,MEASURE_UNITS,DESCRIPTION,EXPRESSION,MEASURE_IS_VISIBLE:boolean,DEFAULT_FORMAT_STRING";
			Columns["MDSCHEMA_MEMBERS"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_UNIQUE_NAME,LEVEL_NUMBER:unsignedInt,MEMBER_ORDINAL:unsignedInt,MEMBER_NAME,MEMBER_UNIQUE_NAME,MEMBER_TYPE:int,MEMBER_GUID,MEMBER_CAPTION,CHILDREN_CARDINALITY:unsignedInt,PARENT_LEVEL:unsignedInt,PARENT_UNIQUE_NAME,PARENT_COUNT:unsignedInt,DESCRIPTION,EXPRESSION,MEMBER_KEY";
			Columns["MDSCHEMA_PROPERTIES"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,DIMENSION_UNIQUE_NAME,HIERARCHY_UNIQUE_NAME,LEVEL_UNIQUE_NAME,MEMBER_UNIQUE_NAME,PROPERTY_TYPE:short,PROPERTY_NAME,PROPERTY_CAPTION,DATA_TYPE:unsignedShort,CHARACTER_MAXIMUM_LENGTH:unsignedInt,CHARACTER_OCTET_LENGTH:unsignedInt,NUMERIC_PRECISION:unsignedShort,NUMERIC_SCALE:short,DESCRIPTION,PROPERTY_CONTENT_TYPE:short,PROPERTY_IS_VISIBLE:boolean";
			Columns["MDSCHEMA_SETS"] = "CATALOG_NAME,SCHEMA_NAME,CUBE_NAME,SET_NAME,SCOPE:int,DESCRIPTION,EXPRESSION,DIMENSIONS,SET_CAPTION";
		}

		string[] names;
		string[] types;
		List<object[]> rows = new List<object[]>();

		Rowset(string requestType)
		{
			string columns;
			// Only the request types listed in Columns are answered, and any other throws here.
			// Analysis Services also answers other Discover rowsets, such as
			// DISCOVER_SCHEMA_ROWSETS, DISCOVER_PROPERTIES and MDSCHEMA_FUNCTIONS.
			if (!Columns.TryGetValue(requestType, out columns))
				throw new XmlaException("The '" + requestType + "' request type is not supported.");
			names = columns.Split(',');
			types = new string[names.Length];
			for (int i = 0; i < names.Length; i++)
			{
				int colon = names[i].IndexOf(':');
				types[i] = colon < 0 ? "string" : names[i].Substring(colon + 1);
				if (colon >= 0) names[i] = names[i].Substring(0, colon);
			}
		}

		/// values by column name, in pairs: "CATALOG_NAME", "Foodmart", ...
		void Add(params object[] pairs)
		{
			object[] row = new object[names.Length];
			for (int i = 0; i < pairs.Length; i += 2)
				row[Array.IndexOf(names, (string)pairs[i])] = pairs[i + 1];
			rows.Add(row);
		}

		/// Discover: the rows of requestType for the catalog (Catalog property or CATALOG_NAME restriction),
		/// kept where each restriction matches its column (a plain name matches a [bracketed] unique name).
		public static void Discover(CubeData data, string requestType, Dictionary<string, string> restrictions, string catalogName, string url, XmlWriter w)
		{
			Rowset rs = new Rowset(requestType);
			string restricted;
			if (restrictions.TryGetValue("CATALOG_NAME", out restricted)) catalogName = restricted;
			if (requestType == "DISCOVER_DATASOURCES")
				rs.Add("DataSourceName", "OlapServer", "DataSourceDescription", "OLAP server stand-in", "URL", url, "DataSourceInfo", "Provider=MSOLAP;Data Source=" + url,
					"ProviderName", "OlapServer", "ProviderType", "MDP", "AuthenticationMode", "Unauthenticated");
			else if (requestType == "DBSCHEMA_CATALOGS")
			{
				foreach (Catalog c in data.Catalogs)
					rs.Add("CATALOG_NAME", c.Name, "DESCRIPTION", c.Description, "DATE_MODIFIED", c.Modified);
			}
			else
			{
				Catalog catalog = data.FindCatalog(catalogName);
				foreach (Cube cube in catalog.Cubes)
					rs.AddCubeRows(requestType, cube, restrictions);
				// the member restrictions chose the members already (a tree operator names others)
				if (requestType == "MDSCHEMA_MEMBERS")
				{
					restrictions.Remove("MEMBER_UNIQUE_NAME");
					restrictions.Remove("MEMBER_NAME");
				}
			}
			rs.Filter(restrictions);
			Write(w, rs.names, rs.types, rs.rows);
		}

		void AddCubeRows(string requestType, Cube cube, Dictionary<string, string> restrictions)
		{
			string cat = cube.Catalog.Name;
			switch (requestType)
			{
				case "MDSCHEMA_CUBES":
					Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "CUBE_TYPE", "CUBE", "CREATED_ON", cube.Catalog.Modified, "LAST_SCHEMA_UPDATE", cube.Catalog.Modified,
						"LAST_DATA_UPDATE", cube.Catalog.Modified, "DESCRIPTION", cube.Description, "IS_DRILLTHROUGH_ENABLED", cube.DrillThrough, "IS_LINKABLE", false,
						"IS_WRITE_ENABLED", false, "IS_SQL_ENABLED", false, "CUBE_CAPTION", cube.Name);
					break;
				case "MDSCHEMA_DIMENSIONS":
					for (int i = 0; i < cube.Dimensions.Count; i++)
					{
						Dimension d = cube.Dimensions[i];
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "DIMENSION_NAME", d.Name, "DIMENSION_UNIQUE_NAME", d.UniqueName, "DIMENSION_CAPTION", d.Name,
							"DIMENSION_ORDINAL", (uint)i, "DIMENSION_TYPE", (short)d.Type, "DIMENSION_CARDINALITY", (uint)d.Members.Count, "DEFAULT_HIERARCHY", d.UniqueName,
							"IS_VIRTUAL", false, "IS_READWRITE", false, "DIMENSION_UNIQUE_SETTINGS", 1, "DIMENSION_IS_VISIBLE", true);
					}
					break;
				case "MDSCHEMA_HIERARCHIES":
					for (int i = 0; i < cube.Dimensions.Count; i++)
					{
						Dimension d = cube.Dimensions[i];
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "DIMENSION_UNIQUE_NAME", d.UniqueName, "HIERARCHY_NAME", d.Name, "HIERARCHY_UNIQUE_NAME", d.UniqueName,
							"HIERARCHY_CAPTION", d.Name, "DIMENSION_TYPE", (short)d.Type, "HIERARCHY_CARDINALITY", (uint)d.Members.Count, "DEFAULT_MEMBER", d.DefaultMember.UniqueName,
							"ALL_MEMBER", d.All == null ? null : d.All.UniqueName, "STRUCTURE", (short)0, "IS_VIRTUAL", false, "IS_READWRITE", false,
							"DIMENSION_UNIQUE_SETTINGS", 1, "DIMENSION_IS_VISIBLE", true, "HIERARCHY_ORDINAL", (uint)i, "DIMENSION_IS_SHARED", true);
					}
					break;
				case "MDSCHEMA_LEVELS":
					foreach (Dimension d in cube.Dimensions)
						for (int i = 0; i < d.Levels.Count; i++)
						{
							Level l = d.Levels[i];
							int count = d.Members.FindAll(delegate(Member m) { return m.Level == i; }).Count;
							Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "DIMENSION_UNIQUE_NAME", d.UniqueName, "HIERARCHY_UNIQUE_NAME", d.UniqueName,
								"LEVEL_NAME", l.Name, "LEVEL_UNIQUE_NAME", l.UniqueName, "LEVEL_CAPTION", l.Name, "LEVEL_NUMBER", (uint)i, "LEVEL_CARDINALITY", (uint)count,
								"LEVEL_TYPE", l.Type, "CUSTOM_ROLLUP_SETTINGS", 0, "LEVEL_UNIQUE_SETTINGS", 0, "LEVEL_IS_VISIBLE", true);
						}
					break;
				case "MDSCHEMA_MEASURES":
					foreach (Measure m in cube.MeasureList)
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "MEASURE_NAME", m.Name, "MEASURE_UNIQUE_NAME", "[Measures]." + Mdx.Quote(m.Name),
							"MEASURE_CAPTION", m.Name, "MEASURE_AGGREGATOR", Array.IndexOf(new string[] { "", "Sum", "Count", "Min", "Max" }, m.Aggregator),
							"DATA_TYPE", (ushort)5, "NUMERIC_PRECISION", (ushort)16, "NUMERIC_SCALE", (short)-1, "MEASURE_IS_VISIBLE", true, "DEFAULT_FORMAT_STRING", m.FormatString);
					break;
				case "MDSCHEMA_MEMBERS":
					foreach (Member m in Members(cube, restrictions))
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "DIMENSION_UNIQUE_NAME", m.Dim.UniqueName, "HIERARCHY_UNIQUE_NAME", m.Dim.UniqueName,
							"LEVEL_UNIQUE_NAME", m.Dim.Levels[m.Level].UniqueName, "LEVEL_NUMBER", (uint)m.Level, "MEMBER_ORDINAL", (uint)m.Ordinal,
							"MEMBER_NAME", m.Name, "MEMBER_UNIQUE_NAME", m.UniqueName, "MEMBER_TYPE", m.IsAll ? 2 : m.Measure != null ? 3 : 1, "MEMBER_CAPTION", m.Name,
							"CHILDREN_CARDINALITY", (uint)m.Children.Count, "PARENT_LEVEL", (uint)(m.Parent == null ? 0 : m.Parent.Level),
							"PARENT_UNIQUE_NAME", m.Parent == null ? null : m.Parent.UniqueName, "PARENT_COUNT", (uint)(m.Parent == null ? 0 : 1), "MEMBER_KEY", m.Name);
					break;
				// Lists only four cell properties for each cube. Analysis Services also reports
				// the member properties of the dimensions' levels in this rowset.
				case "MDSCHEMA_PROPERTIES":
					// the cell properties an Execute answers with
					foreach (string p in new string[] { "VALUE", "FORMATTED_VALUE", "FORMAT_STRING", "CELL_ORDINAL" })
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "PROPERTY_TYPE", (short)2, "PROPERTY_NAME", p, "PROPERTY_CAPTION", p,
							"DATA_TYPE", (ushort)(p == "VALUE" ? 12 : p == "CELL_ORDINAL" ? 19 : 130), "DESCRIPTION", p, "PROPERTY_CONTENT_TYPE", (short)0, "PROPERTY_IS_VISIBLE", true);
					break;
				case "MDSCHEMA_SETS":
					foreach (NamedSet s in cube.Sets)
					{
						// the dimensions the set's members belong to
						List<string> dims = new List<string>();
						foreach (Dimension d in cube.Dimensions)
							if (s.Expression.IndexOf(d.UniqueName + ".", StringComparison.OrdinalIgnoreCase) >= 0) dims.Add(d.UniqueName);
						Add("CATALOG_NAME", cat, "CUBE_NAME", cube.Name, "SET_NAME", s.Name, "SCOPE", 1, "EXPRESSION", s.Expression,
							"DIMENSIONS", string.Join(",", dims.ToArray()), "SET_CAPTION", s.Name);
					}
					break;
			}
		}

		/// MDSCHEMA_MEMBERS: every member, or with TREE_OP the members related to the one the
		/// MEMBER_UNIQUE_NAME / MEMBER_NAME restriction names (1 children, 2 siblings, 4 parent,
		/// 8 self, 16 descendants, 32 ancestors).
		static List<Member> Members(Cube cube, Dictionary<string, string> restrictions)
		{
			List<Member> all = new List<Member>();
			foreach (Dimension d in cube.Dimensions)
				all.AddRange(d.Members);
			string treeOp, uname;
			restrictions.TryGetValue("MEMBER_UNIQUE_NAME", out uname);
			bool hasOp = restrictions.TryGetValue("TREE_OP", out treeOp);
			if (!hasOp && uname == null) return all;
			int op = hasOp ? int.Parse(treeOp, CultureInfo.InvariantCulture) : 8;
			List<Member> result = new List<Member>();
			foreach (Member m in all)
			{
				Member named;
				if (uname != null && (!m.Dim.ByName.TryGetValue(uname, out named) || named != m)) continue;
				if (!Matches(restrictions, "MEMBER_NAME", m.Name)) continue;
				foreach (Member x in all)
				{
					bool related = ((op & 1) != 0 && x.Parent == m) || ((op & 2) != 0 && x.Parent == m.Parent && x != m && x.Dim == m.Dim)
						|| ((op & 4) != 0 && m.Parent == x) || ((op & 8) != 0 && x == m)
						|| ((op & 16) != 0 && x != m && x.IsUnder(m)) || ((op & 32) != 0 && x != m && m.IsUnder(x));
					if (related && !result.Contains(x)) result.Add(x);
				}
			}
			return result;
		}

		static bool Matches(Dictionary<string, string> restrictions, string column, string value)
		{
			string r;
			if (!restrictions.TryGetValue(column, out r)) return true;
			return string.Equals(r, value, StringComparison.OrdinalIgnoreCase)
				|| (!r.StartsWith("[") && value != null && value.EndsWith(Mdx.Quote(r), StringComparison.OrdinalIgnoreCase));
		}

		void Filter(Dictionary<string, string> restrictions)
		{
			rows.RemoveAll(delegate(object[] row)
			{
				for (int i = 0; i < names.Length; i++)
					if (!Matches(restrictions, names[i], row[i] == null ? null : Convert.ToString(row[i], CultureInfo.InvariantCulture)))
						return true;
				return false;
			});
		}

		/// The XMLA rowset: an inline XSD naming each column (sql:field keeps names that are not XML
		/// names), then one row element per row; a null value is left out.
		public static void Write(XmlWriter w, string[] names, string[] types, List<object[]> rows)
		{
			w.WriteStartElement("root", ROWSET);
			w.WriteAttributeString("xmlns", "xsd", null, XSD);
			w.WriteAttributeString("xmlns", "xsi", null, "http://www.w3.org/2001/XMLSchema-instance");
			w.WriteStartElement("xsd", "schema", XSD);
			w.WriteAttributeString("targetNamespace", ROWSET);
			w.WriteAttributeString("xmlns", "sql", null, "urn:schemas-microsoft-com:xml-sql");
			w.WriteAttributeString("elementFormDefault", "qualified");
			w.WriteStartElement("xsd", "element", XSD);
			w.WriteAttributeString("name", "root");
			w.WriteStartElement("xsd", "complexType", XSD);
			w.WriteStartElement("xsd", "sequence", XSD);
			w.WriteAttributeString("minOccurs", "0");
			w.WriteAttributeString("maxOccurs", "unbounded");
			w.WriteStartElement("xsd", "element", XSD);
			w.WriteAttributeString("name", "row");
			w.WriteAttributeString("type", "row");
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteStartElement("xsd", "complexType", XSD);
			w.WriteAttributeString("name", "row");
			w.WriteStartElement("xsd", "sequence", XSD);
			for (int i = 0; i < names.Length; i++)
			{
				w.WriteStartElement("xsd", "element", XSD);
				w.WriteAttributeString("sql", "field", "urn:schemas-microsoft-com:xml-sql", names[i]);
				w.WriteAttributeString("name", XmlConvert.EncodeLocalName(names[i]));
				w.WriteAttributeString("type", "xsd:" + types[i]);
				w.WriteAttributeString("minOccurs", "0");
				w.WriteEndElement();
			}
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndElement();
			foreach (object[] row in rows)
			{
				w.WriteStartElement("row");
				for (int i = 0; i < names.Length; i++)
				{
					if (row[i] == null) continue;
					string text;
					if (row[i] is DateTime) text = XmlConvert.ToString((DateTime)row[i], "yyyy-MM-ddTHH:mm:ss");
					else if (row[i] is bool) text = (bool)row[i] ? "true" : "false";
					else text = Convert.ToString(row[i], CultureInfo.InvariantCulture);
					w.WriteElementString(XmlConvert.EncodeLocalName(names[i]), text);
				}
				w.WriteEndElement();
			}
			w.WriteEndElement();
		}
	}
}
