/*
 * Base of the expression tree. A Function holds ordered argument nodes (Scalars, member
 * references, nested functions or a NullElement) added through AddArgument.
 * Solve(DimensionContext) evaluates them recursively into Scalars, checks how many there are, and
 * hands them to the subclass's protected Solve. The name, sign, precedence and argument bounds are
 * read by reflection from the concrete class's FunctionAttributes. BuildString turns the tree back
 * into text. GetAllReferencedMembers walks the tree, expanding calculated members into their
 * formulas.
 */
using System;
using System.Collections;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Olap.Helper.Functions
{
	[Serializable]
	public class Element
	{
		/// <summary>
		/// Coordinates attached to this element. SolveArguments merges them into the caller's
		/// context, and BuildString appends their text.
		/// </summary>
		public DimensionContext Bounds = new DimensionContext(0);
	}

	[Serializable]
	public abstract class Function : Element
	{
		/// <summary>
		/// Holds mixed node types in the order they were added. SolveArguments can replace a
		/// calculated MemberRef in this list with that member's root function.
		/// </summary>
		private ArrayList definedArguments = new ArrayList();
		public bool IsInOperatorForm = false;

		protected abstract Scalar Solve(ScalarArrayList Arguments);

		public virtual string Description()
		{
			return Description(string.Empty);
		}

		public virtual string Description(string Language)
		{
			// The key comes from the runtime class name, so class And looks up
			// "LBL_FUNCTION_AND_DESC". An empty language uses the single-argument Tx.Get.
			string key = "LBL_FUNCTION_" + this.GetType().Name.ToUpper() + "_DESC";
			if (Language==string.Empty)
				return Tx.Get(key);
			else
				return Tx.Get(key, Language);
		}

		public virtual string Usage()
		{
			return Usage(string.Empty);
		}

		public virtual string Usage(string Language)
		{
			string key = "LBL_FUNCTION_" + this.GetType().Name.ToUpper() + "_USAGE";
			if (Language==string.Empty)
				return Tx.Get(key);
			else
				return Tx.Get(key, Language);
		}

		protected void CheckArguments(ScalarArrayList Arguments)
		{
			// A fixed arity gets its own message. A MaxParams of int.MaxValue means there is no
			// upper bound, so only the "too few" message can apply.
			if (MinParams==MaxParams && Arguments.Count!=MinParams)
				throw new Exception(Tx.Get("ERR_PARAMETRO_CANTIDAD", this.GetType().Name, MinParams.ToString()));

			if (Arguments.Count<MinParams || Arguments.Count>MaxParams)
			{
				if (MaxParams==int.MaxValue)
					throw new Exception(Tx.Get("ERR_POCOS_PARAMETROS", this.GetType().Name, MinParams.ToString()));

				throw new Exception(Tx.Get("ERR_PARAMETROS_CANTIDAD", this.GetType().Name, MinParams.ToString(), MaxParams.ToString()));
			}
		}

		public void AddArgument(object Argument)
		{
			definedArguments.Add(Argument);
		}

		public MemberRef[] GetAllReferencedMembers()
		{
			ArrayList members = new ArrayList();

			for (int i=0; i<definedArguments.Count; i++)
			{
				object argument = definedArguments[i];
				// Recurses into nested functions, so members used at any depth are collected.
				if (argument is Function)
					members.AddRange(((Function)argument).GetAllReferencedMembers());
				else if (argument is MemberRef)
				{
					MemberRef memberRef = (MemberRef)argument;
					// A calculated member contributes the members of its formula instead of
					// itself. Its own Bounds are not added in that case.
					if (memberRef.Member.MemberType==MemberType.Calculated)
						members.AddRange(((CalculatedMember)memberRef.Member).RootFunction.GetAllReferencedMembers());
					else
					{
						members.Add(argument);
						if (memberRef.Bounds.Count>0)
							members.AddRange(memberRef.Bounds.GetAllReferencedMembers());
					}
				}
			}

			if (Bounds.Count>0)
				members.AddRange(Bounds.GetAllReferencedMembers());

			return (MemberRef[])members.ToArray(typeof(MemberRef));
		}

		public Scalar Solve(DimensionContext Context)
		{
			// A null result means SolveArguments found a NullElement. The function then yields
			// null without checking the argument count.
			ScalarArrayList solvedArguments = SolveArguments(Context, definedArguments);
			if (solvedArguments==null)
				return null;

			CheckArguments(solvedArguments);
			return Solve(solvedArguments);
		}

		private FunctionAttributes[] GetFunctionAttributes()
		{
			// Read on every property access, without caching. Because inherit is false, each
			// concrete class must declare its own attribute or this throws.
			FunctionAttributes[] attributes = (FunctionAttributes[])this.GetType().GetCustomAttributes(typeof(FunctionAttributes), false);
			if (attributes.Length==0)
				throw new Exception(Tx.Get("ERR_FUNCION_SIN_ATRIBUTOS", this.GetType().Name));

			return attributes;
		}

		public string Sign { get { return GetFunctionAttributes()[0].Sign; } }
		public string Name { get { return GetFunctionAttributes()[0].Name; } }
		public int MaxParams { get { return GetFunctionAttributes()[0].iMaxParamenters; } }
		public int MinParams { get { return GetFunctionAttributes()[0].iMinParamenters; } }
		public int Precedence { get { return GetFunctionAttributes()[0].Precedence; } }
		public bool Visible { get { return GetFunctionAttributes()[0].Visible; } }

		public string BuildString()
		{
			string result = string.Empty;
			// Identity prints neither name nor parentheses, Parenthesis prints only parentheses,
			// and every other function prints NAME(args).
			if (!(this is Identity) && !(this is Parenthesis))
				result = Name;

			// A function with no arguments prints only its name, for example TRUE.
			if (definedArguments.Count==0)
				return result;

			if (!(this is Identity))
				result += "(";

			for (int i=0; i<definedArguments.Count; i++)
			{
				object argument = definedArguments[i];
				if (argument is Scalar)
					result += ((Scalar)argument).Value.ToString();
				else if (argument is Function)
					result += ((Function)argument).BuildString();
				else if (argument is MemberRef)
				{
					MemberRef memberRef = (MemberRef)argument;
					result = result + TextEncoding.Decode(memberRef.Member.ID) + memberRef.Bounds.BuildString();
				}
				// This function's Bounds text is appended after every argument, not once.
				result += Bounds.BuildString();
				result += ", ";
			}

			// Cuts the trailing ", ". With empty bounds text, AND over scalars 1 and 0 gives
			// "AND(1, 0)".
			result = result.Substring(0, result.Length-2);

			if (!(this is Identity))
				result += ")";

			return result;
		}

		internal virtual ScalarArrayList SolveArguments(DimensionContext Context, ArrayList argumentsToSolve)
		{
			ScalarArrayList solved = new ScalarArrayList();

			for (int i=0; i<argumentsToSolve.Count; i++)
			{
				// A NullElement anywhere stops the loop and returns null, discarding any arguments
				// already solved.
				if (argumentsToSolve[i] is NullElement)
					return null;

				// Scalars are constants, so they go in unchanged and do not use the context.
				if (argumentsToSolve[i] is Scalar)
					((ArrayList)solved).Add(argumentsToSolve[i]);
				else
				{
					DimensionContext context;
					// Works on a clone so that adding the member's own coordinate leaves the
					// element's stored Bounds unchanged.
					DimensionContext bounds = ((Element)argumentsToSolve[i]).Bounds.Clone();

					if (argumentsToSolve[i] is MemberRef)
						bounds.Add(((MemberRef)argumentsToSolve[i]).Dimension, (MemberRef)argumentsToSolve[i]);

					if (bounds.Count>0)
						context = DimensionContext.Merge(Context, bounds);
					else
						context = Context.Clone();

					// This runs after the context has been fixed to the calculated member's
					// coordinate, and it writes into the list it was given. From Solve that list
					// is definedArguments, so later calls and BuildString see the formula instead
					// of the member.
					if (argumentsToSolve[i] is MemberRef && ((MemberRef)argumentsToSolve[i]).Member.MemberType==MemberType.Calculated)
						argumentsToSolve[i] = ((CalculatedMember)((MemberRef)argumentsToSolve[i]).Member).RootFunction;

					if (argumentsToSolve[i] is MemberRef)
					{
						// A plain member's value is read from the context at the merged
						// coordinates.
						Scalar value = context.ResolveContextValue();
						solved.Add(value);
					}
					else if (argumentsToSolve[i] is Function)
					{
						Scalar value = ((Function)argumentsToSolve[i]).Solve(context);
						solved.Add(value);
					}
				}
			}

			return solved;
		}

		/// <summary>
		/// Returns the live list, so changes made by callers affect later evaluations.
		/// </summary>
		public ArrayList Arguments { get { return definedArguments; } }

		public virtual FunctionCategory Category() { return FunctionCategory.General; }
	}

	[Serializable]
	[FunctionAttributes("IDENTITY",1,1,false)]
	public class Identity : Function
	{
		/// <summary>
		/// Passes its single solved argument through unchanged. It differs from Parenthesis only in
		/// how BuildString prints it.
		/// </summary>
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			return Arguments[0];
		}
	}

	[Serializable]
	[FunctionAttributes("PAR",90,null,1,1,false)]
	public class Parenthesis : Function
	{
		protected override Scalar Solve(ScalarArrayList Arguments)
		{
			return Arguments[0];
		}
	}
}
