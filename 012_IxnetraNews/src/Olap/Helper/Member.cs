namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;

	/// <summary>
	/// This class models a hetiarchic number in a dimension structure of Cube.
	/// </summary>
	[Serializable]
	public class Member
	{
		/// <summary>
		/// Name is a human-friendly description for the Member.
		/// </summary>
		public string				Name;

		/// <summary>
		/// A leading tab means "parent ID plus .[rest]", and a leading newline means "parent ID
		/// plus .[Name]"; otherwise the value is the full ID.
		/// </summary>
		public string               internalID;
		
		public string FullName
		{
			get
			{
				return GetFullName(this);
			}
		}

		public virtual string DereferencedID
		{
			get
			{
				return ID;
			}
		}

		private string GetFullName(Member m)
		{
			// Example: a member B under A under root R gives "R - A - B".
			while (m.Parent!=null)
				return GetFullName(m.Parent)+" - "+m.Name;
			return m.Name;
		}
        /// <summary>
        /// Indicates that a Member may be optimized to be processed within less resource consuming context
        /// </summary>
		public int MergeMask = 1;
        /// <summary>
        /// This member is quite important for performance reasons.
        /// It consists of a 31 bit precalculated value which is a rough approximation of the position of the Member's inside the Dimension.
        /// </summary>
        public uint PositionInDimension = uint.MaxValue;

		public string GetIDWithParentID(string ParentId)
		{
			// An empty internalID throws here, because its first character is read.
			if (internalID[0]=='\t')
				return ParentId+".["+internalID.Substring(1)+"]";
			else if (internalID[0]=='\n')
				return ParentId+".["+Name+"]";
			else
				return internalID;
		}
		public void SetIDWithParentID(string ParentId, string value)
		{
			// A value ending in "]" that starts with the parent ID is stored in compact form: a
			// newline when the bracketed part equals Name, otherwise a tab followed by that part.
			if (value[0]=='[' && value[value.Length-1]==']' && value.Length > ParentId.Length+2)
			{
				if (value.StartsWith(ParentId))
				{
					string memberName = value.Substring(ParentId.Length+2,value.Length-ParentId.Length-3);
					if (memberName == Name)
						internalID =  "\n";
					else
						internalID = '\t'+memberName;
				}
				else
					internalID = value;
			}
			else
				internalID=value;
		}
		/// <summary>
		/// The ID identifies the object in the file database
		/// </summary>
		public string ID
		{
			get
			{
				// Compact IDs depend on Parent; with no parent the raw tab- or newline-prefixed
				// value is returned as it stands.
				if (internalID[0]=='\t' && Parent!=null)
					return Parent.ID+".["+internalID.Substring(1)+"]";
				else if (internalID[0]=='\n' && Parent!=null)
					return Parent.ID+".["+Name+"]";
				else
					return internalID;
			}
			set
			{
				internalID=value;
			}
		}

		public void SaveFullId()
		{
			// Expands a compact ID into its full string, so the ID no longer changes when the
			// parent changes.
			internalID = ID;
		}

		/// <summary>
		/// Member Type defines the kind of Member: compound or leaf
		/// </summary>
		 
		public MemberType	MemberType;
		
		public Member	Parent;
		public ArrayList	Children;

		public Member(string pID)
		{
			// The public ID setter stores the value as given, with no compaction.
			this.ID	=	pID;
			MemberType = MemberType.Standard;
		}
		public Member() : this(null)
		{
		}
	}
}
