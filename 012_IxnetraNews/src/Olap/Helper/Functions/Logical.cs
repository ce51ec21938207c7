/*
 * Comparison functions that always return 1 or 0, never null, and report the LogicalTest category.
 * Missing arguments follow one consistent ordering: two missing values are equal, and a missing
 * value sorts below any present value. So GREATER(5, null) is 1 and LOWER(null, 5) is 1. The order
 * of the null checks inside each Solve carries this rule.
 */
using System;

namespace Ixnetra.News.Olap.Helper.Functions
{
	[Serializable()]
	[FunctionAttributes("EQUAL",220,"=",2,2,false)]
	public class Equal : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Two missing values count as equal.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[0]==null || Arguments[1]==null)
				return new Scalar(0);

			// Compares decimals by numeric value, so 1.0 and 1.00 are equal.
			if (Arguments[0].Value==Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}

	[Serializable()]
	[FunctionAttributes("GREATER",210,">",2,2,false)]
	public class Greater : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// This test must come before the next one, which on its own would report null > null
			// as true.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(0);

			// A present left value against a missing right value counts as greater.
			if (Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[0]==null)
				return new Scalar(0);

			if (Arguments[0].Value > Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}

	[Serializable()]
	[FunctionAttributes("GREATERE",209,">=",2,2,false)]
	public class GreaterE : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Two missing values are equal, so >= holds.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[0]==null)
				return new Scalar(0);

			if (Arguments[0].Value >= Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}

	[Serializable()]
	[FunctionAttributes("LOWER",210,"<",2,2,false)]
	public class Lower : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Two missing values are equal, so strict less-than is false.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(0);

			if (Arguments[1]==null)
				return new Scalar(0);

			// A missing left value sorts below any present right value.
			if (Arguments[0]==null)
				return new Scalar(1);

			if (Arguments[0].Value < Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}

	[Serializable()]
	[FunctionAttributes("LOWERE",209,"<=",2,2,false)]
	public class LowerE : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Two missing values are equal, so <= holds.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[1]==null)
				return new Scalar(0);

			if (Arguments[0]==null)
				return new Scalar(1);

			if (Arguments[0].Value <= Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}
	[Serializable()]
	[FunctionAttributes("NOTEQUAL",208,"<>",2,2,false)]
	public class NotEqual : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Two missing values are equal, so NOTEQUAL is false. One missing value against a
			// present one is unequal.
			if (Arguments[0]==null && Arguments[1]==null)
				return new Scalar(0);

			if (Arguments[0]==null || Arguments[1]==null)
				return new Scalar(1);

			if (Arguments[0].Value != Arguments[1].Value)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.LogicalTest; }
	}
}
