namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;

	/// <summary>
	/// This class is a convenient way to keep track of calculus undergoing against a Cube.
	/// Therefore, a CalculusStruct is needed for OLAP querying.
	/// </summary>
	[Serializable]
	public class CalculusStruct
	{
		/// <summary>
		/// One collection per query axis, each keyed by dimension and holding that dimension's
		/// calculated members.
		/// </summary>
		public MembersByDimensionCollection RowsCalculatedMembersByDimension = new MembersByDimensionCollection();
		public MembersByDimensionCollection ColumnsCalculatedMembersByDimension = new MembersByDimensionCollection();
		public MembersByDimensionCollection FiltersCalculatedMembersByDimension = new MembersByDimensionCollection();

	}
}
