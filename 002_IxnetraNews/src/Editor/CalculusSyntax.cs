/*
 * Validates a formula typed in the editor's text box token by token, marks the spans of malformed
 * tokens and records which OLAP members the formula references. ValidateSyntaxAndDisplayErrors
 * first collapses runs of spaces after commas and closing parentheses, then runs FindSyntaxErrors.
 * FindSyntaxErrors walks the words given by the manager's parser, classifies each with
 * GetWordTypeByWord and dispatches it to a per-type validator. Most validators check neighbours
 * through GetWhatCanFollow, and member checks go through SearchDimensions, which fills
 * MembersFound and fixes ActiveDimension on the first hit. Members in the second argument of BOUND
 * are collected separately in MembersBoundFound, and some validators edit the text box during the
 * scan, so the scan rereads it.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using System.Text.RegularExpressions;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

#region CalculusSyntax - Syntax Validation

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Provides methods to check the syntax of the expression and notify with a 
	/// wavy red mark to notify any error
	/// </summary>
	public class CalculusSyntax 
	{
		/// <summary>
		/// Set once any member resolves; after that SearchDimensions answers from the MembersFound
		/// cache or searches only ActiveDimension.
		/// </summary>
		private bool HasOneMember=false;

		/// <summary>
		/// Dimension of the first member resolved in the formula; later member searches are
		/// restricted to it.
		/// </summary>
		internal DimensionSelection ActiveDimension=null;

		/// <summary>
		/// Maps encoded member name to MemberRef for members outside BOUND's second argument;
		/// cleared and rebuilt on every FindSyntaxErrors call.
		/// </summary>
		private System.Collections.Hashtable MembersFound=new System.Collections.Hashtable();
		/// <summary>
		/// Same mapping for members in the second argument of BOUND, kept apart so they neither set
		/// nor are limited by the main formula's ActiveDimension.
		/// </summary>
		private System.Collections.Hashtable MembersBoundFound=new System.Collections.Hashtable();
		
		// object that will communicate the errors back to the formula editor
		CalculusManager Manager=null; 

		/// <summary>
		/// Syntax validator is created in the CalculusManager context. The expressions may contain
		/// functions and members of the OLAP view
		/// </summary>
		public CalculusSyntax(CalculusManager cm)
		{
			this.Manager = cm;
		}

		public void ClearFoundMembers()
		{
			this.MembersFound.Clear();
			this.MembersBoundFound.Clear();
		}

		/// <summary>
		/// While validating, it returns a the list of Start and End indexes of the errors occured. 
		/// JUST the index of not well formed elements. The method doesn telss 
		/// what is missing. If the position is given then the method returns the type of parenthesis and the function to which it belongs to.
		/// </summary>
		public System.Collections.ArrayList FindSyntaxErrors(System.Collections.ArrayList[] ParentesisStackAtPosition, int position)
		{
			// Each scan starts with no member and no active dimension, so the results depend only
			// on the current text.
			this.HasOneMember=false;
			this.ActiveDimension=null;

			// Starts at -1 because the loop increments before reading; after each word the index
			// jumps to the word's last character, so the next increment lands just after it.
			int chrIndex=-1;
			string expression=Manager.FormulaTextBox.Text;
			
			// list holding the starting and ending indexes of the wrong parts of the expression
			System.Collections.ArrayList    wrongIndexes=new System.Collections.ArrayList();
			// Parallel stacks: functionStack holds function names and "(" tokens, and
			// functionCurrentParameter holds a 1-based argument counter for each entry. For
			// "SUM(1,2" the stacks are [SUM, (] and [1, 2].
			System.Collections.ArrayList    functionStack=new System.Collections.ArrayList();
			System.Collections.ArrayList functionCurrentParameter = new System.Collections.ArrayList();
			
			MembersFound.Clear();
			MembersBoundFound.Clear();

			// iterate trough the expression and validate the syntax
			while(chrIndex<expression.Length)
			{
				chrIndex++;
				if (chrIndex == expression.Length)
				{
					break;
				}
				else if(Manager.FormulaTextBox.Text.Substring(chrIndex, 1)==" ")
				{
				}
				else
				{
					WordType wt = this.GetWordTypeByIndex(chrIndex);					
					string word = Manager.Parser.GetWordByIndex(chrIndex);

					// When a caller asks about a position, the stacks as they stand before this
					// word are copied into slot 0 (names) and slot 1 (argument counters). This
					// happens if the position lies between one character before the word and the
					// word's end.
					if (ParentesisStackAtPosition!=null && position>=chrIndex-1 && position<=chrIndex-1+word.Length)
					{
						ParentesisStackAtPosition[0].AddRange(functionStack);
						ParentesisStackAtPosition[1].AddRange(functionCurrentParameter);
					}

					// Words the classifier cannot place as a member, number, operator, function or
					// reserved token are errors.
					if (wt == WordType.None)
					{
						AddToWrongIndexes(wrongIndexes, chrIndex);
					}
					else 
					{
						
						switch(wt)
						{
							case WordType.Function :								
								if (! ValidateFunction(chrIndex))
								{									
									AddToWrongIndexes(wrongIndexes, chrIndex);															
								}

								// ValidateFunction may delete spaces between the name and its "(",
								// so the local copy used by the loop bound must be refreshed.
								expression = Manager.FormulaTextBox.Text;

								// The function name gets its own stack entry; its "(" pushes a
								// second one when the scan reaches it.
								functionStack.Add(word);
								functionCurrentParameter.Add(1);
								break;
							case WordType.Operator : 
								if (! ValidateOperator(chrIndex)) 
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}
								break; 
							case WordType.ReservedToken_OpenParenthesis :
								if (! ValidateOpenParenthesis(chrIndex))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}						
								functionStack.Add(word);								
								functionCurrentParameter.Add(1);
								break; 
							case WordType.Parameter :
								if (! ValidateParameter(chrIndex))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}
								break; 
							case WordType.ReservedToken_Comma :
								if (! ValidateComma(chrIndex))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}
								if (functionCurrentParameter.Count>0)
								{
									// A comma advances the counter of the innermost entry, which
									// is the most recently opened "(".
									functionCurrentParameter[functionCurrentParameter.Count-1] = (int)functionCurrentParameter[functionCurrentParameter.Count-1] + 1;
								}
								break; 
							case WordType.Member :
								bool validMember=false;
							
								// Inside the second argument of BOUND the member is resolved
								// against its own cache with HasOneMember and ActiveDimension
								// cleared. The main formula's state is then restored, so a bound
								// member from another dimension is not rejected by the first
								// member's dimension.
								if (this.IsStackOfSecondBoundParameter(functionStack,functionCurrentParameter))
								{									
									bool hasOneMemberBKP=this.HasOneMember;
									
									this.HasOneMember=false;

									System.Collections.Hashtable hashBKP=this.MembersFound;									
									this.MembersFound=this.MembersBoundFound;
									
									DimensionSelection dimSelBKP=this.ActiveDimension;
									this.ActiveDimension=null;

									validMember=this.ValidateMember(chrIndex);

									this.MembersBoundFound=this.MembersFound;
									this.HasOneMember=hasOneMemberBKP;
									this.MembersFound=hashBKP;
									this.ActiveDimension=dimSelBKP;
								}
								else
								{
									validMember=this.ValidateMember(chrIndex);
								}

								if (! validMember || ! ValidatePosition(chrIndex, wt))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}								
								break; 
							case WordType.ReservedToken_CloseParenthesis :								
																
								if (functionStack.Count>0)
								{
									// Pops the "(" entry and, if the entry below is a function
									// name rather than a bare "(", pops that too. So "SUM(...)"
									// leaves nothing behind, while "((...))" pops one level per
									// ")".
									functionStack.RemoveAt(functionStack.Count - 1);		
									functionCurrentParameter.RemoveAt(functionCurrentParameter.Count - 1);		

									if (functionStack.Count>0 && functionStack[functionStack.Count-1].ToString()!="(")
									{
										functionStack.RemoveAt(functionStack.Count - 1);		
										functionCurrentParameter.RemoveAt(functionCurrentParameter.Count - 1);		
									}
								}

								if (! ValidatePosition(chrIndex, wt))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}
								break; 
							default:
								if (! ValidatePosition(chrIndex, wt))
								{
									AddToWrongIndexes(wrongIndexes, chrIndex);
								}
								break;
						}
						// Jumps to the word's end so multi-character words are not re-examined
						// character by character.
						chrIndex = Manager.Parser.GetEndingWordIndex(chrIndex);
					}
				}
			}

			return wrongIndexes;
		}

		public bool IsStackOfSecondBoundParameter(System.Collections.ArrayList functionStack, System.Collections.ArrayList functionCurrentParameter)
		{
			// True when the innermost entry is a "(" directly after BOUND and exactly one comma
			// has been seen in it. For "BOUND([A],[B])" at [B] the stacks are [BOUND, (] and [1,
			// 2], so it returns true; at [A] the counter is still 1.
			bool retOK=functionStack.Count>1 && (string)functionStack[functionStack.Count-1]=="(" && functionStack[functionStack.Count-2].ToString().ToUpper().Trim()=="BOUND" && (int)functionCurrentParameter[functionStack.Count-1]==2;
			return retOK;
		}

		
		/// <summary>
		/// Looks for syntax errors and fix them if possible in the expression
		/// </summary>
		public string ValidateSyntaxAndDisplayErrors()
		{
			// Every helper reads the text box's Text, and some of them edit it, so a text box is
			// required.
			if (Manager.FormulaTextBox==null)
				throw new Exception("FormulaTextBox property must be set in order to validate the syntax");

			// avoid the double space error
			string expression=Manager.FormulaTextBox.Text;

			// The pattern matches a character, then at least two spaces (optionally with tabs
			// between), then another character. SpaceReplacer shrinks the gap to one space only
			// when the first character is "," or ")", so "f(a,    b)" becomes "f(a, b)" while "a
			// +b" stays as is.
			Manager.FormulaTextBox.Text=Regex.Replace(expression, @"." + " [ \t]* " + ".", new MatchEvaluator(SpaceReplacer));

			// look for the errors 
			ArrayList errors = this.FindSyntaxErrors(null, 0);
			
			// Without any resolved member there is no dimension to report, so ActiveDimension is
			// cleared.
			if (!this.HasOneMember)
			{
				this.ActiveDimension=null;
			}		

			if (errors.Count == 0)
			{
				Manager.FormulaTextBox.IsValid=true; // show that this is a valid syntax
				// A valid formula returns the possibly respaced text; an invalid one returns an
				// empty string after its errors are marked.
				return Manager.FormulaTextBox.Text;
			}

			Manager.FormulaTextBox.MarkErrors(errors);
			Manager.FormulaTextBox.IsValid=false; // show that this is an invalid syntax
			return string.Empty;
		}
		private void AddToWrongIndexes(System.Collections.ArrayList _wrongIndexes, int index)
		{
			// Each error is a Point with X as the word's start index and Y as its end index. Point
			// compares by value, so a word flagged by several checks is stored once.
			System.Drawing.Point pnt = new Point(Manager.Parser.GetStartingWordIndex(index), Manager.Parser.GetEndingWordIndex(index));
			if (! _wrongIndexes.Contains(pnt))
			{
				_wrongIndexes.Add(pnt);
			}
		}

		private bool ValidateFunction(int index)
		{
			// Catalog lookup by the word at index; the name length is then used to reach the
			// character right after the name.
			Function func = Catalog.GetFunction(Manager.Parser.GetWordByIndex(index));

			if (index+func.Name.Length >= Manager.FormulaTextBox.Text.Length)
			{
				return false;
			}			     
			
			string opp = Manager.FormulaTextBox.Text.Substring(index+func.Name.Length, 1);

			// avoid useless spaces
			while (opp == " ")
			{
				// Removes each space between the name and the next character directly from the
				// text box, so "SUM (1)" becomes "SUM(1)" and the caller must reread the text.
				// Running off the end of the text means no "(" follows.
				Manager.FormulaTextBox.Text = Manager.FormulaTextBox.Text.Substring(0, index+func.Name.Length) + Manager.FormulaTextBox.Text.Substring(index+func.Name.Length+1, Manager.FormulaTextBox.Text.Length-index-func.Name.Length-1);
				if (index+func.Name.Length >= Manager.FormulaTextBox.Text.Length)
				{
					return false;
				}
				opp = Manager.FormulaTextBox.Text.Substring(index+func.Name.Length, 1);
			}

			if (opp != "(") 
			{
				return false;
			}
			
			int lastindex = Manager.Parser.GetClosingParenthesisIndex(index+func.Name.Length, Manager.FormulaTextBox.Text);
			
			if (lastindex == -1)
			{
				return false;
			}
			
			else
			{
				int newindex   = index+func.Name.Length;
				int newlastindex  = Manager.Parser.GetClosingParenthesisIndex(index+func.Name.Length, Manager.FormulaTextBox.Text);

				// The substring runs from "(" to its matching ")", both included, and the parser
				// splits it into arguments.
				string[] parameters = Manager.Parser.SplitParameters(Manager.FormulaTextBox.Text.Substring(newindex, newlastindex-newindex+1)); 
				
				int numberofparameters = parameters.Length;
				// The argument count must lie within the catalog's MinParams..MaxParams; for a
				// function with MinParams 1 and MaxParams 2, three arguments fail.
				if(func.MinParams > numberofparameters || func.MaxParams < numberofparameters)
				{
					return false;
				}

				foreach(string param in parameters) 
				{
					// Any empty argument makes the call invalid.
					if(param == string.Empty)
					{
						return false;
					}
				}
				return true;
			}
			
		}

		private bool ValidateOperator(int index)
		{
			string str = Manager.Parser.GetWordByIndex(index);
			int len = str.Length;

			// Neighbour words are classified with the one-argument GetWordTypeByWord, so they are
			// never reported as Parameter.
			int prevIndex = Manager.Parser.GetPreviousWordIndex(index);
			int nextIndex = Manager.Parser.GetNextWordIndex(index);

			string prevToken = Manager.Parser.GetWordByIndex(prevIndex);
			string nextToken = Manager.Parser.GetWordByIndex(nextIndex);

			WordType prevWT = GetWordTypeByWord(prevToken);
			WordType nextWT = GetWordTypeByWord(nextToken);
			
			// A minus directly before a number is accepted as a sign when it follows "(", ",", the
			// start of the text or another operator, as in "2*-3".
			if (str == "-" && nextWT == WordType.Number)
			{				
				switch (prevWT)
				{
					case WordType.ReservedToken_OpenParenthesis:
					case WordType.ReservedToken_Comma:
					case WordType.BeginningOfLine:
					case WordType.Operator:
						return true;
					default:	
						break;
				}
			}

			// Two-character comparisons arrive as two separate words. The first half looks past
			// its partner for the right operand and the second half looks before its partner for
			// the left one, so in "3 >= 2" both ">" and "=" end up checking "3" and "2".
			if ((str == ">" && nextToken == "=") || (str=="<" && nextToken=="=") || (str=="<" && nextToken==">"))
			{
				nextIndex = Manager.Parser.GetNextWordIndex(nextIndex);
				nextToken = Manager.Parser.GetWordByIndex(nextIndex);
				nextWT = GetWordTypeByWord(nextToken);
			}

			if ((str == "=" && (prevToken == ">" || prevToken=="<")) || (str == ">" && prevToken=="<"))
			{
				prevIndex = Manager.Parser.GetPreviousWordIndex(prevIndex);
				prevToken = Manager.Parser.GetWordByIndex(prevIndex);
				prevWT = GetWordTypeByWord(prevToken);
			}
			
			// A binary operator needs a number, member, function, "(" or minus on the right, and a
			// ")", number, function or member on the left.
			if(nextWT == WordType.Number || nextWT == WordType.Member || nextWT == WordType.Function || nextWT == WordType.ReservedToken_OpenParenthesis || nextToken=="-") 
			{
				if(prevWT == WordType.ReservedToken_CloseParenthesis || prevWT == WordType.Number || prevWT == WordType.Function || prevWT == WordType.Member)
				{
					return true;
				}
			}
			return false;
		}

		private bool ValidateOpenParenthesis(int index)
		{
			// Fails when no matching ")" exists or when only whitespace lies between the pair, so
			// "()" and "( )" are errors.
			int closingIndex = Manager.Parser.GetClosingParenthesisIndex(index, Manager.FormulaTextBox.Text);

			if (closingIndex == -1)
			{
				return false;
			}
							
			else if (closingIndex == index + 1 || 
				Manager.FormulaTextBox.Text.Substring(index + 1, closingIndex-index-1).Trim() == string.Empty)
			{
				return false;
			}
			return true;
		}

		private bool ValidateComma(int index)
		{			
			// The comma must first be followed by something GetWhatCanFollow allows after a comma.
			bool okPosition=this.ValidatePosition(index);

			if (! okPosition)
			{
				return false;
			}
	
			bool functionFound = false;
			// Finds the "(" enclosing this comma, then walks left over spaces to the word before
			// it. The comma is valid only if that word is a function, so "(1,2)" on its own is an
			// error, and a "(" at index 0 with nothing before it fails.
			int index_openparenthesis = Manager.Parser.GetOpeningParenthesisIndex(index, Manager.FormulaTextBox.Text);
			

			if (index_openparenthesis > 0) 
			{
				index_openparenthesis --;

				string oppOpenParenthesis = Manager.FormulaTextBox.Text.Substring(index_openparenthesis, 1);

				// avoid useless spaces
				while (oppOpenParenthesis == " " && index_openparenthesis > 0)
				{
					index_openparenthesis--;
					oppOpenParenthesis = Manager.FormulaTextBox.Text.Substring(index_openparenthesis, 1);
				}

				WordType wt = GetWordTypeByIndex(index_openparenthesis);

				if (wt == WordType.Function)
				{
					functionFound = true;
				}			
			}
			
			if (okPosition)
				return functionFound;
			else
				return false;
		}

		private bool ValidateMember(int index)
		{
			string memberName = Manager.Parser.GetWordByIndex(index);
			bool memberFound = false;				
			// Names are encoded with TextEncoding before lookup, and the encoded form is the key
			// stored in MembersFound.
			memberFound=this.SearchDimensions(TextEncoding.Encode(memberName));

			if (memberFound)
				HasOneMember=true; // A member has been found
			
			return memberFound;
		}

		private bool ValidateParameter(int index)
		{
			string p = Manager.Parser.GetWordByIndex(index);
			// "..." is the placeholder argument and is rejected; any other argument is valid if it
			// resolves as a member or else parses as a number.
			if (p == "...")
			{
				return false;
			}
			
			// try first as a member
			bool isValid = ValidateMember(index);
			if (!isValid)
			{			
				// otherwise check if it is a number
				if (IsNumber(p))
				{
					isValid = true;
				}
			}
			return isValid;
		}

		/// <summary>
		/// Classifies the word at index, then checks what follows it.
		/// </summary>
		private bool ValidatePosition(int index)
		{
			WordType validToken = GetWordTypeByIndex(index);
			return ValidatePosition(index, validToken);
		}

		private bool ValidatePosition(int index, WordType whatis)
		{
			string expression=Manager.FormulaTextBox.Text;
			// Types without a follower list, such as None or EndOfLine, make the position invalid.
			WordType [] whatcanfollow = GetWhatCanFollow(whatis);
			int tempIndex=index;

			// some tokens has a restriction
			if (whatcanfollow != null)
			{
				// Moves to the first character after the word and then skips spaces. If that
				// reaches the end of the text, GetWordTypeByIndex returns EndOfLine because the
				// index equals the length.
				tempIndex = Manager.Parser.GetEndingWordIndex(tempIndex);
				tempIndex++;
				
				// avoid potential error due to spaces
				for (;tempIndex<expression.Length && Manager.Parser.GetWordByIndex(tempIndex)==" ";tempIndex++);

				WordType tokenType = WordType.None;
				if (tempIndex <= expression.Length)
				{
					tokenType = GetWordTypeByIndex(tempIndex);
				}
				else
				{
					tokenType = WordType.EndOfLine;
				}

				bool valid = false;
				for (int i=0; i < whatcanfollow.Length; i++)
				{
					if (tokenType == whatcanfollow[i])
					{
						valid = true;
					}
				}

				if (valid)
				{				   
					return true;
				}
				return false;
			}
			return false;
		}

		/// <summary>
		/// Looks up an encoded member name through the first control in the active selection that
		/// can host calculated members. That control alone decides the result, and without such a
		/// control the name is not found. Before any member is known the search spans all
		/// dimensions; after that, cached names return at once and other names are searched only in
		/// ActiveDimension.
		/// </summary>
		internal bool SearchDimensions(string WordEncoded)
		{
			DimensionSelection HitDimension=null;
			
			foreach(BaseControl obj in Manager.Application.ActiveViewPort.Content.ActiveSelection.Controls)
			{	
				if (obj is Ixnetra.UI.Controls.ICalculatedMemberCapable)
				{				
					Ixnetra.News.Olap.Helper.Member FoundMember=null;					
					
					if (!this.HasOneMember)
						FoundMember=((Ixnetra.UI.Controls.ICalculatedMemberCapable)obj).SearchForMember(WordEncoded, out HitDimension);
					else
					{
						if (MembersFound.Contains(WordEncoded))
							return true;
						else
							FoundMember=((Ixnetra.UI.Controls.ICalculatedMemberCapable)obj).SearchForMember(WordEncoded, out HitDimension, this.ActiveDimension);
					}

					if(FoundMember!= null) 
					{		
						// Caches the member with its dimension name for GetMemberByName; the first
						// hit also fixes ActiveDimension.
						MemberRef mr = new MemberRef(FoundMember, HitDimension.Dimension.Name);
						MembersFound[WordEncoded] = mr;

						if (this.ActiveDimension==null)
							this.ActiveDimension=HitDimension;
					
						return true;
					}
					else
					{					
						return false;
					}
				}
			}					

			HitDimension = null;
			return false;
		}

		/// <summary>
		/// Main formula members are checked before those in BOUND's second argument; null when
		/// neither holds the name.
		/// </summary>
		public MemberRef GetMemberByName(string nameEncoded)
		{
			if (this.MembersFound.ContainsKey(nameEncoded))
				return (MemberRef)this.MembersFound[nameEncoded];
			else
			{
				if (this.MembersBoundFound.ContainsKey(nameEncoded))
					return (MemberRef)this.MembersBoundFound[nameEncoded];
			}
			return null;
		}

		public bool IsMemberInFormula(string nameEncoded)
		{
			return this.MembersFound.Contains(nameEncoded) || this.MembersBoundFound.Contains(nameEncoded);			
		}

		/// <summary>
		/// Called by the regex for each match. After "," or ")" it keeps the first and last
		/// characters with one space between them; otherwise it returns the match unchanged.
		/// </summary>
		string SpaceReplacer(Match m)
		{
			string space = "";
			string str_correct = m.Value.Substring(0,1);
			if (str_correct == "," || str_correct == ")") 
			{
				space = " ";
				return str_correct + space + m.Value.Substring((m.Value.Length-1),1);
			}
			else 
			{
				return m.Value;
			}
		}

		/// <summary>
		/// Parses with invariant culture and NumberStyles.Float, so "1.5e3" and "-2" are numbers
		/// but "1,5" is not, because thousands separators are not allowed.
		/// </summary>
		internal bool IsNumber(string s)
		{
			double result;
			if (double.TryParse (s, NumberStyles.Float , NumberFormatInfo.InvariantInfo, out result)) 
			{
				return true;
			}
			else 
			{
				return false;
			}
		}

		/// <summary>
		/// An index equal to the text length means end of text and a negative index means start of
		/// text, so callers can step one past either end.
		/// </summary>
		public WordType GetWordTypeByIndex(int index, string str)
		{
			if (index == str.Length)
			{
				return WordType.EndOfLine;
			}
			else if (index < 0)
			{
				return WordType.BeginningOfLine;
			}
			return GetWordTypeByWord(Manager.Parser.GetWordByIndex(index, str));
		}
		public WordType GetWordTypeByIndex(int index)
		{			
			return GetWordTypeByIndex(index, Manager.FormulaTextBox.Text);
		}
		public WordType GetWordTypeByWord(string word)
		{
			return GetWordTypeByWord(word, true);
		}

		/// <summary>
		/// Order matters: reserved tokens come first, then any word starting with "[" is a member,
		/// then numbers, catalog operators and catalog function names compared case-insensitively.
		/// </summary>
		public WordType GetWordTypeByWord(string word, bool returnParameterType)
		{
			if (word == null)
			{
				return WordType.BeginningOfLine;
			}
			else if (word == "\n")
			{
				return WordType.EndOfLine;
			}
			else if (word == ")")
			{
				return WordType.ReservedToken_CloseParenthesis;
			}
			else if (word == "(")
			{
				return WordType.ReservedToken_OpenParenthesis;
			}
			else if (word == ",")
			{
				return WordType.ReservedToken_Comma;
			}
			else if (word == "...")
			{
				return WordType.Parameter;
			}

			// With returnParameterType false, a word between "," and ")" or between "(" and "," is
			// a Parameter; the one-argument overload passes true and skips this check.
			if (! returnParameterType)
			{
				string prevChar=Manager.Parser.GetPreviousCharacter(Manager.Parser.GetStartingWordIndex(word));
				string nextChar=Manager.Parser.GetNextCharacter(Manager.Parser.GetEndingWordIndex(word));

				if ((prevChar==","  && nextChar==")") || (nextChar=="," && prevChar=="("))
				{				
					return WordType.Parameter;
				}
			}
			if (word.StartsWith("["))
			{
				return WordType.Member;
			}					
			else if (IsNumber(word))
			{
				return WordType.Number;
			}
			for (int i=0;i < Catalog.Operators.Length;i++)
			{
				if (word ==  Catalog.Operators[i])
				{
					return WordType.Operator;
				}
			}
			foreach (Function func in Catalog.Functions) 
			{
				if (word.ToUpper() == func.Name.ToUpper()) 
				{
					return WordType.Function;
				}
			}
			return WordType.None;
		}

		/// <summary>
		/// Follower table used by ValidatePosition. For example, a member may be followed only by
		/// an operator, ")", a comma or the end of text, so in "[A] [B]" the [A] is marked. Types
		/// not listed get null.
		/// </summary>
		private WordType[] GetWhatCanFollow(WordType validToken)
		{
			// each token has a list of what can follow him imposed by the syntax
			// this way we only allow correct syntax
			WordType[] whatCanFollow = null; 
			
			switch (validToken)
			{
				case WordType.Function:
					whatCanFollow = new WordType[] {WordType.ReservedToken_OpenParenthesis} ;
					break;
				case WordType.Member:
					whatCanFollow = new WordType[] {WordType.Operator, WordType.ReservedToken_CloseParenthesis, WordType.EndOfLine, WordType.ReservedToken_Comma} ;
					break;
				case WordType.Operator:
					whatCanFollow = new WordType[] {WordType.Function, WordType.Member, WordType.ReservedToken_OpenParenthesis,WordType.Number };
					break;
					
				case WordType.Parameter:
					whatCanFollow = new WordType[] {WordType.ReservedToken_Comma, WordType.ReservedToken_CloseParenthesis} ;
					break;
				case WordType.ReservedToken_CloseParenthesis:
					whatCanFollow = new WordType[] {WordType.Operator, WordType.ReservedToken_Comma, WordType.ReservedToken_CloseParenthesis, WordType.EndOfLine} ;
					break;
				case WordType.ReservedToken_Comma:
					whatCanFollow = new WordType[] {WordType.Function, WordType.Member, WordType.Parameter,WordType.ReservedToken_OpenParenthesis, WordType.Number } ;
					break;
				case WordType.ReservedToken_OpenParenthesis:
					whatCanFollow = new WordType[] {WordType.Function, WordType.Member, WordType.Parameter, WordType.Number};
					break;
				case WordType.Number:
					whatCanFollow = new WordType[] {WordType.Operator, WordType.ReservedToken_CloseParenthesis, WordType.EndOfLine, WordType.ReservedToken_Comma};
					break;
				default:
					break;
			}
			return whatCanFollow;
		}
	}
}
#endregion
