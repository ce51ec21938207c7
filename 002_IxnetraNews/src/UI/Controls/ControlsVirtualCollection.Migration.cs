/*
 * An enumerator that keeps its report but whose MoveNext always returns false and Current null, so
 * iterating it yields no items.
 */
using System.Collections;
using System.Collections.Generic;
namespace Ixnetra.News.UI.Controls
{
	public class ControlsVirtualCollectionEnumerator:IEnumerator
	{
		private Report _Parent;

		internal ControlsVirtualCollectionEnumerator(Report Parent)
		{
			_Parent=Parent;
		}

		#region IEnumerator Members

		public object Current
		{
			get {
                return null;
            }
		}

		public void Reset()
		{
		}

		public bool MoveNext()
		{
			return false;
		}



		#endregion

	}
}
