/*
 * The default sort strategy, with mode "DEFAULT". An item's position is its member's
 * PositionInDimension, which FullCubePersistance.PopulateDimension sets to the member's
 * depth-first load order.
 */
using System;

namespace Ixnetra.News.Olap.Helper
{
	[Serializable]
	public partial class SorterDefault : IDimensionSelectionSort
	{
		private DimensionSelection _dimensionSelection;

		public uint GetPosition(DimensionSelectionItem dsi)
		{
			return dsi.Member.PositionInDimension;
		}

		public string SortMode
		{
			get
			{
				return "DEFAULT";
			}
		}

		public DimensionSelection DimensionSelection
		{
			get { return _dimensionSelection; }
			set { _dimensionSelection = value; }
		}

		/// <summary>
		/// Reorders the selection's positions by GetPosition and returns the same selection.
		/// </summary>
		public DimensionSelection Sort()
		{
			// DimensionSelection must be assigned before Sort is called.
			_dimensionSelection.RebuildPositions();
			return _dimensionSelection;
		}
	}
}
