/*
 * Provides two abstract ICollection bases for result collections. One forwards to an ArrayList
 * that a subclass assigns through InternalCollection, and the other forwards to a System.Data
 * internal collection such as a table or column collection. Subclasses supply only GetEnumerator,
 * and both bases return themselves as SyncRoot.
 */
#region Using...

using System;
using System.Collections;
using System.Data;
using System.Data.Common;

using Ixnetra.News.Olap;

#endregion

namespace Ixnetra.News.Olap
{
	//
	// Summary description for AdomdArrayCollectionUtil.
	//
	public abstract class AdomdArrayCollectionUtil : ICollection 
	{
		/// <summary>
		/// The public constructor leaves this null.
		/// </summary>
		internal IDbConnection connection = null;
		private ArrayList internalCollection = null;

		public AdomdArrayCollectionUtil() 
        { }

		internal AdomdArrayCollectionUtil(IDbConnection connection) 
        { this.connection = connection; }

		/// <summary>
		/// Must be set before CopyTo, Count or IsSynchronized is used, since they dereference it
		/// directly.
		/// </summary>
		internal ArrayList InternalCollection 
		{
			get { 
                return internalCollection;
            }
			set { 
                internalCollection = value;
            }
		}
        #region ICollection Members
        public virtual void CopyTo(Array array, int index) 
        {
            internalCollection.CopyTo(array, index);
        }
		public virtual int Count 
		{
            get { return internalCollection.Count; }
		}

		public virtual bool IsSynchronized 
		{
            get { return internalCollection.IsSynchronized; }
		}
		#endregion
        #region IEnumerable Members
		public abstract IEnumerator GetEnumerator();
		#endregion
        /// <summary>
        /// Locking uses the wrapper itself, not the inner list's own SyncRoot.
        /// </summary>
        public object SyncRoot 
        { get {return this;} }    
	}

	//
	// Summary description for AdomdDataTableCollectionUtil.
	//
	public abstract class AdomdDataTableCollectionUtil : ICollection 
	{
		internal InternalDataCollectionBase internalCollection;
        #region ICollection Members
        public virtual void CopyTo(Array array, int index) 
        {
            internalCollection.CopyTo(array, index);
        }
		public virtual int Count 
		{
			get
			{
				// Unlike the ArrayList version, an unset collection counts as empty here; CopyTo
				// and IsSynchronized still need it set.
				if (internalCollection!= null)
					return internalCollection.Count;
				return 0;
			}
		}

		public virtual bool IsSynchronized 
		{
            get { return internalCollection.IsSynchronized; }
		}
		#endregion
        #region IEnumerable Members
		public abstract IEnumerator GetEnumerator();
		#endregion
        public object SyncRoot 
        { get {return this;} }
	}
}
