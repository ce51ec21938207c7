using System;

namespace Ixnetra.News.Olap
{
	/// <Summary>
	///This node must be added to the Report definition
	///When added, we're requesting to Drill Down on this Child,
	///So we must retrieve all members after the Parent of this child.
	///</Summary>
	[Serializable]
	public class ReportNodeChilds: ReportNode
	{
		#region Constructors

		///<Summary>Default constructor</Summary>
		public ReportNodeChilds()
		{
		}
		
		#endregion

		#region Abstract methods

		///<Summary>Node is a leaf</Summary>
		public override NodeType NodeType
		{
			get
			{
				// A drill marker only. The owning ReportNodeDimension adds and removes it.
				return NodeType.NodeTypeLeaf;
			}
		}
		///<Summary>We can't drill</Summary>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			// Returning false lets the parent go on to its next child.
			return false;
		}
		
		#endregion

	}
}
