namespace Ixnetra.News.Olap
{
	///<Summary>Resolve the summing of member childs as a new calculatedmember</Summary>
	[System.Serializable]
	public class ReporNodeAggregate : ReportNodeCalcMember
	{		
		///<Summary>Default Constructor</Summary>
		public ReporNodeAggregate()
		{
		}

		///<Summary>Calculated measures are branches</Summary>
		public override NodeType NodeType
		{
			get
			{
				// Branch, unlike the Leaf of its base. DoDrill is still inherited and ends the
				// drill search here.
				return NodeType.NodeTypeBranch;
			}
		}
		///<Summary>Get function name</Summary>
		public override FunctionNames GetFunctionName()
		{
			return FunctionNames.Aggregate;
		}
		///<Summary>Get function description</Summary>
		public override string GetFunctionDescription()
		{
			return "This function sums (aggregate) all child members into a new calculated member.";
		}
	}
}
