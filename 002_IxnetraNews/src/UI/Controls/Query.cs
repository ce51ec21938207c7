/*
 * Query is a plain holder that pairs an array of execution parameters with a CalculusStruct, both
 * set once by the constructor and exposed as public fields.
 */
namespace Ixnetra.News.UI.Controls
{
	using Ixnetra.News.Entities;
	using Ixnetra.News.Olap;
	using Ixnetra.News.Olap.Helper;
	using Ixnetra.News.Olap.Helper.Functions;
	
	/// <summary>
	/// Summary description for PivotTableQuery
	/// </summary>
	public class Query
	{
		#region Atributos
		public object [] MultipleExecuteParams;
		public CalculusStruct Calculus;
		#endregion

		#region Constructores
		public Query(object [] multipleExecuteParams, CalculusStruct calculus)
		{
			MultipleExecuteParams =multipleExecuteParams;
			Calculus =calculus;
		}
		#endregion
	}
}
