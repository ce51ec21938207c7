namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// This class calculates the percentage.
	/// </summary>
	[Serializable]
	[FunctionAttributes("RATIOP",int.MaxValue-3,null,2,2,true)]
	public class RatioP : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// Either argument missing gives null; the result is the second over the first as a
			// percentage. Example: 4 and 1 give 25.
			if (Arguments[0]==null && Arguments[1]==null)
				return null;
			else if (Arguments[0]==null || Arguments[1]==null)
				return null;
			else
			{
                try
                {
                    return new Scalar(Arguments[1].Value / Arguments[0].Value * (decimal)100);
                }
                catch
                {
                    // A zero first argument, or overflow, is reported as an error scalar.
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
