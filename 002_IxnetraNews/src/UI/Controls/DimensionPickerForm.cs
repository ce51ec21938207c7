/*
 * Shows a modal dialog around a single DimensionPicker control, where the user chooses members of
 * one or more dimensions and can edit the member hierarchy. Each DimensionSelection gets one tab
 * page. The same picker and buttons move to whichever tab is selected, and the picker is pointed
 * at that tab's selection. Hierarchy edits are FullCubeAction objects. Most are run at once on the
 * tree's dimension cube through ApplyAction, and all are recorded in the picker's ActionsList. On
 * OK, ProcessActions replays them on the selection's cube and queues them on the pivot, and then
 * the picker's Changes are written into the current DimensionSelection.
 */
namespace Ixnetra.News.UI.Controls
{
	// class to call the dimension picker
	// the dimension picker is a dialog box where you can
	// select a group of members from a dimension
	public class DimensionPickerForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// The selection now shown in the picker. It is replaced on every tab switch, and
		/// DimensionName and the OK handler read it.
		/// </summary>
		private Ixnetra.News.Olap.Helper.DimensionSelection _dimensionsSelection;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnLowestFrom;
		private System.Windows.Forms.Button btnSelectAll;
		private System.Windows.Forms.Button btnExpandAll;
		private System.Windows.Forms.Button btnFind;
		private System.Windows.Forms.Button btnCollapseAll;
		private System.Windows.Forms.Button btnDeselectAll;
		private System.Windows.Forms.Button btnAllLowest;
		private System.Windows.Forms.Label lblSelected;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.Panel panel2;
		/// <summary>
		/// Only one picker instance exists. tabControl1_SelectedIndexChanged moves it, together
		/// with every other control on the page, to the newly selected tab.
		/// </summary>
		private Ixnetra.News.UI.Controls.DimensionPicker dimensionPicker1;
		/// <summary>
		/// Set from DrillToBottom of the current selection at construction and on each tab switch.
		/// Load hides it when single selection is in effect.
		/// </summary>
		public System.Windows.Forms.CheckBox chDrillBottom;
		private System.Windows.Forms.Button cmdRename;
		private System.Windows.Forms.Button cmdNew;
		private System.Windows.Forms.Button cmdDelete;
		private System.Windows.Forms.Button cmdCopy;
		private System.Windows.Forms.Button cmdPaste;

		/// <summary>
		/// Pivot that receives the processed actions on OK. It is also stamped as the owner of
		/// copied member lists and compared with that owner on paste.
		/// </summary>
		private PivotTable _pivot;
		/// <summary>
		/// Tab page that currently holds the picker and buttons. It starts as tabPage1 and is
		/// updated at the end of each tab switch.
		/// </summary>
		private System.Windows.Forms.TabPage _lastFocusedTabPage;
        private string _auxLblSelected = Ixnetra.News.Resources.Tx.Get("LBL_SELECTED");

		#region Windows Form Designer generated code
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Kept in step with tab order: the constructor adds the first entry for tabPage1, and
		/// AddDimensionSelection adds one entry per new tab. Index i therefore belongs to tab page
		/// i.
		/// </summary>
		private System.Collections.ArrayList _dimensionSelections = new System.Collections.ArrayList();

		/// <summary>
		/// Builds the controls, then points the picker at the first selection and records that
		/// selection as entry 0 for tabPage1.
		/// </summary>
		public DimensionPickerForm(PivotTable pivot, Ixnetra.News.Olap.Helper.DimensionSelection DimensionSelection, bool MultipleSelect)
		{
			InitializeComponent();
			_pivot = pivot;
			dimensionPicker1.MultipleSelect = MultipleSelect;
			dimensionPicker1.DimensionSelection = DimensionSelection;
			_dimensionsSelection = DimensionSelection;
			chDrillBottom.Checked = DimensionSelection.DrillToBottom;
			_dimensionSelections.Add(DimensionSelection);
			_lastFocusedTabPage = tabPage1;

		}
		#endregion
		/// <summary>
		/// Adds an empty tab titled with the dimension name, with the same 15-pixel padding as
		/// tabPage1. The controls only move onto it when the user selects it.
		/// </summary>
		public void AddDimensionSelection(Ixnetra.News.Olap.Helper.DimensionSelection ds)
		{
			_dimensionSelections.Add(ds);
			System.Windows.Forms.TabPage tp = new System.Windows.Forms.TabPage(ds.Dimension.Name);
			tp.DockPadding.All = 15;
			tabControl1.TabPages.Add(tp);
		}

		/// <summary>
		/// Passes through to the picker. Load reads it only once, so a change made after the form
		/// is shown does not re-enable or disable the bulk-selection buttons.
		/// </summary>
		public bool MultipleSelect
		{
			get
			{
				return dimensionPicker1.MultipleSelect;
			}
			set
			{
				dimensionPicker1.MultipleSelect = value;
			}
		}

		public string DimensionName
		{
			get
			{
				return _dimensionsSelection.Dimension.Name;
			}
		}

		/// <summary>
		/// Returns whichever selection the picker currently shows, which after a tab switch is that
		/// tab's selection.
		/// </summary>
		public Ixnetra.News.Olap.Helper.DimensionSelection DimensionSelection
		{
			get
			{
				return dimensionPicker1.DimensionSelection;
			}
			set
			{
			}
		}
	
		/// <summary>
		/// Releases the resources used by the Form.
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
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof (Ixnetra.News.UI.Controls.DimensionPickerForm));
			this.panel1 = new System.Windows.Forms.Panel();
			this.chDrillBottom = new System.Windows.Forms.CheckBox();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCollapseAll = new System.Windows.Forms.Button();
			this.btnDeselectAll = new System.Windows.Forms.Button();
			this.btnAllLowest = new System.Windows.Forms.Button();
			this.btnFind = new System.Windows.Forms.Button();
			this.btnExpandAll = new System.Windows.Forms.Button();
			this.btnSelectAll = new System.Windows.Forms.Button();
			this.btnLowestFrom = new System.Windows.Forms.Button();
			this.lblSelected = new System.Windows.Forms.Label();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.cmdPaste = new System.Windows.Forms.Button();
			this.cmdCopy = new System.Windows.Forms.Button();
			this.cmdDelete = new System.Windows.Forms.Button();
			this.cmdNew = new System.Windows.Forms.Button();
			this.cmdRename = new System.Windows.Forms.Button();
			this.dimensionPicker1 = new Ixnetra.News.UI.Controls.DimensionPicker();
			this.panel2 = new System.Windows.Forms.Panel();
			this.panel1.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.chDrillBottom);
			this.panel1.Controls.Add(this.btnCancel);
			this.panel1.Controls.Add(this.btnOK);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(5, 296);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(526, 40);
			this.panel1.TabIndex = 1;
			// 
			// chDrillBottom
			// 
			this.chDrillBottom.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.chDrillBottom.Location = new System.Drawing.Point(0, 16);
			this.chDrillBottom.Name = "chDrillBottom";
			this.chDrillBottom.Size = new System.Drawing.Size(240, 16);
			this.chDrillBottom.TabIndex = 80;
			this.chDrillBottom.Text = "LBL_SINGLE_ROW";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(432, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 10;
			this.btnCancel.Text = "CMD_CANCEL";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = (System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom);
			this.btnOK.Location = new System.Drawing.Point(352, 8);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 9;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCollapseAll
			// 
			this.btnCollapseAll.Location = new System.Drawing.Point(248, 48);
			this.btnCollapseAll.Name = "btnCollapseAll";
			this.btnCollapseAll.Size = new System.Drawing.Size(112, 23);
			this.btnCollapseAll.TabIndex = 7;
			this.btnCollapseAll.Text = "CMD_COLLAPSE_ALL";
			this.btnCollapseAll.Click += new System.EventHandler(this.btnCollapseAll_Click);
			// 
			// btnDeselectAll
			// 
			this.btnDeselectAll.Location = new System.Drawing.Point(128, 48);
			this.btnDeselectAll.Name = "btnDeselectAll";
			this.btnDeselectAll.Size = new System.Drawing.Size(112, 23);
			this.btnDeselectAll.TabIndex = 6;
			this.btnDeselectAll.Text = "CMD_DESELECT_ALL";
			this.btnDeselectAll.Click += new System.EventHandler(this.btnDeselectAll_Click);
			// 
			// btnAllLowest
			// 
			this.btnAllLowest.Location = new System.Drawing.Point(8, 48);
			this.btnAllLowest.Name = "btnAllLowest";
			this.btnAllLowest.Size = new System.Drawing.Size(112, 23);
			this.btnAllLowest.TabIndex = 5;
			this.btnAllLowest.Text = "CMD_ALL_LOWEST";
			this.btnAllLowest.Click += new System.EventHandler(this.btnAllLowest_Click);
			// 
			// btnFind
			// 
			this.btnFind.Location = new System.Drawing.Point(368, 16);
			this.btnFind.Name = "btnFind";
			this.btnFind.Size = new System.Drawing.Size(112, 23);
			this.btnFind.TabIndex = 4;
			this.btnFind.Text = "CMD_SEARCH";
			this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
			// 
			// btnExpandAll
			// 
			this.btnExpandAll.Location = new System.Drawing.Point(248, 16);
			this.btnExpandAll.Name = "btnExpandAll";
			this.btnExpandAll.Size = new System.Drawing.Size(112, 23);
			this.btnExpandAll.TabIndex = 3;
			this.btnExpandAll.Text = "CMD_EXPAND_ALL";
			this.btnExpandAll.Click += new System.EventHandler(this.btnExpandAll_Click);
			// 
			// btnSelectAll
			// 
			this.btnSelectAll.Location = new System.Drawing.Point(128, 16);
			this.btnSelectAll.Name = "btnSelectAll";
			this.btnSelectAll.Size = new System.Drawing.Size(112, 23);
			this.btnSelectAll.TabIndex = 2;
			this.btnSelectAll.Text = "CMD_SELECT_ALL";
			this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
			// 
			// btnLowestFrom
			// 
			this.btnLowestFrom.Location = new System.Drawing.Point(8, 16);
			this.btnLowestFrom.Name = "btnLowestFrom";
			this.btnLowestFrom.Size = new System.Drawing.Size(112, 23);
			this.btnLowestFrom.TabIndex = 2;
			this.btnLowestFrom.Text = "CMD_LOWEST_FROM";
			this.btnLowestFrom.Click += new System.EventHandler(this.btnLowestFrom_Click);
			// 
			// lblSelected
			// 
			this.lblSelected.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.lblSelected.Location = new System.Drawing.Point(15, 234);
			this.lblSelected.Name = "lblSelected";
			this.lblSelected.Size = new System.Drawing.Size(488, 16);
			this.lblSelected.TabIndex = 3;
			this.lblSelected.Text = "LBL_SELECTED";
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Location = new System.Drawing.Point(5, 5);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(526, 291);
			this.tabControl1.TabIndex = 81;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.cmdPaste);
			this.tabPage1.Controls.Add(this.cmdCopy);
			this.tabPage1.Controls.Add(this.cmdDelete);
			this.tabPage1.Controls.Add(this.cmdNew);
			this.tabPage1.Controls.Add(this.cmdRename);
			this.tabPage1.Controls.Add(this.dimensionPicker1);
			this.tabPage1.Controls.Add(this.panel2);
			this.tabPage1.Controls.Add(this.lblSelected);
			this.tabPage1.DockPadding.All = 15;
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(518, 265);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "LBL_DIMENSION_SELECTION";
			// 
			// cmdPaste
			// 
			this.cmdPaste.Location = new System.Drawing.Point(336, 133);
			this.cmdPaste.Name = "cmdPaste";
			this.cmdPaste.Size = new System.Drawing.Size(56, 16);
			this.cmdPaste.TabIndex = 11;
			this.cmdPaste.Text = "Paste";
			this.cmdPaste.Click += new System.EventHandler(this.cmdPaste_Click);
			// 
			// cmdCopy
			// 
			this.cmdCopy.Location = new System.Drawing.Point(272, 133);
			this.cmdCopy.Name = "cmdCopy";
			this.cmdCopy.Size = new System.Drawing.Size(56, 16);
			this.cmdCopy.TabIndex = 10;
			this.cmdCopy.Text = "Copy";
			this.cmdCopy.Click += new System.EventHandler(this.cmdCopy_Click);
			// 
			// cmdDelete
			// 
			this.cmdDelete.Location = new System.Drawing.Point(176, 133);
			this.cmdDelete.Name = "cmdDelete";
			this.cmdDelete.Size = new System.Drawing.Size(72, 16);
			this.cmdDelete.TabIndex = 9;
			this.cmdDelete.Text = "Delete";
			this.cmdDelete.Click += new System.EventHandler(this.cmdDelete_Click);
			// 
			// cmdNew
			// 
			this.cmdNew.Location = new System.Drawing.Point(16, 133);
			this.cmdNew.Name = "cmdNew";
			this.cmdNew.Size = new System.Drawing.Size(72, 16);
			this.cmdNew.TabIndex = 8;
			this.cmdNew.Text = "New";
			this.cmdNew.Click += new System.EventHandler(this.cmdNew_Click);
			// 
			// cmdRename
			// 
			this.cmdRename.Location = new System.Drawing.Point(96, 133);
			this.cmdRename.Name = "cmdRename";
			this.cmdRename.Size = new System.Drawing.Size(72, 16);
			this.cmdRename.TabIndex = 7;
			this.cmdRename.Text = "Rename";
			this.cmdRename.Click += new System.EventHandler(this.cmdRename_Click);
			// 
			// dimensionPicker1
			// 
			this.dimensionPicker1.DimensionSelection = null;
			this.dimensionPicker1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dimensionPicker1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dimensionPicker1.Location = new System.Drawing.Point(15, 15);
			this.dimensionPicker1.MultipleSelect = true;
			this.dimensionPicker1.Name = "dimensionPicker1";
			this.dimensionPicker1.Size = new System.Drawing.Size(488, 131);
			this.dimensionPicker1.TabIndex = 0;
			this.dimensionPicker1.QuantitySelectedChanged += new Ixnetra.News.UI.Controls.DimensionPicker.QuantitySelectedChangedDelegate(this.dimensionPicker1_QuantitySelectedChanged);
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.btnSelectAll);
			this.panel2.Controls.Add(this.btnCollapseAll);
			this.panel2.Controls.Add(this.btnAllLowest);
			this.panel2.Controls.Add(this.btnLowestFrom);
			this.panel2.Controls.Add(this.btnDeselectAll);
			this.panel2.Controls.Add(this.btnFind);
			this.panel2.Controls.Add(this.btnExpandAll);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel2.DockPadding.All = 10;
			this.panel2.Location = new System.Drawing.Point(15, 146);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(488, 88);
			this.panel2.TabIndex = 6;
			// 
			// DimensionPickerForm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(536, 341);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.panel1);
			this.DockPadding.All = 5;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DimensionPickerForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "LBL_DIMENSION_PICKER_FORM";
			this.Load += new System.EventHandler(this.DimensionPickerForm_Load);
			this.Closed += new System.EventHandler(this.DimensionPickerForm_Closed);
			this.panel1.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Runs ReplaceTags before changing any text. As a result, the "..." suffix and the
		/// dimension name are applied to the final text and are not replaced afterwards.
		/// </summary>
		private void DimensionPickerForm_Load(object sender, System.EventArgs e)
		{
			this.Icon = (System.Drawing.Icon)Ixnetra.News.UI.Constants.NewsIcon;
			Ixnetra.News.Resources.Tx.ReplaceTags(this);
			btnFind.Text = btnFind.Text + "...";
			tabPage1.Text = DimensionName;
			// In single-select mode the bulk selection buttons and the drill-to-bottom box have no
			// use, so they are disabled or hidden.
			if (!dimensionPicker1.MultipleSelect)
			{
				btnLowestFrom.Enabled = false;
				btnAllLowest.Enabled = false;
				btnSelectAll.Enabled = false;
				btnDeselectAll.Enabled = false;
				chDrillBottom.Visible = false;
			}


            // The editing buttons are shown according to the active feature set. Copy and paste
            // share the new-members feature.
            cmdRename.Visible = Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyEdition);
            cmdNew.Visible = Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyNewMembers);
            // The delete button is never shown. Deletion is reachable only through the picker's
            // DeleteRequested event, which is checked against its own feature.
            cmdDelete.Visible = false;
            cmdPaste.Visible = Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyNewMembers);
            cmdCopy.Visible = Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyNewMembers);
            
            // Hooks the tree's edit and key events and the picker's delete request. These routes
            // feed renames, copy/paste shortcuts and deletes into the handlers below.
            dimensionPicker1.tree.Edited += new ItemHandlerEdit(tree_Edited);
			dimensionPicker1.tree.KeyDown += new System.Windows.Forms.KeyEventHandler(tree_KeyDown);
			dimensionPicker1.DeleteRequested += new System.EventHandler(dimensionPicker1_DeleteRequested);
		}

		/// <summary>
		/// btnCancel carries DialogResult.Cancel, which would close the dialog. While a label edit
		/// is open, the edit is ended and the result is reset to None, so the first Cancel only
		/// leaves edit mode.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			if (dimensionPicker1.tree.IsEditing)
			{
				dimensionPicker1.tree.EndEditing();
				this.DialogResult = System.Windows.Forms.DialogResult.None;
			}
			else
				this.Close();
		}

		/// <summary>
		/// While a label is being edited, OK only commits the edit, which raises Edited and records
		/// a Rename. The dialog closes only on a later OK, and only if at least one member is
		/// selected.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (dimensionPicker1.tree.IsEditing)
				dimensionPicker1.tree.CompleteEditing();
			else
			{
				try
				{
					if (dimensionPicker1.HasSelected())
					{
						// execute all modification actions and clear them
						ProcessActions();

						// save the members selection from the dictionary
						foreach (System.Collections.DictionaryEntry oo in dimensionPicker1.Changes)
						{
							// Changes maps each touched Member to its new selected flag, and each
							// flag is written into the current selection.
							_dimensionsSelection.SetSelected((Ixnetra.News.Olap.Helper.Member)oo.Key, (bool)oo.Value);
						}
						this.DialogResult = System.Windows.Forms.DialogResult.OK;
						this.Close();
					}
					else
						Ixnetra.News.UI.ErrorBox.Show("ERR_SELECT_MEMBERS");
				}
				catch (System.Exception oError)
				{
					// Any failure in processing actions or saving the selection is shown, and the
					// dialog stays open.
					Ixnetra.News.UI.ErrorBox.Show(oError);
				}
			}
		}

		/// <summary>
		/// Runs every recorded action, in recording order, on the cube of the current selection's
		/// dimension. It then passes the list to the pivot's queue and empties it. ApplyAction has
		/// already run most of these on the tree's dimension cube. Rename actions from tree_Edited
		/// are only recorded, so this is their first run.
		/// </summary>
		private void ProcessActions()
		{
			Ixnetra.News.Olap.Helper.FullCube cube = dimensionPicker1.DimensionSelection.Dimension.Cube;
			for (int i = 0; i < dimensionPicker1.ActionsList.Count; i++)
			{
				Ixnetra.News.Editor.FullCubeActions.FullCubeAction action = (Ixnetra.News.Editor.FullCubeActions.FullCubeAction)dimensionPicker1.ActionsList[i];
				action.Go(cube);
			}
            _pivot.AddFullCubeActionsToQueue(dimensionPicker1.ActionsList);
			dimensionPicker1.ActionsList.Clear();

		}


		#region search handlers
		/// <summary>
		/// The search dialog talks back only through its three events, which pre-select, select or
		/// deselect, and clear matches in the picker. After the modal dialog closes, ClearSelected
		/// is called on the picker.
		/// </summary>
		private void btnFind_Click(object sender, System.EventArgs e)
		{
            SearchForm srch = new SearchForm();
            srch.MatchesFound += new SearchForm.MatchesFoundDelegate(srch_MatchesFound);
			srch.SelectDeselectPressed += new SearchForm.SelectDeselectPressedDelegate(srch_SelectDeselectPressed);
			srch.ClearPreselected += new SearchForm.ClearPreselectedDelegate(srch_ClearPreselected);
			srch.MultipleSelection = this.MultipleSelect;
			srch.SelectedMembers = dimensionPicker1.SelectedMembers;
			srch.DimensionSelection = this.dimensionPicker1.DimensionSelection;
			srch.ShowDialog(this);
			dimensionPicker1.ClearSelected();
		}
        #endregion

		#region misc handlers

		private void btnLowestFrom_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.LowestFrom();
		}

		private void btnAllLowest_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.AllLowest();
		}

		private void btnSelectAll_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.SelectAll();
		}

		private void btnExpandAll_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.ExpandAll();
		}

		private void btnCollapseAll_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.CollapseAll();
		}

		private void btnDeselectAll_Click(object sender, System.EventArgs e)
		{
			dimensionPicker1.DeselectAll();

		}

		/// <summary>
		/// Raised by the picker whenever its selected count changes. The new count is shown in the
		/// label.
		/// </summary>
		private void dimensionPicker1_QuantitySelectedChanged(object sender, int SelectedQuantity)
		{
			UpdateLabel(SelectedQuantity);
		}

		private void UpdateLabel()
		{
			UpdateLabel(dimensionPicker1.SelecteItemsCount);
		}

		/// <summary>
		/// Formats the label from the count and the total number of members in the dimension. For
		/// example, 3 and 120 are passed as the two arguments of LBL_SELECTED.
		/// </summary>
		private void UpdateLabel(int i)
		{
            lblSelected.Text = Ixnetra.News.Resources.Tx.Get("LBL_SELECTED", i.ToString(), dimensionPicker1.DimensionTotalMembers.ToString());
		}

		/// <summary>
		/// Members matched by the search are handed to the picker to pre-select.
		/// </summary>
		private void srch_MatchesFound(System.Collections.ArrayList m)
		{
			dimensionPicker1.PreSelect(m);
        }

		/// <summary>
		/// Applies select when s is true and deselect when it is false to the members pre-selected
		/// by the search.
		/// </summary>
		private void srch_SelectDeselectPressed(bool s)
		{
			dimensionPicker1.SelectPreselected(s);
        }

		private void srch_ClearPreselected()
		{
			dimensionPicker1.ClearSelected();
		}



		#endregion

		#region TabPage indexing
		/// <summary>
		/// The controls are first copied into a separate list because removing them while
		/// enumerating the page's Controls would change that collection during iteration. The
		/// picker is then moved onto the new page and given the selection at the same index. For
		/// example, choosing the third tab loads _dimensionSelections[2].
		/// </summary>
		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            System.Windows.Forms.TabPage newTabPage = tabControl1.TabPages[tabControl1.SelectedIndex];
			System.Collections.ArrayList list = new System.Collections.ArrayList();
			foreach (System.Windows.Forms.Control ctrl in _lastFocusedTabPage.Controls)
			{
				list.Add(ctrl);
			}
			foreach (System.Windows.Forms.Control ctrl in list)
			{
				_lastFocusedTabPage.Controls.Remove(ctrl);
				newTabPage.Controls.Add(ctrl);
			}

			Ixnetra.News.Olap.Helper.DimensionSelection ds = (Ixnetra.News.Olap.Helper.DimensionSelection)_dimensionSelections[tabControl1.SelectedIndex];
			_dimensionsSelection = ds;
			dimensionPicker1.DimensionSelection = ds;
			chDrillBottom.Checked = ds.DrillToBottom;
			_lastFocusedTabPage = newTabPage;
		}
		#endregion

		/// <summary>
		/// Disposes the form as soon as it has closed.
		/// </summary>
		private void DimensionPickerForm_Closed(object sender, System.EventArgs e)
		{
			Dispose(true);
		}

		/// <summary>
		/// Starts an in-place label edit only when a row is selected. The new text arrives later
		/// through tree_Edited.
		/// </summary>
		private void cmdRename_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (dimensionPicker1.tree.SelectedIndex > -1)
				{
					dimensionPicker1.tree.StartEdit();
				}

			}
			catch (System.Exception oError)
			{
				Ixnetra.News.UI.ErrorBox.Show(oError);
			}
		}
		/// <summary>
		/// Records a Rename for the edited row's member in the current dimension without running
		/// it. The rename reaches the cube only in ProcessActions on OK.
		/// </summary>
		private void tree_Edited(object sender, int ListIndex, string NewText)
		{
			dimensionPicker1.ActionsList.Add(new Ixnetra.News.Editor.FullCubeActions.Rename(((eTreeViewItem)dimensionPicker1.tree.Items[ListIndex]).Member, _dimensionsSelection.Dimension, NewText));
		}

		/// <summary>
		/// Creates a group member under the selected row, or under the first row if none is
		/// selected.
		/// </summary>
		private void cmdNew_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (dimensionPicker1.tree.SelectedIndex == -1)
				{
					dimensionPicker1.tree.SelectedIndex = 0;
				}
				int newIndex = dimensionPicker1.tree.SelectedIndex;
				string NewName = InputBox.Show("LBL_NUEVO", "LBL_NUEVO_DESC", "LBL_NOMBRE_NEW", Ixnetra.News.Resources.Tx.Get("LBL_NUEVO_MIEMBRO"));
				// An empty name stops here, before any member or action is created.
				if (NewName == "") return;


				// and then put it after the member before it's parent
				Ixnetra.News.Olap.Helper.Member parent = dimensionPicker1.tree[newIndex].Member;
				Ixnetra.News.Olap.Helper.Member newMember = CreateGroupMember(NewName, parent);
				ShowNewlyCreatedMember(newMember, newIndex);
				// GetIndexByMember gives -1 when the new member is not among the tree's items, so
				// the row is then neither selected nor marked.
				dimensionPicker1.tree.SelectedIndex = dimensionPicker1.tree.GetIndexByMember(newMember);
				if (dimensionPicker1.tree.SelectedIndex != -1)
					dimensionPicker1.SetSelected(dimensionPicker1.tree.SelectedIndex, true);

				UpdateLabel();
			}
			catch (System.Exception oError)
			{
				Ixnetra.News.UI.ErrorBox.Show(oError);
			}
		}

		/// <summary>
		/// When the row is selected, its selection is cleared around Expand and then restored.
		/// Either way the row ends up expanded and in the same selected state it had before.
		/// </summary>
		private void SilentExpand(int currentIndex)
		{
			if (dimensionPicker1.tree.GetSelected(currentIndex))
			{
				dimensionPicker1.tree.SetSelected(currentIndex, false);
				dimensionPicker1.tree.Expand(currentIndex);
				dimensionPicker1.tree.SetSelected(currentIndex, true);
			}
			else
			{
				dimensionPicker1.tree.Expand(currentIndex);
			}
		}

		/// <summary>
		/// A collapsed parent is simply expanded, which loads its children, including the new
		/// member. For an expanded parent, the member is inserted before the parent's next sibling.
		/// For example, if the grandparent's children are [A, B, C] and the parent is B, it goes
		/// before C. If the parent is C, or the parent has no parent itself, memberBefore stays
		/// null.
		/// </summary>
		private void ShowNewlyCreatedMember(Ixnetra.News.Olap.Helper.Member member, int ParentIndex)
		{
			int currentIndex = ParentIndex;
			if (!dimensionPicker1.tree.IsExpanded(currentIndex))
			{
				SilentExpand(currentIndex);
				return;
			}

			Ixnetra.News.Olap.Helper.Member memberBefore = null;
			Ixnetra.News.Olap.Helper.Member parent = member.Parent;
			if (parent != null)
			{
				Ixnetra.News.Olap.Helper.Member grandparent = parent.Parent;
				if (grandparent != null)
				{
					int parentIndex = grandparent.Children.IndexOf(parent);
					parentIndex++;
					if (parentIndex < grandparent.Children.Count)
					{
						memberBefore = (Ixnetra.News.Olap.Helper.Member)grandparent.Children[parentIndex];
					}
				}
			}

			dimensionPicker1.tree.AddChildrenBefore(member, memberBefore);
		}

		/// <summary>
		/// Proposes an id from the parent's ID plus ".[name]"; for example, parent "[X]" and name
		/// "North" give "[X].[North]". GenerateNewId returns the id that is actually used. The
		/// NewGroup action is run and recorded through ApplyAction, and the member it created is
		/// returned.
		/// </summary>
		private Ixnetra.News.Olap.Helper.Member CreateGroupMember(string name, Ixnetra.News.Olap.Helper.Member parent)
		{
			string id = dimensionPicker1.tree.Dimension.GenerateNewId(parent.ID + ".[" + name + "]");
			Ixnetra.News.Editor.FullCubeActions.NewGroup action = new Ixnetra.News.Editor.FullCubeActions.NewGroup(parent, this.dimensionPicker1.tree.Dimension, id, name, null);
			this.ApplyAction(action);
			Ixnetra.News.Olap.Helper.Member member = action.CreatedMember;
			return member;
		}

		/// <summary>
		/// Only selected calculated or shadow members are collected, and any other selected rows
		/// are ignored. If none qualify, an error is shown. Otherwise the user confirms the count
		/// before anything changes.
		/// </summary>
		private void cmdDelete_Click(object sender, System.EventArgs e)
		{
			try
			{
				System.Collections.ArrayList members = new System.Collections.ArrayList();
				System.Collections.ArrayList indexes = new System.Collections.ArrayList();
				for (int i = 0; i < dimensionPicker1.tree.Items.Count; i++)
				{
					eTreeViewItem item = (eTreeViewItem)dimensionPicker1.tree.Items[i];
					if (item.Selected)
					{
						if (item.Member is Ixnetra.News.Olap.Helper.CalculatedMember || item.Member is Ixnetra.News.Olap.Helper.ShadowMember)
						{
							members.Add(item.Member);
							indexes.Add(i);
						}
					}
				}

				if (members.Count == 0)
				{
					ErrorBox.Show("ERR_DELETE_MEMBERS");
					return;
				}

				if (Ixnetra.News.Windows.Forms.nMessageBox.Show(Ixnetra.News.Resources.Tx.Get("MSG_SURE_TO_DEL_MEMBERS", members.Count.ToString()), "NEWS", System.Windows.Forms.MessageBoxButtons.YesNo) != System.Windows.Forms.DialogResult.Yes)
					return;

				// Clears the selection of each row about to be removed before the members are
				// deleted.
				foreach (int memberIndex in indexes)
				{
					eTreeViewItem item = (eTreeViewItem)dimensionPicker1.tree.Items[memberIndex];
					if (item.Selected)
					{
						if (item.Member is Ixnetra.News.Olap.Helper.CalculatedMember || item.Member is Ixnetra.News.Olap.Helper.ShadowMember)
						{
							this.dimensionPicker1.SetSelected(memberIndex, false);
						}
					}
				}


				Ixnetra.News.Editor.FullCubeActions.Delete action = new Ixnetra.News.Editor.FullCubeActions.Delete(members, dimensionPicker1.tree.Dimension);
				ApplyAction(action);

				// Rows are removed from the highest index down so earlier removals do not shift
				// later ones. For example, with indexes 2 and 5, removing 2 first would move the
				// row at 5 to 4.
				for (int memberIndex = indexes.Count - 1; memberIndex >= 0; memberIndex--)
				{
					int index = (int)indexes[memberIndex];
					dimensionPicker1.tree.RemoveItemAndChildren(index);
				}

				UpdateLabel();
			}
			catch (System.Exception oError)
			{
				Ixnetra.News.UI.ErrorBox.Show(oError);
			}
		}

		/// <summary>
		/// Calls ForceDimensionClone before running the action on the tree's dimension cube. The
		/// action is recorded for OK only if Go succeeds. Exceptions reach the caller's error
		/// handler.
		/// </summary>
		private void ApplyAction(Ixnetra.News.Editor.FullCubeActions.FullCubeAction action)
		{
			try
			{
				dimensionPicker1.tree.ForceDimensionClone();
				action.Go(dimensionPicker1.tree.Dimension.Cube);

				dimensionPicker1.ActionsList.Add(action);
			}
			catch (System.Exception oError)
			{
				throw oError;
			}
		}
		/// <summary>
		/// Deletes only when the delete-members feature is active, and reuses the button handler
		/// with its confirmation.
		/// </summary>
		private void dimensionPicker1_DeleteRequested(object sender, System.EventArgs e)
		{
			if (Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyDeleteMembers))
			{
				cmdDelete_Click(sender, e);
			}
		}

		/// <summary>
		/// Does nothing without the new-members feature or with no selection. Otherwise it puts the
		/// tree's dimension, this pivot as owner, and every selected member, in tree order, on the
		/// clipboard.
		/// </summary>
		private void cmdCopy_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (!Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyNewMembers))
				{
					return;
				}



				if (dimensionPicker1.SelecteItemsCount == 0)
				{
					return;
				}
				MemberListStruct mls = new MemberListStruct();

				// Forces the clone before reading Dimension, so the clipboard refers to the
				// dimension the tree uses after cloning.
				dimensionPicker1.tree.ForceDimensionClone();
				mls.Dimension = dimensionPicker1.tree.Dimension;
				mls.Owner = _pivot;
				System.Collections.ArrayList members = new System.Collections.ArrayList();
				for (int i = 0; i < dimensionPicker1.tree.Items.Count; i++)
				{
					eTreeViewItem item = (eTreeViewItem)dimensionPicker1.tree.Items[i];
					if (item.Selected)
					{
						members.Add(item.Member);
					}
				}
				mls.Members = members;
				ClipboardNews.CopyMemberList(mls);


			}
			catch (System.Exception oError)
			{
				Ixnetra.News.UI.ErrorBox.Show(oError);
			}
		}

		/// <summary>
		/// Pastes under the selected row, or under row 0 if none is selected. It requires the
		/// feature, member-list content on the clipboard, and a list copied from this same pivot.
		/// </summary>
		private void cmdPaste_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (!Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.DimensionHierarchyNewMembers))
				{
					return;
				}



				if (dimensionPicker1.tree.SelectedIndex == -1)
				{
					dimensionPicker1.tree.SelectedIndex = 0;
				}
				int parentIndex = dimensionPicker1.tree.SelectedIndex;


				if (!ClipboardNews.IsClipboardTypeAvailableToPaste(ClipboardContentType.MemberList))
				{
					return;
				}

				Ixnetra.News.UI.MemberListStruct mls = (Ixnetra.News.UI.MemberListStruct)ClipboardNews.GetClipboardContentByType(ClipboardContentType.MemberList);
				System.Collections.ArrayList members = mls.Members;
				if (!mls.Owner.Equals(_pivot))
				{
					ErrorBox.Show("ERR_PIVOT_MUST_MATCH");
					return;
				}

				// The parent is expanded before anything is inserted, so ShowNewlyCreatedMember
				// takes its insert-before path rather than its expand-and-return path.
				if (!dimensionPicker1.tree.IsExpanded(parentIndex))
				{
					SilentExpand(parentIndex);
				}


				Ixnetra.News.Olap.Helper.Member parent = dimensionPicker1.tree.GetMemberByIndex(parentIndex);
				for (int i = 0; i < members.Count; i++)
				{
					Ixnetra.News.Olap.Helper.Member oldItem = (Ixnetra.News.Olap.Helper.Member)members[i];
					// Each top-level pasted member starts with a null guard, so its own first copy
					// becomes the stop point for its subtree.
					Ixnetra.News.Olap.Helper.Member newItem = CreateRecursiveForParent(oldItem, parent, mls.Dimension, null);
					ShowNewlyCreatedMember(newItem, parentIndex);
					dimensionPicker1.SetSelected(dimensionPicker1.tree.GetIndexByMember(newItem), true);

				}
				UpdateLabel();
			}
			catch (System.Exception oError)
			{
				Ixnetra.News.UI.ErrorBox.Show(oError);
			}
		}
		/// <summary>
		/// Recreates oldItem and its whole subtree under parent. startingNewItem is the top copy of
		/// the paste; if any copied member's children include that copy, as when a member is pasted
		/// under itself or a descendant, recursion stops there instead of copying forever.
		/// </summary>
		private Ixnetra.News.Olap.Helper.Member CreateRecursiveForParent(Ixnetra.News.Olap.Helper.Member oldItem, Ixnetra.News.Olap.Helper.Member parent, Ixnetra.News.Olap.Helper.Dimension oldItemDimension, Ixnetra.News.Olap.Helper.Member startingNewItem)
		{
			if (oldItem == startingNewItem)
			{
				// avoid circular reference
				return null;
			}
			Ixnetra.News.Olap.Helper.Member newItem = null;
			Ixnetra.News.Olap.Helper.Dimension newItemDimension = dimensionPicker1.tree.Dimension;

			// A cross-reference whose target (argument 1 of its root function) lies in the tree's
			// dimension is swapped for the target member itself. Pasting it back into that
			// dimension then copies the real member instead of a cross-reference.
			if (oldItem is Ixnetra.News.Olap.Helper.CalculatedMember)
			{
				if (((Ixnetra.News.Olap.Helper.CalculatedMember)oldItem).IsCrossReference)
				{
					Ixnetra.News.Olap.Helper.CalculatedMember ccmember = (Ixnetra.News.Olap.Helper.CalculatedMember)oldItem;
					Ixnetra.News.Olap.Helper.Functions.MemberRef mRef = (Ixnetra.News.Olap.Helper.Functions.MemberRef)ccmember.RootFunction.Arguments[1];
					if (mRef.Dimension == newItemDimension.Name)
					{
						oldItem = mRef.Member;
					}
				}
			}
			// A cross-reference still pointing into another dimension becomes a new
			// cross-reference to the same target. The target's dimension is looked up by name in
			// the current cube.
			if (oldItem is Ixnetra.News.Olap.Helper.CalculatedMember && ((Ixnetra.News.Olap.Helper.CalculatedMember)oldItem).IsCrossReference)
			{
				Ixnetra.News.Olap.Helper.CalculatedMember ccmember = (Ixnetra.News.Olap.Helper.CalculatedMember)oldItem;
				Ixnetra.News.Olap.Helper.Functions.MemberRef mRef = (Ixnetra.News.Olap.Helper.Functions.MemberRef)ccmember.RootFunction.Arguments[1];
				Ixnetra.News.Olap.Helper.Dimension dim = this.dimensionPicker1.DimensionSelection.Dimension.Cube.GetDimension(mRef.Dimension);
				Ixnetra.News.Editor.FullCubeActions.NewCrossReference action = new Ixnetra.News.Editor.FullCubeActions.NewCrossReference(parent, newItemDimension, mRef.Member, dim);
				this.ApplyAction(action);
				newItem = action.CreatedMember;
			}
			else if (oldItemDimension.Name != dimensionPicker1.tree.Dimension.Name)
			{
				Ixnetra.News.Editor.FullCubeActions.NewCrossReference action = new Ixnetra.News.Editor.FullCubeActions.NewCrossReference(parent, newItemDimension, oldItem, oldItemDimension);
				this.ApplyAction(action);
				newItem = action.CreatedMember;
			}
			else if (oldItem is Ixnetra.News.Olap.Helper.CalculatedMember)
			{
				Ixnetra.News.Olap.Helper.CalculatedMember oCalcMember = (Ixnetra.News.Olap.Helper.CalculatedMember)oldItem;
				Ixnetra.News.Editor.FullCubeActions.NewCalculated action = new Ixnetra.News.Editor.FullCubeActions.NewCalculated(parent, newItemDimension, newItemDimension.GenerateNewId(oldItem.ID), oldItem.Name, oCalcMember.RootFunction, oCalcMember.CanExpand, oCalcMember.IsGroup);
				this.ApplyAction(action);
				newItem = action.CreatedMember;
			}
			else
			{
				// Any other member becomes a shadow. A shadow is first resolved to the member it
				// shadows, so the new shadow points at the original and not at another shadow.
				if (oldItem is Ixnetra.News.Olap.Helper.ShadowMember)
				{
					oldItem = oldItemDimension.GetMemberByID(((Ixnetra.News.Olap.Helper.ShadowMember)oldItem).ShadowedMemberId);
				}
				Ixnetra.News.Editor.FullCubeActions.NewShadow action = new Ixnetra.News.Editor.FullCubeActions.NewShadow(parent, newItemDimension, oldItem);
				this.ApplyAction(action);
				newItem = action.CreatedMember;
			}
			// Only the outermost call sets the guard. Deeper calls pass it on unchanged.
			if (startingNewItem == null)
			{
				startingNewItem = newItem;
			}
			// Children are read from oldItem after any substitution above. Each copy is attached
			// to newItem through the parent argument, so the returned values of the recursive
			// calls are not needed.
			if (oldItem.Children != null)
			{
				foreach (Ixnetra.News.Olap.Helper.Member child in oldItem.Children)
				{
					CreateRecursiveForParent(child, newItem, oldItemDimension, startingNewItem);
				}
			}
			return newItem;

		}

		/// <summary>
		/// Ctrl+C or Ctrl+Insert copies, and Ctrl+V or Shift+Insert pastes. Modifiers must match
		/// exactly, so Ctrl+Shift+C does nothing. The handlers ignore their null arguments and
		/// still apply their own feature checks.
		/// </summary>
		private void tree_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.C || e.KeyCode == System.Windows.Forms.Keys.Insert)
			{
				if ((int)e.Modifiers == (int)System.Windows.Forms.Keys.Control)
				{
					cmdCopy_Click(null, null);
					return;
				}
			}
			if (e.KeyCode == System.Windows.Forms.Keys.V && (int)e.Modifiers == (int)System.Windows.Forms.Keys.Control || e.KeyCode == System.Windows.Forms.Keys.Insert && (int)e.Modifiers == (int)System.Windows.Forms.Keys.Shift)
			{
				cmdPaste_Click(null, null);
			}
		}
	}
}
