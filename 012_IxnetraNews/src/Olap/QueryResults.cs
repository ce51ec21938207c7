#region Using...

using System;
using System.Collections;
using System.Globalization;
using System.Text;
using System.Xml;

#endregion

namespace Ixnetra.News.Olap
{
	/// <summary>
	/// What the server sends back for one query: either the result in plain form (rows, columns,
	/// filters, cells, as LightCellSet(string[]) reads it) or, for header-only requests, the row
	/// and column headers with their sort values.
	/// </summary>
	[Serializable]
	public class QueryResults
	{
		private string[] plain;
		private ArrayList rowHeaders;
		private ArrayList colHeaders;
		private ArrayList rowSortValues;
		private ArrayList colSortValues;

		public QueryResults(string[] plain)
		{
			this.plain = plain;
		}

		/// <summary>
		/// Reads an XMLA MDDataSet reply and keeps it in plain form.
		/// </summary>
		public QueryResults(XmlReader reader) : this(ToPlain(new LightCellSet(new CellSet(reader))))
		{
		}

		public QueryResults(ArrayList rowHeaders, ArrayList colHeaders, ArrayList rowSortValues, ArrayList colSortValues)
		{
			this.rowHeaders = rowHeaders;
			this.colHeaders = colHeaders;
			this.rowSortValues = rowSortValues;
			this.colSortValues = colSortValues;
		}

		/// <summary>
		/// Null for a header-only result.
		/// </summary>
		public LightCellSet GetCellSet()
		{
			if (plain == null)
				return null;
			return new LightCellSet(plain);
		}

		public void GetHeaders(out ArrayList rowHeaders, out ArrayList colHeaders, out ArrayList rowSortValues, out ArrayList colSortValues)
		{
			rowHeaders = this.rowHeaders;
			colHeaders = this.colHeaders;
			rowSortValues = this.rowSortValues;
			colSortValues = this.colSortValues;
		}

		/// <summary>
		/// [0] rows, [1] columns, [2] filters: tuples split by CR, members by TAB. [3] one
		/// "index TAB value" line per non-empty cell, index = row * column count + column.
		/// </summary>
		private static string[] ToPlain(LightCellSet cs)
		{
			LightAxis rows = cs.Axes.Length > 1 ? cs.Axes[1] : null;
			LightAxis cols = cs.Axes[0];
			int rowCount = rows == null ? 1 : rows.PositionsCount;
			StringBuilder data = new StringBuilder();
			for (int y = 0; y < rowCount; y++)
				for (int x = 0; x < cols.PositionsCount; x++)
				{
					object value = cs[x, y];
					if (value == null)
						continue;
					if (data.Length > 0)
						data.Append('\r');
					data.Append(y * cols.PositionsCount + x).Append('\t').Append(Convert.ToString(value, CultureInfo.InvariantCulture));
				}
			return new string[] { AxisToPlain(rows), AxisToPlain(cols), AxisToPlain(cs.FilterAxis), data.ToString() };
		}

		private static string AxisToPlain(LightAxis axis)
		{
			if (axis == null)
				return "";
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i < axis.PositionsCount; i++)
			{
				if (i > 0)
					sb.Append('\r');
				IList tuple = axis.Positions(i);
				for (int j = 0; j < tuple.Count; j++)
				{
					if (j > 0)
						sb.Append('\t');
					sb.Append(tuple[j]);
				}
			}
			return sb.ToString();
		}
	}
}
