namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Calculates the standard deviation for an given set of numbers
	/// </summary>
	[Serializable]
	[FunctionAttributes("STDDEV",0)]
	public class StdDev : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			try
			{
				decimal sum_x = 0;
				decimal sum_x2 = 0;
				int validelements = 0;
				for (int i=0;i<Arguments.Count;i++)
					if (Arguments[i]!=null)
				{
					decimal x = (decimal)Arguments[i].Value;
					sum_x+=x;
					sum_x2+=x*x;
					validelements++;
				}
				if (validelements==0)
					return null;
				// This computes the n·Σx² − (Σx)² form of the sample variance, divided by n(n−1)
				// below. Example: 1, 2, 3 give 3·14 − 36 = 6, and 6 / 6 = 1, so the result is 1.
				decimal xvar = validelements*sum_x2-sum_x*sum_x;
				// With a single value the divisor is zero; the double division gives NaN, and the
				// decimal cast throws, so the catch returns an error.
				return new Scalar((decimal)Math.Sqrt((double)xvar/(validelements*(validelements-1))));
			}
			catch
			{
				return new Scalar(true);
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
