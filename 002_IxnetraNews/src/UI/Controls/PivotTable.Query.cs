using System;
using System.Collections;
using System.Drawing;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper.Functions;

namespace Ixnetra.News.UI.Controls
{
	public partial class PivotTable
	{
		/// <summary>
		/// Builds the query for a range of the table: one query per cube, each with the members of
		/// the column, row and filter dimensions the range needs, plus the queries that solve the
		/// calculated members referenced by the selection. rRange counts columns in X and rows in
		/// Y. For headers the range is in formal positions (every combination of the selected
		/// members), for content in the positions of the axes' tuples. rReal returns the part of
		/// the range the query covers, columns and rows up to Right and Bottom exclusive. Returns
		/// null (rReal empty) when there is nothing to ask: no cube, an axis without dimensions,
		/// or a dimension without members.
		/// </summary>
		private Query BuildQuery(Rectangle rRange, bool Headers, out Rectangle rReal)
		{
			rReal = Rectangle.Empty;
			if (OlapCubeCount == 0 || ColumnDimensionSelections.Count == 0 || RowDimensionSelections.Count == 0)
				return null;

			int mask = GetCurrentMask();
			ReportDef[] report = new ReportDef[OlapCubeCount];
			ReportNodeRoot[] query = new ReportNodeRoot[OlapCubeCount];
			for (int i = 0; i < OlapCubeCount; i++)
			{
				report[i] = new ReportDef();
				report[i].QueryDef.UniqueName = ((OlapCube)OlapCube[i]).CubeName;
				query[i] = report[i].QueryDef;
			}

			int colFrom, colTo, rowFrom, rowTo, filterFrom, filterTo;
			if (Headers)
			{
				if (AddDimensionSelectionCollectionToAxis(query, AxisType.COLUMNS, ColumnDimensionSelections,
						rRange.Left, rRange.Right, mask, out colFrom, out colTo) == 0)
					return null;
				if (AddDimensionSelectionCollectionToAxis(query, AxisType.ROWS, RowDimensionSelections,
						rRange.Top, rRange.Bottom, mask, out rowFrom, out rowTo) == 0)
					return null;
				rReal = Rectangle.FromLTRB(colFrom, rowFrom, colTo, rowTo);
			}
			else
			{
				if (AddDimensionSelectionCollectionToAxisFromTupleManager(query, PivotAxes[A_COLUMNS], ColumnDimensionSelections,
						rRange.Left, rRange.Right - 1, mask, out colFrom, out colTo) == 0)
					return null;
				if (AddDimensionSelectionCollectionToAxisFromTupleManager(query, PivotAxes[A_ROWS], RowDimensionSelections,
						rRange.Top, rRange.Bottom - 1, mask, out rowFrom, out rowTo) == 0)
					return null;
				rReal = Rectangle.FromLTRB(colFrom, rowFrom, colTo + 1, rowTo + 1);
			}

			// Filters take the first selected member of each filter dimension.
			AddDimensionSelectionCollectionToAxis(query, AxisType.FILTERS, FilterDimensionSelections,
				0, 1, mask, out filterFrom, out filterTo);

			// The calculated queries are copied from the full queries, before those that lack
			// members (an axis of calculated members only) are dropped.
			ReportDef[] reportCalculated = new ReportDef[OlapCubeCount];
			int calculatedMembersFound;
			AddCalculatedQueries(reportCalculated, report, mask, out calculatedMembersFound);
			RemoveQueriesWithDimensionsWithNoMembers(report);

			object[] multipleExecuteParams = new object[OlapCubeCount];
			for (int i = 0; i < OlapCubeCount; i++)
			{
				if (report[i] == null && reportCalculated[i] == null)
					continue;
				multipleExecuteParams[i] = new object[] {
					OlapCube[i],
					report[i] == null ? null : report[i].QueryDef,
					reportCalculated[i] == null ? null : reportCalculated[i].QueryDef };
			}

			CalculusStruct calculus = calculatedMembersFound > 0 ? CreateCalculusStruct() : null;
			return new Query(multipleExecuteParams, calculus);
		}
	}
}
