// Stand-in for Microsoft Analysis Services' XMLA endpoint (not the product's code): the cube model,
// loaded from the data file shipped beside the program (cube.xml and the CSV fact tables it names).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

namespace OlapServer
{
	class Member
	{
		public Dimension Dim;
		public string Name;
		public string UniqueName;
		public int Level;                 // 0 = the All level (or the top level when the dimension has none)
		public Member Parent;
		public List<Member> Children = new List<Member>();
		public bool IsAll;
		public int Ordinal;
		public Measure Measure;           // set for the members of [Measures]
		public Expr Calc;                 // set for a WITH MEMBER: AGGREGATE(...)
		public string FormatString;
		public int SolveOrder;

		public bool IsUnder(Member ancestor)
		{
			for (Member m = this; m != null; m = m.Parent)
				if (m == ancestor) return true;
			return false;
		}
	}

	class Level
	{
		public string Name;
		public int Type;                  // OLE DB for OLAP MDLEVEL_TYPE_*
		public string UniqueName;
	}

	class Dimension
	{
		public string Name;
		public string UniqueName;
		public int Type;                  // OLE DB for OLAP MDDIMENSION_TYPE_*: 1 time, 2 measure, 3 other
		public List<Level> Levels = new List<Level>();
		public Member All;                // null for [Measures]
		public List<Member> Members = new List<Member>();   // pre-order, the All member first
		public Dictionary<string, Member> ByName = new Dictionary<string, Member>(StringComparer.OrdinalIgnoreCase);

		public Member DefaultMember { get { return All != null ? All : Members[0]; } }

		public Member Add(Member parent, string name)
		{
			Member m = new Member();
			m.Dim = this;
			m.Name = name;
			m.Parent = parent;
			m.Level = parent == null ? 0 : parent.Level + 1;
			m.UniqueName = (parent == null || parent.IsAll ? UniqueName : parent.UniqueName) + "." + Mdx.Quote(name);
			m.Ordinal = Members.Count;
			if (parent != null) parent.Children.Add(m);
			Members.Add(m);
			ByName[m.UniqueName] = m;
			// the path through the All member names the same member
			if (parent != null && All != null)
				ByName[m.UniqueName.Insert(UniqueName.Length, "." + All.UniqueName.Substring(UniqueName.Length + 1))] = m;
			return m;
		}
	}

	class Measure
	{
		public string Name;
		public string Aggregator;         // Sum, Count, Min, Max
		public string FormatString;
		public int Column;
	}

	class NamedSet
	{
		public string Name;
		public string Expression;
	}

	class Cube
	{
		public Catalog Catalog;
		public string Name;
		public string Description;
		public bool DrillThrough;
		public Dimension Measures;
		public List<Dimension> Dimensions = new List<Dimension>();  // [Measures] first
		public List<Measure> MeasureList = new List<Measure>();
		public List<NamedSet> Sets = new List<NamedSet>();
		public List<Member[]> FactKeys = new List<Member[]>();    // one leaf per dimension after [Measures]
		public List<double[]> FactValues = new List<double[]>();

		public Dimension FindDimension(string name)
		{
			foreach (Dimension d in Dimensions)
				if (string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(d.UniqueName, name, StringComparison.OrdinalIgnoreCase))
					return d;
			return null;
		}
	}

	class Catalog
	{
		public string Name;
		public string Description;
		public DateTime Modified;
		public List<Cube> Cubes = new List<Cube>();

		public Cube FindCube(string name)
		{
			foreach (Cube c in Cubes)
				if (string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(Mdx.Quote(c.Name), name, StringComparison.OrdinalIgnoreCase))
					return c;
			return null;
		}
	}

	class CubeData
	{
		public List<Catalog> Catalogs = new List<Catalog>();

		public Catalog FindCatalog(string name)
		{
			if (string.IsNullOrEmpty(name)) return Catalogs[0];
			foreach (Catalog c in Catalogs)
				if (string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) return c;
			throw new XmlaException("Either the user does not have access to the " + name + " database, or the database does not exist.");
		}

		public static CubeData Load(string file)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(file);
			string folder = Path.GetDirectoryName(Path.GetFullPath(file));
			CubeData data = new CubeData();
			foreach (XmlElement xc in doc.DocumentElement.SelectNodes("Catalog"))
			{
				Catalog cat = new Catalog();
				cat.Name = xc.GetAttribute("Name");
				cat.Description = xc.GetAttribute("Description");
				// Every catalog gets the data file's last write time, where Analysis Services
				// reports when each database was last changed.
				cat.Modified = File.GetLastWriteTime(file);
				data.Catalogs.Add(cat);
				foreach (XmlElement xcube in xc.SelectNodes("Cube"))
					cat.Cubes.Add(LoadCube(cat, xc, xcube, folder));
			}
			return data;
		}

		static Cube LoadCube(Catalog cat, XmlElement xcatalog, XmlElement xcube, string folder)
		{
			Cube cube = new Cube();
			cube.Catalog = cat;
			cube.Name = xcube.GetAttribute("Name");
			cube.Description = xcube.GetAttribute("Description");
			cube.DrillThrough = xcube.GetAttribute("DrillThrough") == "true";

			// [Measures]: one level, one member per measure, no All member
			cube.Measures = new Dimension();
			cube.Measures.Name = "Measures";
			cube.Measures.UniqueName = "[Measures]";
			cube.Measures.Type = 2;
			cube.Measures.Levels.Add(NewLevel(cube.Measures, "MeasuresLevel", 0));
			cube.Dimensions.Add(cube.Measures);
			foreach (XmlElement xm in xcube.SelectNodes("Measure"))
			{
				Measure measure = new Measure();
				measure.Name = xm.GetAttribute("Name");
				measure.Aggregator = xm.GetAttribute("Aggregator");
				measure.FormatString = xm.GetAttribute("FormatString");
				cube.MeasureList.Add(measure);
				cube.Measures.Add(null, measure.Name).Measure = measure;
			}
			foreach (XmlElement xs in xcube.SelectNodes("Set"))
			{
				NamedSet set = new NamedSet();
				set.Name = xs.GetAttribute("Name");
				set.Expression = xs.GetAttribute("Expression");
				cube.Sets.Add(set);
			}

			// the cube's own copy of each shared dimension
			foreach (string dimName in xcube.GetAttribute("Dimensions").Split(','))
			{
				XmlElement xd = (XmlElement)xcatalog.SelectSingleNode("Dimension[@Name='" + dimName.Trim() + "']");
				if (xd == null) throw new Exception("Dimension " + dimName + " of cube " + cube.Name + " is not described");
				cube.Dimensions.Add(LoadDimension(xd));
			}

			// the fact table: a header line, then one line per fact
			string[] lines = File.ReadAllLines(Path.Combine(folder, xcube.GetAttribute("Facts")));
			string[] header = lines[0].Split(',');
			int[] dimColumn = new int[cube.Dimensions.Count];
			for (int d = 1; d < cube.Dimensions.Count; d++)
				dimColumn[d] = Array.IndexOf(header, cube.Dimensions[d].Name);
			foreach (Measure measure in cube.MeasureList)
				measure.Column = Array.IndexOf(header, measure.Name);
			for (int i = 1; i < lines.Length; i++)
			{
				if (lines[i].Trim().Length == 0) continue;
				string[] fields = lines[i].Split(',');
				Member[] keys = new Member[cube.Dimensions.Count];
				for (int d = 1; d < cube.Dimensions.Count; d++)
				{
					Dimension dim = cube.Dimensions[d];
					string uname = dim.UniqueName;
					foreach (string part in fields[dimColumn[d]].Trim().Split('/'))
						uname += "." + Mdx.Quote(part);
					if (!dim.ByName.TryGetValue(uname, out keys[d]))
						throw new Exception("Line " + (i + 1) + " of the facts of " + cube.Name + ": no member " + uname);
				}
				double[] values = new double[cube.MeasureList.Count];
				for (int m = 0; m < values.Length; m++)
					values[m] = double.Parse(fields[cube.MeasureList[m].Column], CultureInfo.InvariantCulture);
				cube.FactKeys.Add(keys);
				cube.FactValues.Add(values);
			}
			return cube;
		}

		static Dimension LoadDimension(XmlElement xd)
		{
			Dimension dim = new Dimension();
			dim.Name = xd.GetAttribute("Name");
			dim.UniqueName = Mdx.Quote(dim.Name);
			dim.Type = xd.GetAttribute("Type") == "Time" ? 1 : 3;
			string allName = xd.GetAttribute("AllMember");
			if (allName.Length > 0)
			{
				dim.Levels.Add(NewLevel(dim, "(All)", 1));
				dim.All = dim.Add(null, allName);
				dim.All.IsAll = true;
			}
			foreach (XmlElement xl in xd.SelectNodes("Level"))
				dim.Levels.Add(NewLevel(dim, xl.GetAttribute("Name"), LevelType(xl.GetAttribute("Type"))));
			foreach (string line in xd.SelectSingleNode("Members").InnerText.Split('\n'))
			{
				if (line.Trim().Length == 0) continue;
				Member parent = dim.All;
				string uname = dim.UniqueName;
				foreach (string part in line.Trim().Split('/'))
				{
					uname += "." + Mdx.Quote(part);
					Member m;
					if (!dim.ByName.TryGetValue(uname, out m))
						m = dim.Add(parent, part);
					parent = m;
				}
			}
			return dim;
		}

		static Level NewLevel(Dimension dim, string name, int type)
		{
			Level level = new Level();
			level.Name = name;
			level.Type = type;
			level.UniqueName = dim.UniqueName + "." + Mdx.Quote(name);
			return level;
		}

		static int LevelType(string name)
		{
			switch (name)
			{
				case "TimeYears": return 0x14;
				case "TimeQuarters": return 0x44;
				case "TimeMonths": return 0x84;
				default: return 0;
			}
		}
	}

	class XmlaException : Exception
	{
		public XmlaException(string message) : base(message) { }
	}
}
