namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;
	/// <summary>
	/// This class holds the visible headers of a view. It represents the visually apparent tree (if a view is a tree)
	/// </summary>
	public class AxisHeaders
	{
		private ArrayList _dimensions = new ArrayList();
		public AxisHeaders()
		{
		}

		/// <summary>
		/// Out-of-range positions are clamped, so negative values insert first and too-large values
		/// append.
		/// </summary>
		public void AddDimension(DimensionSelection DimensionSelection,int Position)
		{
			if (Position<0)
				Position=0;
			if (Position>_dimensions.Count)
				Position =_dimensions.Count;
			_dimensions.Insert(Position,DimensionSelection);
			RegenTree();
		}

		private void RegenTree()
		{
		}
	}
}
