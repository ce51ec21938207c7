namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Calculates the average of a list
	/// </summary>
	[Serializable]
	[FunctionAttributes("AVG",1)]
	public class Average : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// Same accumulation as the sum; dividing by the count of non-null arguments means
			// nulls are skipped rather than counted as zero. Example: 2, null, 4 gives 3.
			Scalar accumulated = new Scalar(0);
			try
			{
				int validElements = 0;
				foreach(Scalar s in Arguments)
					if (s!=null)
				{
					accumulated.Value+=s.Value;
					validElements++;
				}
				if (validElements>0)
					return new Scalar((accumulated.Value/((decimal)validElements)));
				return null;
			}
			catch
			{
				// Overflow while accumulating is reported as an error scalar.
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
