/*
 * Records editing steps on a cube as serializable objects that keep only dimension names, member
 * IDs, names and function trees. Go replays a step against whichever FullCube it is given by
 * looking those IDs up again in that cube. Delete and Rename change existing members.
 * NewCalculated, its NewGroup and NewCrossReference variants, and NewShadow each attach one child
 * under a parent member, add one to the dimension's TotalMembers and expose the new member through
 * a non-serialized field.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

namespace Ixnetra.News.Editor.FullCubeActions
{
	#region Full Cube Action
	/// <summary>
	/// this class represents an action to execute on a cube
	/// </summary>
	[Serializable]
	public abstract class FullCubeAction
	{
		public abstract void Go(FullCube cube);
	}
	#endregion

	#region Full Cube Action Delete
	[Serializable]
	public class Delete : FullCubeAction
	{
		private string _memberList;
		private string _dimension;

		/// <summary>
		/// Only the IDs are kept. Each ID is prefixed with a tab, so members with IDs A and B are
		/// stored as tab A tab B.
		/// </summary>
		public Delete(ArrayList members, Dimension dimension)
		{
			_memberList = "";

			foreach(Member m in members)
			{
				_memberList+="\t"+m.ID;
			}

			_dimension = dimension.Name;
		}

		public override void Go(FullCube cube)
		{
			Dimension dim = cube.GetDimension(_dimension);
			// Splitting on the tab recovers the IDs, and each one is resolved in the dimension of
			// the cube passed to Go before it is removed.
			string[] members = _memberList.Split('\t');
			foreach(string m in members)
			{
				dim.RemoveMember(dim.GetMemberByID(m));
			}
		}
	}
	#endregion

	#region Full Cube Action New Calculated
	[Serializable]
	public class NewCalculated : FullCubeAction
	{
		private string _parentMember;
		protected string _dimension;
		protected string _newName;
		protected string _memberId;
		protected bool _CanExpand;
		protected bool _IsGroup;
        protected bool _IsCrossReference=false;
		protected Ixnetra.News.Olap.Helper.Functions.Function _functionRoot;
		/// <summary>
		/// Set by Go to the member it inserted. It stays null when the parent ID is not found, and
		/// as a NonSerialized field it is not carried with a serialized action.
		/// </summary>
		[NonSerialized] public CalculatedMember CreatedMember=null;

		public NewCalculated(Member parentMember, Dimension dimension,  string memberId, string newName, Function functionRoot): this(parentMember, dimension, memberId, newName, functionRoot, false, false) {}
		public NewCalculated(Member parentMember, Dimension dimension,  string memberId, string newName, Function functionRoot, bool canExpand, bool isGroup)
		{
			_dimension = dimension.Name;
			_parentMember = parentMember.ID;
			_newName = newName;
			_functionRoot = functionRoot;
			_memberId = memberId;
			_CanExpand = canExpand;
			_IsGroup = isGroup;
		}		

		public override void Go(FullCube cube)
		{
			Dimension dim = cube.GetDimension(_dimension);
			Go(dim);
		}

		protected void Go(Dimension d)
		{
			Member parentMember = d.GetMemberByID(_parentMember);
			if (parentMember == null)
				return;

			CalculatedMember newMember = new CalculatedMember(_memberId);
			newMember.Name = _newName;
			newMember.CanExpand = _CanExpand;
			newMember.IsGroup = _IsGroup;
            newMember.IsCrossReference=_IsCrossReference;
            
			// With no function supplied, an Identity over a NullElement is built and stored back
			// in the field, so replaying this same action again reuses that tree.
			if (_functionRoot == null)
			{
				_functionRoot = new Identity();
				_functionRoot.AddArgument(new NullElement());
			}
			newMember.RootFunction = _functionRoot;
			if (parentMember.Children == null)
				parentMember.Children = new ArrayList();
			parentMember.Children.Add(newMember);
			newMember.Parent = parentMember;
			d.TotalMembers++;
			// Rebinding happens after the member is linked under its parent and uses the
			// dimension's own cube, so the MemberRefs resolve against the cube that now holds it.
			RebindFunction(newMember.RootFunction, d.Cube);
			CreatedMember = newMember;
		}

		/// <summary>
		/// Walks the arguments depth first. Nested Functions recurse, each MemberRef is rebound and
		/// then has its Bounds walked by RecBind, and other argument kinds are left untouched.
		/// </summary>
		public static void RebindFunction(Function fn, FullCube cube)
		{
			foreach (object o in fn.Arguments)
			{
				if (o is Function)
					RebindFunction((Function)o, cube);
				else if (o is MemberRef)
				{
					((MemberRef)o).Rebind(cube);
                    RecBind(((MemberRef)o).Bounds,cube);
				}
			}
		}

	     /// <summary>
	     /// Unlike RebindFunction, this rebinds a MemberRef only after its own Bounds have been
	     /// handled, and it skips context elements that are not MemberRefs.
	     /// </summary>
	     private static void RecBind(DimensionContext dc,FullCube cube){
	        foreach(Element e in dc)
	        {
	            if (e is MemberRef)
	            {
	                RecBind(((MemberRef)e).Bounds,cube);
	                ((MemberRef)e).Rebind(cube);
	            }
	        }
	    }
	}
	#endregion
	
	#region Full Cube Action New Cross Reference
	[Serializable]
	public class NewCrossReference : NewCalculated
	{
		/// <summary>
		/// The base receives an empty ID and a null function, and both are replaced below, so Go
		/// never falls back to the Identity tree. With parent ID P and reference name Sales, the
		/// candidate passed to GenerateNewId is P.[Sales].
		/// </summary>
		public NewCrossReference(Member parentMember, Dimension dimension, Member referenceMember, Dimension referenceDimension) : base(parentMember, dimension, "", referenceMember.Name, null)
		{
		    // build a unique id for the new calculatedMember
            _memberId=dimension.GenerateNewId(parentMember.ID+".["+referenceMember.Name+"]");
            
            // call function
            _functionRoot=new Bound();
            
            // add 1st argument : dimension's members
            _functionRoot.AddArgument(new MemberRef(parentMember, dimension.Name));
            
            // add 2nd argument : reference dimension's member
            if(referenceMember is ShadowMember)
                referenceMember = referenceDimension.GetMemberByID(((ShadowMember)referenceMember).DereferencedID);
		    _functionRoot.AddArgument(new MemberRef(referenceMember,referenceDimension.Name));
            
            // other props
            _IsCrossReference=true;
		}
	}
	#endregion

	#region Full Cube Action New Group
	[Serializable]
	public class NewGroup : NewCalculated
	{
		public NewGroup(Member parentMember, Dimension dimension, string memberId, string newName, Function functionRoot) : base(parentMember, dimension, memberId, newName, functionRoot){}

		public override void Go(FullCube cube)
		{
			Dimension dim = cube.GetDimension(_dimension);
			// The group flags are forced at replay time, overriding the false values stored by the
			// constructor chain.
			_CanExpand = true;
			_IsGroup = true;
			Go(dim);
		}
	}
	#endregion	

	#region Full Cube Action New Shadow
	[Serializable]
	public class NewShadow : FullCubeAction
	{
		private string _parentMember;
		private string _dimension;
		private string _memberShadowedId;
		[NonSerialized] public ShadowMember CreatedMember=null;

		public NewShadow(Member parentMember, Dimension dimension, Member memberShadowed)
		{
			_dimension = dimension.Name;
			_parentMember = parentMember.ID;
			_memberShadowedId = memberShadowed.ID;
		}

		public override void Go(FullCube cube)
		{
			Dimension d = cube.GetDimension(_dimension);
			Member parentMember = d.GetMemberByID(_parentMember);
			if (parentMember == null)
				return;
			// The shadowed member is looked up in the parent's dimension. If either lookup fails,
			// nothing is created and CreatedMember stays null.
			Member memberShadowed = d.GetMemberByID(_memberShadowedId);
			if (memberShadowed == null)
				return;

			string memberId = d.GenerateNewId(_memberShadowedId);
			ShadowMember newMember = new ShadowMember(memberShadowed, memberId);
			if (parentMember.Children == null)
				parentMember.Children = new ArrayList();
			parentMember.Children.Add(newMember);
			newMember.Parent = parentMember;
			d.TotalMembers++;
			CreatedMember = newMember;
		}
	}
	#endregion

	#region Full Cube Action Rename
	[Serializable]
	public class Rename : FullCubeAction
	{
		private string _member;
		private string _dimension;
		private string _newName;

		public Rename(Member member, Dimension dimension, string newName)
		{
			_dimension = dimension.Name;
			_member = member.ID;
			_newName = newName;
		}

		public override void Go(FullCube cube)
		{
			Dimension dim = cube.GetDimension(_dimension);
			Member memb = dim.GetMemberByID(_member);
			// SaveFullId runs while the member still has its old name.
			memb.SaveFullId();
			memb.Name = _newName;
		}
	}
	#endregion
}
