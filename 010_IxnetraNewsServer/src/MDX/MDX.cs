/*
 * Turns a report definition tree into the text of an MDX query. GetQueryString writes the clauses
 * in a fixed order: an optional WITH block of calculated members and sets, SELECT with the column
 * axis On 0 and an optional row axis On 1, FROM the cube, and an optional WHERE slicer. It hands
 * each subtree to a recursive renderer that picks its output by the node's runtime class name. The
 * two IncludeEmpty flags decide whether each axis gets a NON EMPTY prefix. Several dimensions on
 * one axis become nested Crossjoin calls, and member, aggregate and set names pass through
 * TextEncoding.Decode before being written.
 */
using System;
using System.Text;

namespace Ixnetra.News.Server.MDX
{
	public class MDX : Olap.IQueryGen
	{
		#region Private Fields

		private string extraSetup;
		public string ExtraSetup 
		{
			get { return extraSetup; }
			set { extraSetup = value; }
		}
		private bool _includeEmptyRows=false;
		private bool _includeEmptyColumns=false;
		#endregion Private Fields
		#region Constructor

		public MDX()
		{
		}

		public bool IncludeEmptyRows { get{ return _includeEmptyRows; } set { _includeEmptyRows=value;}}
		public bool IncludeEmptyColumns { get{ return _includeEmptyColumns; } set { _includeEmptyColumns=value;}}
		/// <summary>
		/// Reads true when either axis keeps empty tuples. Assigning sets both flags to the same
		/// value, so false puts NON EMPTY on both axes.
		/// </summary>
		public bool IncludeEmptyCells { get{ return _includeEmptyColumns||_includeEmptyRows; } set { _includeEmptyRows=_includeEmptyColumns=value;}}

		#endregion Constructor
		#region public methods
		/// <summary>
		/// CalculatedMembers, CalculatedSets, ColumnsAxis, FilterAxis and UniqueName are used
		/// without null checks, and only RowsAxis may be null, which gives a one-axis query.
		/// Example: one column dimension holding [Measures].[Count] on cube Sales, with nothing
		/// else, gives Select NON EMPTY { [Measures].[Count] } On 0 FROM [Sales] (newlines left out
		/// here).
		/// </summary>
		public string GetQueryString(News.Olap.ReportNodeRoot queryDef)
		{
			StringBuilder textContent=new StringBuilder();
			if(queryDef.CalculatedMembers.Children.Count>0)
			{
				// we do have calculated members inside the current report request
				textContent.Append("WITH \n");
				textContent.Append(RecurseNodesAndGetMDXString(queryDef.CalculatedMembers));
			}
			if(queryDef.CalculatedSets.Children.Count>0)
			{
				// we do have calculated sets inside the current report request
				if(textContent.Length==0)  textContent.Append("WITH \n");
				textContent.Append(RecurseNodesAndGetMDXString(queryDef.CalculatedSets));
			}
			textContent.Append("Select \n");
			if(!IncludeEmptyColumns)textContent.Append("NON EMPTY ");
			textContent.Append(RecurseNodesAndGetMDXString(queryDef.ColumnsAxis));
			textContent.Append("\nOn 0 ");
			if(queryDef.RowsAxis!=null)
			{
				textContent.Append(", ");
				if(!IncludeEmptyRows)textContent.Append("\nNON EMPTY ");
				textContent.Append(RecurseNodesAndGetMDXString(queryDef.RowsAxis));
				textContent.Append("\nOn 1 ");
			}
			textContent.Append("\nFROM ");
			// Only the first character is checked: Sales becomes [Sales], while [Sales] is written
			// unchanged.
			if(queryDef.UniqueName.StartsWith("[")) textContent.Append(queryDef.UniqueName); else textContent.Append("["+queryDef.UniqueName+"]");
			textContent.Append("\n");
			if(queryDef.FilterAxis.ChildrenArray.Count>0)
			{
				// we do have a filteraxis available
				textContent.Append("WHERE \n");
				textContent.Append(RecurseNodesAndGetMDXString(queryDef.FilterAxis));
			}
			return textContent.ToString();
		}

		#endregion public methods
		#region Private Methods

		private string RecurseNodesAndGetMDXString(News.Olap.ReportNode node)
		{
			return RecurseNodesAndGetMDXString(node, false);
		}
		/// <summary>
		/// Matches on GetType().Name, the short class name only, so a subclass of a listed type
		/// reaches the default branch and throws. suppressBrackets is read only by the dimension
		/// case and is not passed on to deeper calls.
		/// </summary>
		private string RecurseNodesAndGetMDXString(News.Olap.ReportNode node, bool suppressBrackets)
		{
			int i=0;
			System.Text.StringBuilder sb=new StringBuilder();
			switch(node.GetType().Name)
			{
				case "ReportNodeCalcMemberCollection":
					sb.Append("   ");
					foreach(Olap.ReportNode childnode in node.Children)
					{
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						sb.Append("\n");
					}
					sb.Append("   \n");
					break;

				// Example: aggregate [M].[Both] over members [R].[A] and [R].[B], with format
				// #,##0 and solve order 2, gives MEMBER [M].[Both] as 'AGGREGATE([R].[A],
				// [R].[B])', Format_String='#,##0', Solve_Order=2, using the names after decoding.
				case "ReporNodeAggregate":
					Olap.ReporNodeAggregate cmemberAggregate=node as Ixnetra.News.Olap.ReporNodeAggregate;
					sb.Append("MEMBER "); 
					sb.Append(Olap.Helper.TextEncoding.Decode(cmemberAggregate.UniqueName)); 
					sb.Append(" as 'AGGREGATE(");
					i=0;
					foreach(Olap.ReportNode childnode in cmemberAggregate.Children)
					{
						if(i>0) sb.Append(", ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						i++;
					}
					sb.Append(")'");
					// FormatString and SolveOrder must be non-null strings, and an empty one drops
					// its clause.
					if(cmemberAggregate.FormatString.Length>0)
					{
						sb.Append(", Format_String='");
						sb.Append(cmemberAggregate.FormatString);
						sb.Append("'");
					}
					if(cmemberAggregate.SolveOrder.Length>0)
					{
						sb.Append(", Solve_Order=");
						sb.Append(cmemberAggregate.SolveOrder);
					}
					break;

				case "ReporNodeDescendants":
					Olap.ReporNodeDescendants setdescendant=node as Ixnetra.News.Olap.ReporNodeDescendants;
					sb.Append("DESCENDANTS(");
					sb.Append(setdescendant.ParameterValues["member"]);
					sb.Append(")");
					break;
				case "ReportNodeCalcSetCollection":
					sb.Append("");
					foreach(Olap.ReportNode childnode in node.Children)
					{
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						sb.Append("\n");
					}
					sb.Append("");
					break;
				case "ReportNodeCalcSet":
					sb.Append("  SET "); 
					sb.Append(Olap.Helper.TextEncoding.Decode(node.UniqueName)); 
					sb.Append(" as  '{ ");
					i=0;
					foreach(Olap.ReportNode childnode in node.Children)
					{
						if(i>0) sb.Append(", ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						i++;
					}
					sb.Append(" }' ");

					break;
				// Each child except the last opens a Crossjoin and adds one closer, so children A,
				// B, C give Crossjoin( A , Crossjoin( B , C)). A single child is written bare, and
				// an empty axis yields an empty string.
				case "ReportNodeAxis":
					string closingTags="";
					Olap.ReportNodeAxis qAxis=node as Ixnetra.News.Olap.ReportNodeAxis;
					for(int n=0;n<qAxis.ChildrenArray.Count;n++)
					{
						Olap.ReportNode childnode=qAxis.ChildrenArray[n] as Olap.ReportNode;
						if(n>0) sb.Append(" , ");	
						if(n+1<qAxis.ChildrenArray.Count)
						{
							sb.Append(" Crossjoin( \n");
							closingTags=closingTags+")";
						}
						sb.Append(RecurseNodesAndGetMDXString(childnode));
					}
					sb.Append(closingTags);
					break;
				case "ReportNodeDimension":
					sb=new StringBuilder();
					// The braces are left off for filter-axis children, so their members sit
					// directly inside the slicer tuple.
					if(!suppressBrackets)sb.Append(" { ");
					i=0;
					foreach(Olap.ReportNode childnode in node.Children)
					{
						if(i>0) sb.Append(", ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						i++;
					}
					if(!suppressBrackets)sb.Append(" }");
					sb.Append(" \n");
					break;
				// A level node contributes no text.
				case "ReportNodeLevel":
					sb=new StringBuilder();
					break;
				case "ReportNodeMember":
					sb.Append(Olap.Helper.TextEncoding.Decode(node.UniqueName));
					break;

				case "ReportNodeChilds":
					sb.Append(node.Name);
					sb.Append(".children");
					break;
				// Dimensions holding [R].[A] and [P].[X] give ( [R].[A] , [P].[X] ) as the WHERE
				// tuple, with a newline after each dimension.
				case "ReportNodeFilterAxis":
					sb=new StringBuilder();
					sb.Append(" ( ");
					i=0;
					foreach(Olap.ReportNode childnode in ((Olap.ReportNodeFilterAxis)node).ChildrenArray)
					{
						if(i>0) sb.Append(", ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode,true));
						i++;
					}
					sb.Append(" ) \n");
					break;
				// The node's full type name goes in as the exception's parameter name.
				default:
					throw new System.ArgumentException("Type Mismatch. Unknown node type.",node.GetType().FullName);
			}
			return sb.ToString();
		}

		#endregion Private Methods
	}
}
