namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;
    using System.Xml.Serialization;
    using System.IO;
    using System.Collections.Generic;
	[Serializable]
	public class Dimension
	{
		/// <summary>
		/// Member defined as the default Member of the Dimension, this being the Member selected when a certain view is opened.
		/// </summary>
		public Member DefaultMember;

		/// <summary>
		/// The Name assigned to a Dimension
		/// </summary>
		public string Name;

		/// <summary>
		/// DimensionType is the type of Dimension
		/// </summary>
		public					DimensionTypeEnum DimensionType;
		
		/// <summary>
		/// References of the Cube as instances of object used for serialization/persistence.
		/// </summary>		
		public FullCube Cube;



        #region Deferred Loading
        [XmlIgnore]
        internal byte[] rawData;
        /// <summary>
        /// These fields hold a serialized dimension body, loaded into the member tree the first
        /// time Root is read.
        /// </summary>
        [XmlIgnore]
        internal byte rawDataFlags;
        [XmlIgnore]
        internal int rawDataSize;
        #endregion
        
        private Member  _Root;
        /// <summary>
        /// Holds the first inferior element of a dimension, following a tree structure starting from the Root
        /// </summary>
		public Member Root
		{
            get
            {
                // Lazy load: the first read of Root with raw data present populates the tree. The
                // loader is expected to set _Root; otherwise every read retries.
                if (_Root == null && rawData != null)
                {
                    FullCubePersistance pers = new FullCubePersistance();
                    pers.PopulateDimension(this);
                }
                return _Root;
            }
            set { _Root = value; }
		}

		 
		public int TotalMembers=0;
		
        /// <summary>
        /// Indicates that a dimension may be optimized to be processed within less resource consuming context
        /// </summary>
		public int MergeMask = 1;
		
		public Dimension(FullCube cube)
		{
			Cube = cube;
		}

		/// <summary>
		/// Provides the removal of a Member from the Dimension.
		/// </summary>
		public void RemoveMember(Member member)
		{
			if (member==null)
				return;
			if (member.Parent==null)
			{
				// A parentless member is removed only if it is the root; any other detached member
				// is ignored.
				if (member.Equals(Root))
				{
					Root=null;
					TotalMembers=0;
				}
				else
					return;
			}
			else
			{
				// The count drops by the whole subtree, which is then detached and has every
				// parent link cleared.
				TotalMembers-= CountMembersRecursive(member);
				member.Parent.Children.Remove(member);
				ResetParentRecursive(member);
			}
		}

		private int CountMembersRecursive(Member m)
		{
			int result = 1;
			if (m.Children != null)
			{
				foreach (Member memb in m.Children)
					result+=CountMembersRecursive(memb);
			}

			return result;
		}
		private void ResetParentRecursive(Member m)
		{
			m.Parent=null;
			if (m.Children != null)
			{
				foreach (Member memb in m.Children)
					ResetParentRecursive(memb);
			}
		}

        /// <summary>
        /// Returns all members with a given name
        /// </summary>
        /// <param name="memberName">The member's name</param>
		public ArrayList GetMembersByName(string memberName)
		{
			if (Root==null)
				return null;
			return GetMembersByName(Root,memberName);
		}
        /// <summary>
        /// Gets all members from the Dimension tree starting from a given Parent, with a given memberName
        /// </summary>
        /// <param name="Parent">The Member from where the seek operation is made</param>
        /// <param name="memberName">The name of the member</param>
		public ArrayList GetMembersByName(Member Parent,string memberName)
		{
			if (Parent==null)
				return null;
			Member member = Parent;
			ArrayList result = new ArrayList();
			// GetMember collects matches into the result list as it goes and returns the next
			// match not yet listed; the loop ends once it returns null.
			while (member != null)
			{
				member = GetMember(member,memberName,result);
				if (member != null)
					result.Add(member);
			}
			return result;
		}

        /// <summary>
        /// Gets the previous child member of a given member
        /// </summary>
        /// <param name="m">The given Member, from wich the search is accomplished</param>
        /// <returns></returns>
		public Member GetPreviousSibling(Member m)
		{
            return GetSibling(m, -1);
		}
        /// <summary>
        /// Gets the next child member of a given member
        /// </summary>
        /// <param name="m">The given Member, from wich the search is accomplished</param>
		public Member GetNextSibling(Member m)
		{
            return GetSibling(m, +1);
		}

        private Member GetSibling(Member m, int direction)
        {
            if (m.Parent == null)
                return null;
            int i = 0;
            // Siblings are matched on internalID, so two compact IDs that are equal under one
            // parent find the first of them.
            foreach (Member mchild in m.Parent.Children)
            {
                int pos = i + direction;
                if (mchild.internalID == m.internalID)
                {
                    if (pos < 0 || pos >= m.Parent.Children.Count)
                        return null;
                    return (Member)m.Parent.Children[i + direction];
                }
                ++i;
            }
            return null;
        }
		/// <summary>
		/// Used to search for a member name recursively within its Children
		/// </summary>
        /// <param name="m">The Member to start from</param>
        /// <param name="memberName">The member name</param>
        /// <param name="result">The result set</param>
        /// <returns>A member in case one matches the given criterias, otherwise returns null</returns>
		private Member GetMember(Member m,string memberName,ArrayList result)
		{
			if (m.Children!=null)
			{
				Member mretval;
				foreach (Member mem in m.Children)
				{
					mretval = GetMember(mem,memberName,result);
					if (mretval !=null && !result.Contains(mretval))
						result.Add(mretval);
				}
			}
			if (m.Name == memberName && !result.Contains(m))
				return m;
			return null;
		}
		/// <summary>
		/// Appends _1, _2 and so on until the ID is unused, keeping a trailing "]" at the end.
		/// Example: "X.[a]" becomes "X.[a_1]".
		/// </summary>
		public string GenerateNewId(string fullPossibleMemberId)
		{
			string p, prefix;
			if (fullPossibleMemberId.EndsWith("]"))
			{
				prefix = "]";
				p = fullPossibleMemberId.Substring(0,fullPossibleMemberId.Length-1);
			}
			else
			{
				prefix = "";
				p = fullPossibleMemberId;
			}
			int position = 1;

			string possibleId = p + "_" + (position++) + prefix;
			while (GetMemberByID(possibleId)!=null)
				possibleId = p + "_" + (position++) + prefix;
			return possibleId;
		}

		/// <summary>
		/// Used to search for a member name recursively within its Children
		/// </summary>
		private Member GetCalculatedMember(Member m, ArrayList result)
		{
			if (m.Children!=null)
			{
				Member mretval;
				foreach (Member mem in m.Children)
				{
					mretval = GetCalculatedMember(mem,result);
					if (mretval !=null && !result.Contains(mretval))
						result.Add(mretval);
				}
			}
			// Members are gathered after their children, so the list is in post-order.
			if (m is CalculatedMember && !result.Contains(m))
				return m;
			return null;
		}
        /// <summary>
        /// Gets a member with the given ID from within its dimension
        /// </summary>
        /// <param name="memberID">the ID of the member</param>
        /// <returns></returns>
        public Member GetMemberByID(string memberID)
        {
            if (Root == null)
                return null;
            return GetMemberByID(Root, memberID);
        }
		/// <summary>
		/// Used to search for a member id recursively within its Children
		/// </summary>
        /// <param name="m">The Member to start from</param>
        /// <param name="memberID">The member ID</param>
		private Member GetMemberByID(Member m,string memberID)
		{
			// The search is depth-first and returns the first match.
			if (m.ID == memberID)
				return m;
			if (m.Children!=null)
			{
				Member mretval;
				foreach (Member mem in m.Children)
				{
					mretval = GetMemberByID(mem,memberID);
					if (mretval !=null)
						return mretval;
				}
			}
			return null;
		}

		/// <summary>
		/// Returns a deep copy of the Dimension that references the same Cube
		/// </summary>
		public Dimension Clone()
		{
			FullCube cube = Cube;
			// The cube is detached while serializing so that only the dimension is copied, then
			// reattached to both the original and the copy.
			Cube = null;
			Ixnetra.News.Serializing.Serializator serializator = new Ixnetra.News.Serializing.Serializator();
			MemoryStream stream = new MemoryStream();
			serializator.Serialize(stream, this);
			stream.Seek(0, SeekOrigin.Begin);
			Dimension result = (Dimension)serializator.Deserialize(stream);
			stream.Close();
			Cube = cube;
			result.Cube = cube;
			return result;
		}

	}
}
