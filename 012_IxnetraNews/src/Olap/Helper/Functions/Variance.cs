namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	/// <summary>
	/// Calculates the different between the base values and the comparate
	/// </summary>
	[Serializable]
	[FunctionAttributes("VARIANCE",int.MaxValue-4,null,2,2,true)]
	public class Variance : Function
	{
		protected override Scalar Solve(Ixnetra.News.Olap.Helper.Functions.ScalarArrayList Arguments)
		{
			if (Arguments[0]==null && Arguments[1]==null)
				return null;
			else
			{
				// A missing first argument counts as zero; a missing second argument returns the
				// first unchanged. Example: 10 and 3 give 7.
				Scalar c = Arguments[0]==null?new Scalar(0):Arguments[0];
				if (Arguments[1]==null)
					return c;
				else
				{
					try
					{
						return new Scalar(c.Value-Arguments[1].Value);
					}
					catch
					{
						return new Scalar(true);
					}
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
