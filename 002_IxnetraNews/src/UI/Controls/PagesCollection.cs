/*
 * Holds a report's pages in display order, each numbered as its index plus one. Add inserts at a
 * 0-based position and Remove takes a 1-based page number. Both then renumber the pages after the
 * change, which raises PAGE_CHANGED on each of them.
 */
using System;
using System.Collections;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Defines a collection of pages.
	/// </summary>
	[ Serializable() ]
	public class PagesCollection : ICollection
	{
		/// <summary>
		/// Pages collection.
		/// </summary>
		private ArrayList _Collection = new ArrayList();

		internal PagesCollection() {}

		internal Page Add( Report Report, Ixnetra.News.PageLayout.PageOrientationEnum PaperOrientation, int Position )
		{
			// Set the paper orientation to the current one
			if( PaperOrientation == Ixnetra.News.PageLayout.PageOrientationEnum.Undefined )
			{
				int PageFromPosition = Position;
				// An Undefined orientation copies the page now at Position, which is the page the
				// new one pushes down. Appending past the end, or into an empty report, falls back
				// to Portrait.
				if(PageFromPosition < Report.Pages.Count && Report.Pages.Count > 0 )
					PaperOrientation = Report.Pages[PageFromPosition].PaperOrientation;
				else
					PaperOrientation = Ixnetra.News.PageLayout.PageOrientationEnum.Portrait;
			}

			Page p = new Page( Report );
			p.PaperOrientation = PaperOrientation;

			// Add the new page to the Report
			_Collection.Insert(Position, p );

			p.internalNumber = Position + 1;
			// Only pages after the new one move up. For example, with pages 1, 2, 3 and Position
			// 1, the new page becomes 2, and the pages at indices 2 and 3 become 3 and 4.
			VariarNumeroDePagina(Position + 1, 1);

			return p;
		}

		internal void Remove( int position )
		{
			// Renumbering runs before the removal, while indices still match the old layout.
			// Removing page 2 of 4 turns indices 2 and 3 into numbers 2 and 3, and then the page
			// at index 1 goes.
			VariarNumeroDePagina(position , -1);
			_Collection.Remove(this[position - 1]);
		}

		private void VariarNumeroDePagina(int desde, int valor)
		{
			for(int i = desde; i < this._Collection.Count; i++)
			{
				((Page)_Collection[i]).internalNumber = ((Page)_Collection[i]).Number + valor;
			}
		}

		/// <summary>
		/// Pages by index.
		/// </summary>
		public Page this[ int Index ] 
		{
			get
			{
				if ( Index >= _Collection.Count )
					throw new Exception("There is no page #" + Index.ToString());
				return (Page) _Collection[ Index ];
			}
		}

		public bool IsSynchronized
		{
			get { return false; }
		}

		public int Count
		{
			get { return _Collection.Count; }
		}

		public void CopyTo(Array array, int index) {}

		public object SyncRoot
		{
			get { return null; }
		}

		public IEnumerator GetEnumerator()
		{
			return this._Collection.GetEnumerator();
		}

	}
}
