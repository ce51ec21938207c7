/*
 * Lets a user pick members of a dimension shown in an eTreeView by clicking, dragging, keyboard or
 * bulk commands, and reports how many members are selected. Assigning DimensionSelection rebuilds
 * the tree and replays the stored selection into it while _initializing is set. During that replay
 * no counts change, no events are raised and nothing is recorded in Changes. After that, selection
 * changes go through SetSelected, which keeps the tree state, the selected-member list, the
 * non-leaf row list, the count and the Changes map in step. Expand and collapse handlers push
 * selection down to newly shown rows and clear rows about to be hidden; _specialAction turns off
 * the expand rule during bulk operations.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.Collections.Specialized;
using System.Resources;
using System.Windows.Forms;
using System.ComponentModel;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.UI.Components;
using Ixnetra.News.Client;
namespace Ixnetra.News.UI.Controls
{
    public partial class DimensionPicker : System.Windows.Forms.UserControl
    {
        #region Vars

        #region Event Delegates

        /// <summary>
        /// SelectedQuantity carries the selection count as kept by SetSelected, or the tree's own
        /// count when a branch collapses.
        /// </summary>
        public delegate void QuantitySelectedChangedDelegate(object sender, int SelectedQuantity);


        #endregion
        /// <summary>
        /// Stays true until a DimensionSelection has been applied; while true, SetSelected neither
        /// changes the count nor raises events nor records changes.
        /// </summary>
        private bool _initializing = true;
        /// <summary>
        /// While set, tree_Expanded does not copy a parent's selection onto its children, so bulk
        /// expansion leaves child states alone.
        /// </summary>
        private bool _specialAction = false;
        /// <summary>
        /// Only while this is true does SetSelected record each member's state before a drag
        /// changes it.
        /// </summary>
        private bool _mouseDown = false;
        private int _selectedItemsQ = 0;
        /// <summary>
        /// Emptied whenever a new DimensionSelection is applied.
        /// </summary>
        internal ArrayList ActionsList = new ArrayList();
        private Olap.Helper.DimensionSelection _dimensionSelection;
        /// <summary>
        /// Maps each member touched during a drag to the selected state it had before the drag
        /// first reached it.
        /// </summary>
        private ListDictionary BackupStates = new ListDictionary();
        private Point StartPoint = new Point();
        /// <summary>
        /// Anchor of a drag: cursor origin, the state being painted, and the starting row, with -1
        /// meaning no drag is active.
        /// </summary>
        private bool StartSetState = false;
        private int StartActionNode = -1;
        /// <summary>
        /// In single-select mode, this is the member that must be deselected before another one is
        /// selected.
        /// </summary>
        private Olap.Helper.Member LastSelected = null;
        /// <summary>
        /// Maps member to its net new selected state; an entry is removed when the member is
        /// toggled back.
        /// </summary>
        private Hashtable _changes = new Hashtable();
        /// <summary>
        /// Row indices, not members, of selected members that have children; LowestFrom works from
        /// these.
        /// </summary>
        private ArrayList _selectedNodesNoLeaves = new ArrayList();
        private ArrayList _selectedMembers = new ArrayList();
        private bool _multipleSelect = true;
        internal eTreeView tree;
        /// <summary>
        /// Members currently drawn in bold by PreSelect, kept so ClearSelected and
        /// SelectPreselected can find them again.
        /// </summary>
        private ArrayList _preSelectedNodes = new ArrayList();
        private VScrollBar vs;
        
        private int nodeCount = 0;

        /// <summary>
        /// Controls whether the event OnQuantitySelectedChanged occurs or not
        /// </summary>
        private bool DisableOnQuantitySelectedChanged = false;

        #endregion
        #region Properties
        /// <summary>
        /// Count kept up to date by SetSelected after initialization, and set from the selection's
        /// own total when a DimensionSelection is applied.
        /// </summary>
        public int SelecteItemsCount
        {
            get
            {
                return _selectedItemsQ;
            }
        }

        #region Events

        public event QuantitySelectedChangedDelegate QuantitySelectedChanged;
        private System.ComponentModel.Container components = null;
        public event System.EventHandler DeleteRequested;

        #endregion
        public int DimensionTotalMembers
        {
            get { return tree.Dimension.TotalMembers; }
        }
        public System.Collections.ArrayList SelectedMembers
        {
            get { return _selectedMembers; }
        }

        /// <summary>
        /// In this dimension picker we don't have a single control to activate when we get
        /// the focus, so I activate the eTreeView.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            tree.Focus();
        }

        /// <summary>
        /// When false, SetSelected deselects the previous pick, and drags neither collect touched
        /// members nor restore backed-up states.
        /// </summary>
        public bool MultipleSelect
        {
            get { return _multipleSelect; }
            set
            {
                _multipleSelect = value;
            }
        }
        /// <summary>
        /// SetSelected writes into whatever table is assigned here, so a replaced table starts
        /// recording from the next change.
        /// </summary>
        public Hashtable Changes
        {
            get
            {
                return _changes;
            }
            set
            {
                _changes = value;
            }
        }
        public Olap.Helper.DimensionSelection DimensionSelection
        {
            get
            {
                return _dimensionSelection;
            }
            // Assigning null only stores it; the tree and selection lists keep their current
            // contents.
            set
            {
                _dimensionSelection = value;

                if (_dimensionSelection != null)
                {
                    // Set before the tree is rebuilt so the replay below doesn't count, notify or
                    // record Changes; it is cleared only at the end.
                    _initializing = true;
                    this.LastSelected = null;
                    this.tree.Items.Clear();
                    _selectedNodesNoLeaves.Clear();
                    _selectedMembers.Clear();
                    nodeCount++;
                    // The dimension must be on the tree before InitializaTree, and the root must
                    // be expanded before the replay looks up child rows.
                    this.tree.Dimension = _dimensionSelection.Dimension;
                    this.tree.InitializaTree();

                    this.tree.Expand(0);
                    // Reset here because PoneSeleccionadosEnTree assigns the real total from the
                    // selection itself.
                    _selectedItemsQ = 0;
                    PoneSeleccionadosEnTree(_dimensionSelection);
                    ActionsList.Clear();
                    _initializing = false;
                }
            }
        }

        #endregion
		#region Constructor
		
		public DimensionPicker()
		{
			InitializeComponent();
            // Editing and member icons are enabled only when the current feature set contains the
            // matching flags.
            tree.AllowEdit = Features.Current.Contains(FeaturesEnum.AllowDimensionEditing);
            tree.UseImages = Features.Current.Contains(FeaturesEnum.AllowDimensionIconsInSelection);
		}
		
		#endregion
        #region Dispose
        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                if (components != null)
                {
                    components.Dispose();
                }
                // The tree is disposed explicitly along with the components container.
                tree.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion
        #region Component Designer generated code
        #endregion
        /// <summary>
        /// Creates the tree, docks it to fill the control, loads its member-type icons from
        /// resources and wires the mouse, key and expand/collapse handlers; the vertical scroll bar
        /// is created hidden.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DimensionPicker));
            this.tree = new eTreeView();
            this.vs = new System.Windows.Forms.VScrollBar();
            this.SuspendLayout();
            // 
            // tree
            // 
            this.tree.AllowEdit = false;
            this.tree.Dimension = null;
            this.tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tree.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.tree.ImageCalculatedMember = ((System.Drawing.Icon)(resources.GetObject("tree.ImageCalculatedMember")));
            this.tree.ImageCrossMember = ((System.Drawing.Icon)(resources.GetObject("tree.ImageCrossMember")));
            this.tree.ImageDefault = ((System.Drawing.Icon)(resources.GetObject("tree.ImageDefault")));
            this.tree.ImageGroupMember = ((System.Drawing.Icon)(resources.GetObject("tree.ImageGroupMember")));
            this.tree.ImageMemoryMember = ((System.Drawing.Icon)(resources.GetObject("tree.ImageMemoryMember")));
            this.tree.ImageShadowMember = ((System.Drawing.Icon)(resources.GetObject("tree.ImageShadowMember")));
            this.tree.ItemHeight = 16;
            this.tree.Location = new System.Drawing.Point(0, 0);
            this.tree.Name = "tree";
            this.tree.Size = new System.Drawing.Size(292, 308);
            this.tree.TabIndex = 0;
            this.tree.UseImages = false;
            this.tree.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tree_KeyDown);
            this.tree.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tree_MouseDown);
            this.tree.Expanded += new ItemHandler(this.tree_Expanded);
            this.tree.Collapsed += new ItemHandler(this.tree_Collapsed);
            this.tree.BeforeCollapse += new ItemHandler(this.tree_BeforeCollapse);
            this.tree.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tree_MouseUp);
            this.tree.MouseMove +=new MouseEventHandler(tree_MouseMove);
            // 
            // vs
            // 
            this.vs.Location = new System.Drawing.Point(216, 152);
            this.vs.Name = "vs";
            this.vs.TabIndex = 1;
            this.vs.Visible = false;
            // 
            // DimensionPicker
            // 
            this.Controls.Add(this.vs);
            this.Controls.Add(this.tree);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "DimensionPicker";
            this.Size = new System.Drawing.Size(292, 312);
            this.ResumeLayout(false);
        }
        #region Events code
        /// <summary>
        /// Gets the index of the m member in the selection list.
        /// </summary>
        private int GetNodeByMember(Olap.Helper.Member m)
        {
            return tree.GetIndexByMember(m);
        }

        /// <summary>
        /// With no root item nothing is replayed and listeners get a count of 0; otherwise the
        /// event is raised once with the root's selected-in-subtree total.
        /// </summary>
        private void PoneSeleccionadosEnTree(Olap.Helper.DimensionSelection ds)
        {
            if ((ds.Root) != null)
            {
                Olap.Helper.DimensionSelectionItem dsi = ds.Root;
                int lvi = 0;

                // I am going to transform the fire of events controls this
                // way if an error occurs, it will not spread.
                try
                {
                    DisableOnQuantitySelectedChanged = true;

                    PoneSeleccionadosEnTreeRecursive(dsi, lvi);
                }
                catch // Anything goes, but we must make sure that we activate the again the fire of the events
                {
                    throw;
                }
                finally
                {
                    // Re-enabled in finally so an exception thrown during the replay doesn't leave
                    // notifications switched off.
                    DisableOnQuantitySelectedChanged = false;
                }

                _selectedItemsQ = ds.Root.ChildrenAndSelfSelectedCount;
                OnQuantitySelectedChanged(_selectedItemsQ);
            }
            else
            {
                OnQuantitySelectedChanged(0);
            }
        }

        /// <summary>
        /// Applies dsiParent's state to row index, expands that row, then matches each child item
        /// to a row by member ID by scanning forward. The scan resumes after the last match, so
        /// children are expected in the same order as the tree rows. Example: children B, C under
        /// row 0 with B at row 1 and C at row 4: B is found at 1, the scan continues from 2 and
        /// finds C at 4.
        /// </summary>
        private void PoneSeleccionadosEnTreeRecursive(Olap.Helper.DimensionSelectionItem dsiParent, int index)
        {
            SetSelected(index, dsiParent.Selected);

             if (dsiParent.Children== null || dsiParent.Children.Count == 0)
			{
			   return;
			}

            // Expanding makes the child rows exist in the list so they can be matched below.
            if (!tree.IsExpanded(index))
            {
                tree.Expand(index);
            }

            Member m;

            int c = tree.GetChildrenCount(index);
            int i = index;
            for (int j = 0; j < dsiParent.Children.Count; j++)
            {
                Olap.Helper.DimensionSelectionItem dsi = dsiParent.Children[j];
                // An item whose ID matches no row moves i to the end of the list, so no later
                // sibling can be matched.
                for (; i < tree.Items.Count; i++)
                {
                    m = tree.GetMemberByIndex(i);
                    if (dsi.Member.ID == m.ID)
                    {
                        PoneSeleccionadosEnTreeRecursive(dsi, i);
                        i++;
                        break;
                    }
                }
            }
        }

        protected void OnQuantitySelectedChanged(int Count)
        {
            if (QuantitySelectedChanged != null)
            {
                QuantitySelectedChanged(this, Count);
            }
        }

        /// <summary>
        /// Central entry for changing a row's selection. Nothing happens when the requested state
        /// equals the current one, and cross members are never selectable.
        /// </summary>
        internal void SetSelected(int ListIndex, bool bValue)
        {
            bool notify = false;
            Member m = tree.GetMemberByIndex(ListIndex);

            // if cross, we cannot select
            if ((m.MemberType == Olap.Helper.MemberType.Cross))
            {
                return;
            }

            // Single-select mode: first clear the previous pick by calling this method recursively
            // for its row.
            if ((!_multipleSelect) && (this.LastSelected != null) && (!LastSelected.Equals(m)))
            {
                SetSelected(tree.GetIndexByMember(this.LastSelected), false);
            }

            // The backup must be saved before the state changes so a drag can later restore the
            // original value.
            if (_mouseDown)
            {
                this.SaveBackupState(m);
            }
            if (!bValue && tree.GetSelected(ListIndex))
            {
                tree.SetSelected(ListIndex, false);
                _selectedNodesNoLeaves.Remove(ListIndex);
                this._selectedMembers.Remove(m);
                if (!_initializing)
                {
                    _selectedItemsQ--;
                }
                notify = true;
            }
            else if (bValue && !tree.GetSelected(ListIndex))
            {
                tree.SetSelected(ListIndex, true);
                if (!_initializing)
                {
                    _selectedItemsQ++;
                }

                // Only members with children go into the non-leaf list, by row index, for later
                // use by LowestFrom.
                if (m.Children != null && m.Children.Count > 0)
                {
                    _selectedNodesNoLeaves.Add(ListIndex);
                }
                this._selectedMembers.Add(m);
                this.LastSelected = m;
                notify = true;
            }

            if ((notify) && !_initializing)
            {

                if (!DisableOnQuantitySelectedChanged)
                {
                    OnQuantitySelectedChanged(_selectedItemsQ);
                }

                // First change stores the new state; a second, opposite change cancels it.
                // Example: select m gives {m: true}; deselecting m afterwards removes the entry.
                if (!_changes.ContainsKey(m))
                {
                    _changes.Add(m, bValue);
                }
                else
                {
                    if ((bool)_changes[m] != bValue)
                    {
                        _changes.Remove(m);
                    }
                }
            }
        }

        private bool GetSelected(int ListIndex)
        {
            return tree.GetSelected(ListIndex);
        }
        #endregion
        #region Mouse events
        /// <summary>
        /// Paints StartSetState from the start row toward the cursor. Going down it covers rows
        /// whose top is above the cursor; going up, rows whose bottom is below it. Example:
        /// starting at row 3 and moving over row 5 sets rows 3, 4 and 5. A movement of zero is
        /// walked downward.
        /// </summary>
        private void tree_MouseMove(object sender, MouseEventArgs e)
        {
            if (StartActionNode != -1 && this._mouseDown)
            {
                ArrayList action = new ArrayList();
                int sign = Math.Sign(e.Y - StartPoint.Y);
                for (int i = StartActionNode; (i >= 0 && i < tree.Items.Count); i = i + (sign >= 0 ? 1 : -1))
                {
                    if (((sign >= 0) && (tree.GetItemRectangle(i).Top < e.Y)) || ((sign < 0) && (tree.GetItemRectangle(i).Bottom > e.Y)))
                    {
                        SetSelected(i, StartSetState);
                        if (_multipleSelect)
                        {
                            action.Add(tree.GetMemberByIndex(i));
                        }
                    }
                    else
                    {
                        break;
                    }
                }

                // Members touched earlier in the drag but outside the current range go back to
                // their saved state, so shrinking the drag from row 5 to row 4 restores row 5.
                if (_multipleSelect)
                {
                    if (BackupStates != null)
                    {
                        foreach (Olap.Helper.Member m in BackupStates.Keys)
                        {
                            if (!action.Contains(m))
                            {
                                SetSelected(tree.GetIndexByMember(m), GetBackupState(m));
                            }
                        }
                    }
                    action.Clear();
                }
            }
        }

        /// <summary>
        /// Discards all saved drag states by replacing the dictionary.
        /// </summary>
        private void ResetBackupState()
        {
            BackupStates = new ListDictionary();
        }

        private void SaveBackupState(Olap.Helper.Member CurrentNodePaint)
        {
            // Only the first state seen during a drag is kept, so repeated passes over a row don't
            // overwrite its original value.
            if (BackupStates.Contains(CurrentNodePaint))
            {
                return;
            }
            BackupStates.Add(CurrentNodePaint, GetSelected(tree.GetIndexByMember(CurrentNodePaint)));
        }

        private bool GetBackupState(Olap.Helper.Member CurrentNodePaint)
        {
            // A member with no saved state is reported as unselected.
            if (!BackupStates.Contains(CurrentNodePaint))
            {
                return false;
            }
            return (bool)BackupStates[CurrentNodePaint];
        }

        private void tree_MouseUp(object sender, MouseEventArgs e)
        {
            // Ends the drag; StartActionNode at -1 makes tree_MouseMove ignore further movement.
            _mouseDown = false;
            StartActionNode = -1;
        }

        #region Other functions

        /// <summary>
        /// Deselects from ListIndex up to, but not including, the index returned by
        /// GetLastDescendantIndex.
        /// </summary>
        private void DeselectFrom(int ListIndex)
        {
            int i = tree.GetLastDescendantIndex(ListIndex);
            for (int j = ListIndex; j < i; j++)
            {
                SetSelected(j, false);
            }
        }

        /// <summary>
        /// Recibe una lista ordenada de menor a mayor. Y actua de mayor a menor 
        /// para aplicar la funcion LowestFrom() a los nodos seleccionados.
        /// </summary>
        public void LowestFrom()
        {
            try
            {
	            // Indices are handled from largest to smallest. Expanding a row adds rows only
	            // after it, so the smaller indices still to be processed keep pointing at the same
	            // members.
	            _selectedNodesNoLeaves = SortList(_selectedNodesNoLeaves);
	            ArrayList nodes = (ArrayList)_selectedNodesNoLeaves.Clone();
	            for (int i = 0; i < nodes.Count; i++)
	            {
		            int index = ((int) (nodes[i]));
		            this.LowestFromPrivate(index);
	            }
            }
            catch(Exception ex)
            {
                // Any failure is shown to the user instead of propagating to the caller.
                ErrorBox.Show(ex);
            }
        }

        /// <summary>
        /// Esta funcion recibe una lista ordenada de menor a mayor
        /// y devuelve la misma lista ordenada de mayor a menor
        /// </summary>
        /// <param name="list"></param>
        /// <returns></returns>
        private System.Collections.ArrayList SortList(System.Collections.ArrayList list)
        {
            System.Collections.ArrayList sortedList = new System.Collections.ArrayList();
            int currentValueListIndex = int.MinValue;
            for (int i=0;i<list.Count;i++)
            {
                foreach(int value in this._selectedNodesNoLeaves)
                {
                    if( (int)value > (int)currentValueListIndex)
                    {
                        if(!sortedList.Contains(value))
                        {
                            currentValueListIndex = (int)value;
                        }
                    }               
                }
                sortedList.Add(currentValueListIndex);
                currentValueListIndex = int.MinValue;
            }
            return sortedList;
        }

        /// <summary>
        /// Applies global Lowest From
        /// </summary>
        public void AllLowest()
        {
            LowestFromPrivate(0);
        }

        /// <summary>
        /// Walks the subtree below index, expanding each row, and selects rows without children
        /// while deselecting rows with children; the starting row itself is left unchanged. The
        /// walk stops at the first row whose level is not deeper than the start row's.
        /// </summary>
        private void LowestFromPrivate(int index)
        {
            // Suppresses tree_Expanded so each expansion doesn't select every child before the
            // leaf rule is applied.
            this._specialAction = true;
            if (tree.Items.Count > 0)
            {
                for (int i = index; i < tree.Items.Count && i >= 0; )
                {
                    tree.Expand(i);
                    if (i != index)
                    {
                        SetSelected(i, (tree[i].Member.Children == null || tree[i].Member.Children.Count == 0));
                    }

                    i++;
                    if (i >= tree.Items.Count || (tree[i].Level <= tree[index].Level))
                        break;
                }
                
            }
            this._specialAction = false;
        }

        public void SelectAll()
        {
	        // Both methods need a dimension with a root; SelectDeselectAll then covers row 0 and
	        // every row through its last descendant.
	        if ( _dimensionSelection.Dimension.Root != null)
		        SelectDeselectAll(0, true);
        }

        public void DeselectAll()
        {
	        if ( _dimensionSelection.Dimension.Root != null)
            {
		        SelectDeselectAll(0, false);
            }
        }


        /// <summary>
        /// Para seleccionar o deseleccionar todo desde eIndex en absolutamente toda la lista hasta abajo.
        /// </summary>
        /// <param name="ListIndex"></param>
        private void SelectDeselectAll(int ListIndex, bool action)
        {
            int i = tree.GetLastDescendantIndex(ListIndex);
            for (int j = ListIndex; j <= i; j++)
            {
                SetSelected(j, action);
            }
        }
		
        public void ExpandAll()
        {
	        this._specialAction = true;
	        tree.ExpandAll();
	        this._specialAction = false;
        }
        
        public void CollapseAll()
        {
	        tree.CollapseAll();
	        // After collapsing, only the root row can be shown, so the count becomes 1 or 0
	        // depending on the root's state.
	        _selectedItemsQ = GetSelected(0) ? 1 : 0;
        }

        public bool HasSelected()
        {
	        return (_selectedItemsQ > 0);
        }

        /// <summary>
        /// Marks each member bold and remembers it for ClearSelected and SelectPreselected; with
        /// exactly one member the tree also scrolls to it.
        /// </summary>
        public void PreSelect(ArrayList m)
        {
            this._specialAction = true;
            int index;
            foreach (Olap.Helper.Member OlapMember in m)
            {
                index = GetNodeByMember(OlapMember);
            
                tree.SetBold(index, true);
                _preSelectedNodes.Add(OlapMember);
                if (m.Count == 1)// Si es sólo 1, posiciona la barra del tree en el elemento
                {
                    tree.BringIntoView(index);
                }
            }
            this._specialAction = false;
        }

        public void ClearSelected()
        {
            foreach (Olap.Helper.Member m in _preSelectedNodes)
            {
                tree.SetBold(tree.GetIndexByMember(m), false);
            }
            _preSelectedNodes.Clear();
        }

        /// <summary>
        /// Applies the same state to every bold member through SetSelected, so counts, events and
        /// Changes update as for a click.
        /// </summary>
        public void SelectPreselected(bool select)
        {
            foreach (Olap.Helper.Member m in _preSelectedNodes)
            {
                this.SetSelected(this.tree.GetIndexByMember(m), select);
            }
        }
        #endregion
        #endregion
        #region Tree Events

        /// <summary>
        /// Clears selected descendants before they are hidden, so the count and member lists only
        /// reflect rows that remain.
        /// </summary>
        private void tree_BeforeCollapse(object sender, int ListIndex)
        {
            int i = tree.GetLastDescendantIndex(ListIndex);
            for (int j = ListIndex + 1; j <= i; j++)
            {
                if (GetSelected(j))
                {
                    SetSelected(j, false);
                }
            }
        }

        /// <summary>
        /// Newly shown children of a selected row are selected too, except during bulk actions,
        /// during initialization or in single-select mode.
        /// </summary>
        private void tree_Expanded(object sender, int ListIndex)
        {
            if (_specialAction)
            {
                return;
            }
	        if (GetSelected(ListIndex))
            {
                int i = tree.GetLastDescendantIndex(ListIndex);
                for (int j = ListIndex + 1; j <= i; j++)
                {
                    if (!_initializing && _multipleSelect)
                    {
                        SetSelected(j, true);
                    }
                }
            }
        }

        private void tree_Collapsed(object sender, int ListIndex)
        {
            // Reports the tree's own selected count instead of _selectedItemsQ.
            OnQuantitySelectedChanged(tree.GetQSelectedItems());
        }
        #endregion

        private void tree_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Space:
                    {
                        // Space toggles the row that currently has the tree's focus.
                        SetSelected(tree.SelectedIndex, !GetSelected(tree.SelectedIndex));
                        break;
                    }
                case Keys.Delete:
                    {
                        if(this.DeleteRequested!=null)
                        {
                            // Delete is forwarded with the tree as sender and the key arguments as
                            // event data.
                            DeleteRequested(sender, e);
                        }
                        break;
                    }
            }
        }
	}
}
