/*
 * Builds a query string from a report root node, with flags for including empty rows, columns and
 * cells.
 */
namespace Ixnetra.News.Olap
{
	public interface IQueryGen
	{
		string GetQueryString(ReportNodeRoot queryDef);
		string ExtraSetup
		{
			get;set;			
		}

		//master attributes
		bool IncludeEmptyRows { get; set; }
		bool IncludeEmptyColumns { get; set; }
		bool IncludeEmptyCells { get; set; }
	}
}
