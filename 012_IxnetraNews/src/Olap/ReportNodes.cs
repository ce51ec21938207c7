/*
 * Node types of the report tree. Each overrides NodeType to classify itself as root, branch or
 * leaf, and DoDrill to answer a drill request by unique name. The root builds a fixed child list
 * in its constructor. Its accessors depend on that list: named lookups go by unique name, and
 * Axis(index) skips the first three children. The filter axis and level nodes accept every drill,
 * while a member accepts only its own name.
 */
namespace Ixnetra.News.Olap
{
	/// <summary>
	/// Resumen de ReportNodeFilterAxis.
	/// </summary>

	[System.Serializable()]
	public class ReportNodeFilterAxis : ReportNode, IChildrenArray
	{
		/// <summary>
		/// GetDimensionByName reads the dimensions placed on the filter axis from this list.
		/// </summary>
		public System.Collections.ArrayList ChildrenArray{ get{return _ChildrenArray;} }
		System.Collections.ArrayList _ChildrenArray = new System.Collections.ArrayList();

		internal ReportNode.ChildNodes Children = null;

		public ReportNodeFilterAxis()
			: base()
		{
			// "filters" is the key that ReportNodeRoot.FilterAxis uses to find this node among the
			// root's children.
			this.UniqueName="filters";
		}
		public override NodeType NodeType{get {return NodeType.NodeTypeBranch;}}
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			return true;
		}
	}

	/// <summary>
	/// Resumen de ReportNodeLevel.
	/// </summary>

	[System.Serializable()]
	public class ReportNodeLevel : ReportNode
	{
		public ReportNodeLevel()
			: base()
		{
		}
		public override NodeType NodeType{get {return NodeType.NodeTypeBranch;}}
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			return true;
		}
	}

	/// <summary>
	/// Resumen de ReportNodeMember.
	/// </summary>

	[System.Serializable()]
	public class ReportNodeMember : ReportNode
	{
		public ReportNodeMember()
			: base()
		{
		}
		public override NodeType NodeType{get {return NodeType.NodeTypeLeaf;}}
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			bool rc = false;
			// The unique name must match. The parent name must match too, unless this node has no
			// ParentUniqueName, in which case any parent is accepted.
			if (uniquename == this.UniqueName)
				if (this.ParentUniqueName==null || parentuniquename == this.ParentUniqueName)
					rc = true;

			return rc;
		}
	}

	/// <summary>
	/// Resumen de ReportNodeRoot.
	/// </summary>

	[System.Serializable()]
	public class ReportNodeRoot : ReportNode
	{
		public ReportNodeRoot()
			: base()
		{
			// Insertion order matters: Axis and AxisCount expect exactly three non-axis children
			// before the axes, so columns is axis 0 and rows is axis 1.
			this.Children.Add(new ReportNodeCalcMemberCollection());
			this.Children.Add(new ReportNodeCalcSetCollection());
			this.Children.Add(new ReportNodeFilterAxis());

			ReportNodeAxis axis;
			axis = new ReportNodeAxis();
			axis.UniqueName="columns";
			this.Children.Add(axis);

			axis = new ReportNodeAxis();
			axis.UniqueName="rows";
			this.Children.Add(axis);
		}

		/// <summary>
		/// Searches columns, then rows, then filters, and the first exact, case-sensitive name
		/// match wins. Returns null if nothing matches. Each foreach casts its elements to
		/// ReportNodeDimension.
		/// </summary>
		public ReportNodeDimension GetDimensionByName(string Dimension)
		{
			if (this.ColumnsAxis.ChildrenArray!=null)
			{
				foreach (ReportNodeDimension Dim in this.ColumnsAxis.ChildrenArray)
				{
					if (Dim.Name==Dimension)
						return Dim;
				}
			}

			if (this.RowsAxis.ChildrenArray!=null)
			{
				foreach (ReportNodeDimension Dim in this.RowsAxis.ChildrenArray)
				{
					if (Dim.Name==Dimension)
						return Dim;
				}
			}

			if (this.FilterAxis.ChildrenArray!=null)
			{
				foreach (ReportNodeDimension Dim in this.FilterAxis.ChildrenArray)
				{
					if (Dim.Name==Dimension)
						return Dim;
				}
			}

			return null;
		}

		public override NodeType NodeType{get {return NodeType.NodeTypeRoot;}}

		public ReportNodeCalcMemberCollection CalculatedMembers {get{return (ReportNodeCalcMemberCollection)this.Children["calcmembercol"];}}
		public ReportNodeCalcSetCollection CalculatedSets {get{return (ReportNodeCalcSetCollection)this.Children["calcsetcol"];}}
		public ReportNodeAxis ColumnsAxis {get{return (ReportNodeAxis)this.Children["columns"];}}
		public ReportNodeAxis RowsAxis {get{return (ReportNodeAxis)this.Children["rows"];}}
		public ReportNodeFilterAxis FilterAxis {get{return (ReportNodeFilterAxis)this.Children["filters"];}}
		public ReportNodeAxis Axis(int index)
		{
			// Index 0 maps to Children[3]. With the five children built above, index 2 fails 5 < 6
			// and returns null.
			if (this.Children.Count<index+4)
				return null;

			return (ReportNodeAxis)this.Children[index+3];
		}
		public int AxisCount
		{
			// The five children built by the constructor give 2 axes.
			get{return this.Children.Count-3;}
		}
	}
}
