/*
 * Implements BOUND, which ties the evaluation of the first argument to the member given as the
 * second argument. While arguments are solved, it records that member in the first argument's
 * bounds and pushes it into any nested BOUND on the same dimension. It then runs the inherited
 * solving on the first argument, with a zero scalar in second place.
 */
namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	using System.Collections;
	/// <summary>
	/// Restricts the consolidation of the first argument to the second argument.
	/// </summary>
	[Serializable]
	[FunctionAttributes("BOUND",2,2)]
	
	public class Bound : Ixnetra.News.Olap.Helper.Functions.Identity
	{
	
		internal override Ixnetra.News.Olap.Helper.Functions.ScalarArrayList SolveArguments(Ixnetra.News.Olap.Helper.DimensionContext Context, ArrayList argumentsToSolve)
		{
			// Any argument count other than two yields null instead of a solution.
			if (argumentsToSolve.Count!=2)
				return null;
			ScalarArrayList solution = new ScalarArrayList();
			if (!(argumentsToSolve[0] is Scalar))
				((Element)argumentsToSolve[0]).Bounds[((MemberRef)argumentsToSolve[1]).Dimension]=((MemberRef)argumentsToSolve[1]);
			
			ArrayList v = new ArrayList();
			v.Add(argumentsToSolve[0]);
			v.Add(new Scalar(0));
			// Walks the whole expression before solving so that the outer bound takes over from
			// inner bounds on the same dimension. The change is made in place on the nested
			// functions.
			RecursiveOverride((Element)argumentsToSolve[0],(MemberRef)argumentsToSolve[1]);
			
			return base.SolveArguments(Context,v);
		}
		private void RecursiveOverride(Element root,MemberRef newArgument)
		{
			// A reference to a calculated member is followed into its root function, so bounds
			// inside calculated members are reached too.
			if(root is MemberRef && ((MemberRef)root).Member is CalculatedMember)
				root = ((CalculatedMember)((MemberRef)root).Member).RootFunction;
			if (root is Function)
			{
				if(root is Bound)
				{
					Bound b = (Bound)root;
					MemberRef argument = (MemberRef)b.Arguments[1];
					if (argument.Dimension == newArgument.Dimension)
						b.Arguments[1] = newArgument;
				}
				foreach(Element e
					in ((Function)root).Arguments)
					RecursiveOverride(e,newArgument);
			}
		}
	
		public override Ixnetra.News.Olap.Helper.Functions.FunctionCategory Category()
		{
			return  FunctionCategory.Members;
		}
	
	}
}
