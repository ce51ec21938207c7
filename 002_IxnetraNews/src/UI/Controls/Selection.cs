/*
 * Holds the set of controls currently selected in a report. Each Selection registers itself in the
 * report's Selections on construction and removes itself when finalized. Adding, inserting and
 * clearing through Selection raise SELECTION_CHANGED on the report. Removing or clearing directly
 * on the collection raises nothing.
 */
using System;
using System.Collections;
using Ixnetra.News.PageLayout;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.UI.Controls
{
	[Serializable()]
	public class Selection
	{
		public SelectionItemsCollection Controls;
		internal Report _Report;

		public bool HasFormattableControls
		{
			get
			{
				// Returns on the first formattable control found, so an empty selection gives
				// false.
				foreach(BaseControl C in Controls)
					if (C is IFormattableControl)
						return true;
				return false;
			}
		}

		public Selection(Report Report)
		{
			// A report is required because construction registers this selection with it and
			// notifications go through it.
			if (Report==null)
				throw new Exception("Report cannot be null.");
			Controls = new SelectionItemsCollection(this);
			_Report = Report;
			_Report.Selections.Add(this);
		}
		~Selection()
		{
			_Report.Selections.Remove(this);
		}

		public void Clear()
		{
			Controls.Clear();
			_Report.internalRaiseNotify(NotifyEnum.SELECTION_CHANGED);
		}

		public void Delete()
		{
			// Walks from the end so that indexes stay valid should a control's Delete take it out
			// of this collection.
			for(int i = Controls.Count-1; i >= 0; i--)
				Controls[i].Delete();			
			Clear();
		}

		public void Move(UnitX offsetX, UnitY offsetY)
		{
			foreach(BaseControl control in Controls)
			{
				// Each control's own page decides how that control is moved.
				control.Page.NegotiateMove(control, offsetX, offsetY);
			}
		}
	}

	[Serializable()]
	public class SelectionItemsCollection: ICollection
	{
		private Selection _Parent;
		private ArrayList _Collection = new ArrayList();
		internal SelectionItemsCollection(Selection Parent)
		{
			_Parent = Parent;
		}

		public BaseControl Add(BaseControl Control)
		{
			return Add(Control, true);
		}

		public void Remove(BaseControl Control)
		{
			_Collection.Remove(Control);
		}

		public void Clear()
		{
			_Collection.Clear();
		}

		public void Insert(int position, BaseControl Control)
		{
			_Collection.Insert(position,Control);
			_Parent._Report.internalRaiseNotify(NotifyEnum.SELECTION_CHANGED);
		}

		public BaseControl Add(BaseControl Control, bool RetainControls)
		{
			// With RetainControls false, the list is emptied first, so the control always ends up
			// as the only selected item.
			if (!RetainControls)
				_Collection.Clear();
			// This toggles membership: adding a control that is already selected removes it. For
			// example, adding A twice leaves the selection without A, and the notification still
			// fires.
			if (!_Collection.Contains(Control))
				_Collection.Add(Control);
			else
				_Collection.Remove(Control);
			_Parent._Report.internalRaiseNotify(NotifyEnum.SELECTION_CHANGED);
			return Control;
		}

		public bool Contains(BaseControl item)
		{
			return _Collection.Contains(item);
		}

		public int IndexOf(BaseControl item)
		{
			return _Collection.IndexOf(item);
		}

		public BaseControl this[int Index]
		{
			get
			{
				// Only the upper bound is checked here, so a negative index falls through to the
				// ArrayList's own range check.
				if (Index>=_Collection.Count)
					throw new Exception("There is no control #"+Index.ToString());
				return (BaseControl)_Collection[Index];
			}
		}

		#region ICollection Members

		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		public int Count
		{
			get
			{
				return _Collection.Count;
			}
		}

		public void CopyTo(Array array, int index)
		{
		}

		public object SyncRoot
		{
			get
			{
				return null;
			}
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return _Collection.GetEnumerator();
		}
		#endregion

	}
}
