namespace Ixnetra.News.Olap.Helper
{
	using System;
	using Ixnetra.News.Olap.Helper.Functions;

	[Serializable]
	public class CalculatedMember : Member 
	{
		/// <summary>
		/// RootFunction is the Function used for calculation when a request is made about this Member's value
		/// </summary>
		 
		public Function RootFunction;

		public bool IsGroup = false;
		public bool CanExpand = false;
		public bool IsCrossReference = false;
		public bool IsTotal = false;
		public CalculatedMember() 
		{
			// This constructor sets the calculated type itself; the parameterless base constructor
			// first marks it Standard.
			MemberType = MemberType.Calculated;
		}
		public CalculatedMember(string memberID) : base(memberID) 
		{
			MemberType = MemberType.Calculated;
		}

	}
}
