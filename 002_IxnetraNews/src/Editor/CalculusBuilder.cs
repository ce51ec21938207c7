/*
 * Turns a formula string into a tree of Function objects whose leaves are member references,
 * scalars or function instances, and rejects calculated members that refer back to themselves.
 * BuildFunctionRecursive finds the earliest function call in the text, has the manager's parser
 * split its bracketed arguments and builds each argument recursively. Leaves are resolved through
 * the manager's syntax helper. A leaf naming a calculated member has its stored root function
 * walked for cycles.
 */
using System;
using System.Collections;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Resources;
using System.Globalization;

namespace Ixnetra.News.Editor
{
	public class CalculusBuilder
	{
		public CalculatedMember CurrentMember;
		/// <summary>
		/// IDs of calculated members on the chain being checked. An ID met twice on one chain
		/// throws. Siblings may share an ID because each ID is removed after its subtree is walked.
		/// </summary>
		private ArrayList _calculatedMembersIDs;
		

		#region Constructor

		private CalculusManager Manager;
		public CalculusBuilder(CalculusManager cm)
		{
			Manager = cm;
		}

		#endregion

		#region Build Function

		public object BuildFunction(string formula)
		{
			// The set is reset on every build so IDs from an earlier call cannot cause a false
			// cycle. Seeding it with the edited member's own ID catches a formula that references
			// itself.
			_calculatedMembersIDs = new ArrayList();
			if(CurrentMember != null)
			{
				_calculatedMembersIDs.Add(CurrentMember.ID);
			}
			return BuildFunctionRecursive(formula);
		}

		private object BuildFunctionRecursive(string formula)
		{
			//Find next nested function
			string toSolve = formula;
			int startIndex = 0;
			Function currentFunction;
			int nextFormulaIndex = GetNextFormulaIndex(formula, startIndex, out currentFunction);
			if(nextFormulaIndex != -1)
			{
				// Adding Name.Length to the match index lands on the "(". The substring handed to
				// SplitParameters therefore runs from that bracket through its matching closing
				// one, inclusive.
				int startParentheseIndex = nextFormulaIndex + currentFunction.Name.Length;
				int endParentheseIndex = Manager.Parser.GetClosingParenthesisIndex(nextFormulaIndex + currentFunction.Name.Length, toSolve);
				string[] parts = Manager.Parser.SplitParameters(toSolve.Substring(startParentheseIndex, endParentheseIndex-startParentheseIndex+1));
				for(int i=0; i< parts.Length; i++)
				{
					currentFunction.AddArgument(BuildFunctionRecursive(parts[i].Trim()));
				}
				return currentFunction;
			}
			else
			{
				object obj = GetObject(toSolve);
				if(obj is MemberRef && ((MemberRef)obj).Member is CalculatedMember)
				{
					CalculatedMember cm = (CalculatedMember)((MemberRef)obj).Member;
					string newID = cm.ID;
					if(_calculatedMembersIDs.Contains(newID))
						throw new Exception(Tx.Get("ERR_CIRCULAR_REFERENCE"));
					else
                        _calculatedMembersIDs.Add(newID);
					CheckCircularReferences(cm.RootFunction);
					_calculatedMembersIDs.Remove(newID);
                }
				return obj;
			}
		}

		private void CheckCircularReferences(Function parentFunction)
		{
			foreach(object arg in parentFunction.Arguments)
			{
			   	if(arg is MemberRef && ((MemberRef)arg).Member is CalculatedMember)
				{
					string id = ((CalculatedMember)((MemberRef)arg).Member).ID;
					if(_calculatedMembersIDs.Contains(id))
						throw new Exception(Tx.Get("ERR_CIRCULAR_REFERENCE"));
					else
						_calculatedMembersIDs.Add(id);
					CheckCircularReferences(((CalculatedMember)((MemberRef)arg).Member).RootFunction);
					_calculatedMembersIDs.Remove(id);
				}
				else if(arg is Function)
					CheckCircularReferences((Function)arg);
			}
		}

		#endregion

		#region Getting Objects

		private object GetObject(string toSolve)
		{

			if(Manager.Syntax.IsMemberInFormula(TextEncoding.Encode(toSolve)))
			{
				MemberRef memberRef = Manager.Syntax.GetMemberByName(TextEncoding.Encode(toSolve));
				return memberRef;
			}
			else if(Manager.Syntax.IsNumber(toSolve))
			{
				// Both ',' and '.' become the current culture's currency decimal separator before
				// Convert.ToDecimal, which reads the current culture. For example, "1.5" under a
				// ',' culture becomes "1,5" and parses as 1.5.
				string decimalSeparator = NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator;
				toSolve = toSolve.Replace(",",decimalSeparator);
				toSolve = toSolve.Replace(".",decimalSeparator);
				return new Scalar(Convert.ToDecimal(toSolve));
			}
			else
			{
				//Find coresponding function
				return Activator.CreateInstance((Catalog.GetFunction(toSolve)).GetType());
			}

		}

		#endregion

		#region GetNextFormulaIndex

		private int GetNextFormulaIndex(string formula, int startIndex, out Function currentFunction)
		{
			int minIndex = int.MaxValue;
			int thisIndex=-1;
			currentFunction = null;
			// The catalog list is cloned so that adding a Parenthesis candidate leaves the catalog
			// unchanged. Matching ignores case, and the lowest index wins, so in "MAX(1,MIN(2,3))"
			// MAX at 0 beats MIN at 8. On a tie, the strict comparison keeps the earlier entry.
			ArrayList functions = (ArrayList)Catalog.Functions.Clone();
			functions.Add(new Parenthesis());
			foreach(Function func in functions)
			{
				thisIndex = formula.ToUpper().IndexOf(func.Name.ToUpper()+"(",startIndex);
				if(thisIndex < minIndex  && thisIndex != -1)
				{
					minIndex = thisIndex;
					currentFunction = (Function)Activator.CreateInstance(func.GetType());

				}
			}
			if(minIndex == int.MaxValue)
				return -1;
			else
			{
				// An underscore just before the name flags the new function as being in operator
				// form.
				if(minIndex >0 && formula.Substring(minIndex-1,1) == "_"){
					currentFunction.IsInOperatorForm = true;
				}
				return minIndex;
			}
		}

		#endregion
	}
}
