namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Performs a cumulative add over a field specified 
	/// </summary>
	[Serializable]
	[FunctionAttributes("SUM",130,"+",2)]
	public class Sum : Ixnetra.News.Olap.Helper.Functions.Function
	{
		/// <summary>
		/// Returns the total of all valid arguments, or null when none is valid.
		/// </summary>
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			// The running total starts at zero, but the result is built only when at least one
			// argument is non-null, so an all-null list yields null rather than zero.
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
					return new Scalar(accumulated.Value);
				return null;
				
			}
			catch
			{
				// Any arithmetic failure, such as decimal overflow, is reported as an error scalar
				// instead of propagating.
				return new Scalar(true);
			}
		}

		/// <summary>
		/// Specifies the category under which the function belongs (for building GUI interfaces)
		/// </summary>
		/// <returns></returns>
		public override Ixnetra.News.Olap.Helper.Functions.FunctionCategory Category()
		{
			return  FunctionCategory.Math;
		}
	}
}
