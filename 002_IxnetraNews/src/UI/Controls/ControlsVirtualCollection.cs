/*
 * Presents every page's controls of a report as one flat sequence, numbered page by page; the
 * indexer and Count re-walk the pages on each call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
namespace Ixnetra.News.UI.Controls
{
    [Serializable]
	public class ControlsVirtualCollection:ICollection
	{
		private Report _Parent;
        internal ControlsVirtualCollection(Report Parent)
		{
			_Parent=Parent;
        }

		public BaseControl this[int Index]
		{
			get
			{
				int i=0;
				foreach(Page page in _Parent.Pages)
				{
					// For pages of 3 and 2 controls, Index 4 skips the first page (i becomes 3)
					// and returns the second page's control 1.
					if(i+page.Controls.Count>Index)
						return page.Controls[Index-i];
					else
						i+=page.Controls.Count;

				}
				// Reached when Index is at least Count.
				throw(new Exception("There is no control #"+Index));
			}
		}
		public bool IsSynchronized
		{
			get{return false;}
		}

		public int Count
		{
			get{
				int i=0;
				foreach(Page page in _Parent.Pages)
				{
					i+=page.Controls.Count;
				}
				return i;
			}
		}

		public void CopyTo(Array array, int index)
		{
		}

		public object SyncRoot
		{
			get {
                return null;
            }
		}


		public IEnumerator GetEnumerator()
		{
			return new ControlsVirtualCollectionEnumerator(_Parent);
		}
	}
}
