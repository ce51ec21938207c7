using System;

namespace Ixnetra.News.Olap
{
	/// <summary>Definition of a Cellset Query</summary>
	[Serializable]
	public class ReportDef
	{		
		///<Summary> Cellset Query definition </Summary>
		public ReportNodeRoot QueryDef;

		///<Summary>Constructor</Summary>
		public ReportDef()
		{
			// QueryDef is never null right after construction.
			QueryDef = new ReportNodeRoot();
		}		
	}
}
