namespace Ixnetra.News.Olap
{
	///<Summary>This function gets all descendants of a member</Summary>
	[System.Serializable]
	public class ReporNodeDescendants: ReportNodeMemberFunction
	{
		///<Summary>Constructor</Summary>
		public ReporNodeDescendants()
		{
			//Member Parameter
			ReportNodeMemberFunction.FunctionParameter fpMember = new FunctionParameter("member", "Member uniquename used to get it's descendants.", typeof(string));					
			// ParameterValues["member"] works only after this registration. Its value starts as
			// null.
			NodeData.Add("member", fpMember);
		}
		///<Summary>Get function name</Summary>
		public override FunctionNames GetFunctionName()
		{
			return FunctionNames.Descendants;
		}
		///<Summary>Get function description</Summary>
		public override string GetFunctionDescription()
		{
			return "Given one member, this function gets all his descendants (all childs down to the leaf level).";
		}
	}
}
