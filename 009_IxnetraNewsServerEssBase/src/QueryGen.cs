/*
 * Builds a text report script from a ReportNodeRoot query definition. GetQueryString writes a
 * fixed setup header and picks one of two option strings from the IncludeEmptyRows flag. It then
 * emits PAGE, COLUMN and ROW sections, in that order, for each axis that has children. Each
 * section lists the axis's direct children via GetChildList, then its members via
 * RecurseNodesAndGetQueryString, which walks the node tree and quotes member names. The
 * include-empty flags are the state a caller sets before generating.
 */
using System;
using System.Text;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.Server.EssBase
{
	public class QueryGen : IQueryGen
	{
		#region Using the Query Generator

		/// <summary>
		/// Same options as extraSetupEmpty plus {SUPMISSINGROWS}; used when empty rows are
		/// excluded.
		/// </summary>
		private const string extraSetupNonEmpty = "{ ROWREPEAT } {OUTMBRNAMES} {DECIMAL 4} {BLOCKHEADERS} {SUPBRACKETS} {SUPCOMMAS} {MISSINGTEXT \"NULL\"}  {SUPMISSINGROWS} <SINGLECOLUMN\n\n";
		private const string extraSetupEmpty = "{ ROWREPEAT } {OUTMBRNAMES} {DECIMAL 4} {BLOCKHEADERS} {SUPBRACKETS} {SUPCOMMAS} {MISSINGTEXT \"NULL\"} <SINGLECOLUMN\n\n";
		private string extraSetup;
		private bool includeEmpty = true;

		public QueryGen()
		{
		}

		public string GetQueryString(ReportNodeRoot queryDef)
		{
			StringBuilder queryString = new StringBuilder();

			queryString.Append("// FROM:" + queryDef.UniqueName + "\n\n");
			queryString.Append("<SETUP { TabDelimit } { IndentGen 1 } <ACCON <SYM <QUOTE <END\n");

			// Only the row flag is read here, so IncludeEmptyCells changes the output only through
			// the row flag it sets.
			if (this._includeEmptyRows)
				queryString.Append(extraSetupEmpty);
			else
				queryString.Append(extraSetupNonEmpty);

			if (queryDef.FilterAxis.ChildrenArray.Count > 0)
			{
				queryString.Append("<PAGE(");
				queryString.Append(this.GetChildList(queryDef.FilterAxis));
				queryString.Append(")\n");
				queryString.Append(this.RecurseNodesAndGetQueryString(queryDef.FilterAxis));
				queryString.Append("\n");
			}
			if (queryDef.ColumnsAxis.ChildrenArray.Count > 0)
			{
				queryString.Append("<COLUMN(");
				queryString.Append(this.GetChildList(queryDef.ColumnsAxis));
				queryString.Append(")\n");
				queryString.Append(this.RecurseNodesAndGetQueryString(queryDef.ColumnsAxis));
				queryString.Append("\n");
			}
			// When RowsAxis is null the ROW section is skipped, and likewise when it has no
			// children.
			if ((queryDef.RowsAxis != null) && (queryDef.RowsAxis.ChildrenArray.Count > 0))
			{
				queryString.Append("<ROW(");
				queryString.Append(this.GetChildList(queryDef.RowsAxis));
				queryString.Append(")\n");
				queryString.Append(this.RecurseNodesAndGetQueryString(queryDef.RowsAxis));
				queryString.Append("\n");
			}
			queryString.Append("\n\n");
			// The "!" line closes the report body after all sections.
			queryString.Append("!\n\n");
			queryString.Append("// End of Report\n");

			return queryString.ToString();
		}

		private bool _includeEmptyRows = false;

		public bool IncludeEmptyRows
		{
			get { return this._includeEmptyRows; }
			set { this._includeEmptyRows = value; }
		}

		private bool _includeEmptyColumns = false;

		public bool IncludeEmptyColumns
		{
			get { return this._includeEmptyColumns; }
			set { this._includeEmptyColumns = value; }
		}

		/// <summary>
		/// Reads true if either flag is set; writing sets both flags to the same value.
		/// </summary>
		public bool IncludeEmptyCells
		{
			get { return (this._includeEmptyColumns || this._includeEmptyRows); }
			set { this._includeEmptyRows = this._includeEmptyColumns = value; }
		}

		public string ExtraSetup
		{
			get { return this.extraSetup; }
			set { this.extraSetup = value; }
		}


		/// <summary>
		/// Dispatches on the runtime type's simple name, so a subclass with its own name falls into
		/// the default case and throws. Calculated members, calculated sets and levels yield
		/// nothing; axes and dimensions join their children's output with commas; members yield
		/// their quoted name.
		/// </summary>
		private string RecurseNodesAndGetQueryString(ReportNode node)
		{
			int cont = 0;
			StringBuilder queryString = new StringBuilder();

			switch (node.GetType().Name)
			{
				case "ReportNodeCalcMemberCollection":
				case "ReportNodeCalcMember":
				case "ReportNodeCalcSetCollection":
				case "ReportNodeCalcSet":
					break;
				case "ReportNodeAxis":
					foreach (ReportNode childNode in (node as ReportNodeAxis).ChildrenArray)
					{
						queryString.Append(this.RecurseNodesAndGetQueryString(childNode));
						// The comma goes only between children, so three children give a,b,c with
						// no trailing comma.
						if (cont < (node as ReportNodeAxis).ChildrenArray.Count - 1) queryString.Append(",");
						cont++;
					}
					break;
				case "ReportNodeDimension":
					if (node.Children.Count == 0) break;
					cont = 0;
					foreach (ReportNode childNode in node.Children)
					{
						queryString.Append(this.RecurseNodesAndGetQueryString(childNode));
						if (cont < node.Children.Count - 1) queryString.Append(",");
						cont++;
					}
					break;
				case "ReportNodeLevel":
					break;
				case "ReportNodeMember":
					queryString.Append("\"");
					// Brackets are stripped before decoding, so the quoted text never carries the
					// outer brackets.
					queryString.Append(TextEncoding.Decode(SacarCorchetes(Convert.ToString(node.UniqueName))));
					queryString.Append("\"");
					break;
				case "ReportNodeFilterAxis":
					cont = 0;
					foreach (ReportNode child in (node as ReportNodeFilterAxis).ChildrenArray)
					{
						queryString.Append(this.RecurseNodesAndGetQueryString(child));
						if (cont < (node as ReportNodeFilterAxis).ChildrenArray.Count - 1) queryString.Append(",");
						cont++;
					}
					break;
				default:
					throw new ArgumentException("Type Mismatch. Unknown node type.", node.GetType().FullName);
			}

			return queryString.ToString();
		}

		/// <summary>
		/// Returns the quoted, decoded unique names of an axis's direct children joined by commas.
		/// For example, two children Year and Market give "Year","Market", and no children give an
		/// empty string.
		/// </summary>
		private string GetChildList(ReportNode node)
		{
			StringBuilder childList = new StringBuilder();

			System.Collections.ArrayList children;

			if (node is ReportNodeAxis)
			{ 
				children = (node as ReportNodeAxis).ChildrenArray; 
			}
			else
			{
				// Any node that is not a ReportNodeAxis is taken to be a ReportNodeFilterAxis.
				children = (node as ReportNodeFilterAxis).ChildrenArray;
			}
				
			foreach (ReportNode childNode in children)
			{
				childList.Append("\"");
				childList.Append(TextEncoding.Decode(childNode.UniqueName));				
				childList.Append("\",");
			}
			// Trims the comma left after the last name; skipped when there were no children.
			if (childList.Length > 0) childList.Length = childList.Length - 1;

			string r = childList.ToString();
			return r; 
		}

		private string SacarCorchetes(string memberId)
		{
			// Only the leading "[" is checked; then both the first and last characters are
			// dropped, so "[Jan]" returns "Jan".
			if (memberId.StartsWith("[")) return memberId.Substring(1, memberId.Length - 2);
			else return memberId;

		}
		#endregion
	}
}
