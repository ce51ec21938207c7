using System;

namespace Ixnetra.News.Olap
{
	///<Summary>
	/// Simple class that generates a common node for all Report Calculated sets
	/// This must be a part of the Root node
	///</Summary>
	[Serializable]
	public class ReportNodeCalcSetCollection: ReportNode
	{
		#region Constructors
		///<Summary>Default constructor</Summary>
		public ReportNodeCalcSetCollection()
		{
			// A fixed key allows at most one such node in a ChildNodes collection.
			UniqueName = "calcsetcol";
		}
		#endregion

		#region Abstract methods

		///<Summary>This is a branch node</Summary>
		public override NodeType NodeType
		{
			get
			{
				return NodeType.NodeTypeBranch;
			}
		}

		///<Summary>Default behaviour</Summary>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			// Returning true ends the parent's drill search here without visiting the calculated
			// sets.
			return true;
		}
		#endregion
	}
}
