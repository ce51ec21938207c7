/*
 * A sort strategy holds a dimension selection, reorders it and reports each item's position.
 */
namespace Ixnetra.News.Olap.Helper
{
	public interface IDimensionSelectionSort
	{
		string SortMode
		{
			get;			
		}

		DimensionSelection DimensionSelection
		{
			get;			
			set;			
		}
		DimensionSelection Sort();
		uint GetPosition(DimensionSelectionItem dsi);


	}
}
