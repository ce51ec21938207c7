using System;
using System.Collections;

namespace Ixnetra.News.Olap
{
	/// <Summary>
	///Dimension of an specific axis element. Each dimension must be added to an Axis in the collection Report Definition.Axes[i]
	///When drilling down on the specific members on the axis, an extra dimension of the fact table is 
	///added to the query definition at the moment in which the extra nodes ReportNodeChild element are added to the report definition
	///</Summary>
	[Serializable]
	public class ReportNodeDimension: ReportNode
	{
		/// <summary>
		/// Marks drill children in the same collection as plain members. Drilling "[M].[a]" adds
		/// the key "__CHILDS__[M].[a]".
		/// </summary>
		private const string CHILDS_PREFIX = "__CHILDS__";

		///<Summary>Default constructor</Summary>
		public ReportNodeDimension()
		{
		}

		///<Summary>Drilling is always branching</Summary>
		public override NodeType NodeType
		{
			get
			{
				return NodeType.NodeTypeBranch;
			}
		}
		/// <summary>
		/// Check and modify node structure deppending of drilling request
		/// </summary>
		/// <param name="uniquename">member to drill</param>
		/// <param name="parentuniquename">parent member to drill</param>
		public override bool DoDrill(string uniquename, string parentuniquename)
		{
			bool b = false;
			// Acts only when the parent is a plain member or an existing drill marker of this
			// dimension.
			if(Children.ContainsKey(parentuniquename) || Children.ContainsKey(CHILDS_PREFIX + parentuniquename))
			{
				string childuniquename = CHILDS_PREFIX + uniquename;
				// The first drill on a member adds its marker and returns true. A repeat drill
				// collapses it instead and returns false.
				if(!Children.ContainsKey(childuniquename))
				{
					ReportNodeChilds child = new ReportNodeChilds();
					child.Name = uniquename;
					child.UniqueName = childuniquename;
					child.ParentUniqueName = parentuniquename;
					child.Caption = uniquename;
					Children.Add(child);
					b = true;
				}
				else
				{
					ArrayList childrenToRemove = new ArrayList();
					
					foreach(ReportNode node in Children)
					{			
						// Count is read before any removal, so this only exempts a dimension
						// holding a single child.
						if(MustRemoveMember(node, uniquename) && Children.Count > 1)
							childrenToRemove.Add(node.UniqueName);					
					}			

					// Removal waits until enumeration ends, since the enumerator works from a key
					// snapshot.
					foreach(string removeName in childrenToRemove)
						if(Children.ContainsKey(removeName))
							base.Children.Remove(removeName);
				}
			}
			return b;
		}

		/// <summary>
		/// Check if a node must be removed
		/// </summary>
		private bool MustRemoveMember(ReportNode node, string uniquename)
		{
			// Walks up the ParentUniqueName chain through plain or marker keys. Collapsing
			// "[M].[a]" removes a node whose parent is "[M].[a]". It keeps "__CHILDS__[M].[a]",
			// whose chain ends at "[M]" with a null parent.
			bool blnMustRemove = false;
			bool blnEnd = false;

			if(node.UniqueName != uniquename)
				while(!blnEnd)
				{
					if(node.ParentUniqueName == null)
					{
						blnEnd = true;
						break;
					}
					if(node.ParentUniqueName == uniquename)
					{
						blnMustRemove = true;
						blnEnd = true;
						break;
					}
					if(Children.ContainsKey(node.ParentUniqueName))
					{
						node = Children[node.ParentUniqueName];

						continue;
					}
					if(Children.ContainsKey(CHILDS_PREFIX + node.ParentUniqueName))
					{
						node = Children[CHILDS_PREFIX + node.ParentUniqueName];
						continue;
					}
					// A parent absent from this dimension under either key also ends the walk with
					// removal.
					return true;
				}

			return blnMustRemove;
		}
	}

}
