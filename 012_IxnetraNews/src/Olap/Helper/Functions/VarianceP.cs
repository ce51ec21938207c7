namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Returns the percentage difference of the first argument relative to the second.
	/// </summary>
	[Serializable]
	[FunctionAttributes("VARIANCEP",int.MaxValue-5,null,2,2,true)]
	public class VarianceP : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// The result is first over second as a percentage change. Example: 110 and 100 give
			// 10; a zero second argument gives an error scalar.
			if (Arguments[0]==null || Arguments[1]==null)
				return null;
			else
			{
				try
				{
					return new Scalar(((Arguments[0].Value)/(Arguments[1].Value))*(decimal)100-(decimal)100);
				}
				catch
				{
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
