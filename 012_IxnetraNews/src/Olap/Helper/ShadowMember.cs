/*
 * A member that aliases another member. It has its own ID, but takes the shadowed member's name
 * and reports the shadowed ID as its dereferenced ID.
 */
using System;


namespace Ixnetra.News.Olap.Helper
{
    [Serializable]
    public class ShadowMember : Member
    {
        public string ShadowedMemberId;

        public ShadowMember()
        {
            this.MemberType = MemberType.Shadow;
        }

        public ShadowMember(Member shadowedMember, string ValidShadowId) : base(ValidShadowId)
        {
            // Only exact Member instances can be shadowed, so any subclass, including another
            // ShadowMember, throws.
            if (!shadowedMember.GetType().Equals(typeof(Member)))
                throw new Exception("Shadow members can only be created on real members");
            this.MemberType = MemberType.Shadow;
            ShadowedMemberId = shadowedMember.ID;
            Name = shadowedMember.Name;
        }

        public override string DereferencedID
        {
            get
            {
                return ShadowedMemberId;
            }
        }

    }
}
