/*
 * Turns a query result into a DataSet holding one table, "QueryResults", of invariant-culture
 * strings, shaped by how many axes the result has. With no axes it holds one cell. With one axis
 * it holds one caption/value row per position. With two axes it is a grid: axis 0 gives the
 * columns and axis 1 gives the rows. Any exception, including a null argument, yields null instead
 * of a thrown error.
 */
using System;
using System.Data;
using System.Globalization;

namespace Ixnetra.News.Olap
{
	///<Summary>Static class that simplifies the results for render purposes</Summary>
	public class RenderHelper
	{
		///<Summary>DataSet from query results</Summary>
		public static DataSet CellSetToDataSet(CellSet queryResult)
		{
			try
			{
				// A result with more than two axes throws here, and the catch below turns that
				// into a null return.
				if(queryResult.Axes.Count > 2) 
					throw new System.Exception("Queries returning more than three axes are not supported");
				
				DataSet ds = new DataSet();
				DataTable dt = new DataTable("QueryResults");
				dt.Locale = ds.Locale = CultureInfo.InvariantCulture;
				
				if(queryResult.Axes.Count == 0)
				{
					dt.Columns.Add(" ");
					
					DataRow dr = dt.NewRow();
					// With no axes the result is a single scalar at index 0, placed in a
					// one-column, one-row table.
					Cell c = queryResult[0];
					dr[0] = c.FormattedValue.ToString(CultureInfo.InvariantCulture);
					
					dt.Rows.Add(dr);
				}
				else if(queryResult.Axes.Count == 1)
				{
					dt.Columns.Add(" ");
					dt.Columns.Add("Results");
					for(int x = 0 ; x < queryResult.Axes[0].Positions.Count ; x++)
					{
						DataRow dr = dt.NewRow();
						Cell c = queryResult[x];
						// Only the first member of each position's tuple supplies the caption, so
						// further members of a multi-member tuple do not appear.
						dr[0] = ((Member)queryResult.Axes[0].Positions[x].Members[0]).Caption;
						// A null formatted value is written as an empty string, not DBNull.
						if(c.FormattedValue == null)
							dr[1] = "";
						else
							dr[1] = c.FormattedValue.ToString(CultureInfo.InvariantCulture);
						dt.Rows.Add(dr);
					}
				}
				else
				{
					dt.Columns.Add(" ");
					// Column 0 is kept for row captions, so the captions are added from index 1.
					// Example: 3 column positions and 2 row positions give 4 columns and 2 rows,
					// and Cells[2,1] lands in row 1, column 3.
					for(int x = 0 ; x < queryResult.Axes[0].Positions.Count ; x++)
						dt.Columns.Add(((Member)queryResult.Axes[0].Positions[x].Members[0]).Caption);

					for(int y = 0 ; y < queryResult.Axes[1].Positions.Count ; y++)
					{
						DataRow row = dt.NewRow();
						row[0] = ((Member)queryResult.Axes[1].Positions[y].Members[0]).Caption;
				
						for(int x = 0 ; x < queryResult.Axes[0].Positions.Count ; x++)
						{
							Cell c = queryResult.Cells[x,y];
							if(c.FormattedValue == null)
								row[x + 1] = "";
							else
								row[x + 1] = c.FormattedValue.ToString(CultureInfo.InvariantCulture);
						}
						dt.Rows.Add(row);
					}
				}

				ds.Tables.Add(dt);
				return ds;
			}
			catch
			{
				// Every failure ends here as null, so callers must check for null.
				return null;
			}
		}

		///<Summary>Constructor</Summary>
		public RenderHelper(){}
	}
}
