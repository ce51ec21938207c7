#region Using...

using System;
using System.Collections;
using System.Data;
using System.Xml;

#endregion

namespace Ixnetra.News.Olap
{
	/// <summary>
	/// Result of an MDX statement, read from an XMLA MDDataSet reply: one DataSet per axis (one
	/// table per hierarchy, row i belonging to tuple i) and one table of the cells the server sent,
	/// keyed by CellOrdinal. A SOAP fault or an Exception block is thrown as an AdomdException.
	/// </summary>
	public class CellSet
	{
		internal const string MDDataSetNamespace = "urn:schemas-microsoft-com:xml-analysis:mddataset";
		private const string SoapNamespace = "http://schemas.xmlsoap.org/soap/envelope/";
		private const string XsiNamespace = "http://www.w3.org/2001/XMLSchema-instance";

		private AxisCollection axes;
		private Axis filterAxis;
		private CellCollection cells;
		private string cubeName;

		/// <summary>
		/// Reads the whole reply and closes the reader.
		/// </summary>
		internal CellSet(XmlReader reader)
		{
			XmlDocument doc = new XmlDocument();
			try
			{
				doc.Load(reader);
			}
			finally
			{
				reader.Close();
			}
			CheckErrors(doc);

			XmlNodeList names = doc.GetElementsByTagName("CubeName", MDDataSetNamespace);
			if (names.Count > 0)
				cubeName = names[0].InnerText;

			// Axis0, Axis1, ... in the order sent; the SlicerAxis is the filter axis.
			ArrayList list = new ArrayList();
			foreach (XmlElement axis in doc.GetElementsByTagName("Axis", MDDataSetNamespace))
			{
				Axis a = new Axis(ReadAxis(axis), cubeName);
				if (axis.GetAttribute("name") == "SlicerAxis")
					filterAxis = a;
				else
					list.Add(a);
			}
			if (filterAxis == null)
				filterAxis = new Axis(new DataSet("SlicerAxis"), cubeName);
			axes = new AxisCollection(list);
			cells = new CellCollection(this, ReadCells(doc));
		}

		public AxisCollection Axes
		{ get { return axes; } }

		public Axis FilterAxis
		{ get { return filterAxis; } }

		internal CellCollection Cells
		{ get { return cells; } }

		internal Cell this[int ordinal]
		{ get { return cells[ordinal]; } }

		private static void CheckErrors(XmlDocument doc)
		{
			if (doc.GetElementsByTagName("Fault", SoapNamespace).Count == 0 && doc.GetElementsByTagName("Exception", "*").Count == 0)
				return;
			ArrayList errors = new ArrayList();
			// Cell errors are <Error> elements too, but carry no attributes.
			foreach (XmlElement e in doc.GetElementsByTagName("Error", "*"))
				if (e.HasAttribute("ErrorCode") || e.HasAttribute("Description"))
					errors.Add(new XmlaError(e.GetAttribute("ErrorCode"), e.GetAttribute("Source"), e.GetAttribute("Description"), e.GetAttribute("HelpFile")));
			if (errors.Count == 0)
			{
				XmlNodeList faultString = doc.GetElementsByTagName("faultstring");
				errors.Add(new XmlaError(null, null, faultString.Count > 0 ? faultString[0].InnerText : "XMLA error", null));
			}
			throw new AdomdException(new ServerResponseException(errors));
		}

		private static DataSet ReadAxis(XmlElement axis)
		{
			DataSet ds = new DataSet(axis.GetAttribute("name"));
			foreach (XmlElement tuple in axis.GetElementsByTagName("Tuple", MDDataSetNamespace))
			{
				int i = 0;
				foreach (XmlNode node in tuple.ChildNodes)
				{
					XmlElement member = node as XmlElement;
					if (member == null || member.LocalName != "Member")
						continue;
					DataTable t;
					if (i < ds.Tables.Count)
						t = ds.Tables[i];
					else
						t = ds.Tables.Add(member.HasAttribute("Hierarchy") ? member.GetAttribute("Hierarchy") : "Member" + i.ToString());
					DataRow row = t.NewRow();
					foreach (XmlNode p in member.ChildNodes)
						if (p is XmlElement)
						{
							if (!t.Columns.Contains(p.LocalName))
								t.Columns.Add(p.LocalName);
							row[p.LocalName] = p.InnerText;
						}
					t.Rows.Add(row);
					i++;
				}
			}
			return ds;
		}

		private static DataTable ReadCells(XmlDocument doc)
		{
			DataTable t = new DataTable("CellData");
			t.Columns.Add("CellOrdinal", typeof(int));
			t.Columns.Add("Value", typeof(object));
			t.Columns.Add("FmtValue", typeof(object));
			foreach (XmlElement cell in doc.GetElementsByTagName("Cell", MDDataSetNamespace))
			{
				DataRow row = t.NewRow();
				row["CellOrdinal"] = XmlConvert.ToInt32(cell.GetAttribute("CellOrdinal"));
				foreach (XmlNode p in cell.ChildNodes)
					if (p is XmlElement)
					{
						if (!t.Columns.Contains(p.LocalName))
							t.Columns.Add(p.LocalName, typeof(object));
						row[p.LocalName] = CellValue((XmlElement)p);
					}
				t.Rows.Add(row);
			}
			return t;
		}

		/// <summary>
		/// Typed by xsi:type; an error inside the value becomes an XmlaError, which CellProperty
		/// throws when read.
		/// </summary>
		private static object CellValue(XmlElement p)
		{
			XmlNodeList error = p.GetElementsByTagName("Error", "*");
			if (error.Count > 0)
			{
				XmlElement e = (XmlElement)error[0];
				return new XmlaError(ChildText(e, "ErrorCode"), ChildText(e, "Source"), ChildText(e, "Description"), ChildText(e, "HelpFile"));
			}
			string type = p.GetAttribute("type", XsiNamespace);
			string text = p.InnerText;
			switch (type.Substring(type.IndexOf(':') + 1))
			{
				case "double":
				case "float":
					return XmlConvert.ToDouble(text);
				case "decimal":
					return XmlConvert.ToDecimal(text);
				case "int":
				case "short":
					return XmlConvert.ToInt32(text);
				case "long":
					return XmlConvert.ToInt64(text);
				default:
					return text;
			}
		}

		private static string ChildText(XmlElement e, string name)
		{
			foreach (XmlNode n in e.ChildNodes)
				if (n.LocalName == name)
					return n.InnerText;
			return null;
		}
	}

	public class AxisCollection : AdomdArrayCollectionUtil
	{
		internal AxisCollection(ArrayList axes)
		{ InternalCollection = axes; }

		public Axis this[int index]
		{ get { return (Axis)InternalCollection[index]; } }

		public override IEnumerator GetEnumerator()
		{ return new AxisEnumerator(this); }
	}

	/// <summary>
	/// The tuples of one axis, as the DataSet CellSet read them into.
	/// </summary>
	public class Set
	{
		private DataSet axisDataset;
		private string cubeName;

		internal Set(DataSet dataset, string cubeName)
		{
			this.axisDataset = dataset;
			this.cubeName = cubeName;
		}

		internal DataSet AxisDataset
		{ get { return axisDataset; } }
	}

	public class PositionCollection : AdomdArrayCollectionUtil
	{
		/// <summary>
		/// Every hierarchy table has one row per tuple, so the first table gives the count.
		/// </summary>
		internal PositionCollection(Set set, string cubeName)
		{
			ArrayList positions = new ArrayList();
			DataTableCollection tables = set.AxisDataset.Tables;
			int count = tables.Count == 0 ? 0 : tables[0].Rows.Count;
			for (int i = 0; i < count; i++)
				positions.Add(new Position(set, i, cubeName));
			InternalCollection = positions;
		}

		public Position this[int index]
		{ get { return (Position)InternalCollection[index]; } }

		public override IEnumerator GetEnumerator()
		{ return InternalCollection.GetEnumerator(); }
	}

	/// <summary>
	/// One tuple: its members in hierarchy order.
	/// </summary>
	public class Position
	{
		private MemberCollection members;

		internal Position(Set set, int ordinal, string cubeName)
		{
			ArrayList list = new ArrayList();
			foreach (DataTable t in set.AxisDataset.Tables)
				list.Add(new Member(t.Rows[ordinal], null, cubeName));
			members = new MemberCollection(list);
		}

		public MemberCollection Members
		{ get { return members; } }
	}

	public class MemberCollection : AdomdArrayCollectionUtil
	{
		internal MemberCollection(ArrayList members)
		{ InternalCollection = members; }

		public object this[int index]
		{ get { return InternalCollection[index]; } }

		public override IEnumerator GetEnumerator()
		{ return InternalCollection.GetEnumerator(); }
	}

	/// <summary>
	/// A member of a tuple; its text form is its unique name.
	/// </summary>
	internal class Member : BaseObject
	{
		internal Member(DataRow row, BaseObject parentObject, string cubeName) : base(row, parentObject, cubeName)
		{
			internalUniqueName = UniqueName;
		}

		public string Caption
		{ get { return Convert.ToString(GetProperty((DataRow)axisData, "Caption")); } }

		public string UniqueName
		{ get { return Convert.ToString(GetProperty((DataRow)axisData, "UName")); } }

		protected internal override SchemaObjectType SchemaObjectType
		{ get { return SchemaObjectType.ObjectTypeMember; } }

		public override string ToString()
		{ return UniqueName; }
	}

	/// <summary>
	/// A cell the server did not send (empty) has no row, and reads as null.
	/// </summary>
	internal class Cell
	{
		private CellPropertyCollection properties;

		internal Cell(DataTable cellsTable, DataRow cellRow)
		{ properties = new CellPropertyCollection(cellsTable, cellRow); }

		public CellPropertyCollection CellProperties
		{ get { return properties; } }

		public object Value
		{ get { return properties["Value"].Value; } }

		public string FormattedValue
		{
			get
			{
				object v = properties["FmtValue"].Value;
				if (v == null)
					v = Value;
				return v == null ? null : v.ToString();
			}
		}
	}

	internal class CellCollection
	{
		private CellSet cellSet;
		private DataTable cellsTable;
		private Hashtable rows = new Hashtable();

		internal CellCollection(CellSet cellSet, DataTable cellsTable)
		{
			this.cellSet = cellSet;
			this.cellsTable = cellsTable;
			foreach (DataRow r in cellsTable.Rows)
				rows[(int)r["CellOrdinal"]] = r;
		}

		/// <summary>
		/// All cells of the result, sent or empty: the product of the axes' position counts.
		/// </summary>
		public int Count
		{
			get
			{
				int n = 1;
				foreach (Axis a in cellSet.Axes)
					n *= a.Positions.Count;
				return n;
			}
		}

		public Cell this[int ordinal]
		{ get { return new Cell(cellsTable, (DataRow)rows[ordinal]); } }

		/// <summary>
		/// Column x of axis 0 and row y of axis 1: ordinal x + y * (axis 0 count).
		/// </summary>
		public Cell this[int x, int y]
		{ get { return this[x + y * cellSet.Axes[0].Positions.Count]; } }

		public IEnumerator GetEnumerator()
		{ return new CellsEnumerator(this); }
	}

	internal class CellPropertyCollection
	{
		private DataTable cellsTable;
		private DataRow cellRow;

		internal CellPropertyCollection(DataTable cellsTable, DataRow cellRow)
		{
			this.cellsTable = cellsTable;
			this.cellRow = cellRow;
		}

		public int Count
		{ get { return cellsTable.Columns.Count; } }

		public CellProperty this[int index]
		{ get { return new CellProperty(cellsTable, cellRow, index); } }

		public CellProperty this[string name]
		{ get { return this[cellsTable.Columns.IndexOf(name)]; } }

		public IEnumerator GetEnumerator()
		{ return new CellPropsEnumerator(this); }
	}

	/// <summary>
	/// Base of the collections filled from schema rowsets.
	/// </summary>
	public abstract class CacheBasedCollection : ICollection
	{
		internal InternalObjectType objectType;
		internal MetadataCache metadataCache = null;

		public CacheBasedCollection()
		{ }

		internal CacheBasedCollection(InternalObjectType objectType)
		{ this.objectType = objectType; }

		internal CacheBasedCollection(InternalObjectType objectType, MetadataCache metadataCache) : this(objectType)
		{ this.metadataCache = metadataCache; }

		public abstract void CopyTo(Array array, int index);
		public abstract int Count { get; }
		public abstract bool IsSynchronized { get; }
		public abstract IEnumerator GetEnumerator();

		public object SyncRoot
		{ get { return this; } }
	}

	/// <summary>
	/// Schema rowsets kept for a connection, handed to the collections built from them.
	/// </summary>
	internal class MetadataCache
	{
	}
}
