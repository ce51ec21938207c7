using System;
using System.Collections.Specialized;

namespace Ixnetra.News.Olap
{
	///<Summary>Abstract base class for implementing member functions</Summary>
	[System.Serializable]
	public abstract class ReportNodeMemberFunction: ReportNode
	{
		#region Parameter values collection

		///<Summary>Collection that holds Parameters and his values</Summary>
		[System.Serializable]
		public class ParamsValues
		{
			/// <summary>
			/// Shares the node's NodeData, so values set here are stored in the FunctionParameter
			/// entries of Parameters.
			/// </summary>
			private ListDictionary col;
			///<Summary>Constructor that gets a collection</Summary>
			public ParamsValues(ListDictionary l) { col = l;}
			///<summary>Return the parameter value</summary>
			public object this[string parameter]
			{
				get
				{
					// Only names registered in NodeData are valid. Any other name throws
					// ArgumentException.
					if(col.Contains(parameter)) return ((FunctionParameter)col[parameter]).Value;
					throw new System.ArgumentException("Invalid parameter name.", parameter);													
				}
				set
				{
					if(col.Contains(parameter)) ((FunctionParameter)col[parameter]).Value = value;
					else throw new System.ArgumentException("Invalid parameter name.", parameter);						
				}
			}
		}
		///<Summary>Function Parameter</Summary>
		[System.Serializable]
		public class FunctionParameter
		{
			///<Summary>Name of parameter</Summary>
			public string Name;
			///<Summary>Description of parameter</Summary>
			public string Description;
			///<Summary>Value of parameter</Summary>
			public object Value;
			///<Summary>Parameter data type</Summary>
			public Type DataType;

			///<Summary>Constructor</Summary>
			public FunctionParameter(){ Value = null; }
			///<Summary>Constructor</Summary>
			public FunctionParameter(string name, string description, Type datatype) : this()
			{
				Name = name;
				Description = description;
				DataType = datatype;
			}
		}

		#endregion

		///<Summary>Collection of parameters</Summary>
		public ListDictionary Parameters;
		///<Summary>Collection of parameter values</Summary>
		public ParamsValues ParameterValues;

		///<Summary>Constructor</Summary>
		public ReportNodeMemberFunction()
		{
			// Parameters, ParameterValues and NodeData are one dictionary. Derived classes
			// register parameters by adding FunctionParameter entries to NodeData.
			Parameters = NodeData;
			ParameterValues = new ParamsValues(NodeData);
		}

		///<Summary>
		///Get NodeTypeLeaf
		///</Summary>
		public override NodeType NodeType
		{
			get
			{
				// Returning true from DoDrill ends the parent's drill search at this node.
				return NodeType.NodeTypeLeaf;
			}
		}
		
		///<Summary>
		/// Suspend drill
		///</Summary>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			//Suspend Drill
			return true;
		}
		///<Summary>Abstract method to get the function name</Summary>
		public abstract FunctionNames GetFunctionName();
		///<Summary>Abstract method to get the function description</Summary>
		public abstract string GetFunctionDescription();		
	}
}
