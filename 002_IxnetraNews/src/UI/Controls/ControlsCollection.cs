/*
 * Keeps a page's controls in an ordered list whose order is the z-order, with index 0 at the back
 * and the last index at the front. Adding attaches the control to the owning page, raises the
 * report's control count and raises a notification on the page. Removing lowers that count, and
 * Remove also takes the control out of the report's active selection unless it is only being
 * moved.
 */
using System;

namespace Ixnetra.News.UI.Controls
{
	using System;
	using System.Collections;

	using Ixnetra.News.PageLayout;
	using D2D = System.Drawing.Drawing2D;

    [Serializable]
	public class ControlsCollection : System.Collections.ICollection
	{
		internal ControlsCollection(Page Parent)
		{
			_Page = Parent;
		}

		public BaseControl this[int Index]
		{
			get { 
				// Only the upper bound is checked here, so a negative index reaches the ArrayList
				// indexer, which throws ArgumentOutOfRangeException.
				if (Index >= _Collection.Count)
					throw new Exception("There is no control #" + Index);
				return (BaseControl)_Collection[Index];
			}
		}

		public bool Contains(BaseControl Item)
		{
			foreach (BaseControl ctrl in this)
			{
				if (Item == ctrl)
					return true;
			}
			return false;
		}

		#region Z-Order
		private void Move(BaseControl Control, int Position)
		{
			// A control that is not in this collection is ignored, with no notification.
			int current = _Collection.IndexOf(Control);
			if (current == -1)
				return;

			// The target index counts the control's old slot, so it drops by one after the
			// removal. With 5 controls, bringing index 2 to the front gives Position 5, then 4,
			// which is the last slot once 4 controls remain.
			if (Position > current)
				Position--;

			_Collection.RemoveAt(current);
			_Collection.Insert(Position, Control);
			Control.Page.internalRaiseNotify(NotifyEnum.CONTROL_ZORDER_CHANGED);
		}

		public void SendToBack(BaseControl Control)
		{
            Move(Control, 0);
		}

		public void BringToFront(BaseControl Control)
		{
            Move(Control, Count);
		}
		#endregion

        
		#region "Adders"

		private ArrayList _Collection = new ArrayList();
	    private Page _Page;

		private BaseControl _Add(BaseControl Control, NotifyEnum Notify)
		{
			_Collection.Add(Control);
			// The page must be set before the count is raised, because the report is reached
			// through Control.Page.
			Control.SetPage(_Page);
			Control.Page.Report.ControlQuantity++;
			_Page.internalRaiseNotify(Notify);
			return Control;
		}

		/// <summary>
		/// Default Adder
		/// </summary>
        public BaseControl Add(BaseControl Control)
        {
            return _Add(Control, NotifyEnum.CONTROL_CREATE);
        }

        /// <summary>
        /// Adder that raises CONTROL_CREATING instead of CONTROL_CREATE
        /// </summary>
        public BaseControl Add(BaseControl Control, bool NotifyCreating)
        {
            return _Add(Control, NotifyEnum.CONTROL_CREATING);
        }
		#endregion

		#region "Removers"
		/// <summary>
		/// Removes a Control at the specified position
		/// </summary>
		public void RemoveAt(int Index)
		{			
			((BaseControl)_Collection[Index]).Page.Report.ControlQuantity--;
			_Collection.RemoveAt(Index);
		}

		/// <summary>
		/// Removes a Control
		/// </summary>
        public void Remove(BaseControl Item)
        {
            Remove(Item, false);
        }

		/// <summary>
		/// With IsMoving true, the control stays in the active selection and no SELECTION_CHANGED
		/// is raised, so it can be moved elsewhere.
		/// </summary>
		public void Remove(BaseControl Item, bool IsMoving)
		{
			_Collection.Remove(Item);

			if (!IsMoving)
				this._Page.Report.ActiveSelection.Controls.Remove(Item);

			Item.Page.Report.ControlQuantity--;
			Item.internalRaiseNotify(NotifyEnum.CONTROL_DELETED);
			
			if (!IsMoving)
				Item.internalRaiseNotify(NotifyEnum.SELECTION_CHANGED);
		}
		#endregion

		#region "ICollection implementation"
		#region ICollection Members

		public bool IsSynchronized
		{
			get { return false; }
		}

		public int Count
		{
            get { return _Collection.Count; }
		}

		public void CopyTo(Array array, int index)
		{
		}

		public object SyncRoot
		{
			get { return null; }
		}

		#endregion
		#endregion

        public IEnumerator GetEnumerator() 
        {
            return _Collection.GetEnumerator();
        }
    }
}
