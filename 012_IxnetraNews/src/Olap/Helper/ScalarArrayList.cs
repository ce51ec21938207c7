/*
 * Narrows ArrayList to Scalar: the public Add and the indexer take and return Scalar, and the
 * object Add is hidden as private. Null entries can still be added.
 */
namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	using System.Collections;
	
	[Serializable]
	public class ScalarArrayList : ArrayList
	{
		public ScalarArrayList()
		{
		}
        /// <summary>
        /// Starts the list with a single entry.
        /// </summary>
        public ScalarArrayList(Scalar InitValue): this()
        {
            Add(InitValue);
        }
        private new int Add(object value)
        {
            return base.Add(value);
        }
        public int Add(Scalar value)
        {
            return base.Add(value);
        }
        public new Scalar this[int index]
        {
            get { return (Scalar)base[index]; }
            set { base[index] = value; }
        }

    }
}
