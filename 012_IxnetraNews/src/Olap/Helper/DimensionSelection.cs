/*
 * Keeps a user's selection of members from one OLAP dimension as a tree of DimensionSelectionItem
 * nodes that mirrors the members' parent chain, with flat indexes built beside it. SetSelected
 * creates any missing nodes and their ancestors through SafeGetByMember and CreateItem.
 * Deselecting a childless node prunes it and then walks upward. _membersPlain maps member ID to
 * node, _calculatedPlain holds selected calculated members, and _shadowPlain groups selected
 * shadow members by the member they shadow. Only _root, _dimensionName and DrillToBottom survive
 * serialization, so Rebind must run after deserializing, and RebuildPositions must run before any
 * of the position methods are used.
 */
namespace Ixnetra.News.Olap.Helper
{
    using System;
    using System.Collections;
    using System.Reflection;

    [Serializable]
    public class DimensionSelection : ICollection
    {
        /// <summary>
        /// Serialized root of the node tree, or null when nothing is held; CreateItem overwrites it
        /// whenever a member without a parent is added.
        /// </summary>
        public DimensionSelectionItem _root;
        [NonSerialized()] private Dimension _dimension;
        [NonSerialized()] private IDimensionSelectionSort Sorter;
        [NonSerialized()] public CalculatedMember TotalsMember = null;
        /// <summary>
        /// Member ID to node for every node in the tree, including unselected ancestors that exist
        /// only to link selected descendants; Count and the ICollection members read it.
        /// </summary>
        [NonSerialized()] private Hashtable _membersPlain = new Hashtable();
        /// <summary>
        /// ShadowedMemberId to a non-empty ArrayList of selected ShadowMember objects; a key is
        /// removed as soon as its list empties.
        /// </summary>
        [NonSerialized()] private Hashtable _shadowPlain = new Hashtable();
        public bool DrillToBottom = true;
        /// <summary>
        /// Selected nodes in display order; it is only refreshed by RebuildPositions, so it can lag
        /// behind SetSelected calls made since.
        /// </summary>
        [NonSerialized()] private ArrayList _sortedList = new ArrayList();
        /// <summary>
        /// Selected calculated members in the order they were added, with no duplicates.
        /// </summary>
        [NonSerialized()] private ArrayList _calculatedPlain = new ArrayList();
        /// <summary>
        /// Serialized so that Rebind can find the dimension again by name in a new cube.
        /// </summary>
        public string _dimensionName = "";

        public DimensionSelection()
        {
            // Throws if the assembly has no IDimensionSelectionSort type whose SortMode is
            // "DEFAULT".
            SetSortMode("DEFAULT");
        }

        public int GetPositionByDimensionSelectionItem(DimensionSelectionItem dsi)
        {
            if (dsi == null) return -1; else return _sortedList.IndexOf(dsi);
        }

        public int GetPositionByMember(Member m)
        {
            // An ID that is not indexed gives a null node, and IndexOf(null) returns -1 because
            // the list never holds null.
            if (m == null) return -1; else return this._sortedList.IndexOf(GetSelectionMemberByID(m.ID));
        }

        public DimensionSelectionItem GetMemberByPosition(int pos)
        {
            return (DimensionSelectionItem)(_sortedList[pos]);
        }

        public int SelectedMembersCount
        {
            get { return this._sortedList.Count; }
        }

        public string SortMode
        {
            get
            {
                if (Sorter == null) return "DEFAULT"; else return Sorter.SortMode;
            }
        }

        public void SetSortMode(string sort)
        {
            Type[] t;
            Type ErrT;
            // Instantiates every type in this assembly that implements IDimensionSelectionSort
            // through its parameterless constructor, stopping at the first one whose SortMode
            // equals the argument with an ordinal, case-sensitive match.
            t = System.Reflection.Assembly.GetAssembly(typeof(DimensionSelection)).GetTypes();
            foreach (Type ti in t)
            {
                ErrT = ti.GetInterface("IDimensionSelectionSort");
                if (ErrT != null)
                {
                    IDimensionSelectionSort T;
                    T = (IDimensionSelectionSort)(Activator.CreateInstance(ti));
                    if (T.SortMode == sort)
                    {
                        Sorter = T;
                        Sorter.DimensionSelection = this;
                        return;
                    }
                }
            }

            // Reached when no type matches, and the previous Sorter is kept.
            throw new Exception("Sorter for SortMode '" + sort + "' not found");
        }

        public void RebuildPositions()
        {
            int i;
            // Fields marked NonSerialized come back null after binary deserialization because
            // their initializers do not run, hence the null check.
            if (_sortedList == null) _sortedList = new ArrayList();
            _sortedList.Clear();
            i = 0;
            // CurrentPos starts at 0 and counts every selected node in pre-order.
            if (this._root != null) RebuildPositionsRecursive(this._root, ref i);
        }

        private void RebuildPositionsRecursive(DimensionSelectionItem dsiParent, ref int CurrentPos)
        {
            try
            {
                int i;
                // Unselected nodes get no position, but their subtrees are still walked because
                // selected descendants can hang under them.
                if (dsiParent.Selected)
                {
                    if (Sorter == null)
                    {
                        _sortedList.Add(dsiParent);
                        dsiParent.Position = CurrentPos++;
                    }

                    else InsertSorted(dsiParent, CurrentPos++);
                }


                if (dsiParent.Children != null)
                {
                    // Siblings are sorted in place before descending, so each subtree comes out in
                    // the children's sort order.
                    dsiParent.Children.Sort();
                    for (i = 0; i < dsiParent.Children.Count; i++)
                        RebuildPositionsRecursive(dsiParent.Children[i], ref CurrentPos);
                }
            }


            catch
            {
                throw;
            }
        }

        private void InsertSorted(DimensionSelectionItem dsi, int Position)
        {
            int i;
            // DsiPositionComparer decides the order; when no equal entry is found, BinarySearch
            // returns the bitwise complement of the insertion index, e.g. -3 becomes 2.
            i = _sortedList.BinarySearch(dsi, new DsiPositionComparer());
            if (i < 0) i = ~i;
            _sortedList.Insert(i, dsi);
            // Every item from the insertion point onward shifts by one, so their Position values
            // are rewritten to match their new indexes.
            for (; i < _sortedList.Count; i++) ((DimensionSelectionItem)(_sortedList[i])).Position = i;
        }

        public int CalculatedPlainCount
        {
            get { return this._calculatedPlain.Count; }
        }

        public Member CalculatedPlainGet(int index)
        {
            return (Member)(_calculatedPlain[index]);
        }

        public Member[] CalculatedPlainGetAll()
        {
            // Copies into a typed Member array in list order.
            return (Member[])(_calculatedPlain.ToArray(typeof(Member)));
        }

        public int SelectedQuantity()
        {
            // The root's running count, kept by SetSelected, so it reflects the current selection
            // even before RebuildPositions runs.
            if (_root == null) return 0; else return _root.ChildrenAndSelfSelectedCount;
        }

        public Dimension Dimension
        {
            get { return this._dimension; }
        }

        public void SetDimension(Dimension dim)
        {
            _dimension = dim;
            _dimensionName = dim != null ? dim.Name : "";
        }

        public bool Rebind(FullCube f)
        {
            // Cleared first so that a failed lookup leaves a null dimension and returns false,
            // with the indexes untouched.
            _dimension = null;
            SetDimension(f.GetDimension(_dimensionName));
            if (_dimension == null) return false;
            // The indexes are rebuilt from the tree below, because after deserialization they are
            // null or stale.
            _membersPlain = new Hashtable();
            _shadowPlain = new Hashtable();
            _calculatedPlain = new ArrayList();
            if (Dimension != null && Root != null)
                Root.Rebind();
            // A tree that Rebind cleared, or that was empty, takes the dimension's default member.
            if (Root == null) SetSelected(Dimension.DefaultMember, true);

            // Re-registering the nodes created by SetSelected just above does no harm, because the
            // index overwrites by key and both member lists skip duplicates.
            AddMembersPlainRecursive(Root);
            return true;
        }

        /// <summary>
        /// Counts every node in the tree, not only the selected ones; SelectedQuantity and
        /// SelectedMembersCount give selected counts.
        /// </summary>
        public int Count
        {
            get { return this._membersPlain.Count; }
        }

        public DimensionSelectionItem Root
        {
            get { return this._root; }
        }

        public bool IsSynchronized
        {
            get { return this._membersPlain.Values.IsSynchronized; }
        }

        public void CopyTo(Array a, int i)
        {
            _membersPlain.Values.CopyTo(a, i);
        }

        public object SyncRoot
        {
            get { return this._membersPlain.Values.SyncRoot; }
        }

        /// <summary>
        /// Yields DimensionSelectionItem nodes in hashtable order, not tree order or sorted order.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            return _membersPlain.Values.GetEnumerator();
        }

        public void SetSelected(Member member, bool State) {SetSelected(member, State, false);}

        public void SetSelected(Member member, bool State, bool ApplyToChildren)
        {
            // Descendants are processed depth-first before the member itself, so with
            // ApplyToChildren the whole subtree changes state.
            if (ApplyToChildren && member != null && member.Children != null)
            {
                foreach (Member m in member.Children)
                    SetSelected(m, State, ApplyToChildren);
            }

            // Checked after the child loop, which already guards against a null member.
            if (member == null) return;
            DimensionSelectionItem dsi;
            dsi = SafeGetByMember(member);
            // The counter moves only on a real change, so selecting an already selected member
            // twice adds just 1.
            if (dsi.Selected != State)
                if (State) dsi.ChildrenAndSelfSelectedCount++; else dsi.ChildrenAndSelfSelectedCount--;
            dsi.setSelected(State);
            // A deselected leaf is dropped from the tree, and RemoveItem may prune unselected
            // ancestors in turn.
            if (State == false && dsi.ChildCount == 0) RemoveItem(dsi);
            // Still runs after removal because both list updates only need dsi.Member.
            UpdateCalculatedPlainList(dsi, State);
            UpdateShadowPlainList(dsi, State);
        }

        public ArrayList GetMemberShadows(Member member)
        {
            return GetMemberShadowsById(member.ID);
        }

        public ArrayList GetMemberShadowsById(string memberId)
        {
            // Null when no selected shadow member points at this ID.
            return (ArrayList)_shadowPlain[memberId];
        }

        public bool HasSelectedShadowMembers()
        {
            // True only while at least one shadow member is selected, since empty lists are
            // removed.
            if (_shadowPlain != null && _shadowPlain.Count > 0)
                return true;
            else
                return false;
        }

        private void UpdateShadowPlainList(DimensionSelectionItem dsi, bool State)
        {
            // If the member is of type ShadowMember then...
            if (dsi.Member.MemberType == MemberType.Shadow)
            {
                ArrayList holdingArrayList;
                ShadowMember shadow = (ShadowMember)dsi.Member;

                // Shadows are grouped under the ID of the member they stand in for, so several
                // shadows of one member share a single list.
                holdingArrayList = (ArrayList)_shadowPlain[shadow.ShadowedMemberId];

                if (State)
                {
                    if (holdingArrayList == null)
                    {
                        holdingArrayList = new ArrayList();
                        _shadowPlain[shadow.ShadowedMemberId] = holdingArrayList;
                    }

                    // Selecting the same shadow twice leaves a single entry in the list.
                    if (!holdingArrayList.Contains(shadow)) holdingArrayList.Add(shadow);
                }
                else if (holdingArrayList != null)
                {
                    // If we deselect, we must remove member from our list.
                    int position = holdingArrayList.IndexOf(shadow);
                    if (position != -1)
                    {
                        holdingArrayList.RemoveAt(position);
                        if (holdingArrayList.Count == 0)
                            _shadowPlain.Remove(shadow.ShadowedMemberId);
                    }
                }
            }
        }

        private void UpdateCalculatedPlainList(DimensionSelectionItem dsi, bool State)
        {
            // If the member is of type CalculatedMember then ...

            if (dsi.Member.MemberType == MemberType.Calculated)
            {
                int Position;
                Position = _calculatedPlain.IndexOf(dsi.Member);

                if (State)
                {
                    // If we select, should be included in our list
                    if (Position == -1)
                    {
                        // Before a new calculated member is appended, each one already listed
                        // moves back by one; with A at PositionInDimension 5, adding B leaves A at
                        // 4.
                        foreach (CalculatedMember m in _calculatedPlain)
                            m.PositionInDimension--;
                        _calculatedPlain.Add(dsi.Member);
                    }
                }

                else
                {
                    // If we deselect, we must remove member from our list
                    if (Position != -1) _calculatedPlain.RemoveAt(Position);
                }
            }
        }

        public DimensionSelectionItem GetFirstSelected()
        {
            if (_root == null) return null; else return (GetFirstSelectedFromDSI(_root));
        }

        /// <summary>
        /// Pre-order search: the node itself first, then each child and its subtree in turn, giving
        /// the topmost, leftmost selected node.
        /// </summary>
        private DimensionSelectionItem GetFirstSelectedFromDSI(DimensionSelectionItem dsi)
        {
            if (dsi.Selected) return dsi; else
            {
                foreach (DimensionSelectionItem d in dsi.Children)
                {
                    DimensionSelectionItem x;
                    if (d.Selected) return d;
                    x = GetFirstSelectedFromDSI(d);
                    if (x != null) return x;
                }

                return null;
            }
        }

        public void ReplaceMember(DimensionSelectionItem dsi)
        {
            DimensionSelectionItem dsiParent;
            DimensionSelectionItem OldDsi;
            // The replacement must stand for a member that already has a node, which is then
            // located by that member's ID.
            if (Exists(dsi.Member) == false)
                throw new Exception("Member not found");


            OldDsi = SafeGetByMember(dsi.Member);
            if (OldDsi.Parent == null)
            {
                if (OldDsi != Root)
                    throw new Exception("A member external to the dimension has been tried to be replaced");
                // Replacing the root discards the whole selection, including every index, and the
                // new node becomes the tree.
                Clear();
                _root = dsi;
            }

            else
            {
                dsiParent = OldDsi.Parent;
                int Position;
                Position = dsiParent.Children.IndexOf(OldDsi);
                // The new node goes in at the old node's index before the old one is removed, so
                // the parent keeps a child and the upward pruning in RemoveItem leaves it in
                // place.
                dsiParent.InsertChild(dsi, Position);
                dsi.Parent = dsiParent;
                // This also deletes the index entry for the shared member ID, which is why the new
                // subtree is registered last.
                RemoveItem(OldDsi);
            }

            AddMembersPlainRecursive(dsi);
        }

        /// <summary>
        /// Registers a subtree children first, and records selected calculated and shadow members
        /// without duplicates.
        /// </summary>
        private void AddMembersPlainRecursive(DimensionSelectionItem root)
        {
            if (root.Children != null)
            {
                foreach (DimensionSelectionItem i in root.Children)
                    AddMembersPlainRecursive(i);
            }

            _membersPlain[root.Member.ID] = root;
            if (root.Member.MemberType == MemberType.Calculated &&
                root.Selected && !_calculatedPlain.Contains(root.Member))
                _calculatedPlain.Add(root.Member);
            if (root.Selected) UpdateShadowPlainList(root, true);
        }

        public Member GetMemberByID(string memberID)
        {
            DimensionSelectionItem X;
            X = (DimensionSelectionItem)(_membersPlain[memberID]);
            if (X == null) return null; else return X.Member;
        }

        public DimensionSelectionItem GetSelectionMemberByID(string memberID)
        {
            DimensionSelectionItem X;
            X = (DimensionSelectionItem)(_membersPlain[memberID]);
            return X;
        }

        /// <summary>
        /// Internal, so DimensionSelectionItem code in this assembly can drop a single node from
        /// the ID index and the calculated list.
        /// </summary>
        internal void RemoveItemFromMembersPlain(DimensionSelectionItem dsi)
        {
            if (dsi.Member == null) return;
            _membersPlain.Remove(dsi.Member.ID);
            if (dsi.Member.MemberType == MemberType.Calculated)
            {
                int i;
                i = _calculatedPlain.IndexOf(dsi.Member);
                if (i != -1) _calculatedPlain.RemoveAt(i);
            }
        }

        private void RemoveMembersPlainRecursive(DimensionSelectionItem root)
        {
            if (root.Children != null)
            {
                foreach (DimensionSelectionItem i in root.Children)
                    RemoveMembersPlainRecursive(i);
            }

            RemoveItemFromMembersPlain(root);
        }

        public void RemoveItem(DimensionSelectionItem dsi)
        {
            // The subtree leaves the indexes before the node is detached from its parent.
            RemoveMembersPlainRecursive(dsi);
            DimensionSelectionItem Parent;
            Parent = dsi.Parent;
            if (Parent != null)
            {
                Parent.RemoveChild(dsi);
                // An unselected parent is deselected again, so it is pruned too once its
                // ChildCount reaches zero, cascading up to the first selected ancestor.
                if (Parent.Selected == false) SetSelected(Parent.Member, false);
            }

            else
            {
                // A node without a parent may only be the root, and removing the root clears
                // everything.
                if (dsi != Root)
                    throw new Exception("Failed to remove a node from the DimensionSelection");
                Clear();
            }
        }

        /// <summary>
        /// Returns the existing node or creates one, along with any missing ancestors; a null
        /// member throws.
        /// </summary>
        public DimensionSelectionItem SafeGetByMember(Member member)
        {
            DimensionSelectionItem X;
            X = (DimensionSelectionItem)(_membersPlain[member.ID]);
            if (X != null) return X;
            X = CreateItem(member);
            return X;
        }

        public DimensionSelectionItem CreateItem(Member member)
        {
            DimensionSelectionItem dsiChild;
            DimensionSelectionItem dsiParent;
            dsiChild = new DimensionSelectionItem(this);
            dsiChild.Member = member;
            AddMembersPlainRecursive(dsiChild);
            // Ensures the parent node exists, recursing upward; with an empty selection, creating
            // grandchild G first creates its parent P and then the root R, so R becomes _root, P
            // goes under R and G under P.
            if (member.Parent != null)
            {
                dsiParent = SafeGetByMember(member.Parent);
                dsiChild.Parent = dsiParent;
                dsiParent.AddChild(dsiChild);
            }

            else
                _root = dsiChild;
            return dsiChild;
        }

        public bool GetSelected(Member member)
        {
            DimensionSelectionItem X;
            X = (DimensionSelectionItem)(_membersPlain[member.ID]);
            if (X == null) return false; else return X.Selected;
        }

        public bool Exists(Member member)
        {
            return Exists(member.ID);
        }

        public bool Exists(string memberId)
        {
            return _membersPlain.ContainsKey(memberId);
        }

        public void Clear()
        {
            _root = null;
            // Each collection is emptied in place or recreated if deserialization left it null;
            // _shadowPlain is left as it is.
            if (_membersPlain != null) _membersPlain.Clear(); else _membersPlain = new Hashtable();
            if (_calculatedPlain != null) _calculatedPlain.Clear(); else _calculatedPlain = new ArrayList();
            if (_sortedList != null) _sortedList.Clear(); else _sortedList = new ArrayList();
        }
    }
}
