namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Calculates the minimum number resulted after the evaluation of the 
	/// given logical expressions or a simple list of numbers.
	/// </summary>
	[Serializable]
	[FunctionAttributes("MIN",0)]
	public class Min : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// The maximum decimal is the sentinel, so a list whose true minimum equals
			// decimal.MaxValue is reported as null, the same as an empty or all-null list.
			Scalar result = new Scalar(decimal.MaxValue);
			foreach(Scalar s in Arguments)
				if(s!=null && result.Value>s.Value)
			    	result.Value = s.Value;
			if (result.Value==decimal.MaxValue)
				return null;
			return result;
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
