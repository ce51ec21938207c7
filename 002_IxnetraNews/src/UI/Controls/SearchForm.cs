/*
 * Dialog that searches an OLAP dimension's member tree by name, either by text pattern or by
 * ordering comparison, and reports the matches through events. The host sets DimensionSelection or
 * SelectedMembers, and MultipleSelection, before showing it, and subscribes to MatchesFound,
 * ClearPreselected and SelectDeselectPressed. Find and Find All both go through SetSearchInMotion
 * and the recursive DoSearch, differing only in the flag they pass. Find stops at the first member
 * not yet returned, keeping a history across clicks, while Find All collects every match.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.Resources;
using Ixnetra.News.Olap.Helper;
using Ixnetra.Remoter.Client;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Olap;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Summary description for SearchForm.
	/// </summary>
	public class SearchForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox cmbSearchType;
		private System.Windows.Forms.TextBox txtSearch;
		private System.Windows.Forms.Label lblWhich;
		private System.Windows.Forms.RadioButton optAll;
		private System.Windows.Forms.RadioButton optSelected;
		private System.Windows.Forms.Label lblMatch;
		private System.Windows.Forms.RadioButton optMember;
		private System.Windows.Forms.RadioButton optGeneration;
		private System.Windows.Forms.Label lblHow;
		private System.Windows.Forms.RadioButton optContaining;
		private System.Windows.Forms.RadioButton optExactMatch;
		private System.Windows.Forms.RadioButton optStartingWith;
		private System.Windows.Forms.RadioButton optEndingWith;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Button btnSelect;
		private System.Windows.Forms.Button btnFind;
		private System.Windows.Forms.Button btnDeselect;
		private System.Windows.Forms.Button btnFindAll;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Panel panSearch;
		private System.Windows.Forms.Panel panCompare;
		private System.Windows.Forms.RadioButton optMore;
		private System.Windows.Forms.RadioButton optLessEqual;
		private System.Windows.Forms.RadioButton optLess;
		private System.Windows.Forms.RadioButton optMoreEqual;
		public Ixnetra.News.Olap.Helper.DimensionSelection DimensionSelection;

        /// <summary>
        /// Matches of the current run only; cleared at the start of each run and passed whole to
        /// MatchesFound.
        /// </summary>
        private System.Collections.ArrayList _membersFound = new ArrayList();
        /// <summary>
        /// History of members already returned by Find, so that repeated Find clicks step through
        /// the matches; Find All never reads it.
        /// </summary>
        private System.Collections.ArrayList _membersAlreadyFound = new ArrayList();
        public delegate void MatchesFoundDelegate (ArrayList m);
        public event MatchesFoundDelegate MatchesFound;
        public delegate void SelectDeselectPressedDelegate (bool s);
        public event SelectDeselectPressedDelegate SelectDeselectPressed;
        public delegate void ClearPreselectedDelegate ();
        public event ClearPreselectedDelegate ClearPreselected;
        /// <summary>
        /// When false, Load disables Find All so that only one match at a time can be returned.
        /// </summary>
        public bool MultipleSelection = true;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
        
        public SearchForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            // Runs before the combo items are added, so the combo entries are built from Tx.Get
            // directly.
            Tx.ReplaceTags(this);

            cmbSearchType.Items.Add(Tx.Get("LBL_SEARCH") + ":");
            cmbSearchType.Items.Add(Tx.Get("LBL_COMPARE_WITH") + ":");
            // Raises SelectedIndexChanged, which shows the text-pattern panel; both panels sit at
            // the same location and only one is visible at a time.
            cmbSearchType.SelectedIndex = 0;
        }
       
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Code généré par le Concepteur Windows Form

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cmbSearchType = new System.Windows.Forms.ComboBox();
			this.txtSearch = new System.Windows.Forms.TextBox();
			this.lblWhich = new System.Windows.Forms.Label();
			this.optAll = new System.Windows.Forms.RadioButton();
			this.optSelected = new System.Windows.Forms.RadioButton();
			this.lblMatch = new System.Windows.Forms.Label();
			this.optMember = new System.Windows.Forms.RadioButton();
			this.optGeneration = new System.Windows.Forms.RadioButton();
			this.lblHow = new System.Windows.Forms.Label();
			this.optContaining = new System.Windows.Forms.RadioButton();
			this.optExactMatch = new System.Windows.Forms.RadioButton();
			this.optStartingWith = new System.Windows.Forms.RadioButton();
			this.optEndingWith = new System.Windows.Forms.RadioButton();
			this.panSearch = new System.Windows.Forms.Panel();
			this.panel2 = new System.Windows.Forms.Panel();
			this.btnSelect = new System.Windows.Forms.Button();
			this.btnFind = new System.Windows.Forms.Button();
			this.btnDeselect = new System.Windows.Forms.Button();
			this.btnFindAll = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.panCompare = new System.Windows.Forms.Panel();
			this.optMore = new System.Windows.Forms.RadioButton();
			this.optLessEqual = new System.Windows.Forms.RadioButton();
			this.optLess = new System.Windows.Forms.RadioButton();
			this.optMoreEqual = new System.Windows.Forms.RadioButton();
			this.panSearch.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panCompare.SuspendLayout();
			this.SuspendLayout();
			// 
			// cmbSearchType
			// 
			this.cmbSearchType.Dock = System.Windows.Forms.DockStyle.Left;
			this.cmbSearchType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbSearchType.Location = new System.Drawing.Point(5, 5);
			this.cmbSearchType.Name = "cmbSearchType";
			this.cmbSearchType.Size = new System.Drawing.Size(121, 21);
			this.cmbSearchType.TabIndex = 20;
			this.cmbSearchType.SelectedIndexChanged += new System.EventHandler(this.cmbSearchType_SelectedIndexChanged);
			// 
			// txtSearch
			// 
			this.txtSearch.Dock = System.Windows.Forms.DockStyle.Right;
			this.txtSearch.Location = new System.Drawing.Point(131, 5);
			this.txtSearch.Name = "txtSearch";
			this.txtSearch.Size = new System.Drawing.Size(384, 20);
			this.txtSearch.TabIndex = 1;
			this.txtSearch.Text = "";
			this.txtSearch.TextChanged += new System.EventHandler(this.txtSearch_TextChanged);
			this.txtSearch.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtSearch_KeyUp);
			// 
			// lblWhich
			// 
			this.lblWhich.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World, ((System.Byte)(0)));
			this.lblWhich.Location = new System.Drawing.Point(8, 32);
			this.lblWhich.Name = "lblWhich";
			this.lblWhich.Size = new System.Drawing.Size(136, 16);
			this.lblWhich.TabIndex = 2;
			this.lblWhich.Text = "LBL_WHICH_MEMBERS";
			// 
			// optAll
			// 
			this.optAll.Checked = true;
			this.optAll.Location = new System.Drawing.Point(8, 48);
			this.optAll.Name = "optAll";
			this.optAll.Size = new System.Drawing.Size(80, 16);
			this.optAll.TabIndex = 3;
			this.optAll.TabStop = true;
			this.optAll.Text = "LBL_ALL";
			this.optAll.CheckedChanged += new System.EventHandler(this.optAll_CheckedChanged);
			// 
			// optSelected
			// 
			this.optSelected.Location = new System.Drawing.Point(88, 48);
			this.optSelected.Name = "optSelected";
			this.optSelected.Size = new System.Drawing.Size(112, 16);
			this.optSelected.TabIndex = 4;
			this.optSelected.Text = "LBL_SELECTED_SEARCH";
			this.optSelected.CheckedChanged += new System.EventHandler(this.optSelected_CheckedChanged);
			// 
			// lblMatch
			// 
			this.lblMatch.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World, ((System.Byte)(0)));
			this.lblMatch.Location = new System.Drawing.Point(8, 80);
			this.lblMatch.Name = "lblMatch";
			this.lblMatch.Size = new System.Drawing.Size(136, 16);
			this.lblMatch.TabIndex = 5;
			this.lblMatch.Text = "LBL_MATCH";
			// 
			// optMember
			// 
			this.optMember.Checked = true;
			this.optMember.Location = new System.Drawing.Point(0, 0);
			this.optMember.Name = "optMember";
			this.optMember.Size = new System.Drawing.Size(160, 16);
			this.optMember.TabIndex = 6;
			this.optMember.TabStop = true;
			this.optMember.Text = "LBL_MEMBER";
			// 
			// optGeneration
			// 
			this.optGeneration.Location = new System.Drawing.Point(0, 16);
			this.optGeneration.Name = "optGeneration";
			this.optGeneration.Size = new System.Drawing.Size(168, 16);
			this.optGeneration.TabIndex = 7;
			this.optGeneration.Text = "LBL_GENERATION_LEVEL";
			this.optGeneration.Visible = false;
			// 
			// lblHow
			// 
			this.lblHow.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World, ((System.Byte)(0)));
			this.lblHow.Location = new System.Drawing.Point(152, 80);
			this.lblHow.Name = "lblHow";
			this.lblHow.Size = new System.Drawing.Size(136, 16);
			this.lblHow.TabIndex = 8;
			this.lblHow.Text = "LBL_HOW";
			// 
			// optContaining
			// 
			this.optContaining.Checked = true;
			this.optContaining.Location = new System.Drawing.Point(8, 0);
			this.optContaining.Name = "optContaining";
			this.optContaining.Size = new System.Drawing.Size(144, 16);
			this.optContaining.TabIndex = 9;
			this.optContaining.TabStop = true;
			this.optContaining.Text = "LBL_CONTAINING";
			this.optContaining.CheckedChanged += new System.EventHandler(this.optContaining_CheckedChanged);
			// 
			// optExactMatch
			// 
			this.optExactMatch.Location = new System.Drawing.Point(8, 16);
			this.optExactMatch.Name = "optExactMatch";
			this.optExactMatch.Size = new System.Drawing.Size(144, 16);
			this.optExactMatch.TabIndex = 10;
			this.optExactMatch.Text = "LBL_EXACT_MATCH";
			this.optExactMatch.CheckedChanged += new System.EventHandler(this.optExactMatch_CheckedChanged);
			// 
			// optStartingWith
			// 
			this.optStartingWith.Location = new System.Drawing.Point(8, 32);
			this.optStartingWith.Name = "optStartingWith";
			this.optStartingWith.Size = new System.Drawing.Size(144, 16);
			this.optStartingWith.TabIndex = 11;
			this.optStartingWith.Text = "LBL_STARTING_WITH";
			this.optStartingWith.CheckedChanged += new System.EventHandler(this.optStartingWith_CheckedChanged);
			// 
			// optEndingWith
			// 
			this.optEndingWith.Location = new System.Drawing.Point(8, 48);
			this.optEndingWith.Name = "optEndingWith";
			this.optEndingWith.Size = new System.Drawing.Size(144, 16);
			this.optEndingWith.TabIndex = 12;
			this.optEndingWith.Text = "LBL_ENDING_WITH";
			this.optEndingWith.CheckedChanged += new System.EventHandler(this.optEndingWith_CheckedChanged);
			// 
			// panSearch
			// 
			this.panSearch.Controls.Add(this.optEndingWith);
			this.panSearch.Controls.Add(this.optExactMatch);
			this.panSearch.Controls.Add(this.optContaining);
			this.panSearch.Controls.Add(this.optStartingWith);
			this.panSearch.Location = new System.Drawing.Point(144, 96);
			this.panSearch.Name = "panSearch";
			this.panSearch.Size = new System.Drawing.Size(160, 64);
			this.panSearch.TabIndex = 13;
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.optMember);
			this.panel2.Controls.Add(this.optGeneration);
			this.panel2.Location = new System.Drawing.Point(8, 96);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(128, 40);
			this.panel2.TabIndex = 14;
			// 
			// btnSelect
			// 
			this.btnSelect.Location = new System.Drawing.Point(304, 40);
			this.btnSelect.Name = "btnSelect";
			this.btnSelect.Size = new System.Drawing.Size(104, 23);
			this.btnSelect.TabIndex = 15;
			this.btnSelect.Text = "CMD_SELECT";
			this.btnSelect.Click += new System.EventHandler(this.btnSelect_Click);
			// 
			// btnFind
			// 
			this.btnFind.Location = new System.Drawing.Point(416, 40);
			this.btnFind.Name = "btnFind";
			this.btnFind.Size = new System.Drawing.Size(96, 23);
			this.btnFind.TabIndex = 16;
			this.btnFind.Text = "CMD_FIND";
			this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
			// 
			// btnDeselect
			// 
			this.btnDeselect.Location = new System.Drawing.Point(304, 72);
			this.btnDeselect.Name = "btnDeselect";
			this.btnDeselect.Size = new System.Drawing.Size(104, 23);
			this.btnDeselect.TabIndex = 17;
			this.btnDeselect.Text = "CMD_DESELECT";
			this.btnDeselect.Click += new System.EventHandler(this.btnDeselect_Click);
			// 
			// btnFindAll
			// 
			this.btnFindAll.Location = new System.Drawing.Point(416, 72);
			this.btnFindAll.Name = "btnFindAll";
			this.btnFindAll.Size = new System.Drawing.Size(96, 23);
			this.btnFindAll.TabIndex = 18;
			this.btnFindAll.Text = "CMD_FIND_ALL";
			this.btnFindAll.Click += new System.EventHandler(this.btnFindAll_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(416, 168);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(96, 23);
			this.btnClose.TabIndex = 19;
			this.btnClose.Text = "CMD_CLOSE";
			// 
			// panCompare
			// 
			this.panCompare.Controls.Add(this.optMore);
			this.panCompare.Controls.Add(this.optLessEqual);
			this.panCompare.Controls.Add(this.optLess);
			this.panCompare.Controls.Add(this.optMoreEqual);
			this.panCompare.Location = new System.Drawing.Point(144, 96);
			this.panCompare.Name = "panCompare";
			this.panCompare.Size = new System.Drawing.Size(160, 64);
			this.panCompare.TabIndex = 20;
			// 
			// optMore
			// 
			this.optMore.Location = new System.Drawing.Point(8, 48);
			this.optMore.Name = "optMore";
			this.optMore.Size = new System.Drawing.Size(144, 16);
			this.optMore.TabIndex = 12;
			this.optMore.Text = "LBL_GREATER";
			this.optMore.CheckedChanged += new System.EventHandler(this.optMore_CheckedChanged);
			// 
			// optLessEqual
			// 
			this.optLessEqual.Location = new System.Drawing.Point(8, 16);
			this.optLessEqual.Name = "optLessEqual";
			this.optLessEqual.Size = new System.Drawing.Size(144, 16);
			this.optLessEqual.TabIndex = 10;
			this.optLessEqual.Text = "LBL_LESS_EQUAL";
			this.optLessEqual.CheckedChanged += new System.EventHandler(this.optLessEqual_CheckedChanged);
			// 
			// optLess
			// 
			this.optLess.Checked = true;
			this.optLess.Location = new System.Drawing.Point(8, 0);
			this.optLess.Name = "optLess";
			this.optLess.Size = new System.Drawing.Size(144, 16);
			this.optLess.TabIndex = 9;
			this.optLess.TabStop = true;
			this.optLess.Text = "LBL_LESS";
			this.optLess.CheckedChanged += new System.EventHandler(this.optLess_CheckedChanged);
			// 
			// optMoreEqual
			// 
			this.optMoreEqual.Location = new System.Drawing.Point(8, 32);
			this.optMoreEqual.Name = "optMoreEqual";
			this.optMoreEqual.Size = new System.Drawing.Size(144, 16);
			this.optMoreEqual.TabIndex = 11;
			this.optMoreEqual.Text = "LBL_GREATER_EQUAL";
			this.optMoreEqual.CheckedChanged += new System.EventHandler(this.optMoreEqual_CheckedChanged);
			// 
			// SearchForm
			// 
			this.AcceptButton = this.btnFind;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(520, 197);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnFindAll);
			this.Controls.Add(this.btnDeselect);
			this.Controls.Add(this.btnFind);
			this.Controls.Add(this.btnSelect);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.lblHow);
			this.Controls.Add(this.lblMatch);
			this.Controls.Add(this.optSelected);
			this.Controls.Add(this.optAll);
			this.Controls.Add(this.lblWhich);
			this.Controls.Add(this.txtSearch);
			this.Controls.Add(this.cmbSearchType);
			this.Controls.Add(this.panSearch);
			this.Controls.Add(this.panCompare);
			this.DockPadding.All = 5;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SearchForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "LBL_SEARCH_FORM";
			this.Load += new System.EventHandler(this.SearchForm_Load);
			this.panSearch.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panCompare.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

        private void cmbSearchType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (this.cmbSearchType.SelectedIndex == 0)
            {
                this.panSearch.Visible = true;
                this.panCompare.Visible = false;
            }
            else
            {
                this.panSearch.Visible = false;
                this.panCompare.Visible = true;
            }
        }

        #region Find Button

        private void btnFind_Click(object sender, System.EventArgs e)
		{
			SetSearchInMotion(false);
		}


        /// <summary>
        /// action false means Find (first new match only) and true means Find All.
        /// </summary>
        private void SetSearchInMotion(bool action)
        {
            _membersFound.Clear();
            ClearPreselected();

            if (optAll.Checked)
            {
                // With All checked the search starts from the dimension root and DoSearch recurses
                // through the whole tree.
                Ixnetra.News.Olap.Helper.Dimension d = DimensionSelection.Dimension;
                DoSearch(d.Root, action);
            }
            else
            {
                // With Selected checked only these members are tested, because DoSearch recurses
                // into children only when All is checked.
                foreach (Ixnetra.News.Olap.Helper.Member m in SelectedMembers)
                {
                    DoSearch(m, action);
                }
            }
            if (_membersFound.Count != 0)
            {
                MatchesFound(_membersFound);
            }
            else
            {
                Ixnetra.News.Windows.Forms.nMessageBox.Show(Tx.Get("MSG_NO_MEMBER_FOUND"), Tx.Get("LBL_SEARCH_FORM"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                // Clearing the history after an empty Find makes the next Find start again from
                // the first match, so stepping wraps around.
                _membersAlreadyFound.Clear();
            }
        }
		private void DoSearch(Ixnetra.News.Olap.Helper.Member m, bool all)
		{

            // The text is encoded before comparison, and the 5-character "%ENC%" prefix is removed
            // when present.
            string crit = Ixnetra.News.Olap.Helper.TextEncoding.Encode(txtSearch.Text);

            if (crit.StartsWith("%ENC%"))
            {
                crit = crit.Substring(5);
            }

            // In Find mode, once one match exists, every further call returns at once, so only the
            // first new match in tree order is kept.
            if (!all && _membersFound.Count != 0)
            {
                return;
            }
            if (optMember.Checked)
            {
                if (cmbSearchType.SelectedIndex == 0)
                {
                    // Containing, starting-with and ending-with compare upper-cased text and
                    // ignore case, but exact match compares the raw strings and is case-sensitive.
                    if ((optContaining.Checked && m.Name.ToUpper().IndexOf(crit.ToUpper()) != -1) || (optExactMatch.Checked && m.Name == crit) || (optStartingWith.Checked && m.Name.ToUpper().StartsWith(crit.ToUpper())) || (optEndingWith.Checked && m.Name.ToUpper().EndsWith(crit.ToUpper())))
                    {
                        SetFound(m, all);
                    }
                }
                else
                {
                    // Uses string ordering. For example, the name "Beta" against "Alpha" gives a
                    // positive result, so it matches Greater and Greater-or-equal.
                    int i = string.Compare(m.Name, crit);
                    if ((optLess.Checked && i < 0) || (optLessEqual.Checked && (i < 0 || i == 0)) || (optMore.Checked && i > 0) || (optMoreEqual.Checked && (i > 0 || i == 0)))
                    {
                        SetFound(m, all);
                    }
                }
            }
            if (m.Children != null && optAll.Checked)
            {
                // Stops descending in Find mode once a match exists, so the rest of the tree is
                // not visited.
                if (all || _membersFound.Count == 0)
                {
                    foreach (Member mChild in m.Children)
                    {
                        DoSearch(mChild, all);
                    }
                }
            }
        }

        private void SetFound(Member m, bool all)
        {
            // Find skips members already returned. For example, if A1 and A2 both match, the first
            // Find gives A1, the second gives A2, and the third finds nothing and resets the
            // history.
            if (!all)
            {
                if (!_membersAlreadyFound.Contains(m))
                {
                    _membersFound.Add(m);
                    _membersAlreadyFound.Add(m);
                }
            }
            else
            {
                _membersFound.Add(m);
            }
        }

        #endregion

        private void btnSelect_Click(object sender, System.EventArgs e)
        {
            // True for Select and false for Deselect. The host decides what to do with the current
            // matches.
            SelectDeselectPressed(true);
        }

        private void btnDeselect_Click(object sender, System.EventArgs e)
        {
            SelectDeselectPressed(false);
        }

        private void btnFindAll_Click(object sender, System.EventArgs e)
        {
            SetSearchInMotion(true);
        }

        private void txtSearch_TextChanged(object sender, System.EventArgs e)
        {
            // Editing the criterion asks the host to drop its preselected matches but leaves the
            // Find history as it is.
            ClearPreselected();
        }

        private void optSelected_CheckedChanged(object sender, System.EventArgs e)
        {
            // Each option change clears the Find history, so the next Find restarts from the first
            // match under the new criterion.
            this._membersAlreadyFound.Clear();
        }

        private void optAll_CheckedChanged(object sender, System.EventArgs e)
        {
            this._membersAlreadyFound.Clear();
        }
		public ArrayList SelectedMembers = new System.Collections.ArrayList();

        private void optLess_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optLessEqual_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optMoreEqual_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optMore_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optContaining_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optExactMatch_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optStartingWith_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void optEndingWith_CheckedChanged(object sender, System.EventArgs e)
        {
            _membersAlreadyFound.Clear();
        }

        private void SearchForm_Load(object sender, System.EventArgs e)
        {
            if (!this.MultipleSelection)
            {
                this.btnFindAll.Enabled = false;
            }

            // Sets the vertical position to the cursor, overriding the vertical part of the
            // center-screen start position.
            Top = Control.MousePosition.Y;
            txtSearch.Focus();
			Icon = Constants.NewsIcon;
        }

        private void txtSearch_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
        }
	}
}
