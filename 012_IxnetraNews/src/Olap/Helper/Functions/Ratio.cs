namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// This function calculates the ratio of the second argument to the first.
	/// </summary>
	[Serializable]
	[FunctionAttributes("RATIO",int.MaxValue-2,null,2,2,true)]
	public class Ratio : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// Either argument missing gives null; the result is the second divided by the first.
			// Example: 4 and 10 give 2.5.
			if (Arguments[0]==null && Arguments[1]==null)
				return null;
			else if (Arguments[0]==null || Arguments[1]==null)
				return null;
			else
			{
				try
				{
					return new Scalar(Arguments[1].Value/Arguments[0].Value);
				}
				catch
				{
					// Division by zero in the first argument lands here as an error scalar.
					return new Scalar(true);
				}
			}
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
