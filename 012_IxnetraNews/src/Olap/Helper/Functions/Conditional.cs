/*
 * Logical functions of the expression evaluator. Each overrides Solve to turn its already
 * evaluated arguments into 1 for true or 0 for false, where any nonzero Value counts as true, and
 * reports Logical as its category. A null argument stands for a missing value. The functions
 * differ in how they treat it: some pass missing on as a null result, while others read it as
 * false.
 */
using System;

namespace Ixnetra.News.Olap.Helper.Functions
{
	[Serializable]
	[FunctionAttributes("AND",230,"&",2,2)]
	public class And : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Both arguments missing keeps the result missing. A single missing argument makes AND
			// false, so AND(null, 5) gives 0 rather than null.
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if (Arguments[0]==null || Arguments[1]==null)
				return new Scalar(0);

			if (Arguments[0].Value!=0 && Arguments[1].Value!=0)
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable]
	[FunctionAttributes("FALSE",0,0)]
	public class False : Function
	{
		/// <summary>
		/// Takes no arguments and always yields 0, the same value the other functions use for
		/// false.
		/// </summary>
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}
	
	[Serializable]
	[FunctionAttributes("IF",3,3)]
	public class If : Function
	{
		/// <summary>
		/// The chosen branch is returned as the same Scalar it was solved to, so a missing branch
		/// makes the whole IF null.
		/// </summary>
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			//if vacio o es falso
			if (Arguments[0]==null || Arguments[0].Value==0)
				return Arguments[2];
			else //si no es un valor
				return Arguments[1];
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable]
	[FunctionAttributes("ISMISSING",1,1)]
	public class IsMissing : Function
	{
		/// <summary>
		/// Never returns null, so this is how an expression can test for a missing value and get 1
		/// or 0 back.
		/// </summary>
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			if (Arguments[0]==null)
				return new Scalar(1);
			else
				return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable]
	[FunctionAttributes("ISZERO",1,1)]
	public class IsZero : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// A missing argument passes through as null instead of counting as zero.
			if (Arguments[0]==null)
				return null;
			else if (Arguments[0].Value==0)
				return new Scalar(1);
			
			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable()]
	[FunctionAttributes("NOT",200,"~",1,1)]
	public class Not : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Missing stays missing, so NOT never turns null into true.
			if (Arguments[0]==null)
				return null;
			else if (Arguments[0].Value!=0)
				return new Scalar(0);
			
			return new Scalar(1);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable]
	[FunctionAttributes("OR",240,"|",2,2)]
	public class Or : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			// Only two missing arguments give null. A single missing one is ignored, so OR(null,
			// 3) gives 1 and OR(null, 0) gives 0.
			if (Arguments[0]==null && Arguments[1]==null)
				return null;

			if ((Arguments[0]!=null && Arguments[0].Value!=0) || (Arguments[1]!=null && Arguments[1].Value!=0))
				return new Scalar(1);

			return new Scalar(0);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}

	[Serializable]
	[FunctionAttributes("TRUE",0,0)]
	public class True : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			return new Scalar(1);
		}

		public override FunctionCategory Category() { return FunctionCategory.Logical; }
	}
}
