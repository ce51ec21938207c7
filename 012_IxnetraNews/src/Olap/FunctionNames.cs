/*
 * Two function names, numbered from zero in declaration order.
 */
namespace Ixnetra.News.Olap
{
	public enum FunctionNames
	{
		Descendants,
		Aggregate
	}
}
