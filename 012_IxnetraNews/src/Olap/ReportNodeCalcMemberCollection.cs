using System;

namespace Ixnetra.News.Olap
{
	///<Summary>
	/// Simple class that generates a common node for all Report Calculated members
	/// This must be a part of the Root node
	///</Summary>
	[Serializable]
	public class ReportNodeCalcMemberCollection: ReportNode
	{	
		#region Constructors
		///<Summary> Default constructor </Summary>
		public ReportNodeCalcMemberCollection()
		{
			// A fixed key allows at most one such node in a ChildNodes collection.
			UniqueName = "calcmembercol";
		}
		#endregion

		#region Abstract methods

		///<Summary> It's a branch node </Summary>
		public override NodeType NodeType
		{
			get
			{
				return NodeType.NodeTypeBranch;
			}
		}
		//Do nothing
		///<Summary> Drilling on this node is not allowed </Summary>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			// Returning true ends the parent's drill search here without visiting the calculated
			// members.
			return true;
		}
		#endregion

	}
}
