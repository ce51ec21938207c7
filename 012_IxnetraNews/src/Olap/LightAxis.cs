/*
 * Reads an OLAP cell set, or a plain-text copy of one, so that axis positions and cell values come
 * out the same way from either source. LightAxis either reads members from a live Axis, encoding
 * each one with TextEncoding, or splits a string into tuples. LightCellSet builds column, row and
 * filter axes from one source or the other and answers cell lookups from it.
 */
namespace Ixnetra.News.Olap
{
	using System;
	using Ixnetra.News.Olap.Helper;
	using System.Collections;

	public sealed class LightAxis
	{
		public string Name;
		private Axis _Axe;
		public string[][] Tuplas;
		private string _tuplas;

		public LightAxis(string name, Axis Axe) 
		{
			_Axe = Axe;
			Name = name;
		}
	
		public IList Positions(int n)
		{
			if (_Axe != null)
				return MembersToEncodedTupla(_Axe.Positions[n].Members);
			else
				return Tuplas[n];
		}

		private string[] MembersToEncodedTupla(MemberCollection members)
		{
			string[] retour = new string[members.Count];
			for (int i = 0; i < members.Count; i++)
				retour[i] = TextEncoding.Encode(members[i].ToString());
			return retour;
		}

		public LightAxis(string name, string tuplas)
		{
			_Axe = null;
			_tuplas = tuplas;
			Name = name;
			if (tuplas == null || tuplas=="")
				Tuplas = new string[0][];
			else 
			{
				// Rows are split on carriage return and members on tab, so "a\tb\rc" gives
				// [["a","b"],["c"]].
				string[] z = tuplas.Split((char)13);
				Tuplas = new string[z.Length][];
				for (int i=0; i<z.Length; i++)
					Tuplas[i] = z[i].Split((char)9);
			}
		}

		public int PositionsCount
		{
			get
			{
				if (_Axe == null)
					return Tuplas.Length;
				else
					return _Axe.Positions.Count;
			}
		}

		/// <summary>
		/// Only string-built axes keep their source text; an axis built from a live Axis gives "".
		/// </summary>
		public string ToPlain()
		{
			if (_tuplas != null)
				return _tuplas;
			else
				return "";
		}
	}

	public sealed class LightCellSet
	{
		CellSet cs;
		
		bool ContainsCellSet = false; 

		public LightAxis[] Axes;


		public LightAxis FilterAxis;

		SortedList dataArray; 

        public LightCellSet(CellSet Cs) 
		{
			ContainsCellSet = true;
			cs = Cs;
			if (cs.Axes.Count > 1) 
			{
				Axes = new LightAxis[2];
				Axes[1] = new LightAxis("ROWS",cs.Axes[1]);
			}
			else 
				Axes = new LightAxis[1];
			Axes[0] = new LightAxis("COLUMNS",cs.Axes[0]);
			FilterAxis = new LightAxis("FILTERS",cs.FilterAxis);
		}

		public LightCellSet(string[] Plain)
		{
			ContainsCellSet = false;
			Axes = new LightAxis[2];
			// Plain[0] holds rows, Plain[1] columns, Plain[2] filters and the optional Plain[3]
			// the cell data.
			Axes[0] = new LightAxis("COLUMNS",Plain[1]);
			Axes[1] = new LightAxis("ROWS",Plain[0]);
			FilterAxis = new LightAxis("FILTERS",Plain[2]);
			if (Plain.Length > 3 && Plain[3] != null && Plain[3] != "")
			{
				string[] z = Plain[3].Split((char)13); 
				dataArray = new SortedList(z.Length); 
				for (int i=0; i<z.Length; i++) 
				{
					string[] t = z[i].Split((char)9);
					// Each data line is "index<tab>value"; a repeated index makes SortedList.Add
					// throw.
					dataArray.Add(int.Parse(t[0]),t[1]);
				}
			}
		}

		public object this[int x, int y] 
		{ 
			get 
			{
				// Plain data is keyed row-major: with 3 columns, cell (1,2) has key 2*3+1 = 7, and
				// a key that is absent yields null.
				if (ContainsCellSet)
				{
					Cell retour = cs.Cells[x,y]; 
					// An empty string is reported as null, the same as a missing cell.
					if (retour == null || retour.Value==null || (retour.Value is string && (string)retour.Value == ""))
						return null;
					else
						return retour.Value;
				}
				else 
					if (dataArray == null || dataArray.Count==0)
						return null;
					else 
						return dataArray[y*Axes[0].PositionsCount + x];
			}
		}
    }

	public class ResultsetFormatter
	{
		internal static string xsdNamespace = "http://www.w3.org/2001/XMLSchema";

		internal static string schemaElement = "schema";

        public ResultsetFormatter()
		{
		}

	}
}
