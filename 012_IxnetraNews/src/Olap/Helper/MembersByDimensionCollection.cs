/*
 * Groups lists of members under dimension names. The indexer returns null for an unknown name, and
 * Add with a name already present adds another entry rather than replacing the old one.
 */
namespace Ixnetra.News.Olap.Helper
{
	using System;
	using System.Collections;
    using System.Collections.Specialized;
	using System.Runtime.Serialization;

	[Serializable]
	public class MembersByDimensionCollection : NameObjectCollectionBase
	{
		public MembersByDimensionCollection()
		{
		}
		public MembersByDimensionCollection(SerializationInfo info,StreamingContext context) : base(info,context)
		{
		}
		public void Add(string Dimension,ArrayList Members)
		{
			BaseAdd(Dimension,Members);
		}
		
		public ArrayList this[string Dimension]
		{
			get
			{
				return (ArrayList)BaseGet(Dimension);
			}
		}
	}
}
