/*
 * A serializable format record that pairs a member with a bold flag, false by default.
 */
using System;

namespace Ixnetra.News.Olap.Helper
{
    [Serializable]
    public class MemberFormat
    {

        public Member Member;
        public bool Bold = false;
        
        public MemberFormat()
        {
            
        }

    }

}
