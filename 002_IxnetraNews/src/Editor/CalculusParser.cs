/*
 * Turns formula text typed in the editor into nested function-call text, turns a calculated
 * member's function tree back into text, and offers word and character navigation over formula
 * strings. ParseFormula marks grouping parentheses as PAR(...) and wraps everything in the
 * Identity function. SolveParameters then walks the function calls, splits their arguments and
 * solves each one recursively. Solve resolves the PAR groups, and SolveOperators rewrites infix
 * operators into "_Name(left, right)" calls. Most searches first mask [..] and (..) spans with '#'
 * through KillContent, so member names and nested groups are skipped while indexes still match the
 * original string. Overloads without a string argument read the text of Manager.FormulaTextBox.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Collections;
using System.Text.RegularExpressions;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using OlapElement = Ixnetra.News.Olap.Helper.Member;
using Function = Ixnetra.News.Olap.Helper.Functions.Function;
using Catalog = Ixnetra.News.Olap.Helper.Functions.Catalog;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Apart from _customTokens, which is built once on first use, the parser keeps no state
	/// between calls, and every method works on the string it is given or on the text box text.
	/// </summary>
	public class CalculusParser
	{
		private const String WILDCARD = "$"; //Cannot be Null
		/// <summary>
		/// Supplies Syntax for number and word-type checks and FormulaTextBox for the overloads
		/// that take no string.
		/// </summary>
		private CalculusManager Manager;
		/// <summary>
		/// Every catalog operator plus the Identity function name followed by "(". SolveOperators
		/// uses them as the edges of an operand.
		/// </summary>
		private string[] _customTokens;
		/// <summary>
		/// Word separators used by the word-index methods: space, "(", ")" and "," in slots 0 to 3,
		/// then catalog operator i in slot i+4.
		/// </summary>
		private string[] _tokens;

		public CalculusParser(CalculusManager cm)
		{			
			Manager = cm;
			int nr = Catalog.Operators.Length;
			_tokens = new string[nr+4];
			_tokens[0] = " ";
			_tokens[1] = "(";
			_tokens[2] = ")";
			_tokens[3] = ",";
			for (int i=0; i<Catalog.Operators.Length; i++)						
				_tokens[i+4] = Catalog.Operators[i];									
		}

		public string[] Tokens
		{
			get
			{
				return _tokens;
			}
		}		

		/// <summary>
		/// Example: "a + (b)" becomes "a + PAR(b)" and is then wrapped as the Identity name
		/// followed by "(a + PAR(b))" before its calls and operators are resolved.
		/// </summary>
		public string ParseFormula(string formula)
		{
			string tempFormula = formula;
			tempFormula = this.ReplaceParenthesis(tempFormula);
			tempFormula = Catalog.GetFunctionName(typeof(Identity)) + "(" + tempFormula + ")";
			tempFormula = SolveParameters(tempFormula);
			return tempFormula;
		}

		/// <summary>
		/// Each pass finds the next function name after Position and replaces the text between its
		/// parentheses with the recursively solved arguments. When no name remains, Solve handles
		/// the PAR groups and the operators of the whole string. The name is uppercased only for
		/// the search, so the formula keeps its case.
		/// </summary>
		private string SolveParameters(string formula)
		{
			string tempFormula = formula;
			int Position = 0;
			int functionNameIndex = 0;
			// IndexOfAny returns the string length when it finds nothing, so the second test is
			// what ends the loop.
			while ((functionNameIndex != -1) &&  (functionNameIndex < tempFormula.Length)) 
			{
				string killedStr = KillContent(tempFormula, Position, Direction.LeftToRight, "[", "]");
				// The search starts strictly after Position. Because sameLevelSearch is false, it
				// also looks inside parentheses, so names nested in arguments are found too.
				functionNameIndex = IndexOfAny(Position, killedStr.ToUpper(), Catalog.FunctionNames, false);
				if ((functionNameIndex != -1) && (functionNameIndex < tempFormula.Length))
				{
					// The name runs up to the next "(". parOpenIndex takes that "(" to follow the
					// catalog name directly, with no space between them.
					string possibleFunctioName = killedStr.Substring(functionNameIndex, killedStr.IndexOf("(", functionNameIndex) - functionNameIndex);
					Function curFunc = Catalog.GetFunction(possibleFunctioName);
					int parOpenIndex = functionNameIndex + curFunc.Name.Length;
					// Nested parentheses are paired, so this is the ")" that matches the call, not
					// the first ")" after it.
					int parCloseIndex = GetClosingParenthesisIndex(functionNameIndex + curFunc.Name.Length, tempFormula);

					// The substring keeps both parentheses, as SplitParameters requires.
					string[] parameters = SplitParameters(tempFormula.Substring(parOpenIndex, parCloseIndex - parOpenIndex + 1));

					#region Method 1
					// Rebuilds the call as the prefix up to and including "(", then each solved
					// argument joined by ", " (the trailing ", " is cut off), then the text from
					// the matching ")" on. Example: "F(a,b)" becomes "F(a, b)" when each argument
					// solves to itself.
					string auxCalc = tempFormula.Substring(0, parOpenIndex + 1);
					if (parameters.Length > 0)
					{
						for (int i = 0; i < parameters.Length; i++)
							auxCalc += SolveParameters(parameters[i].Trim()) + ", ";
						auxCalc = auxCalc.Substring(0, auxCalc.Length - 2);
					}
					auxCalc += tempFormula.Substring(parCloseIndex, tempFormula.Length - parCloseIndex);
					tempFormula = auxCalc;
					#endregion
	
					// The prefix up to "(" is unchanged, so the name still sits at
					// functionNameIndex, and the next search starts past its first character.
					Position = functionNameIndex + 1;
				}
			}
			string solvedFormula = Solve(tempFormula);			
			return solvedFormula;
		}

		private string ReplaceWildCards(string tempFormula, ArrayList WildCards)
		{
			string StrWildCard = string.Empty;
			for (int i = (WildCards.Count - 1); i >= 0; i--)
			{								
				StrWildCard = new string(WILDCARD.ToCharArray(), 0, i+1);
				tempFormula = tempFormula.Replace(StrWildCard, WildCards[i].ToString());
			}

			return tempFormula;
		}

		/// <summary>
		/// Splits a parenthesized argument list on top-level commas. A comma is taken only when no
		/// "(" comes before it; otherwise the scan jumps to that group's matching ")". Example:
		/// "(a, F(b, c), d)" gives "a", "F(b, c)" and "d", and "()" gives an empty array.
		/// </summary>
		internal string[] SplitParameters(string rawParameters) 
		{
			if (!rawParameters.StartsWith("(") || !rawParameters.EndsWith(")")) 
				throw new Exception("rawParameters must start and end with parenthesis");

			string auxParameters = rawParameters.Substring(1, rawParameters.Length - 2);
			int parOpenIndex = 0, parCloseIndex = 0, commaIndex = -1;
			ArrayList parameters = new ArrayList();
			// parCloseIndex is where the scan starts in the remaining text. It goes back to 0 each
			// time an argument is cut off the front.
			while ((parCloseIndex) <= auxParameters.Length)
			{
				parOpenIndex = auxParameters.IndexOf("(", parCloseIndex);
				commaIndex = auxParameters.IndexOf(",", parCloseIndex);
				if (commaIndex == -1) 
				{
					// With no comma left, the whole remainder, nested groups included, is the last
					// argument.
					parameters.Add(auxParameters);
					break;
				}
				if ((commaIndex < parOpenIndex) || (parOpenIndex == -1))
				{
					parameters.Add(auxParameters.Substring(0, commaIndex));
					int indexParam = commaIndex + 1;
					auxParameters = (auxParameters.Substring(indexParam, auxParameters.Length - indexParam)).Trim();
					parCloseIndex = 0;
					
				}
				else
				{
					parCloseIndex = GetClosingParenthesisIndex(parOpenIndex, auxParameters);
				}
			}
			string[] parametersVar = new string[parameters.Count];
			for (int i = 0; i < parameters.Count; i++)
				parametersVar[i]= parameters[i].ToString();

			// An empty list "()" leaves a single empty string, which becomes no arguments.
			if ((parametersVar.Length == 1) && (parametersVar[0] == string.Empty))
				return new string[0];

			return parametersVar;
		}

		/// <summary>
		/// Solves the content of each top-level PAR( ) group recursively, then rewrites the
		/// operators of the resulting text.
		/// </summary>
		private string Solve(string formula)
		{
			int parCloseIndex = 0;
			string tempFormula = formula;
			ArrayList pointsList = new ArrayList();
			ArrayList solveParams = new ArrayList();
			int parOpenIndex = tempFormula.IndexOf("PAR");
			while (parOpenIndex != -1)
			{
				int auxCtxparOpen = parOpenIndex + 3;
				while (((tempFormula.Length) >= auxCtxparOpen) && (tempFormula.Substring(auxCtxparOpen) == " "))
					auxCtxparOpen++;

				parCloseIndex = auxCtxparOpen;
				// If no "(" follows, nothing is recorded and the next search starts right after
				// "PAR".
				if (tempFormula.Substring(auxCtxparOpen,1) == "(")
				{
					// Starting at parOpenIndex + 3 puts the depth count on the "(" itself. The
					// content lies from parOpenIndex + 4 up to parCloseIndex.
					parCloseIndex = GetClosingParenthesisIndex(parOpenIndex + 3, tempFormula);
					string solvedParam = Solve(formula.Substring(parOpenIndex + 4, (parCloseIndex - (parOpenIndex+4))));
					// Point serves only as a pair: X is the first content index and Y is the
					// closing parenthesis.
					pointsList.Add(new Point(parOpenIndex + 4, parCloseIndex));
					solveParams.Add(solvedParam);
				}

				// Continuing after the closing parenthesis skips PAR groups nested in this one,
				// because the recursive call has already solved them.
				parOpenIndex = tempFormula.IndexOf("PAR", parCloseIndex);
			}

			// Spans are replaced from last to first, so a solved text of a different length never
			// shifts a span that is still waiting. Example: with spans 4–7 and 12–15, replacing
			// 12–15 first leaves 4–7 valid.
			for (int i = (solveParams.Count - 1); i >= 0; i--)
				tempFormula = tempFormula.Substring(0, ((Point)pointsList[i]).X)	+ solveParams[i].ToString()	+ tempFormula.Substring(((Point)pointsList[i]).Y, (tempFormula.Length - ((Point)pointsList[i]).Y));

			return this.SolveOperators(tempFormula);
		}

		/// <summary>
		/// The extra Identity-name-plus-"(" entry is an operand edge, so an operand next to the
		/// wrapper stops after its "(" instead of taking in the function name.
		/// </summary>
		private void BuildCustomTokenList()
		{
			if (_customTokens == null)
			{
				_customTokens = new string[Catalog.Operators.Length+1];
				for (int i=0; i<Catalog.Operators.Length; i++)
					_customTokens[i] = Catalog.Operators[i];
				_customTokens[_customTokens.Length-1] = Catalog.GetFunctionName(typeof(Identity)) + "(";
			}
		}

		/// <summary>
		/// Rewrites one infix operator at a time into "_Name(left, right)" and restarts from the
		/// first catalog operator after every rewrite, until a full pass finds none. Operators
		/// earlier in Catalog.Operators are rewritten first, so that array's order acts as
		/// precedence.
		/// </summary>
		private string SolveOperators(string formula)
		{
			// A plain number, such as a solved argument, needs no rewriting.
			if (Manager.Syntax.IsNumber(formula))
				return formula;

			string tempFormula = formula;
			BuildCustomTokenList();
			int i = 0;
			// i ends as -1 only when a full pass over all operators found nothing, and that ends
			// the loop.
			while ((i != -1) && (i != tempFormula.Length)) 
			{
				for (int j = 0; j < Catalog.Operators.Length; j++) 
				{
					string aux = tempFormula;
					// Masking [..] keeps characters inside member names from being read as
					// operators. The mask has the same length, so i is also valid in tempFormula.
					aux = KillContent(aux, 0, Direction.LeftToRight, "[", "]");
					i = aux.IndexOf(Catalog.Operators[j]);
					// Operators of equal precedence are taken left to right: the leftmost of them first.
					for (int k = j + 1; (i != -1) && (k < Catalog.Operators.Length) && (Catalog.GetFunctionByOperator(Catalog.Operators[k]).Precedence == Catalog.GetFunctionByOperator(Catalog.Operators[j]).Precedence); k++)
						if ((aux.IndexOf(Catalog.Operators[k]) != -1) && (aux.IndexOf(Catalog.Operators[k]) < i))
						{
							// Only the run of operators right after j with the same precedence is
							// compared. Example: in "a - b + c", if "-" follows "+" in that run,
							// the "-" at 2 is taken over the "+" at 6.
							i = aux.IndexOf(Catalog.Operators[k]);
							j = k;
						}
					if ((i != -1) && (i != tempFormula.Length)) 
					{
							// indexToLeft is the position just past the nearest token on the left,
							// or 0 if there is none. indexToRight is the nearest token on the
							// right, or the length if there is none. Parenthesized and bracketed
							// text is masked for both searches.
							int indexToLeft = LastIndexOfAny(i, tempFormula, _customTokens);
							int indexToRight = IndexOfAny(i, tempFormula, _customTokens);							
							string OperatorOnFormula = Catalog.Operators[j];														
							// May widen either edge and turn OperatorOnFormula into a
							// two-character comparison, or keep a signed number inside an operand.
							this.CheckExceptions(tempFormula, ref indexToLeft, ref indexToRight, ref OperatorOnFormula, _customTokens);									    
							Function function;
							string start, FunctionString, end, rest;
							// Unary minus: "-5" becomes "_" plus the Opposite function's name plus
							// "(5)". The operand ends where the word after the sign ends.
							if (IsMinus(i, tempFormula))
							{
								function = Catalog.GetFunction("Opposite");
								indexToRight = GetEndingWordIndex(i + 1, tempFormula) + 1;

								start = tempFormula.Substring(0, i);
								FunctionString = "_" + function.Name + "(";
								end = tempFormula.Substring(i + OperatorOnFormula.Length, indexToRight - (i + OperatorOnFormula.Length)).Trim() + ")";
								rest = tempFormula.Substring(indexToRight, tempFormula.Length - indexToRight);
							}
							else
							{
								//Fix for cases like var1 -var2
								if ((indexToLeft - 1 >= 0) && IsMinus(indexToLeft - 1, tempFormula))
									indexToLeft -= 1;

								function = Catalog.GetFunctionByOperator(OperatorOnFormula);
								start = tempFormula.Substring(0, indexToLeft);
								FunctionString = "_" + function.Name + "(" + tempFormula.Substring(indexToLeft, i - indexToLeft).Trim();
								end = ", " + tempFormula.Substring(i + OperatorOnFormula.Length, indexToRight - (i + OperatorOnFormula.Length)).Trim() + ")";
								rest = tempFormula.Substring(indexToRight, tempFormula.Length - indexToRight);
							}
							// All pieces are trimmed. Example with a binary "-" in "a - b + c":
							// start is empty, the call part is "_Name(a", end is ", b)" and rest
							// is "+ c", giving "_Name(a, b)+ c".
							tempFormula = start.Trim() + FunctionString.Trim() + end.Trim() + rest.Trim();
							// Restarting on the new text, the next pass in the example finds "+".
							// The call's parentheses are masked, so all of "_Name(a, b)" becomes
							// the left operand.
							break;	
					}
				}
			}
			return tempFormula;
		}
		
		/// <summary>
		/// A "-" counts as a sign only when the word after it is a Number and the word before it is
		/// an opening parenthesis, a comma, the beginning of the line or an operator. Otherwise it
		/// is the binary operator.
		/// </summary>
		private bool IsMinus(int index, string str)
		{
			if (str[index] != '-') return false;
			int prevWordIndex = this.GetPreviousWordIndex(index, str);
			int nextWordIndex = this.GetNextWordIndex(index, str);
			string prevWord = this.GetWordByIndex(prevWordIndex, str);
			string nextWord = this.GetWordByIndex(nextWordIndex, str);
			WordType prevWordType = Manager.Syntax.GetWordTypeByWord(prevWord);
			WordType nextWordType = Manager.Syntax.GetWordTypeByWord(nextWord);

			if (nextWordType == WordType.Number)
				switch (prevWordType)
				{
					case WordType.ReservedToken_OpenParenthesis:					
					case WordType.ReservedToken_Comma:
					case WordType.BeginningOfLine:
					case WordType.Operator:
						return true;
				}				
			
			return false;
		}

		/// <summary>
		/// indexToRight is the next token, so nextChr is that token's first character. The first
		/// case that matches wins.
		/// </summary>
		private void CheckExceptions(string formula, ref int indexToLeft, ref int indexToRight, ref string Operator, string [] tokens)
		{
			string nextChr;			
			if (indexToRight >= formula.Length)
				nextChr = "";
			else
				nextChr = formula.Substring(indexToRight, 1);

			string prevChr = formula.Substring(indexToLeft, 1);			

			// For a two-character operator, the search from i + 1 may have stopped on the
			// operator's own second character, so the right edge moves on to the next token.
			if ((Operator == ">=") || (Operator == "<=") || (Operator == ">=") || (Operator == "<>"))
			{				
				indexToRight = IndexOfAny(indexToRight + 1, formula, tokens);
				return;
			}
			// Example: in "a>=b" with ">" found at 1, nextChr is "=" at 2. The operator becomes
			// ">=" and the right edge moves to 4, the length, so the right operand is "b".
			if ((Operator == ">") && nextChr == "=")
			{				
				indexToRight = IndexOfAny(indexToRight + 1, formula, tokens);
				Operator = ">=";
				return;
			}
			if ((Operator == "<") && (nextChr == "="))
			{				
				indexToRight = IndexOfAny(indexToRight + 1, formula, tokens);
				Operator = "<=";
				return;
			}
			if ((Operator == "<") && (nextChr == ">"))
			{				
				indexToRight = IndexOfAny(indexToRight + 1, formula, tokens);
				Operator = "<>";
				return;
			}
			// The same joining seen from the second character: the left edge is searched again
			// from before the first character.
			if ((Operator == "=") && (prevChr == ">"))
			{				
				indexToLeft = LastIndexOfAny(indexToLeft - 1, formula, tokens);
				Operator = ">=";				
				return;
			}
			if ((Operator == "=") && (prevChr == "<"))
			{				
				indexToLeft = LastIndexOfAny(indexToLeft - 1, formula, tokens);
				Operator = "<=";				
				return;
			}
			if ((Operator == ">") && (prevChr == "<"))
			{				
				indexToLeft = LastIndexOfAny(indexToLeft - 1, formula, tokens);
				Operator = "<>";				
				return;
			}
			// A signed number to the right, as in "a*-5", stays inside the right operand because
			// the edge moves past the sign. The next case does the same for the left edge.
			if ((nextChr == "-") && IsMinus(indexToRight, formula))
			{				
				indexToRight = IndexOfAny(indexToRight + 1, formula, tokens);
				return;
			}

			if ((prevChr == "-") && IsMinus(indexToLeft, formula))
			{				
				indexToLeft = LastIndexOfAny(indexToLeft - 1, formula, tokens);
				return;
			}
		}

		private int IndexOfAny(int index, string str, string[] tokens) 
		{
			return this.IndexOfAny(index, str, tokens, true);
		}

		/// <summary>
		/// Returns the earliest position strictly after index of any token once masked text is
		/// skipped. It returns the string length when there is none, because the int.MaxValue start
		/// value fails the length test. An index equal to the length returns the length at once.
		/// </summary>
		private int IndexOfAny(int index, string str, string[] tokens, bool sameLevelSearch)
		{
			if (index == str.Length)
				return str.Length;

			string aux = str;
			if (sameLevelSearch)
				aux = KillContent(aux, index, Direction.LeftToRight, "(", ")");

			aux = KillContent(aux, index, Direction.LeftToRight, "[", "]");			

			int tmpIndex = int.MaxValue;
			int tmpMin = int.MaxValue;
			foreach (string token in tokens) 
			{
				tmpMin = aux.IndexOf(token, index + 1);
				if (tmpMin != -1 && tmpMin < tmpIndex)
					tmpIndex = tmpMin;
			}			
			if (tmpIndex - 1 > aux.Length || tmpIndex == -1)
				return aux.Length;
			else
				return tmpIndex;			
		}

		/// <summary>
		/// Mirror of IndexOfAny to the left: returns the position just past the end of the nearest
		/// token before index, or 0 if there is none. Example: in "a+b*c" with "*" at 3, the "+" at
		/// 1 gives 2, the start of "b".
		/// </summary>
		private int LastIndexOfAny(int index, string str, string[] tokens)
		{
			if (index == 0)
				return 0;
			
			string aux = str;
			
			aux = this.KillContent(aux, index, Direction.RightToLeft, ")", "(");
			aux = this.KillContent(aux, index, Direction.RightToLeft, "]", "[");			

			int maxIndex = int.MinValue;
			int tmpMax = int.MinValue;
			foreach (string token in tokens) 
			{
				tmpMax = aux.LastIndexOf(token, index - 1);
				if (tmpMax != -1 && tmpMax > maxIndex)
				{
					tmpMax = tmpMax + token.Length;
					maxIndex = tmpMax;
				}
			}			
			if ((maxIndex + 1) < 0 || maxIndex == -1) 
				return 0;
			else 
				return maxIndex;						
		}

		/// <summary>
		/// Overwrites each Open…Close span with the same number of '#' characters, so later
		/// searches skip its inside while every index still matches the string passed in. Going
		/// left to right the spans start at or after index; going right to left callers pass the
		/// closing character as OpenToken. Example: "a+[x-y]-b" from 0 becomes "a+#####-b".
		/// </summary>
		public string KillContent(string str, int index, Direction d, string OpenToken, string CloseToken)
		{
			string aux = str;
			int indexKill, nextToken;
			if (d == Direction.RightToLeft)
			{
				nextToken = aux.LastIndexOf(OpenToken, index);
				do
				{
					indexKill = GetTokenIndex(nextToken, aux, d, OpenToken, CloseToken);
					// -1 means the span never closes, so it is masked to the start of the string.
					// The left-to-right branch masks to the end instead.
					if (indexKill == -1 && nextToken != -1)
						indexKill = 0;
					if (nextToken != -1)
					{
						aux = aux.Substring(0, indexKill) + new string('#', nextToken - indexKill + 1)+ aux.Substring(nextToken + 1, aux.Length - (nextToken + 1));
						nextToken = aux.LastIndexOf(OpenToken, indexKill);
					}
				} while (nextToken != -1);
			}
			else if (d == Direction.LeftToRight)
			{
				nextToken = aux.IndexOf(OpenToken, index);
				do
				{
					indexKill = GetTokenIndex(nextToken, aux, d, OpenToken, CloseToken);
					if (indexKill == -1 && nextToken != -1)
						indexKill = str.Length - 1;

					if (nextToken != -1)
					{
						aux = aux.Substring(0, nextToken) + new string('#', indexKill - nextToken + 1) + aux.Substring(indexKill + 1, aux.Length - (indexKill + 1));
						nextToken = aux.IndexOf(OpenToken, indexKill);
					}
				} while (nextToken != -1);
			}				

			return aux;
		}
		
		/// <summary>
		/// Leaves each "(" that directly follows a catalog function name alone and prefixes every
		/// other "(" with "PAR", so grouping parentheses can be told apart from call parentheses.
		/// Call parentheses are hidden as WILDCARD while "PAR" is inserted and restored afterwards.
		/// Example: if F is a catalog name, "F(a, (b))" becomes "F(a, PAR(b))".
		/// </summary>
		private string ReplaceParenthesis(string formula)
		{
			if (formula.IndexOf(WILDCARD) != -1)
				throw new Exception("Wildcard exists in formula: 'CalculusParser -> ReplaceParenthesis'");
			
			// Replace Parenthesis by Wildcards
			string newFormula = formula;		

			//In OpenParenthesis Case att the final - its not posible to use NegativeLookBehind
			newFormula = Regex.Replace(newFormula, BuildRegularExpression("("), new MatchEvaluator(this.ReplaceLastCharByWildCard), RegexOptions.IgnoreCase);
			newFormula = newFormula.Replace("(", "PAR(");
			newFormula = Regex.Replace(newFormula, BuildRegularExpression(WILDCARD), new MatchEvaluator(this.ReplaceLastCharByOpeningParenthesis), RegexOptions.IgnoreCase);			

			return newFormula;
		}

		private string ReplaceLastCharByWildCard(Match m)
		{			
			return m.Value.Substring(0, m.Value.Length - 1) + WILDCARD;
		}
			
		private string ReplaceLastCharByOpeningParenthesis(Match m)
		{			
			return m.Value.Substring(0, m.Value.Length - 1) + "(";
		}
		
		/// <summary>
		/// Builds "(Name1|Name2|…)\c", which matches any catalog function name followed by the
		/// character c. The names are inserted as they are.
		/// </summary>
		private string BuildRegularExpression(string c)
		{
			string regExp = "(";
			foreach (Function func in Catalog.Functions)
				regExp += func.Name + "|";
			
			// Drops the trailing "|".
			regExp = regExp.Remove(regExp.Length - 1, 1);
			regExp = regExp + ")\\" + c;			
			return regExp;

		}

		/// <summary>
		/// Uses the first occurrence of word in the text box and returns the index of its last
		/// character.
		/// </summary>
		public int GetEndingWordIndex(string word)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return  GetStartingWordIndex(word, formula) + word.Length - 1;
		}

		public int GetEndingWordIndex(string word, string str)
		{
			return GetStartingWordIndex(word, str) + word.Length - 1;
		}			

		public int GetEndingWordIndex(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return GetEndingWordIndex(index, formula);
		}			

		public int GetEndingWordIndex(int index, string str)
		{
			return this.GetEndingWordIndex(index, str, false);
		}

		/// <summary>
		/// Returns the last index of the word that contains index, which is the position just
		/// before the next separator token. A '-' followed by a number is not treated as a
		/// separator in the text box's own text, so "-5" stays one word there; parsed strings
		/// keep the sign apart for IsMinus.
		/// </summary>
		public int GetEndingWordIndex(int index, string str, bool ignoreWhiteSpace)
		{						
			// At or past the last character, the word ends at the end of the string.
			if (index >= str.Length - 1)
				return str.Length - 1;

			if (str.Substring(index, 1) == " ")
				return index;

			// The comparison is by content, so any string equal to the text box text also gets the
			// text box rule for "-".
			bool isBoxText = str == ((Control)Manager.FormulaTextBox).Text;
			// Bracketed names are masked from index on, so spaces or operators inside [..] do not
			// end the word.
			str = this.KillContent(str, index, Direction.LeftToRight, "[", "]");			
			
			int tmpIndex = int.MaxValue, tmpMin = int.MaxValue;
			foreach (string token in _tokens) 
			{
				if (ignoreWhiteSpace && token == " ") continue;

				if (str.Substring(index, 1) == token)
				{
						if (token == "-" && isBoxText && Manager.Syntax.IsNumber(GetNextCharacter(index, str)))
							continue;
						else
							return index;
				}					
				tmpMin = str.IndexOf(token, index + 1);
				if (tmpMin != -1 && tmpMin < tmpIndex)
					tmpIndex = tmpMin;
			}					
			// The word ends just before the nearest separator after index. Example: in "ab+cd",
			// index 0 gives 1.
			if (tmpIndex != int.MaxValue)
				return tmpIndex - 1;
			else
				return str.Length - 1;			
		}
		
		public int GetStartingWordIndex(string word)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return GetStartingWordIndex(word, formula);
		}
		
		/// <summary>
		/// A plain IndexOf, so the first occurrence wins and an absent word gives -1.
		/// </summary>
		public int GetStartingWordIndex(string word, string str)
		{
			int indexStr;
			indexStr = str.IndexOf(word);
			return indexStr;
		}

		public int GetStartingWordIndex(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetStartingWordIndex(index, formula);
		}

		public int GetStartingWordIndex(int index, string str)
		{
			return this.GetStartingWordIndex(index, str, false);
		}

		/// <summary>
		/// Mirror of the ending search: returns index itself when it sits on a space or separator,
		/// otherwise one past the nearest separator before it, or 0. Example: in "ab+cd", index 4
		/// gives 3.
		/// </summary>
		public int GetStartingWordIndex(int index, string str, bool ignoreWhiteSpace)
		{						
			if (index <= 0)
				return 0;
												
			if (str.Substring(index, 1) == " ")
				return index;

			// Bracketed spans closing at or before index are masked, so their spaces and operators
			// do not start a word.
			str = this.KillContent(str, index, Direction.RightToLeft, "]", "[");			
						
			int tmpIndex = -1, tmpMax = -1;
			foreach (string token in _tokens) 
			{
				if (ignoreWhiteSpace && token == " ") continue;

				if (str.Substring(index, 1) == token)
					return index;
				tmpMax = str.LastIndexOf(token, index - 1);
				if (tmpMax != -1 && tmpMax > tmpIndex)
					tmpIndex = tmpMax;
			}					
			if (tmpIndex != -1)
				return tmpIndex + 1;
			else
				return 0;												
		}
		
		public string GetWordByIndex(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetWordByIndex(index, formula);
		}

		/// <summary>
		/// -1, which GetPreviousWordIndex returns at the start of a string, gives null. A lone "-"
		/// is joined with the word after it when the pair is a number. Example: in "3*-5" at index
		/// 2, the result is "-5" if IsNumber accepts it.
		/// </summary>
		public string GetWordByIndex(int index, string str)
		{
			if (index == -1)
				return null;

			int startWordIndex = this.GetStartingWordIndex(index, str);
			int endWordIndex = this.GetEndingWordIndex(index, str);
			if (endWordIndex - startWordIndex + 1 < 0)
				return null;
			
			// Clips a word that would run past the end of the string.
			if ((startWordIndex + (endWordIndex - startWordIndex + 1)) > str.Length)
				return str.Substring(startWordIndex, str.Length - startWordIndex);

			string result = str.Substring(startWordIndex, endWordIndex - startWordIndex + 1);
			if (result == "-")
			{
				endWordIndex = this.GetEndingWordIndex(index + 1, str);
				string tmp = str.Substring(startWordIndex, endWordIndex - startWordIndex + 1);
				if (Manager.Syntax.IsNumber(tmp))
					result = str.Substring(startWordIndex, endWordIndex - startWordIndex + 1);
			}
			return result;						
		}
		
		/// <summary>
		/// startIndex must be on the "(" to match. Returns the matching ")" or -1.
		/// </summary>
		public int GetClosingParenthesisIndex(int startIndex, string str)
		{				
			return GetTokenIndex(startIndex, str, Direction.LeftToRight, "(", ")");			
		}

		/// <summary>
		/// startIndex must be on the ")". Returns the matching "(" or -1.
		/// </summary>
		public int GetOpeningParenthesisIndex(int startIndex, string str)
		{
			return GetTokenIndex(startIndex, str, Direction.RightToLeft, ")", "(");
		}

		/// <summary>
		/// Counts depth from 1 at startIndex and steps to whichever comes first of the next open or
		/// close token. Returns the position where the depth falls to 0, or -1 when no close token
		/// remains. Example: "(a(b)c)" from 0 visits 2 (depth 2), 4 (depth 1) and 6 (depth 0) and
		/// returns 6.
		/// </summary>
		private int GetTokenIndex(int startIndex, string str, Direction d, string OpenToken, string CloseToken)
		{
			int nextToken = 1;
			int index = startIndex;
			int open = -1;
			int close = -1;
			
			bool tokenIsOpen = false;
			
			while (nextToken > 0)
			{				
				if (d == Direction.LeftToRight && (index < (str.Length - 1)))
				{
					open = str.IndexOf(OpenToken, index + 1);
					close = str.IndexOf(CloseToken, index + 1);
					tokenIsOpen = open < close;
				}
				else if ((d == Direction.RightToLeft) && (index > 0))
				{
					open = str.LastIndexOf(OpenToken, index - 1);
					close = str.LastIndexOf(CloseToken, index - 1);
					tokenIsOpen = open > close;
				}
				if (open != -1 && tokenIsOpen)
				{
					index = open;
					nextToken++;
				}
				else
				{
					if (close == -1)
						return -1;
					index = close;
					nextToken--;
				}
			}
			return index;			
		}		

		public string GetNextCharacter(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetNextCharacter(index, formula);
		}

		/// <summary>
		/// Returns the first non-space character after index, or "" when only spaces follow.
		/// </summary>
		public string GetNextCharacter(int index, string str)
		{
			int i = index;
			string text = str;
			while (i < text.Length)
			{
				i++;
				if (i >= text.Length)
					return "";
				if (text[i].ToString() != " ")
					return text[i].ToString();
			}

			return "";
		}

		public string GetPreviousCharacter(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetPreviousCharacter(index, formula);
		}

		/// <summary>
		/// Returns the first non-space character before index, or "" when only spaces precede it.
		/// </summary>
		public string GetPreviousCharacter(int index, string str)
		{
			int i = index - 1;
			string text = str;
			for (; i >= 0; i--)
			{
				if (text[i].ToString() != " ")
					return text[i].ToString();
			}

			return "";
		}

		public int GetNextWordIndex(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetNextWordIndex(index, formula);
		}

		/// <summary>
		/// Returns the index of the first non-space character after the current word, or -1 when
		/// the string ends first. Example: "ab  cd" from 0 gives 4.
		/// </summary>
		public int GetNextWordIndex(int index, string str)
		{
			int endingWordIndex = this.GetEndingWordIndex(index, str);
			int i = 1;
			if ((endingWordIndex + i) >= str.Length) 
				return -1;
			while (str[endingWordIndex + i].ToString() == " ")
			{
				i++;
				if ((endingWordIndex + i) >= str.Length)
					return -1;
			}
			return endingWordIndex + i;
		}

		/// <summary>
		/// -1 from GetNextWordIndex is passed on unchanged.
		/// </summary>
		public WordType GetNextWordType(int index, string str)
		{
			int startIndex = this.GetNextWordIndex(index, str);			
			return Manager.Syntax.GetWordTypeByIndex(startIndex, str);
		}

		public int GetPreviousWordIndex(int index)
		{
			string formula = ((Control)Manager.FormulaTextBox).Text;
			return this.GetPreviousWordIndex(index, formula);
		}

		/// <summary>
		/// Returns the last character of the previous word, which may be a separator such as "(" or
		/// ",". Returns -1 when the current word starts the string or only spaces precede it.
		/// IsMinus relies on this to see what comes before a "-".
		/// </summary>
		public int GetPreviousWordIndex(int index, string str)
		{
			int startingWordIndex = this.GetStartingWordIndex(index, str);
			if (startingWordIndex == 0) 
				return -1;	
			int i = 1;
			while (str[startingWordIndex - i].ToString() == " ")
			{
				i++;
				if ((startingWordIndex - i) < 0)
					return -1;
			}
			return startingWordIndex - i;					
		}

		public WordType GetPreviousWordType(int index, string str)
		{
			int startIndex = this.GetPreviousWordIndex(index, str);
			return Manager.Syntax.GetWordTypeByIndex(startIndex, str);
		}

		/// <summary>
		/// Only calculated members carry a function tree. Any other member gives an empty string.
		/// </summary>
		public string ReverseEngineerFormula(OlapElement SelectedMember)
		{
			if (SelectedMember.MemberType != MemberType.CalculatedMember)
				return string.Empty;

			Ixnetra.News.Olap.Helper.CalculatedMember CalculatedProperty = (Ixnetra.News.Olap.Helper.CalculatedMember) SelectedMember;
			string formula = this.GenerateFunctionString(CalculatedProperty.RootFunction);
			return formula;
		}

		/// <summary>
		/// Writes a function tree back as text, recursing into its arguments. Call-form functions
		/// print "Name(" … ")" with ", " between arguments. Identity prints only its arguments
		/// unless it is also a Bound. Operator-form functions print " Sign " between arguments, and
		/// Opposite adds a leading "-".
		/// </summary>
		private string GenerateFunctionString(Function f)
		{
			// Length of the last separator written, which is cut off at the end: 2 for ", ", 2 +
			// Sign.Length for " Sign ", and 0 when none was written. Example: "+" with a and b
			// builds "a + b + ", and cutting 3 leaves "a + b".
			int replacedCount = 0;
			string functionStr = string.Empty;
			if (!f.IsInOperatorForm)
			{				
				//show function name such as identity,opposite,add, etc.
				if (!(f is Ixnetra.News.Olap.Helper.Functions.Identity) || f is Ixnetra.News.Olap.Helper.Functions.Bound)
				{
					functionStr += f.Name + "(";
				}
			}
			if (f is Ixnetra.News.Olap.Helper.Functions.Parenthesis)
			{
				// A Parenthesis drops its name and keeps only "(" and the closing ")".
				functionStr = functionStr.Replace(f.Name, string.Empty);
			}
			if (f is Ixnetra.News.Olap.Helper.Functions.Opposite)
			{
				functionStr += "-";
			}

			foreach (object argument in f.Arguments)
			{
				if (argument is Function)
				{
					functionStr += GenerateFunctionString((Function) argument);
				}
				else if (argument is MemberRef)
				{
					// The member ID is passed through TextEncoding.Decode before it is written.
					functionStr += TextEncoding.Decode(((MemberRef) argument).Member.ID);
				}
				else if (argument is NullElement)
				{
					// A null element writes nothing but still gets a separator after it.
					functionStr += "";
				}
				else if (argument is Scalar)
				{
					functionStr += ((Scalar) argument).Value.ToString();
				}

				if (!f.IsInOperatorForm)
				{
					functionStr += ", ";
					replacedCount = 2;
				}
				else
				{
					if (!(f is Ixnetra.News.Olap.Helper.Functions.Opposite))
					{
						functionStr += " " + f.Sign + " ";
						replacedCount = 2 + f.Sign.Length;
					}
				}
			}

			//remove last comma and blank
			functionStr = functionStr.Remove(functionStr.Length - replacedCount, replacedCount);

			if (!f.IsInOperatorForm)
			{				
				if (!(f is Ixnetra.News.Olap.Helper.Functions.Identity) || f is Ixnetra.News.Olap.Helper.Functions.Bound)
				{
					functionStr += ")";
				}
			}

			return functionStr;
		}
	}
}
