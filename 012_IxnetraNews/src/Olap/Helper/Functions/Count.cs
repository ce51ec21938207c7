namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Counts how many elements exists in all arguments.
	/// </summary>
	[Serializable]
	[FunctionAttributes("COUNT",0)]
	public class Count : Function
	{
		/// <summary>
		/// Ignores the QueryContext and returns the count of all Arguments (all valid numeric values are considered a count of 1)
		/// </summary>
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// Each non-null argument counts as one whatever its value, so zero values are counted
			// too.
			int validElements = 0;
			foreach(Scalar s in Arguments)
				if (s!=null) 
					validElements++;
			// No valid argument gives null, not zero.
			if (validElements>0)
				return new Scalar(validElements);
			return null;
		}
		/// <summary>
		/// Specifies the category under which the function belongs (for building GUI interfaces)
		/// </summary>
		/// <returns></returns>
		public override Ixnetra.News.Olap.Helper.Functions.FunctionCategory Category()
		{
			return  FunctionCategory.Statistical;
		}
	}
}
