/*
 * Turns a report definition tree into the text of an MDX query, writing names exactly as stored in
 * the nodes. GetQueryString lays out an optional WITH block of calculated members and sets, SELECT
 * with the column axis On 0 and an optional row axis On 1, FROM the cube, and an optional WHERE
 * slicer. The column and row axes go through AxisMDXString, which wraps a multi-dimension axis in
 * one Crossjoin around the comma-joined list the recursive renderer produces. The slicer goes
 * straight to that renderer, which chooses its text by the node's runtime class name, while the
 * IncludeEmpty flags decide which axes get NON EMPTY.
 */
using System;
using System.Text;

namespace Ixnetra.News.Server.MDXCompression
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
		public bool FilterRows=true;
		#endregion Private Fields
		#region Constructor

		public MDX()
		{
		}

		public bool IncludeEmptyRows { get{ return _includeEmptyRows; } set { _includeEmptyRows=value;}}
		public bool IncludeEmptyColumns { get{ return _includeEmptyColumns; } set { _includeEmptyColumns=value;}}
		/// <summary>
		/// Reads true when either axis keeps empty tuples. Assigning sets both flags at once, so
		/// false prefixes both axes with NON EMPTY.
		/// </summary>
		public bool IncludeEmptyCells { get{ return _includeEmptyColumns||_includeEmptyRows; } set { _includeEmptyRows=_includeEmptyColumns=value;}}

		#endregion Constructor
		#region public methods
		/// <summary>
		/// Same sections as MDX. The axis items come out as a flat list here, so an axis with
		/// more than one item is handed to a single Crossjoin of all of them.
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
			textContent.Append(AxisMDXString(queryDef.ColumnsAxis));
			textContent.Append("\nOn 0 ");
			// RowsAxis is the only part of queryDef tested for null, and leaving it out gives a
			// one-axis query. CalculatedMembers, CalculatedSets, ColumnsAxis, FilterAxis and
			// UniqueName are dereferenced directly.
			if(queryDef.RowsAxis!=null)
			{
				textContent.Append(", ");
				if(!IncludeEmptyRows)textContent.Append("\nNON EMPTY ");
				textContent.Append(AxisMDXString(queryDef.RowsAxis));
				textContent.Append("\nOn 1 ");
			}
			textContent.Append("\nFROM ");
			// Only the first character is checked: Sales becomes [Sales], while [Sales] is kept as
			// it is.
			if(queryDef.UniqueName.StartsWith("[")) textContent.Append(queryDef.UniqueName); else textContent.Append("["+queryDef.UniqueName+"]");
			textContent.Append("\n");
			// An empty filter axis adds no WHERE clause at all.
			if(queryDef.FilterAxis.ChildrenArray.Count>0)
			{
				// we do have a filteraxis available
				textContent.Append("WHERE \n");
				textContent.Append(RecurseNodesAndGetMDXString(queryDef.FilterAxis));
			}
			return textContent.ToString();
		}

		/// <summary>
		/// Example: dimensions A, B and C on one axis give Crossjoin( A , B , C). A single
		/// dimension is written bare, and an empty axis yields an empty string.
		/// </summary>
		private string AxisMDXString(Olap.ReportNodeAxis axis)
		{
			if(axis.ChildrenArray.Count>1)
				return " Crossjoin( \n"+RecurseNodesAndGetMDXString(axis)+")";
			return RecurseNodesAndGetMDXString(axis);
		}

		#endregion public methods
		#region Private Methods

		private string RecurseNodesAndGetMDXString(News.Olap.ReportNode node)
		{
			return RecurseNodesAndGetMDXString(node, false);
		}
		/// <summary>
		/// Dispatch compares GetType().Name, the short class name, so subclasses of these types
		/// fall to the default branch and throw. suppressBrackets matters only in the dimension
		/// case and is not forwarded to that node's children.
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

				// Example: aggregate [M].[Both] over [R].[A] and [R].[B], with format #,##0 and
				// solve order 2, gives MEMBER [M].[Both] as 'AGGREGATE([R].[A], [R].[B])',
				// Format_String='#,##0', Solve_Order=2.
				case "ReporNodeAggregate":
					Olap.ReporNodeAggregate cmemberAggregate=node as Ixnetra.News.Olap.ReporNodeAggregate;
					sb.Append("MEMBER "); 
					sb.Append(cmemberAggregate.UniqueName); 
					sb.Append(" as 'AGGREGATE(");
					i=0;
					foreach(Olap.ReportNode childnode in cmemberAggregate.Children)
					{
						if(i>0) sb.Append(", ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode));
						i++;
					}
					sb.Append(")'");
					// FormatString and SolveOrder must be non-null strings, and an empty value
					// leaves its clause out.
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
					sb.Append(node.UniqueName); 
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
				// Children are only joined with " , " here, and closingTags stays empty. For the
				// column and row axes, the Crossjoin wrapper comes from AxisMDXString.
				case "ReportNodeAxis":
					string closingTags="";
					Olap.ReportNodeAxis qAxis=node as Ixnetra.News.Olap.ReportNodeAxis;
					for(int n=0;n<qAxis.ChildrenArray.Count;n++)
					{
						Olap.ReportNode childnode=qAxis.ChildrenArray[n] as Olap.ReportNode;
						if(n>0) sb.Append(" , ");	
						sb.Append(RecurseNodesAndGetMDXString(childnode));
					}
					sb.Append(closingTags);
					break;
				case "ReportNodeDimension":
					sb=new StringBuilder();
					// Braces are skipped for filter-axis children, so their members sit bare
					// inside the WHERE tuple.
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
				// A level node produces no text.
				case "ReportNodeLevel":
					sb=new StringBuilder();
					break;
				case "ReportNodeMember":
					sb.Append(node.UniqueName);
					break;

				case "ReportNodeChilds":
					sb.Append(node.Name);
					sb.Append(".children");
					break;
				// Dimensions holding [R].[A] and [P].[X] give ( [R].[A] , [P].[X] ), with a
				// newline after each dimension.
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
				default:
					// The node's full type name is passed as the exception's parameter name.
					throw new System.ArgumentException("Type Mismatch. Unknown node type.",node.GetType().FullName);
			}
			return sb.ToString();
		}

		#endregion Private Methods
	}
}
