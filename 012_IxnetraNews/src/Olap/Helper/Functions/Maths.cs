/*
 * Arithmetic functions over decimal Values, each reporting the Math category. Most return null
 * when an operand is missing. Substraction is the exception: it treats a missing left operand as
 * 0. Each computation runs in a try whose catch turns any exception, such as overflow, division by
 * zero or a failed double-to-decimal cast, into new Scalar(true). Power, Sqrt and Rand compute in
 * double and cast back to decimal, which throws on NaN or infinity and so ends in that catch.
 */
using System;

namespace Ixnetra.News.Olap.Helper.Functions
{
	[Serializable]
	[FunctionAttributes("ABS",1,1)]
	public class Abs : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null)
				return null;
			
			try {
				return new Scalar(System.Math.Abs(Arguments[0].Value));
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("INT",1,1)]
	public class Int : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null)
				return null;
			
			try {
				// Math.Floor on a decimal rounds down, so 2.7 gives 2 and -2.3 gives -3.
				return new Scalar(System.Math.Floor(Arguments[0].Value));
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("MODULUS",2,2)]
	public class Modulus : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{ 
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if (Arguments[0]==null || Arguments[1]==null)
				return null;

			try {
				// The result takes the sign of the dividend, so -7 % 3 gives -1. A zero divisor
				// throws DivideByZeroException and lands in the catch.
				return new Scalar(Arguments[0].Value  % Arguments[1].Value);
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("OPPOSITE",1,1)]
	public class Opposite : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			try {
				// Negates the value, so 5 gives -5 and -2.5 gives 2.5.
				return new Scalar(Arguments[0].Value * -1);
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("POWER",100,"^",2,2)]
	public class Power : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if (Arguments[0]==null || Arguments[1]==null)
				return null;

			try {
				// Goes through double, so precision can be lost. Pow(-8, 1/3.0) is NaN and a huge
				// result is infinity; both make the decimal cast throw and end in the catch.
				return new Scalar((decimal)System.Math.Pow((double)Arguments[0].Value ,(double)Arguments[1].Value));
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("PRODUCT",110,"*",2,2)]
	public class Product : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if (Arguments[0]==null || Arguments[1]==null)
				return null;

			try {
				// A product beyond the decimal range throws OverflowException, which the catch
				// converts.
				return new Scalar(Arguments[0].Value * Arguments[1].Value);
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("QUOTIENT",110,"/",2,2)]
	public class Quotient : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if (Arguments[0]==null || Arguments[1]==null)
				return null;

			try {
				// Decimal division keeps up to 28 digits, so 1/3 gives
				// 0.3333333333333333333333333333. A zero divisor lands in the catch.
				return new Scalar(Arguments[0].Value / Arguments[1].Value);
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("RAND",0,1)]
	public class Rand : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// RAND is the only function here that allows zero arguments, which is why Count is
			// checked before indexing. A new Random is built on every call.
			Random rand = new Random();
			if (Arguments.Count > 0 && Arguments[0]!=null)
			{
				try {
					// NextDouble is in [0, 1), so RAND(10) lies in [0, 10) and a negative bound
					// flips the range.
					return new Scalar((decimal)(rand.NextDouble() * (double)Arguments[0].Value));
				} catch {
					return new Scalar(true);
				}
			}
			else
			{
				try {
					return new Scalar((decimal)rand.NextDouble());
				} catch {
					return new Scalar(true);
				}
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("ROUND",1,2)]
	public class Round : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{ 
			int decimales;
			if (Arguments.Count > 1 && Arguments[1]!=null)
				decimales = (int)Arguments[1].Value;
			else
				decimales = 0;

			if (Arguments[0]==null)
				return null;
			
			try {
				// Math.Round on a decimal rounds midpoints to even, so 2.5 gives 2 and 3.5 gives
				// 4. A number of places outside 0 to 28 throws, and the catch converts it.
				return new Scalar(System.Math.Round(Arguments[0].Value, decimales));
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("SIGN",1,1)]
	public class Sign : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null)
				return null;
			
			try {
				// Math.Sign returns the int -1, 0 or 1, which is cast to decimal.
				return new Scalar((decimal)System.Math.Sign(Arguments[0].Value));
			} catch {
				return new Scalar(true);
			}
		}
		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("SQRT",1,1)]
	public class Sqrt : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			try {
				// A negative input gives NaN, and casting that to decimal throws, so SQRT(-4) ends
				// in the catch.
				return new Scalar((decimal)System.Math.Sqrt((double)Arguments[0].Value));
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}

	[Serializable]
	[FunctionAttributes("SUBSTRACTION",130,"-",2,2)]
	public class Substraction : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			Scalar min;
			if (Arguments[0]!=null)
				min = Arguments[0];
			else
				min = new Scalar(0);

			// A missing right operand returns the left Scalar itself, so (7, null) gives 7. A
			// missing left operand becomes 0, so (null, 5) gives -5.
			if (Arguments[1]==null)
				return min;

			try {
				return new Scalar(min.Value - Arguments[1].Value);
			} catch {
				return new Scalar(true);
			}
		}

		public override FunctionCategory Category() { return FunctionCategory.Math; }
	}
}
