namespace Ixnetra.News.UI
{
	using System;
	using System.IO;

	[Serializable]
	public class CellToExport
	{
		public bool IsDataCell = true;
		public bool IsVisible = true;
		public bool IsNumeric = true;
		public bool IsHeader = false;
		/// <summary>
		/// The String representation of the cell's content. 
		/// Comma-separators on non-header cells are returned as Dot-separators
		/// </summary>
		public string Value
		{
			// Non-header values always come out with dots, whatever separator they were stored
			// with.
			get {return (IsHeader)? _value : _value.Replace(",","."); }
			set {_value = value; }
		}
		/// <summary>
		/// How many decimals to show for numeric fields.
		/// </summary>
		public byte Decimals
		{
			get { return _decimals;	}
			set
			{
				if (value < 0)
					throw new Exception("Decimals must be greater than zero.");
				_decimals = value;
			}
		}
		/// <summary>
		/// The number of columns that this cell will span, 
		/// if negative the cell is written as ""
		/// </summary>
		public int ColSpan = 1;
		/// <summary>
		/// The number of rows that this cell will span, 
		/// if negative the cell is written as ""
		/// </summary>
		public int RowSpan = 1;

		private string _value = "";
		private byte _decimals = 2;

		public static void CellArrayToFile(string filename, CellToExport[][] celdas, bool Append, string TableName, bool UseLocalDelimiter)
		{
			using (StreamWriter sw = new StreamWriter(filename, Append))
			{
				// Formats 1.5 in the current culture. If it gives "1,5", dots in data cells are
				// turned back into commas.
				bool comma = UseLocalDelimiter && ((1.5).ToString().Substring(1,1) == ",");

				sw.Write(TableName);
				sw.Write("\r\n");
				sw.Write("\r\n");

				for (int i = 0; i < celdas.Length; i++)
				{
					for (int j = 0; j < celdas[i].Length; j++)
					{
						if (celdas[i][j] != null)
						{

							string csv = celdas[i][j].Value;
							if (!celdas[i][j].IsHeader && comma)
								csv = csv.Replace(".",",");

							// A cell with a negative span writes nothing, but its tab is still
							// written, so later columns keep their positions. Null cells behave
							// the same way.
							if (celdas[i][j].ColSpan >= 0 && celdas[i][j].RowSpan >= 0)
								sw.Write(csv);
							else
								sw.Write("");
						}

						// Every cell is followed by a tab, including the last one in the row.
						sw.Write("\t");
					}
					sw.Write("\r\n");
				}

				sw.Write("\r\n");
				sw.Write("\r\n");
			}
		}
	}

}
