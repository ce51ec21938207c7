/*
 * Holds the building blocks for reading multidimensional query results stored in ADO.NET DataSets.
 * Axis wraps one axis dataset as a Set and the PositionCollection built from that set. BaseObject
 * gives result objects value equality by unique name and cube name, and it reads row fields,
 * turning an XmlaError found in a cell into an AdomdException. NotFilteredCollection exposes a
 * DataRowCollection through the cache-based collection base, CellProperty reads one column of a
 * cell row, and three enumerators walk axes, cell properties and cells by index.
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
	// Summary description for Axis.
    //
    /// <include file="Axis/Class/*" path='docs/doc[@for="Axis"]/*' />
	public class Axis 
	{
        private Set set = null;
        private PositionCollection positions = null;

        internal Axis(DataSet dataset, string cubeName) 
        {
            // Order matters: the positions are built from this set, so the set must exist first.
            set = new Set(dataset, cubeName);
            positions = new PositionCollection(set, cubeName);
        }
        #region Properties
        /// <summary>
        /// Returns the axis dataset's DataSetName, which ToString also returns.
        /// </summary>
        public string Name 
        { get {return this.Set.AxisDataset.DataSetName;} }

        /// <include file="Axis/Set/*" path='docs/doc[@for="Axis.Set"]/*' />
        public Set Set 
        { get {return set;} }

        /// <include file="Axis/Positions/*" path='docs/doc[@for="Axis.Positions"]/*' />
        public PositionCollection Positions 
        { get {return positions;} }

        #endregion

        public override string ToString() 
        { return this.Name;}
	}

	/// <summary>
	/// Walks an AxisCollection by index and reads its Count on every step.
	/// </summary>
	internal class AxisEnumerator : IEnumerator 
	{
		private AxisCollection axes;
		private int currentIndex;

		internal AxisEnumerator(AxisCollection axes) {
			this.axes = axes;
			// -1 means before the first item, so the first MoveNext lands on 0.
			this.currentIndex = -1;
		}
        #region IEnumerator Members
        public object Current { get { return axes[currentIndex]; } }
        public bool MoveNext() {
            // Increments first and then compares: with two axes, successive calls give 0 true, 1
            // true, then 2 false.
            if (++currentIndex >= axes.Count)
                return false;
            else
                return true;
        }
        public void Reset() {
            currentIndex = -1;
        }
        #endregion
    }

	//
	// Summary description for BaseObject.
    //
    public abstract class BaseObject 
    {
 		protected object axisData = null;
		internal BaseObject parentObject = null;
		protected string cubeName = null;
		protected string internalUniqueName = null;

		#region Properties.

        /// <summary>
        /// Equality and hashing both read this property, so a subclass that overrides it changes
        /// both.
        /// </summary>
        protected virtual string InternalUniqueName { get { return internalUniqueName; } }

        internal protected virtual string CubeName { get { return cubeName; } }

		/// <Summary>
        ///  Represents the type of the actual object. See additional notes
        ///  in the description of the related Enum for more information.
		/// </Summary>
        protected internal abstract SchemaObjectType SchemaObjectType { get; }       

		#endregion

        #region Constructor
        public BaseObject() 
        {}

        internal BaseObject(object axisData, BaseObject parentObject, string cubeName) 
        {
            this.axisData = axisData;
            this.parentObject = parentObject;
            this.cubeName = cubeName;
        }
        #endregion

        /// <summary>
        /// Hashes the unique name only, which fits Equals because equal objects share that name;
        /// InternalUniqueName must be non-null here.
        /// </summary>
        public override int GetHashCode() 
        { return InternalUniqueName.GetHashCode();}

		/// <summary>
		/// Objects are equal only when they have the same runtime type, unique name and cube name,
		/// so two objects with the same unique name in cubes Sales and Budget differ.
		/// </summary>
		public override bool Equals(object obj) 
        {
            if (obj == null) 
                return false;
            if (GetType() != obj.GetType()) 
                return false;
            BaseObject baseobjComparison = (BaseObject)obj;
            if (this.InternalUniqueName == baseobjComparison.InternalUniqueName)
                return (this.CubeName == baseobjComparison.CubeName);
            else
                return false;
        }
        		
        /// <summary>
        /// Goes through the static Object.Equals, which treats two nulls as equal and one null as
        /// unequal before it calls Equals.
        /// </summary>
        public static bool operator == (BaseObject o1, BaseObject o2) 
        { return Object.Equals(o1, o2);}
		
        public static bool operator != (BaseObject o1, BaseObject o2) 
        { return !Object.Equals(o1, o2);}
		
		/// <summary>
		/// An unknown column name throws InvalidOperationException, and a cell holding an XmlaError
		/// instead of data is rethrown as AdomdException. DBNull is returned unchanged.
		/// </summary>
		internal static object GetProperty(DataRow dataRow, string propertyName) 
		{
			if (dataRow == null)
				throw new ArgumentNullException("dataRow");
			if (propertyName == null)
				throw new ArgumentNullException("propertyName");
			if (!dataRow.Table.Columns.Contains(propertyName))
                    throw new InvalidOperationException("Unknown Property: " + propertyName);
			object propertyValue = dataRow[propertyName];
            if (propertyValue is XmlaError)
                throw new AdomdException((XmlaError)propertyValue);
            return propertyValue;
		}

		/// <summary>
		/// Works like the named form but takes a column index; there is no range check here, so a
		/// bad index fails in the DataRow indexer.
		/// </summary>
		internal static object GetProperty(DataRow dataRow, int index) 
		{
			if (dataRow == null)
				throw new ArgumentNullException("dataRow");
            object propertyValue = dataRow[index];
            if (propertyValue is XmlaError)
                throw new AdomdException((XmlaError)propertyValue);
            return propertyValue;
        }
	}

	//
	// Summary description for NotFilteredCollection.
	//
	public abstract class NotFilteredCollection : CacheBasedCollection 
	{
		/// <summary>
		/// Subclasses assign the row collection, and the overrides below dereference it directly,
		/// so it must be set first.
		/// </summary>
		internal DataRowCollection internalCollection = null;

		public NotFilteredCollection() 
        { }

		/// <summary>
		/// Passes objectType first and the cache second, matching the base constructor's parameter
		/// order.
		/// </summary>
		internal NotFilteredCollection(MetadataCache metadatacache, InternalObjectType objectType) :
        base(objectType, metadatacache)
        { }

        internal NotFilteredCollection(InternalObjectType objectType) :
		    base(objectType) 
		{ }

        #region ICollection Members
        public override void CopyTo(Array array, int index) 
        {
            internalCollection.CopyTo(array, index);
        }

        public override int Count 
		{
            get { return internalCollection.Count; }
		}

        public override bool IsSynchronized 
		{
            get { return internalCollection.IsSynchronized; }
		}
		#endregion
	}

	/// <summary>
	/// Adds no members; its constructors pass straight through, reordering the arguments to match
	/// NotFilteredCollection.
	/// </summary>
	public abstract class CacheBasedNotFilteredCollection : NotFilteredCollection 
	{
		public CacheBasedNotFilteredCollection() 
        { }

        internal CacheBasedNotFilteredCollection(InternalObjectType objectType, MetadataCache metadataCache) :
            base(metadataCache, objectType)
        { }

        internal CacheBasedNotFilteredCollection(InternalObjectType objectType) :
		    base(objectType) 
		{ }
    }

	//
	// Summary description for CellProperty.
	//
	public class CellProperty 
	{
		/// <summary>
		/// The table supplies the column captions and the row, which may be null, supplies the
		/// values; propOrdinal indexes both.
		/// </summary>
		private DataTable cellsTable;
		private DataRow cellRow;
		private int propOrdinal;

        #region Properties
		/// <summary>
		/// Uses the column's Caption, not its ColumnName.
		/// </summary>
		public string Name 
		{ get { return cellsTable.Columns[propOrdinal].Caption; } }

		public object Value 
		{ 
			get 
			{ 
				object propertyValue = null;
				if (cellRow != null)
					propertyValue = cellRow[propOrdinal];
                // The error check comes before the DBNull check, so a cell error surfaces as an
                // exception. A null row and an empty cell both end up as null.
                if (propertyValue is XmlaError)
                    throw new AdomdException((XmlaError)propertyValue);
				if (propertyValue is DBNull)
					return null;
				else
					return propertyValue;
            }
		}
		#endregion

        internal CellProperty(DataTable cellsTable, DataRow cellRow, int propOrdinal) 
        {
            this.cellsTable = cellsTable;
            this.cellRow = cellRow;
            this.propOrdinal = propOrdinal;
        }

        public override string ToString() 
        { return this.Name; }
    }

	
	internal class CellPropsEnumerator : IEnumerator 
	{
		private CellPropertyCollection cellProps;
		private int currentIndex;

		/// <summary>
		/// Uses the same -1 start and increment-then-compare scheme as AxisEnumerator, over cell
		/// properties.
		/// </summary>
		internal CellPropsEnumerator(CellPropertyCollection cellProps) {
			this.cellProps = cellProps;
			currentIndex = -1;
		}

		#region IEnumerator Members
		public object Current 
		{ get { return cellProps[currentIndex]; } }

        public bool MoveNext() 
        {
            if (++currentIndex >= cellProps.Count)
                return false;
            else
                return true;
        }

        public void Reset() 
        { currentIndex = -1; }
		#endregion
	}
	
	//
	// Summary description for CellsEnumerator.
	//
	internal class CellsEnumerator : IEnumerator 
	{
		private CellCollection cells;
		private int currentIndex;

		/// <summary>
		/// Uses the same -1 start and increment-then-compare scheme, over cells.
		/// </summary>
		internal CellsEnumerator(CellCollection cells) {
			this.cells = cells;
			this.currentIndex = -1;
		}
		#region IEnumerator Members
		public object Current 
		{ get { return cells[currentIndex]; } }

        public bool MoveNext() 
        {
            if (++currentIndex >= cells.Count)
                return false;
            else
                return true;
        }

        public void Reset() 
        { currentIndex = -1; }
		#endregion
	}
}
