/*
 * Gives callers an indexer that returns DimensionSelectionItem, while the methods that change the
 * list are hidden as internal so that only code in this assembly can change its contents.
 */
namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;
	
	[Serializable]
	public class ChildArrayList : ArrayList
	{
		public new DimensionSelectionItem this[int index]
		{
			get {return (DimensionSelectionItem) base[index]; }
			set { base[index]=value; }
		}

		/// <summary>
		/// These members hide the base methods rather than override them, so a call made through an
		/// ArrayList reference still reaches the public base version.
		/// </summary>
		internal new int Add(object value)
		{
			return base.Add(value);
		}
		internal new void AddRange(ICollection c)
		{
			base.AddRange(c);
		}
		internal new void Remove(object obj)
		{
			base.Remove(obj);
		}

		internal new void RemoveAt(int index)
		{
			base.RemoveAt(index);
		}
		internal new void RemoveRange(int index, int count)
		{
			base.RemoveRange(index,count);
		}
		internal new void Clear()
		{
			base.Clear();
		}
	}
}
