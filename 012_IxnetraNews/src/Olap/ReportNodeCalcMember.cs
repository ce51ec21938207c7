using System;
using System.Collections.Specialized;

namespace Ixnetra.News.Olap
{
	///<Summary>Abstract base class for implementing calculatedmember functions</Summary>
	[System.Serializable]
	public abstract class ReportNodeCalcMember : ReportNode
	{
		#region Local parameter classes

		///<Summary>Collection that holds Parameters and his values</Summary>
		[System.Serializable]
		public class ParamsValues
		{
			/// <summary>
			/// Shares the node's NodeData. Setting a value changes the FunctionParameter stored
			/// there.
			/// </summary>
			private ListDictionary col;
			///<Summary>Constructor that gets a collection</Summary>
			public ParamsValues(ListDictionary l) { col = l;}
			///<summary>Return the parameter value</summary>
			public object this[string parameter]
			{
				get
				{
					// Names not registered in NodeData throw ArgumentException. An entry that is
					// not a FunctionParameter fails the cast.
					if(col.Contains(parameter)) 
						return ((FunctionParameter)col[parameter]).Value;
					else
						throw new System.ArgumentException("Invalid parameter name.", parameter);													
				}
				set
				{
					if(col.Contains(parameter))
						((FunctionParameter)col[parameter]).Value = value;
					else
						throw new System.ArgumentException("Invalid parameter name.", parameter);						
				}
			}
		}
		///<Summary>Function Parameter</Summary>
		[System.Serializable]
		public class FunctionParameter
		{
			///<Summary>Name of parameter</Summary>
			public string Name;
			///<Summary> Description of parameter </Summary>
			public string Description;
			///<Summary> Value of parameter </Summary>
			public object Value;
			///<Summary> Parameter data type </Summary>
			public Type DataType;

			///<Summary>Constructor</Summary>
			public FunctionParameter() { Value = null; }
			///<Summary>Constructor</Summary>
			public FunctionParameter(string name, string description, Type datatype) : this()
			{
				Name = name;
				Description = description;
				DataType = datatype;
			}
		}

		#endregion

		#region Public Attributes

		///<Summary> Collection of parameters </Summary>
		public ListDictionary Parameters;
		///<Summary> Collection of parameter values </Summary>
		public ParamsValues ParameterValues;
		///<Summary> Format string </Summary>
		public string FormatString = string.Empty;
		///<Summary> Solve order </Summary>
		public string SolveOrder = string.Empty;

		#endregion

		#region Constructors

		///<Summary>Constructor</Summary>
		public ReportNodeCalcMember()
		{
			// Parameters, ParameterValues and NodeData are one dictionary. Derived classes
			// register parameters by adding FunctionParameter entries to NodeData.
			Parameters = NodeData;
			ParameterValues = new ParamsValues(NodeData);
		}

		#endregion
		#region Public methods

		/// <summary>
		/// Get NodeTypeLeaf
		/// </summary>
		public override NodeType NodeType
		{
			get
			{
				// Leaf unless a derived class overrides it, as ReporNodeAggregate does.
				return NodeType.NodeTypeLeaf;
			}
		}
		
		/// <summary>
		/// Suspend drill
		/// </summary>
		/// <param name="uniquename">name of member</param>
		/// <param name="parentuniquename">name of parent member</param>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			//Suspend Drill
			return true;
		}

		/// <summary>
		/// Abstract method to get the function name
		/// </summary>
		public abstract FunctionNames GetFunctionName();
		
		/// <summary>
		/// Abstract method to get the function description
		/// </summary>
		public abstract string GetFunctionDescription();		
		
		#endregion
	}
}
