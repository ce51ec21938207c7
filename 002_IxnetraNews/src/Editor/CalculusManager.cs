/*
 * Applies the formula typed in a FormulaTextBox to the active selection as a calculated member,
 * either adding a new member or updating the one being edited. The constructor creates a parser, a
 * builder and a syntax helper that each receive this manager, so they can reach the text box, the
 * application and each other. ApplyCalculated checks the syntax, the active dimension and the
 * name, then parses the text and builds the root function. It passes that function to each
 * ICalculatedMemberCapable control in the selection.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Resources;
using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.Editor
{


	public class CalculusManager
	{
		public CalculatedMember CurrentMember;
		private ArrayList _calculatedMembersIDs;
		public CalculusParser Parser;
		public CalculusBuilder Builder;
		public CalculusSyntax Syntax;
		public ApplicationEditor Application;
		internal FormulaTextBox FormulaTextBox;

		private string _memberNames;
		private string _dimensionFromWhereTheMemberNamesCame;

		#region Constructor

		public CalculusManager(FormulaTextBox formulaTextBox, ApplicationEditor app)
		{
			Application = app;
			this.FormulaTextBox = formulaTextBox;
			Parser = new CalculusParser(this);
			Builder = new CalculusBuilder(this);
			Syntax = new CalculusSyntax(this);
		}
		#endregion



		#region Apply Calculated

		/// <summary>
		/// _originalName is cleared when the name is rejected and set to name on success.
		/// _editingMember receives the member returned when a new one is added.
		/// </summary>
		public void ApplyCalculated(ref string _originalName, ref Member _editingMember, ref string name, string memberId)	
		{
			try
			{
				if(_originalName == string.Empty) 
					_originalName = name;

				string initialFormula = Syntax.ValidateSyntaxAndDisplayErrors();
				if(!FormulaTextBox.IsValid) 
					throw new Exception(Tx.Get("ERR_FORMULA_NOT_VALID"));

                if (Syntax.ActiveDimension == null || FormulaTextBox.Text == string.Empty)
					throw new Exception(Tx.Get("ERR_INVALID_ACTIVE_DIMENSION"));    

				
				//calculated member building
				bool isCalculated = (_editingMember != null);
				if(isCalculated)
				{
					Builder.CurrentMember = (CalculatedMember)_editingMember;
				}
				else
				{
					Builder.CurrentMember = null;
				}


				//test si le nom existe deja

				bool isEditingCalculated = false;
				if(isCalculated)
				{
					Member m = _editingMember;
					if(m is CalculatedMember)
						isEditingCalculated = true;
				}

				// A name is rejected when it is empty, contains "<", or belongs to an edited
				// member that is not calculated. A new member is also rejected when its name
				// already exists in the active dimension, while an edited calculated member skips
				// that clash check.
				if(name == string.Empty || 
					(isCalculated && !isEditingCalculated) || 
                   (!isEditingCalculated && CheckDimensionMemberNames(name)) || 
                    name.IndexOf("<") != -1)
				{
					_originalName = string.Empty;
					throw new MemberNameException(Tx.Get("ERR_INVALID_NAME"));
				}
				else
				{
					if((isCalculated && !isEditingCalculated) || 
                       (!isEditingCalculated && CheckDimensionMemberNames(name)))
					{
						_originalName = string.Empty;
						throw new MemberNameException(Tx.Get("ERR_NAME_EXISTS"));
					}
				}

				FormulaTextBox.Text = initialFormula;

				string completedFormula =  Parser.ParseFormula(FormulaTextBox.Text);
				Function rootFunction = null;
				// An empty parsed formula leaves rootFunction null, and the null is passed to the
				// controls as is.
				if(completedFormula != string.Empty) 		
					rootFunction = (Function)Builder.BuildFunction(completedFormula);

				foreach (BaseControl control in Application.ActiveViewPort.Content.ActiveSelection.Controls)
				{
					if (control is ICalculatedMemberCapable)
					{
						if (isEditingCalculated)
						{
							((ICalculatedMemberCapable) control).UpdateCalculatedMember(Syntax.ActiveDimension, rootFunction, _editingMember, name);
						}
						else
						{
							// With several capable controls, _editingMember ends up as the last
							// control's member, and CalculatedQty rises once per control.
							_editingMember = ((ICalculatedMemberCapable) control).AddCalculatedMember(Syntax.ActiveDimension, rootFunction, name, memberId);
							Application.ActiveViewPort.Content.CalculatedQty++;
						}
					}
				}
			
                _originalName = name;
			}
			catch(Exception ex)
			{
                throw ex;
			}
		}

        private bool CheckDimensionMemberNames(string name)
        {
            //Init
            if (_dimensionFromWhereTheMemberNamesCame == null || (Syntax.ActiveDimension.Dimension.Name != _dimensionFromWhereTheMemberNamesCame))
            {
                _memberNames = "";
                _dimensionFromWhereTheMemberNamesCame = Syntax.ActiveDimension.Dimension.Name;
                HarvestAllNames(Syntax.ActiveDimension.Dimension.Root, ref _memberNames);
            }

            // Prefixing ";" and searching for ";name;" matches whole names only. With names
            // "All;North;", "North" is found but "Nor" is not.
            if ((";" + _memberNames).IndexOf(";" + TextEncoding.Encode(name) + ";") != -1)
                return true;

            return false;
        }

        private void HarvestAllNames(Member parent, ref string ret)
        {
            // Pre-order walk: each member's name and a ";" are appended before its children's
            // names.
            ret += parent.Name + ";";

            if (parent.Children != null)
            {
                foreach(Member member in parent.Children)
                    HarvestAllNames(member,ref ret);

            }
        }

		#endregion




	}
}
