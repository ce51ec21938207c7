// Stand-in for Microsoft Analysis Services' XMLA endpoint (not the product's code): parses the MDX
// that the product's query generators (010 MDX and its compression variants) emit and computes
// every cell from the fact table:
// [DRILLTHROUGH [MAXROWS n]] [WITH MEMBER x AS 'AGGREGATE(...)'[, FORMAT_STRING=..][, SOLVE_ORDER=n] | SET x AS '{...}']
// SELECT [NON EMPTY] set ON 0|COLUMNS [, [NON EMPTY] set ON 1|ROWS] FROM [cube] [WHERE (member, ...)]
// where a set is {a, b, ...}, Crossjoin(s1, s2[, s3 ...]), member.children, DESCENDANTS(member), a named set or a member.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Xml;

namespace OlapServer
{
	class Expr
	{
		public string Kind;               // id, set, crossjoin, children, descendants, aggregate, tuple
		public List<string> Parts = new List<string>();
		public List<Expr> Args = new List<Expr>();

		public string Name
		{
			get
			{
				StringBuilder sb = new StringBuilder();
				foreach (string part in Parts)
					sb.Append(sb.Length > 0 ? "." : "").Append(Mdx.Quote(part));
				return sb.ToString();
			}
		}
	}

	class Statement
	{
		public bool DrillThrough;
		public int MaxRows = -1;
		public List<Expr[]> CalcMembers = new List<Expr[]>();   // {name, expression, format, solve order}
		public Dictionary<string, Expr> Sets = new Dictionary<string, Expr>(StringComparer.OrdinalIgnoreCase);
		public List<Expr> Axes = new List<Expr>();
		public List<bool> NonEmpty = new List<bool>();
		public string CubeName;
		public Expr Slicer;
	}

	class Mdx
	{
		public static string Quote(string name)
		{
			return "[" + name.Replace("]", "]]") + "]";
		}

		#region Parser

		List<string> tokens = new List<string>();   // '[' + identifier, '\'' + string, or the word / number / sign
		int pos;

		Mdx(string text)
		{
			int i = 0;
			while (i < text.Length)
			{
				char c = text[i];
				if (char.IsWhiteSpace(c)) { i++; continue; }
				if (c == '[' || c == '\'' || c == '"')
				{
					char close = c == '[' ? ']' : c;
					StringBuilder sb = new StringBuilder(c == '[' ? "[" : "'");
					for (i++; ; i++)
					{
						if (i >= text.Length) throw Syntax(text.Substring(text.LastIndexOf(c)));
						if (text[i] == close)
						{
							if (i + 1 < text.Length && text[i + 1] == close) { sb.Append(close); i++; continue; }
							i++;
							break;
						}
						sb.Append(text[i]);
					}
					tokens.Add(sb.ToString());
				}
				else if (char.IsLetterOrDigit(c) || c == '_')
				{
					int start = i;
					while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_')) i++;
					tokens.Add(text.Substring(start, i - start));
				}
				else
				{
					tokens.Add(c.ToString());
					i++;
				}
			}
			tokens.Add("");
		}

		static XmlaException Syntax(string near)
		{
			return new XmlaException("Query: Parser: The syntax for '" + near + "' is incorrect.");
		}

		string Peek { get { return tokens[pos]; } }
		bool Is(string word) { return string.Equals(tokens[pos], word, StringComparison.OrdinalIgnoreCase); }
		string Next() { return tokens[pos++]; }
		void Expect(string word)
		{
			if (!Is(word)) throw Syntax(Peek);
			pos++;
		}
		bool Accept(string word)
		{
			if (!Is(word)) return false;
			pos++;
			return true;
		}
		string QuotedString()
		{
			if (!Peek.StartsWith("'")) throw Syntax(Peek);
			return Next().Substring(1);
		}

		public static Statement ParseStatement(string text)
		{
			Mdx p = new Mdx(text);
			Statement st = new Statement();
			if (p.Accept("DRILLTHROUGH"))
			{
				st.DrillThrough = true;
				while (p.Is("MAXROWS") || p.Is("FIRSTROWSET"))
				{
					// The FIRSTROWSET number is read and ignored in this stub, unlike Analysis
					// Services, which honors it.
					bool max = p.Next().ToUpper() == "MAXROWS";
					int n = int.Parse(p.Next(), CultureInfo.InvariantCulture);
					if (max) st.MaxRows = n;
				}
			}
			if (p.Accept("WITH"))
			{
				while (true)
				{
					if (p.Accept("MEMBER"))
					{
						Expr[] calc = new Expr[4];
						calc[0] = p.ParseId();
						p.Expect("AS");
						calc[1] = ParseExpression(p.QuotedString());
						while (p.Accept(","))
						{
							string property = p.Next().ToUpper();
							p.Expect("=");
							string value = p.Accept("-") ? "-" + p.Next() : p.Next();
							Expr e = new Expr();
							e.Kind = "value";
							e.Parts.Add(value.StartsWith("'") ? value.Substring(1) : value);
							if (property == "FORMAT_STRING") calc[2] = e;
							if (property == "SOLVE_ORDER") calc[3] = e;
						}
						st.CalcMembers.Add(calc);
					}
					else if (p.Accept("SET"))
					{
						string name = p.ParseId().Name;
						p.Expect("AS");
						st.Sets[name] = ParseExpression(p.QuotedString());
					}
					else break;
				}
			}
			p.Expect("SELECT");
			while (!p.Is("FROM"))
			{
				bool nonEmpty = false;
				if (p.Accept("NON"))
				{
					p.Expect("EMPTY");
					nonEmpty = true;
				}
				Expr set = p.ParseSet();
				p.Expect("ON");
				int axis;
				// Only COLUMNS and ROWS are accepted as axis words, and cells are computed from no
				// more than axes 0 and 1; Analysis Services also takes PAGES and further numbered
				// axes and computes cells across all of them.
				if (p.Accept("COLUMNS")) axis = 0;
				else if (p.Accept("ROWS")) axis = 1;
				else if (!int.TryParse(p.Next(), NumberStyles.None, CultureInfo.InvariantCulture, out axis)) throw Syntax(p.tokens[p.pos - 1]);
				if (axis != st.Axes.Count) throw new XmlaException("Query: Axis numbers must be given in order, starting at 0.");
				st.Axes.Add(set);
				st.NonEmpty.Add(nonEmpty);
				if (!p.Accept(",")) break;
			}
			p.Expect("FROM");
			st.CubeName = p.ParseId().Parts[0];
			if (p.Accept("WHERE"))
				st.Slicer = p.ParseSet();
			if (p.Peek != "") throw Syntax(p.Peek);
			return st;
		}

		public static Expr ParseExpression(string text)
		{
			Mdx p = new Mdx(text);
			Expr e = p.ParseSet();
			if (p.Peek != "") throw Syntax(p.Peek);
			return e;
		}

		Expr ParseId()
		{
			Expr e = new Expr();
			e.Kind = "id";
			do
			{
				if (!Peek.StartsWith("[")) throw Syntax(Peek);
				e.Parts.Add(Next().Substring(1));
			} while (tokens[pos] == "." && tokens[pos + 1].StartsWith("[") && Accept("."));
			return e;
		}

		Expr ParseSet()
		{
			Expr e = new Expr();
			if (Accept("{") || Accept("("))
			{
				string close = tokens[pos - 1] == "{" ? "}" : ")";
				e.Kind = close == "}" ? "set" : "tuple";
				if (!Is(close))
					do e.Args.Add(ParseSet()); while (Accept(","));
				Expect(close);
				return e;
			}
			// Apart from these three and .children, no MDX function is parsed. A call such as
			// Filter or TopCount, or a .Members reference, ends in a syntax error in this stub,
			// while Analysis Services evaluates them.
			if (Is("CROSSJOIN") || Is("DESCENDANTS") || Is("AGGREGATE"))
			{
				e.Kind = Next().ToLower();
				Expect("(");
				do e.Args.Add(ParseSet()); while (Accept(","));
				Expect(")");
				return e;
			}
			e = ParseId();
			if (Is(".") && string.Equals(tokens[pos + 1], "children", StringComparison.OrdinalIgnoreCase))
			{
				pos += 2;
				Expr children = new Expr();
				children.Kind = "children";
				children.Args.Add(e);
				return children;
			}
			return e;
		}

		#endregion

		#region Evaluation

		Cube cube;
		Statement st;
		Dictionary<string, Member> calcs = new Dictionary<string, Member>(StringComparer.OrdinalIgnoreCase);

		Mdx(Cube cube, Statement st)
		{
			this.cube = cube;
			this.st = st;
			foreach (Expr[] calc in st.CalcMembers)
			{
				List<string> parts = calc[0].Parts;
				Dimension dim = cube.FindDimension(parts[0]);
				if (dim == null || parts.Count < 2) throw NotFound(calc[0].Name);
				Member m = new Member();
				m.Dim = dim;
				m.Name = parts[parts.Count - 1];
				m.UniqueName = calc[0].Name;
				if (parts.Count > 2)
				{
					Expr parent = new Expr();
					parent.Parts.AddRange(parts.GetRange(0, parts.Count - 1));
					m.Parent = ResolveMember(parent);
				}
				else m.Parent = dim.All;
				m.Level = m.Parent == null ? 0 : m.Parent.Level + 1;
				m.Calc = calc[1];
				m.FormatString = calc[2] == null ? null : calc[2].Parts[0];
				m.SolveOrder = calc[3] == null ? 0 : int.Parse(calc[3].Parts[0], CultureInfo.InvariantCulture);
				calcs[m.UniqueName] = m;
			}
		}

		static XmlaException NotFound(string name)
		{
			return new XmlaException("Formula error - cannot find dimension member (\"" + name + "\") - in a name-binding function");
		}

		Member ResolveMember(Expr id)
		{
			if (id.Kind != null && id.Kind != "id") throw new XmlaException("Formula error - a member was expected in place of a set expression.");
			Member m;
			if (calcs.TryGetValue(id.Name, out m)) return m;
			Dimension dim = cube.FindDimension(id.Parts[0]);
			if (dim == null) throw NotFound(id.Name);
			if (id.Parts.Count == 1) return dim.DefaultMember;
			if (dim.ByName.TryGetValue(id.Name, out m)) return m;
			throw NotFound(id.Name);
		}

		Expr FindSet(string name)
		{
			Expr set;
			if (st.Sets.TryGetValue(name, out set)) return set;
			foreach (NamedSet ns in cube.Sets)
				if (string.Equals(Quote(ns.Name), name, StringComparison.OrdinalIgnoreCase))
					return ParseExpression(ns.Expression);
			return null;
		}

		List<Member[]> EvalSet(Expr e)
		{
			List<Member[]> result = new List<Member[]>();
			switch (e.Kind)
			{
				case "set":
					foreach (Expr arg in e.Args)
						result.AddRange(EvalSet(arg));
					break;
				case "crossjoin":
					// two sets, or more (the flat Crossjoin(s1, s2, s3, ...) that 010 MDXCompression writes)
					if (e.Args.Count < 2) throw new XmlaException("Formula error - Crossjoin takes two sets or more.");
					result = EvalSet(e.Args[0]);
					for (int n = 1; n < e.Args.Count; n++)
					{
						List<Member[]> left = result, right = EvalSet(e.Args[n]);
						result = new List<Member[]>();
						foreach (Member[] a in left)
							foreach (Member[] b in right)
							{
								Member[] t = new Member[a.Length + b.Length];
								a.CopyTo(t, 0);
								b.CopyTo(t, a.Length);
								result.Add(t);
							}
					}
					break;
				case "children":
					foreach (Member child in ResolveMember(e.Args[0]).Children)
						result.Add(new Member[] { child });
					break;
				case "descendants":
					// Only the first argument is used. A level or flag argument to DESCENDANTS is
					// ignored and the member comes back with all its descendants, unlike Analysis
					// Services, which honors those arguments.
					AddDescendants(ResolveMember(e.Args[0]), result);
					break;
				case "tuple":
					Member[] tuple = new Member[e.Args.Count];
					for (int i = 0; i < tuple.Length; i++)
						tuple[i] = ResolveMember(e.Args[i]);
					result.Add(tuple);
					break;
				case "id":
					Expr set = e.Parts.Count == 1 ? FindSet(e.Name) : null;
					if (set != null) return EvalSet(set);
					result.Add(new Member[] { ResolveMember(e) });
					break;
				default:
					throw new XmlaException("Formula error - a set was expected in place of " + e.Kind.ToUpper() + ".");
			}
			return result;
		}

		static void AddDescendants(Member m, List<Member[]> result)
		{
			result.Add(new Member[] { m });
			foreach (Member child in m.Children)
				AddDescendants(child, result);
		}

		/// The base members a (calculated) member stands for: AGGREGATE(...) unites its arguments.
		void Expand(Member m, List<Member> into, int depth)
		{
			if (depth > 64) throw new XmlaException("Infinite recursion detected in the calculation of " + m.UniqueName + ".");
			if (m.Calc == null)
			{
				if (!into.Contains(m)) into.Add(m);
				return;
			}
			// A calculated member is taken as the union of the base members of its set or
			// AGGREGATE arguments. Analysis Services also evaluates arithmetic and other value
			// expressions, which this parser rejects.
			List<Expr> args = m.Calc.Kind == "aggregate" ? m.Calc.Args : new List<Expr>(new Expr[] { m.Calc });
			foreach (Expr arg in args)
				foreach (Member[] t in EvalSet(arg))
					foreach (Member x in t)
					{
						if (x.Dim != m.Dim) throw new XmlaException("Formula error - the calculation of " + m.UniqueName + " names " + x.UniqueName + " of another dimension.");
						Expand(x, into, depth + 1);
					}
		}

		/// Each group is ANDed with the others; the members of a group (one dimension) are ORed.
		object Evaluate(List<List<Member>> groups, out string format)
		{
			List<int> dims = new List<int>();
			List<List<Member>> filters = new List<List<Member>>();
			Measure measure = Filters(groups, dims, filters, out format);
			int column = cube.MeasureList.IndexOf(measure), count = 0;
			double value = 0;
			for (int i = 0; i < cube.FactKeys.Count; i++)
			{
				if (!Matches(cube.FactKeys[i], dims, filters)) continue;
				double v = cube.FactValues[i][column];
				switch (measure.Aggregator)
				{
					case "Count": value = count + 1; break;
					case "Min": value = count == 0 ? v : Math.Min(value, v); break;
					case "Max": value = count == 0 ? v : Math.Max(value, v); break;
					// Every aggregator other than Count, Min and Max is summed here. A
					// DistinctCount measure, for example, gives a sum rather than the number of
					// distinct values that Analysis Services returns.
					default: value += v; break;
				}
				count++;
			}
			if (count == 0) return null;
			return value;
		}

		/// The fact filters of a cell (the cube's dimension index and the base members of each group)
		/// and its measure; the format is the measure's or that of its calculated member.
		Measure Filters(List<List<Member>> groups, List<int> dims, List<List<Member>> filters, out string format)
		{
			Measure measure = cube.MeasureList[0];
			Member formatFrom = null;
			foreach (List<Member> group in groups)
			{
				foreach (Member m in group)
					if (m.Calc != null && (formatFrom == null || m.SolveOrder > formatFrom.SolveOrder) && m.FormatString != null)
						formatFrom = m;
				if (group[0].Dim == cube.Measures)
				{
					// Calculated members on the Measures dimension throw here, while Analysis
					// Services evaluates them.
					if (group[0].Measure == null) throw new XmlaException("Formula error - calculated measures are not supported: " + group[0].UniqueName + ".");
					measure = group[0].Measure;
					continue;
				}
				List<Member> bases = new List<Member>();
				foreach (Member m in group)
					Expand(m, bases, 0);
				dims.Add(cube.Dimensions.IndexOf(group[0].Dim));
				filters.Add(bases);
			}
			format = formatFrom != null ? formatFrom.FormatString : measure.FormatString;
			return measure;
		}

		/// The coordinates of cell (c, r): the slicer's groups and one group per axis member.
		static List<List<Member>> CellGroups(List<List<Member[]>> axes, List<List<Member>> slicer, int c, int r)
		{
			List<List<Member>> groups = new List<List<Member>>(slicer);
			if (axes.Count > 0) foreach (Member m in axes[0][c]) groups.Add(new List<Member>(new Member[] { m }));
			if (axes.Count > 1) foreach (Member m in axes[1][r]) groups.Add(new List<Member>(new Member[] { m }));
			return groups;
		}

		static bool Matches(Member[] keys, List<int> dims, List<List<Member>> filters)
		{
			for (int f = 0; f < filters.Count; f++)
			{
				bool any = false;
				foreach (Member m in filters[f])
					if (keys[dims[f]].IsUnder(m)) { any = true; break; }
				if (!any) return false;
			}
			return true;
		}

		List<List<Member>> SlicerGroups()
		{
			List<List<Member>> groups = new List<List<Member>>();
			if (st.Slicer == null) return groups;
			Dictionary<Dimension, List<Member>> byDim = new Dictionary<Dimension, List<Member>>();
			List<Expr> items = st.Slicer.Kind == "tuple" ? st.Slicer.Args : new List<Expr>(new Expr[] { st.Slicer });
			foreach (Expr item in items)
				foreach (Member[] t in EvalSet(item))
					foreach (Member m in t)
					{
						List<Member> group;
						if (!byDim.TryGetValue(m.Dim, out group))
						{
							byDim[m.Dim] = group = new List<Member>();
							groups.Add(group);
						}
						if (!group.Contains(m)) group.Add(m);
					}
			return groups;
		}

		static Cube FindCube(Catalog catalog, string name)
		{
			Cube cube = catalog.FindCube(name);
			if (cube == null) throw new XmlaException("The '" + name + "' cube either does not exist or has not been processed.");
			return cube;
		}

		#endregion

		#region Execute: MDDataSet and drill-through rowset

		public const string MDDATASET = "urn:schemas-microsoft-com:xml-analysis:mddataset";
		const string XSI = "http://www.w3.org/2001/XMLSchema-instance";

		public static void Execute(Catalog catalog, string statement, XmlWriter w)
		{
			Statement st = ParseStatement(statement);
			Mdx q = new Mdx(FindCube(catalog, st.CubeName), st);
			if (st.DrillThrough) q.DrillThrough(w);
			else q.WriteDataSet(w);
		}

		void WriteDataSet(XmlWriter w)
		{
			List<List<Member[]>> axes = new List<List<Member[]>>();
			foreach (Expr axis in st.Axes)
				axes.Add(EvalSet(axis));
			List<List<Member>> slicer = SlicerGroups();

			// every cell of the full grid, then NON EMPTY drops the positions whose cells are all empty
			int columns = axes.Count > 0 ? axes[0].Count : 1, rows = axes.Count > 1 ? axes[1].Count : 1;
			object[,] values = new object[columns, rows];
			string[,] formats = new string[columns, rows];
			bool[] columnUsed = new bool[columns], rowUsed = new bool[rows];
			for (int c = 0; c < columns; c++)
				for (int r = 0; r < rows; r++)
				{
					values[c, r] = Evaluate(CellGroups(axes, slicer, c, r), out formats[c, r]);
					if (values[c, r] != null) columnUsed[c] = rowUsed[r] = true;
				}
			List<int> keepColumns = Keep(columns, columnUsed, axes.Count > 0 && st.NonEmpty[0]);
			List<int> keepRows = Keep(rows, rowUsed, axes.Count > 1 && st.NonEmpty[1]);

			w.WriteStartElement("root", MDDATASET);
			w.WriteAttributeString("xmlns", "xsi", null, XSI);
			w.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");

			// the dimensions on no axis make the slicer axis: the slicer's member or the default member
			List<Member> slicerTuple = new List<Member>();
			foreach (Dimension d in cube.Dimensions)
			{
				bool onAxis = false;
				foreach (List<Member[]> axis in axes)
					if (axis.Count > 0 && Array.Exists(axis[0], delegate(Member m) { return m.Dim == d; })) onAxis = true;
				if (onAxis) continue;
				Member member = d.DefaultMember;
				foreach (List<Member> group in slicer)
					if (group[0].Dim == d) member = group[0];
				slicerTuple.Add(member);
			}

			w.WriteStartElement("OlapInfo");
			w.WriteStartElement("CubeInfo");
			w.WriteStartElement("Cube");
			w.WriteElementString("CubeName", cube.Name);
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteStartElement("AxesInfo");
			for (int a = 0; a <= axes.Count; a++)
			{
				w.WriteStartElement("AxisInfo");
				w.WriteAttributeString("name", a < axes.Count ? "Axis" + a : "SlicerAxis");
				Member[] first = a < axes.Count ? (axes[a].Count > 0 ? axes[a][0] : new Member[0]) : slicerTuple.ToArray();
				foreach (Member m in first)
				{
					w.WriteStartElement("HierarchyInfo");
					w.WriteAttributeString("name", m.Dim.UniqueName);
					foreach (string[] field in MemberFields)
					{
						w.WriteStartElement(field[0]);
						w.WriteAttributeString("name", m.Dim.UniqueName + ".[" + field[1] + "]");
						w.WriteEndElement();
					}
					w.WriteEndElement();
				}
				w.WriteEndElement();
			}
			w.WriteEndElement();
			w.WriteStartElement("CellInfo");
			w.WriteStartElement("Value"); w.WriteAttributeString("name", "VALUE"); w.WriteEndElement();
			w.WriteStartElement("FmtValue"); w.WriteAttributeString("name", "FORMATTED_VALUE"); w.WriteEndElement();
			w.WriteStartElement("FormatString"); w.WriteAttributeString("name", "FORMAT_STRING"); w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndElement();

			w.WriteStartElement("Axes");
			for (int a = 0; a <= axes.Count; a++)
			{
				w.WriteStartElement("Axis");
				w.WriteAttributeString("name", a < axes.Count ? "Axis" + a : "SlicerAxis");
				w.WriteStartElement("Tuples");
				List<Member[]> tuples = new List<Member[]>();
				if (a == axes.Count) tuples.Add(slicerTuple.ToArray());
				else foreach (int i in a == 0 ? keepColumns : keepRows) tuples.Add(axes[a][i]);
				for (int i = 0; i < tuples.Count; i++)
				{
					w.WriteStartElement("Tuple");
					for (int j = 0; j < tuples[i].Length; j++)
						WriteMember(w, tuples[i][j], i > 0 ? tuples[i - 1][j] : null, i + 1 < tuples.Count ? tuples[i + 1][j] : null);
					w.WriteEndElement();
				}
				w.WriteEndElement();
				w.WriteEndElement();
			}
			w.WriteEndElement();

			// cells by ordinal: column + row * columns; empty cells are left out
			w.WriteStartElement("CellData");
			for (int r = 0; r < keepRows.Count; r++)
				for (int c = 0; c < keepColumns.Count; c++)
				{
					object value = values[keepColumns[c], keepRows[r]];
					if (value == null) continue;
					string format = formats[keepColumns[c], keepRows[r]];
					w.WriteStartElement("Cell");
					w.WriteAttributeString("CellOrdinal", (c + r * keepColumns.Count).ToString(CultureInfo.InvariantCulture));
					w.WriteStartElement("Value");
					// Every value is sent as xsd:double, while Analysis Services types each cell
					// by its measure's data type.
					w.WriteAttributeString("type", XSI, "xsd:double");
					w.WriteString(XmlConvert.ToString((double)value));
					w.WriteEndElement();
					// FORMAT_STRING is applied as a .NET numeric format with the invariant
					// culture. Analysis Services reads its own format syntax instead, including
					// named formats such as Currency and Percent, and formats by the session's
					// locale.
					w.WriteElementString("FmtValue", string.IsNullOrEmpty(format) ? ((double)value).ToString(CultureInfo.InvariantCulture) : ((double)value).ToString(format, CultureInfo.InvariantCulture));
					if (!string.IsNullOrEmpty(format)) w.WriteElementString("FormatString", format);
					w.WriteEndElement();
				}
			w.WriteEndElement();
			w.WriteEndElement();
		}

		static readonly string[][] MemberFields = {
			new string[] { "UName", "MEMBER_UNIQUE_NAME" }, new string[] { "Caption", "MEMBER_CAPTION" },
			new string[] { "LName", "LEVEL_UNIQUE_NAME" }, new string[] { "LNum", "LEVEL_NUMBER" },
			new string[] { "DisplayInfo", "DISPLAY_INFO" } };

		static List<int> Keep(int count, bool[] used, bool nonEmpty)
		{
			List<int> keep = new List<int>();
			for (int i = 0; i < count; i++)
				if (used[i] || !nonEmpty) keep.Add(i);
			return keep;
		}

		/// DisplayInfo: the children count in the low word, 0x10000 when the next position holds a
		/// child of this member (drilled down), 0x20000 when the previous one has the same parent.
		static void WriteMember(XmlWriter w, Member m, Member previous, Member next)
		{
			int level = Math.Min(m.Level, m.Dim.Levels.Count - 1);
			int info = Math.Min(m.Children.Count, 0xFFFF);
			if (next != null && next.Parent == m) info |= 0x10000;
			if (previous != null && previous.Parent == m.Parent && m.Parent != null) info |= 0x20000;
			w.WriteStartElement("Member");
			w.WriteAttributeString("Hierarchy", m.Dim.UniqueName);
			w.WriteElementString("UName", m.UniqueName);
			w.WriteElementString("Caption", m.Name);
			w.WriteElementString("LName", m.Dim.Levels[level].UniqueName);
			w.WriteElementString("LNum", level.ToString(CultureInfo.InvariantCulture));
			w.WriteElementString("DisplayInfo", info.ToString(CultureInfo.InvariantCulture));
			w.WriteEndElement();
		}

		/// The fact rows under the cells the SELECT names (all of them when it names several), one
		/// column per level and per measure, at most MAXROWS.
		void DrillThrough(XmlWriter w)
		{
			if (!cube.DrillThrough) throw new XmlaException("Drillthrough is not enabled on the '" + cube.Name + "' cube.");
			List<List<Member[]>> axes = new List<List<Member[]>>();
			foreach (Expr axis in st.Axes)
				axes.Add(EvalSet(axis));
			List<List<Member>> slicer = SlicerGroups();

			List<List<int>> dims = new List<List<int>>();
			List<List<List<Member>>> filters = new List<List<List<Member>>>();
			int columns = axes.Count > 0 ? axes[0].Count : 1, rows = axes.Count > 1 ? axes[1].Count : 1;
			for (int c = 0; c < columns; c++)
				for (int r = 0; r < rows; r++)
				{
					string format;
					dims.Add(new List<int>());
					filters.Add(new List<List<Member>>());
					Filters(CellGroups(axes, slicer, c, r), dims[dims.Count - 1], filters[filters.Count - 1], out format);
				}

			List<string> names = new List<string>();
			List<string> types = new List<string>();
			for (int d = 1; d < cube.Dimensions.Count; d++)
				foreach (Level level in cube.Dimensions[d].Levels)
					if (level.Name != "(All)") { names.Add(level.UniqueName); types.Add("string"); }
			foreach (Measure measure in cube.MeasureList)
			{
				names.Add("[Measures]." + Quote(measure.Name));
				types.Add("double");
			}
			List<object[]> result = new List<object[]>();
			for (int i = 0; i < cube.FactKeys.Count && (st.MaxRows < 0 || result.Count < st.MaxRows); i++)
			{
				bool any = false;
				for (int c = 0; c < filters.Count && !any; c++)
					any = Matches(cube.FactKeys[i], dims[c], filters[c]);
				if (!any) continue;
				List<object> row = new List<object>();
				for (int d = 1; d < cube.Dimensions.Count; d++)
				{
					List<string> path = new List<string>();
					for (Member m = cube.FactKeys[i][d]; m != null && !m.IsAll; m = m.Parent) path.Insert(0, m.Name);
					row.AddRange(path.ToArray());
				}
				foreach (double v in cube.FactValues[i]) row.Add(v);
				result.Add(row.ToArray());
			}
			Rowset.Write(w, names.ToArray(), types.ToArray(), result);
		}

		#endregion
	}
}
