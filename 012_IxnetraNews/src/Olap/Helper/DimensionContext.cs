/*
 * Maps dimension names to the elements, member references or functions, that define the current
 * evaluation point, and keeps a table of query results keyed by tuple string. AddResult fills that
 * table under keys built by ResolveTupla. ResolveContextValue either hands evaluation to a
 * function or calculated member found in the context, or looks up the key and applies the cube
 * filter. Clone and Merge make new contexts that reuse the same result table.
 */
namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.Runtime.Serialization;
	using Ixnetra.News.Olap.Helper.Functions;

    [Serializable]
	public class DimensionContext : NameObjectCollectionBase
	{
        /// <summary>
        /// The number of per-cube slots given to each CompositeValue this context creates.
        /// </summary>
        private int _indexCount;
        private Hashtable queryResults = new Hashtable();
        /// <summary>
        /// -1 sums the values across all cubes when reading; any other value reads only that cube's
        /// slot.
        /// </summary>
        public int CubeToFilter = -1;

		public DimensionContext(SerializationInfo info,StreamingContext context) : base(info,context)
		{

		}
        public DimensionContext(int indexCount)
        {
            _indexCount = indexCount;
        }

        public void AddResult(int pos, decimal value)
        {
            AddResult((MemberRef[])BaseGetAllValues(typeof(MemberRef)), pos, value);
        }
		/// <summary>
		/// Every call with the same tuple shares one CompositeValue, and each pos fills its own
		/// slot. A repeated tuple and pos overwrites the earlier value.
		/// </summary>
		public void AddResult(MemberRef[] tupla,int pos,decimal value)
		{
			string s = ResolveTupla(tupla);
			CompositeValue r = (CompositeValue)queryResults[s];
			if (r==null)
			{
                r = new CompositeValue(_indexCount);
				queryResults[s]=r;
			}
			r[pos] = value;
		}
		public void ClearDimensionsValues()
		{
			base.BaseClear();
		}

		public void Add(string DimensionName,Element value)
		{
			BaseAdd(DimensionName,value);
		}

		public Element this[string DimensionName]
		{
			get
			{
				return (Element)BaseGet(DimensionName);
            }
            set
            {
                BaseSet(DimensionName, value);
            }
		}

        public Element this[int index]
        {
            get { return (Element)BaseGet(index); }
            set { BaseSet(index, value); }
        }
		/// <summary>
		/// Joins each entry with "-&gt;": members A and B give "-&gt;A-&gt;B", and a function
		/// contributes its own BuildString text.
		/// </summary>
		internal string BuildString()
		{
			string result = "";
			for (int i=0;i<Count;i++)
				if (this[i] is Function)
				result+="->"+((Function)this[i]).BuildString();
			else
				result+="->"+((MemberRef)this[i]).Member.ID;
			return result;
		}
		/// <summary>
		/// Flattens functions into the members they reference, so the result holds only MemberRef
		/// items in entry order.
		/// </summary>
		internal MemberRef[] GetAllReferencedMembers()
		{
			ArrayList resultTemp = new ArrayList();
			for (int i=0;i<Count;i++)
				if (this[i] is Function)
				resultTemp.AddRange(((Function)this[i]).GetAllReferencedMembers());
			else
				resultTemp.Add(this[i]);
			return (MemberRef[])resultTemp.ToArray(typeof(MemberRef));
		}

		public string ResolveTupla()
		{
            return ResolveTupla((MemberRef[])BaseGetAllValues(typeof(MemberRef)), 0, Int32.MaxValue);
		}

        public string ResolveTupla(int minMember, int maxMember)
        {
            return ResolveTupla((MemberRef[])BaseGetAllValues(typeof(MemberRef)), minMember, maxMember);
        }

        public string ResolveTupla(MemberRef[] members)
        {
            return ResolveTupla(members, 0, Int32.MaxValue);
        }
        
        /// <summary>
        /// The members array must have exactly one entry per dimension in this context, or an
        /// exception is thrown. Only indices from minMember up to, but not including, maxMember are
        /// used, and null entries are skipped. Each id prefers shadowedMemberId, then the bound
        /// Member's ID, then internalMemberId. Ids X, null, Y give "X" tab "Y" once the leading tab
        /// is stripped.
        /// </summary>
        public string ResolveTupla(MemberRef[] members, int minMember, int maxMember)
		{
			string result="";
	 

			if (members.Length!=Count)
				throw new Exception("Cannot build a tuple with different number of dimensions than the number of DimensionContext's dimensions");
			

			for (int i=Math.Max(0,minMember); i<Math.Min(members.Length,maxMember); i++)
				if (members[i]!=null)
			{
				if (members[i].shadowedMemberId != null)
					result+='\t'+members[i].shadowedMemberId;
				else if (members[i].Member!=null)
					result+='\t'+members[i].Member.ID;
				else
					result+='\t'+members[i].internalMemberId;
			}
			if (result.Length>0)
				return result.Substring(1);
			else return result;
		}
		/// <summary>
		/// Entries are checked in position order. The first Function, or the first reference to a
		/// calculated member, decides the result by solving against this whole context. The stored
		/// table is read only when neither is present, and its value is rounded to five decimals.
		/// </summary>
		public Scalar ResolveContextValue()
		{
			// Function override
			int i=0;
			while (i < Count)
			{
				if (BaseGet(i) is Function)
					return ((Function)BaseGet(i)).Solve(this);
				if (BaseGet(i) is MemberRef && ((MemberRef)BaseGet(i)).Member is CalculatedMember)
				{
					CalculatedMember cm = (CalculatedMember)((MemberRef)BaseGet(i)).Member;
					return cm.RootFunction.Solve(this);
				}
                ++i;
			}
            string s = ResolveTupla((MemberRef[])BaseGetAllValues(typeof(MemberRef)));
			CompositeValue r = (CompositeValue)queryResults[s];
			if (r==null)
				return null;
			object filtered = r.GetValueFiltered(CubeToFilter);
			if (filtered==null)
				return null;
			Scalar sr = new Scalar((decimal)filtered);
			sr.Value = decimal.Round(sr.Value,5);
			return sr;
			
		}
        /// <summary>
        /// Entries and the filter are copied, but the result table is the same object, so results
        /// added through either context are seen by both.
        /// </summary>
        internal DimensionContext Clone()
        {
            DimensionContext r = new DimensionContext(_indexCount);
            r.queryResults = queryResults;
            r.CubeToFilter = CubeToFilter;
            for (int i = 0; i < base.Count; ++i)
                r.Add(BaseGetKey(i), (Element)BaseGet(i));
            return r;

        }
        /// <summary>
        /// Entries from Additional replace entries of the same name in a clone of Base, and names
        /// Base lacks are added.
        /// </summary>
        public static DimensionContext Merge(DimensionContext Base, DimensionContext Additional)
        {
            DimensionContext r = Base.Clone();
            for (int j = 0; j < Additional.Count; ++j)
                r[Additional.BaseGetKey(j)] = (MemberRef)Additional.BaseGet(j);
            return r;
        }
	}
}
