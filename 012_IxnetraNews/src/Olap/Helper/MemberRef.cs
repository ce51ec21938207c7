/*
 * Points at a dimension member by dimension name and id, so that expressions can be serialized
 * without the member object itself. The constructor takes its ids from a live member. Custom
 * serialization writes those ids, plus the root function and name of a calculated member.
 * Deserialization builds a placeholder member with the stored id, which Rebind later replaces with
 * the real member from a cube.
 */
namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters;

	/// <summary>
	/// Defines a member with internal tags referencing the dimension and its internal reference ids.
	/// </summary>
	[Serializable]
	public class MemberRef : Element,ISerializable
	{		
		[NonSerialized]
		public Member Member;
		public string internalMemberId;
		public string ParentId;
		public string Dimension;
        /// <summary>
        /// Set only for a ShadowMember, from its DereferencedID. ResolveTupla uses it in preference
        /// to the other ids.
        /// </summary>
        public string shadowedMemberId;
		public MemberRef(Member pMember, string pDimension)
		{
			Member = pMember;
			internalMemberId = pMember.ID;
			if (pMember.Parent!=null)
				ParentId = pMember.Parent.ID;
            if (pMember is ShadowMember)
                shadowedMemberId = pMember.DereferencedID;
			Dimension = pDimension;
		}

		/// <summary>
		/// Returns false and leaves Member unchanged when the cube has no such dimension or the id
		/// is not found in it.
		/// </summary>
		public bool Rebind(FullCube Cube)
		{
			Dimension d = Cube.GetDimension(Dimension);
			if (d == null) return false;

			Member prMember = d.GetMemberByID(internalMemberId);
			if (prMember == null) return false;
			this.Member = prMember;
			return true;
		}
		
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Dimension",Dimension);
			info.AddValue("internalMemberId",internalMemberId);
			info.AddValue("shadowedMemberId",shadowedMemberId);
			info.AddValue("Bounds",Bounds);
			info.AddValue("ParentID",ParentId);
			// For a calculated member, the root function and name are written so that it can be
			// rebuilt. Other members write internalFn as null, which tells the deserializing
			// constructor to create a plain Member.
			if (Member.MemberType == MemberType.Calculated)
			{
				info.AddValue("internalFn",((CalculatedMember)Member).RootFunction);
				info.AddValue("Name",Member.Name);
			}
			else
				info.AddValue("internalFn",null);
		}

		public MemberRef(SerializationInfo info,StreamingContext context)
		{
			Dimension  = (string)info.GetValue("Dimension",typeof(string));
			internalMemberId  = (string)info.GetValue("internalMemberId",typeof(string));
            // The lookup is guarded so that data without this entry still deserializes, leaving
            // the field null.
            try
            {
                shadowedMemberId = (string)info.GetValue("shadowedMemberId", typeof(string));
            }
            catch
            {
            }
			Bounds  = (DimensionContext)info.GetValue("Bounds",typeof(DimensionContext));
			ParentId  = (string)info.GetValue("ParentID",typeof(string));
			Function f = (Function)info.GetValue("internalFn",typeof(Function));
			Member m;
			// The rebuilt member has no parent, so its ID is the stored internalMemberId exactly
			// as saved.
			if (f!=null)
			{ 
				m=new CalculatedMember();
				m.Name = (string)info.GetValue("Name",typeof(string));
				m.MemberType = MemberType.Calculated;
				((CalculatedMember)m).RootFunction=f;
			}
			else
				m = new Member();
			m.ID =  this.internalMemberId ;
			Member = m ;
		}
	}
}
