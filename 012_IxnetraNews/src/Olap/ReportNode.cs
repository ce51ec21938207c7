using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.Serialization;

namespace Ixnetra.News.Olap
{
	///<Summary>Base class for objects that gets acquired from a report hierarchical structure</Summary>
	[Serializable]
	public abstract class ReportNode
	{
		#region Non public classes

		///<Summary>Collection that holds Report Nodes</Summary>
		[Serializable]
		public class ChildNodes: Hashtable
		{
			#region Internal variables

			/// <summary>
			/// Owner of this collection. Add assigns it as Parent of every node put in.
			/// </summary>
			internal ReportNode Parent;

			#endregion

			#region Methods

			///<Summary>Add node to the list</Summary>
			///<param name="node">Report node to add</param>
			public void Add(ReportNode node)
			{
				// Keyed by UniqueName. A duplicate or null UniqueName makes Hashtable.Add throw.
				node.Parent = this.Parent;
				base.Add(node.UniqueName, node);
			}

			#endregion

			#region Constructors

			///<Summary>Constructor</Summary>
			public ChildNodes(){}
			///<Summary>Constructor</Summary>
			public ChildNodes(SerializationInfo info, StreamingContext context): base(info, context){}

			#endregion

			#region IDictionary overrides

			///<Summary>Add node to collection, the key and value must match</Summary>
			///<param name="key"> key</param>
			///<param name="value"> value</param>
			public override void Add(object key, object value)
			{
				// The key is stored as given. Remove(ReportNode) and name lookups find the node
				// only when the key equals its UniqueName.
				if(!(value is ReportNode))
					throw new System.ArgumentException("value must be of type ReportNode.");			

				ReportNode node = (ReportNode)value;
				node.Parent = this.Parent;
				base.Add(key, node);
			}
			///<Summary>Remove node from collection</Summary>
			///<param name="value">Node to remove</param>
			public void Remove(ReportNode value)
			{
				base.Remove(value.UniqueName);
			}
			///<Summary>Get Child node enumerator</Summary>
			public new IEnumerator GetEnumerator()
			{
				return new ChildNodeEnumerator(this);
			}

			#endregion

			#region Properties

			///<Summary>Get child node by uniquename</Summary>
			public new ReportNode this[string uniquename]
			{
				get { return (ReportNode)base[uniquename]; }
				set 
				{
					// Unlike Add, the setters do not assign Parent.
					if(!(value is ReportNode))
						throw new System.ArgumentException("value must be of type ReportNode.");

					base[uniquename] = value; 
				}
			}
			///<Summary>Get child node by index</Summary>
			public ReportNode this[int index]
			{
				get
				{
					// Index order is Hashtable key order, not insertion order. It may change after
					// adds or removes. Each access copies all keys.
					string[] keys = new string[Keys.Count];
					this.Keys.CopyTo(keys, 0);
					return (ReportNode)base[keys[index]];
				}
				set
				{
					if(!(value is ReportNode))
						throw new System.ArgumentException("value must be of type ReportNode.");						
			
					string[] keys = new string[Keys.Count];
					this.Keys.CopyTo(keys, 0);
					base[keys[index]] = value;
				}
			}

			#endregion

			#region Child node enumerator class

			///<Summary>Class that enumerators the child nodes list</Summary>
			public class ChildNodeEnumerator: IEnumerator
			{			
				#region Local variables

				private int nIndex;
				private ChildNodes collection;
				private string[] keys;

				#endregion

				#region Constructors

				///<Summary>Constructor that gets a ChildNodes collection</Summary>
				public ChildNodeEnumerator(ChildNodes coll)
				{
					// Keys are copied once here. Callers that remove children collect names first
					// and remove after the loop.
					this.collection = coll;
					keys = new string[collection.Keys.Count];
					this.collection.Keys.CopyTo(keys, 0);
					nIndex = -1;
				}

				#endregion

				#region Methods

				///<Summary>Reset the enumeration</Summary>
				public void Reset()
				{
					nIndex = -1;
				}
				///<Summary>Move to the next position</Summary>
				public bool MoveNext()
				{
					nIndex ++;				
					return (nIndex < collection.Count);
				}

				#endregion

				#region Properties

				///<Summary>Get the current ReportNode</Summary>
				public ReportNode Current
				{
					get
					{
						return (ReportNode)collection[keys[nIndex]];
					}
				}
				///<Summary>Get the current ReportNode</Summary>
				object IEnumerator.Current
				{
					get
					{
						return this.Current;
					}
				}

				#endregion
			}

			#endregion
		}

		#endregion

		#region Public fields

		///<Summary>GUID of node</Summary>
		public readonly Guid id;
		///<Summary>Unique name of the cell</Summary>
		public string UniqueName;
		///<Summary>Unique name of the parent cell</Summary>
		public string ParentUniqueName;
		///<Summary>Name of node</Summary>
		public string Name;
		///<Summary>Caption of node</Summary>
		public string Caption;
		///<Summary>Node children collection</Summary>
		public ChildNodes Children;
		///<Summary>Node parent</Summary>
		public ReportNode Parent;
		///<Summary>Node optional data</Summary>
		public System.Collections.Specialized.ListDictionary NodeData;

		#endregion

		#region Constructors

		///<Summary>Constructor</Summary>
		public ReportNode()
		{
			// NodeData must exist before derived constructors run, because they alias it as
			// Parameters.
			this.NodeData = new ListDictionary();
			this.Children = new ChildNodes();
			// Nodes later added to Children get this node as Parent.
			Children.Parent = this;
			// Equality rests on id alone. Two nodes with the same UniqueName are unequal unless
			// they share an id. A serialized copy keeps its id.
			id = Guid.NewGuid();
		}

		///<Summary>Restore the owner of the children collection after deserialization</Summary>
		[OnDeserialized]
		private void RestoreChildrenParent(StreamingContext context)
		{
			Children.Parent = this;
		}

		#endregion

		#region Public methods

		///<Summary>Check if objects are equal</Summary>
		public override bool Equals(object obj)
		{
			if(obj is ReportNode)
			{
				ReportNode nodeToCompare = (ReportNode)obj;
				if(nodeToCompare.id == this.id) return true;
			}
			return false;
		}

		///<Summary>Return unique hashcode for each object</Summary>
		public override int GetHashCode()
		{
			// The hash is the sum of the 16 Guid bytes, from 0 to 4080. Equal ids give equal sums,
			// which keeps it consistent with Equals.
			byte[] ba = id.ToByteArray();
			int nSum = 0;
			for(int x = 0 ; x < 16 ; x ++)
				nSum += ba[x];

			return nSum;
		}

		///<Summary>Check if can drill further in the report report and apply any modification if needed in the nodes down the Tree</Summary>
		///<param name="uniquename">Uniquename of the child member that is drilling</param>
		///<param name="parentuniquename">Uniquename of the leaf member</param>
		///<returns>true if can drill </returns>
		public virtual bool DoDrill(string uniquename, string parentuniquename)
		{
			// Children are asked in key order. The first one returning true stops the search.
			bool b = false;
			
			foreach(ReportNode node in this.Children)
			{			
				if(node.DoDrill(uniquename, parentuniquename))
				{
					b = true;
					break;
				}
			}			
			
			return b;
		}

		#endregion

		#region Abstract methods and properties

		///<Summary>Type of node</Summary>
		public abstract NodeType NodeType{ get; }

		#endregion
	}
}
