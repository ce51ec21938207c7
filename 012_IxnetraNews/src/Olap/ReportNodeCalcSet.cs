using System;

namespace Ixnetra.News.Olap
{
	///<Summary>
	/// NameSet (Member Group) element
	///</Summary>
	[Serializable]
	public class ReportNodeCalcSet: ReportNode
	{
		#region Constructors
		
		///<Summary>Default constructor</Summary>
		public ReportNodeCalcSet()
		{
		}
		#endregion

		#region Abstract methods

		///<Summary>It's a sub-query</Summary>
		public override NodeType NodeType
		{
			get
			{
				// Treated as a branch.
				return NodeType.NodeTypeBranch;
			}
		}
		///<Summary>Default behaviour</Summary>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			// Returning true ends the parent's drill search here without visiting children.
			return true;
		}
		#endregion
	}
}
