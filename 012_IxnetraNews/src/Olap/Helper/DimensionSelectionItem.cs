using System;
using System.Collections;
using System.Xml.Serialization; 

namespace Ixnetra.News.Olap.Helper {

	/// <summary>
	/// One node of a dimension's selection tree. Only the member ID is serialized; the Member is
	/// rebound after load, so Member is null until Rebind runs.
	/// </summary>
	[Serializable]
	public class DimensionSelectionItem:IComparable
	{
		[NonSerialized]
		public int Position;

		public DimensionSelectionItem Parent=null;
		private ChildArrayList _children=null;
		private bool _selected=false;
		/// <summary>
		/// Not serialized; Rebind restores it from _memberId.
		/// </summary>
		[NonSerialized]
		private Member _member=null;
		private string _memberId=null;
		private string _caption=null;
		private int _childOrder=0;
		/// <summary>
		/// Height of the subtree rooted here, 1 for a leaf. Each parent keeps the largest child
		/// value plus one.
		/// </summary>
		private int _generationCount=1;
		private DimensionSelection _dimension;
		/// <summary>
		/// Count of selected items in this subtree, self included. Every change is passed up to the
		/// ancestors as a difference.
		/// </summary>
		private int _childrenSelected=0;

		public DimensionSelection Dimension
		{
			get
			{
				return this._dimension;
			}
		}

		public DimensionSelectionItem(DimensionSelection Dimension)
		{
			this._dimension=Dimension;
		}

		public ChildArrayList Children
		{
			get {return this._children;}
		}

		/// <summary>
		/// Orders items by their member's position in the dimension. Throws when either Member is
		/// null.
		/// </summary>
		public int CompareTo(object obj)
		{
			if(obj is DimensionSelectionItem)
			{
				DimensionSelectionItem other=(DimensionSelectionItem)obj;
				return this.Member.PositionInDimension.CompareTo(other.Member.PositionInDimension);
			}
			else
				throw new ArgumentException("object is not a DimensionSelectionItem");
		}

		#region " -- [store functions] ------------------------------------------------ "
		/// <summary>
			/// Clear actual DimensionSelectionItem by removing all DSI children and
			/// - setting the GenerationCount value to 1 if actual is Selected or 0
			/// otherwise
			/// - setting the ChildrenSelectedCount = 1 if actual is selected or 0
			/// otherwise
			/// !!! Actual DimensionSelectionItem is unselected in its dimension if it is not Selected. 
		/// </summary>
		public void Clear()
		{
			//Clearing all children
			if(this._children!=null)
				RecursiveClear(this._children);
			//Setting Children Count and Generation Count
			if(this._selected) 
			{
				this.GenerationCount=1;
				this.ChildrenAndSelfSelectedCount=1;
			}
			else
			{
				this.GenerationCount=0;
				this.ChildrenAndSelfSelectedCount=0;
				// An unselected item with no children left is also removed from its dimension's
				// selection.
				this.Dimension.SetSelected(this.Member,false);
			}
		}

		public bool Selected
		{
			get
			{
				return this._selected;
			}
		}

		private void RecursiveClear(ArrayList children)
		{
			//Remove all children in the list
			foreach(DimensionSelectionItem child in children)
			{
				if(child._children!=null)
					RecursiveClear(child._children);
				//Remove actual DimensionSelectionItem from DimensionSelection's members plain
				child.Dimension.RemoveItemFromMembersPlain(child);
			}
			// The list is cleared only after the loop, since removing items during the foreach
			// would break the enumeration.
			children.Clear();
		}
		#endregion

		#region " -- [update free] -------------------------------------------- "
		/// <summary>
		/// This function will set Selected field value
		/// </summary>
		/// <param name="Value"></param>
		internal void setSelected(bool Value)
		{
			this._selected=Value;
		}
		#endregion

		#region " -- [update Cube or member layer] ---------------------------------- "
		/// <summary>
		/// This function rebind this Dimension selection item to a new Member
		/// </summary>
		internal void Rebind()
		{
			bool rebindDescendants=false;
			// An item that was never bound has nothing to rebind and is left unchanged.
			if(this._memberId==null)
				return;
			if(this.Parent==null)
			{
				//If this DimSelItem's parent is null then we have to check whether its memberID => root
				if(this._memberId!=this.Dimension.Dimension.Root.ID &&
					TextEncoding.Encode(this._memberId)!=this.Dimension.Dimension.Root.ID)
				{
					//A memory root accepts the normal root it contains, otherwise the dimension is cleared because its not the actual root
					if(!(this.Dimension.Dimension.Root.MemberType==MemberType.MemoryRoot && IsMemberContained(Dimension.Dimension.Root.Children,this._memberId)))
					{
						this.Dimension.Clear();                            
						return;
					}
				}
				// A root item always rebinds to the dimension's current root, even when the stored
				// ID named a contained root.
				this._member=this.Dimension.Dimension.Root;
				rebindDescendants=true;
			}
			else 
			{
				//If this DimSelItem's parent is not null then we look its matching member in parent's members list
				if(this.Parent.Member.Children==null)
				//i.e. : if parent doesn't have any more children
				{
					this.Dimension.RemoveItem(this);
					return;
				}

				//Find Member
				this._member=this.FindMySelfInParentChildren();

				// Second try with the encoded form of the ID. The encoded ID is kept in _memberId
				// even when this lookup also fails.
				if (this.Member == null)
				{
					this._memberId=TextEncoding.Encode(this._memberId);
					this._member=this.FindMySelfInParentChildren();
				}

				if(this._member==null)
				{
					this.Dimension.RemoveItem(this);
					return;
				}

				rebindDescendants=true;
			}
			#region " -- [rebind descendants if relevent] ------------------------------------------ "
			if(rebindDescendants && this._children!=null)
			{
				// Loops backwards because Rebind on a child can remove it from this list.
				for(int i=this._children.Count-1;i>=0;i--)
				{
					DimensionSelectionItem dsi=(DimensionSelectionItem)this._children[i];
					dsi.Rebind();
				}
			}
			#endregion
		}

		private Member FindMySelfInParentChildren()
		{
			foreach(Member m in this.Parent.Member.Children)
				if(m.ID==this._memberId)
					return m;
			return null;
		}

		private bool IsMemberContained(ArrayList Container,string id)
		{
			foreach(Member c in Container)
				if(c.ID==id)
					return true;
			return false;
		}
		#endregion

		#region " -- [Value CRUD] ------------------------------------------------ "
		/// <summary>
		/// Setting the member keeps _memberId in step with it. Null clears both.
		/// </summary>
		public Member Member
		{
			get{return this._member;}
			set
			{
			this._member=value;
				if(value!=null)
					this._memberId=value.ID;
				else
					this._memberId=null;
			}
		}

		/// <summary>
		/// With no caption set, the member's name is used, which throws when the member is unbound.
		/// </summary>
		public string Caption
		{
			set{this._caption=value;}
			get
			{
				if(this._caption==null)
					return this._member.Name;
				return this._caption;
			}
		}

		public int ChildOrder
		{
			get{return this._childOrder;}
			set{this._childOrder=value;}
		}
        
		public int ChildrenAndSelfSelectedCount
		{
			get{return this._childrenSelected;}
			set
			{ 
				// Passing only the difference up keeps every ancestor's count exact. For example,
				// a child going from 0 to 2 adds 2 to each ancestor.
				if(this._childrenSelected!=value) 
				{
					if(this.Parent!=null)
						this.Parent.ChildrenAndSelfSelectedCount+=value-this._childrenSelected;
					this._childrenSelected=value;
				}
			}
		}

		public int GetLevelsCount()
		{
			//Check whether there is a parent
			if(this.Parent==null)
				return 1;
			else
				return 1+this.Parent.GetLevelsCount();
		}

		public DimensionSelectionItem GetFirstDescendantSelected()
		{
			for(int i=0;i<this.ChildCount;i++)
			{
				if(this.Children[i].Selected)
					return this.Children[i];
				else
				{
					DimensionSelectionItem dsi=this.Children[i].GetFirstDescendantSelected();
					if(dsi!=null)
						return dsi;
				}
			}
			return null;
		}


		/// <summary>
		/// Gets or Sets the generationCount of the actual DimensionSelectionItem
		/// 
		/// If we set a new GenerationCount then we check weither this modification will modify its parent also
		/// </summary>
		public int GenerationCount
		{
			get{return this._generationCount;}
			set
			{
			this._generationCount=value;
			if(this.Parent!=null)
				this.Parent.CheckGenerationCount(this._generationCount);
			}
		}
		/// <summary>
		/// This function is called whenever one of this object children's generation count is modified
		/// It allows to check weither the generationcount must be modified too
		/// </summary>
		/// <param name="ChildUpdatedGenerationCount"></param>
		internal void CheckGenerationCount(int ChildUpdatedGenerationCount)
		{
			// A taller child raises this height at once. Otherwise the height is recomputed from
			// all children, because the shrunken child may have been the tallest. Setting the
			// height recurses upwards either way.
			if(this.GenerationCount<ChildUpdatedGenerationCount+1)
				this.GenerationCount=ChildUpdatedGenerationCount+1;
			else
			{
				//Parent's generation count must be calculated from its children in order to always keep the longest
				//implications to make it a short GenerationCount
				//if a child has a ChildUpdatedGenerationCount less than this.GenerationCount then
				//implication will mustn't change this.GenerationCount because it is possible that an other child
				//as a somehow longest GenerationCount
				int generationCountMax=0;
				if(this._children!=null)
				{
					foreach(DimensionSelectionItem dsi in this._children)
					{
						if(generationCountMax<dsi.GenerationCount)
							generationCountMax=dsi.GenerationCount;
					}
				}
				// With no children this gives 1.
				this.GenerationCount=generationCountMax+1;
			}
		}
      
		public int ParentCountToRoot()
		{
			int i=0; 
			DimensionSelectionItem dsi=this;
			while(dsi.Parent!=null)
			{
				dsi=dsi.Parent;
				i++;
			}
			return i;
		}
		#endregion

		#region " -- [Children CRUD] -------------------------------------------- "
		public int ChildCount
		{
			get
			{ 
				if(this._children==null)
					return 0;
				return this._children.Count;
			}
		}

		internal void AddChild(DimensionSelectionItem dsi)
		{	
			// -1 means append.
			this.InsertChild(dsi,-1);
		}

		internal void InsertChild(DimensionSelectionItem dsi,int n)
		{
			//init if
			if(this._children==null)
				this._children=new ChildArrayList();
			if(n==-1)
				this._children.Add(dsi);
			else
				this._children.Insert(n,dsi);
			//Calculate GenerationCount
			if(this.GenerationCount<dsi.GenerationCount+1)
				this.GenerationCount=dsi.GenerationCount+1;
			//If the item added as a selected descendant number of children then add 
			//that new number of selected descendants to child_count_selected
			this.ChildrenAndSelfSelectedCount+=dsi.ChildrenAndSelfSelectedCount;
		}

		public void MoveTo(int n)
		{
			//note : as item addition is permitted only if parent != null this is impossible to call 
			//this function with node==null until this node will not be unlinked from his parent
			if(this.Parent != null && n <= this.Parent.Children.Count)
			{
				int p = this.Parent.Children.IndexOf(this);
				// After removing the item at p, later indices shift down by one. For example,
				// moving from 1 to 4 inserts at 3, and n equal to the count moves the item last.
				if(n > p)
					n --;
				this.Parent.Children.RemoveAt(p);
				this.Parent.Children.Insert(n, this);
			}
		}

		internal void RemoveChild(DimensionSelectionItem dsi)
		{
			if(this._children!=null)
				this._children.Remove(dsi);
			// The counts are adjusted after unlinking. The CheckGenerationCount(-1) call always
			// forces a full recomputation from the remaining children.
			dsi.Parent=null;
			//Del from the selected item pie descendants number
			this.ChildrenAndSelfSelectedCount-=dsi.ChildrenAndSelfSelectedCount;
			//calculate GenerationCount
			this.CheckGenerationCount(-1);
		}



		public DimensionSelectionItem[] GetChilds()
		{
			if(this._children==null)
				return new DimensionSelectionItem[0];
			return (DimensionSelectionItem[])this._children.ToArray(typeof(DimensionSelectionItem));
		}
		#endregion


		public override string ToString()
		{
			int p=1;
			DimensionSelectionItem parent=this;
			while(parent.Parent!=null)
			{
				parent=parent.Parent;
				p++;
			}

			// Debug dump with four dots per depth level, then G = generation count and C =
			// selected count / child count.
			string thisObject=new string('.',p*4)+this.Member.Name+"(G:"+this._generationCount.ToString()+" C:"+this._childrenSelected.ToString()+"/"+this.ChildCount+")\n";
			if(this._children!=null)
				foreach(DimensionSelectionItem dsi in this._children)
					thisObject+=dsi.ToString();
			return thisObject;
		}
	}

	public class DsiPositionComparer: System.Collections.IComparer
	{
		/// <summary>
		/// Order DsiPosition
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		public int Compare(object x, object y)
		{
			DimensionSelectionItem dxp=(DimensionSelectionItem)x;
			DimensionSelectionItem dyp=(DimensionSelectionItem)y;
			if(dxp.Member.PositionInDimension==dyp.Member.PositionInDimension)
				return 0;
			else if(dxp.Member.PositionInDimension<dyp.Member.PositionInDimension)
				return -1;
			else
				return 1;
		}
	}
}
