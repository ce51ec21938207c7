namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Calculates the maximum number resulted after the evaluation of the 
	/// given logical expressions or a simple list of numbers.
	/// </summary>
	[Serializable]
	[FunctionAttributes("MAX",0)]
	public class Max : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// The minimum decimal is the sentinel, so a list whose true maximum equals
			// decimal.MinValue is reported as null, the same as an empty or all-null list.
			Scalar result = new Scalar(decimal.MinValue);
			foreach(Scalar s in Arguments)
				if(s!=null && result.Value<s.Value)
			    	result.Value = s.Value;
			if (result.Value==decimal.MinValue)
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
