using System;
using System.Collections;

namespace Ixnetra.News.Olap
{
	///<Summary>
	/// Axis (0..N) element, this can be a field used as a row or column in report, 
	/// or each axis can represent a group of fields (dimension) for creating more 
	/// elaborated pivot tables.
	///</Summary>
	[Serializable]
	public class ReportNodeAxis: ReportNode, IChildrenArray
	{	
		#region Readonly properties
		
		///<Summary>Get the Child Array</Summary>
		public ArrayList ChildrenArray
		{
			get
			{
				// The axis keeps its dimensions in this list, not in ChildNodes, so ChildNodes
				// lookups and base DoDrill do not see them.
				return _ChildrenArray;
			}
		}
		#endregion

		#region Local Variables

		///<Summary>Local variable strong the children array</Summary>
		private ArrayList _ChildrenArray = new ArrayList();
		///<Summary>Local variable to store the root children</Summary>
		internal new ReportNode.ChildNodes Children = null;

		#endregion
	
		#region Public methods

		///<Summary>Get dimension by name</Summary>
		///<param name="Name">Name of the dimension</param>
		///<returns>Dimension if found</returns>
		public ReportNodeDimension GetDimensionByName(string Name)
		{
			// Each entry is cast to ReportNodeDimension, so any other type throws. The first name
			// match wins. Null means no match.
			foreach(ReportNodeDimension dim in this.ChildrenArray)	
				if(dim.Name == Name) return dim;
			return null;
		}
		#endregion
		
		#region Constructors		

		///<Summary>Default constructor</Summary>
		public ReportNodeAxis()
		{
		}
		#endregion

		#region Abstract methods

		///<Summary>It's a branch node</Summary>
		public override NodeType NodeType
		{
			get
			{
				return NodeType.NodeTypeBranch;
			}
		}
		#endregion
	}
}
