using System;
using System.Collections;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Olap.Helper
{
	public class FullCubeMerger
	{
		/// <summary>
		/// Merges addedCube into baseCube in place and takes dimensions and members from addedCube.
		/// newCubeMask is the bit that marks what came from addedCube; the first base cube has mask
		/// 1.
		/// </summary>
		public static void FullCubeMerge(FullCube baseCube, FullCube addedCube, int newCubeMask)
		{
			//The merge is made in three steps : 
			//1) Create Cube dimension if it doesn't exist in baseCube.
			Dimension baseCubeDimension = null;		
			foreach(Dimension d in baseCube.Dimensions)
			{
				if(d.DimensionType == DimensionTypeEnum.CUBE)
				{
					baseCubeDimension = d;
					break;
				}
			}

			// The cube dimension is built only on the first merge. Its root has mask 0, so it is
			// shared by all cubes.
			if(baseCubeDimension == null)
			{
				baseCubeDimension = new Dimension(baseCube);
				baseCubeDimension.DimensionType = DimensionTypeEnum.CUBE;
				baseCubeDimension.Name = Tx.Get("LBL_CUBES_DIMENSION");
			

				baseCubeDimension.MergeMask = 0;
			
				Member cMember = new Member();
				cMember.MergeMask = 0;
				cMember.MemberType = MemberType.Standard;		
				cMember.Name = "All " + baseCubeDimension.Name;
				cMember.ID = "[" + baseCubeDimension.Name +"].[All " + baseCubeDimension.Name + "]";
				cMember.Children = new ArrayList();
				baseCubeDimension.Root = cMember;
				baseCubeDimension.TotalMembers++;
				baseCubeDimension.DefaultMember = cMember;

				// The dimension is added before OlapCube is read, and a null OlapCube would throw
				// after the add.
				baseCube.Dimensions.Add(baseCubeDimension);

				Member firstCube = new Member();
				firstCube.MergeMask = 1;
				firstCube.MemberType = MemberType.Standard;
				firstCube.Name = baseCube.OlapCube.CubeName;
			
				firstCube.ID = GetCubeId(baseCube.OlapCube);
				firstCube.Parent = baseCubeDimension.Root;
				baseCubeDimension.Root.Children.Add(firstCube);
				baseCubeDimension.TotalMembers++;
			}

			//2) Create a Cube dimension's mbr for addedCube.
			Member otherCube = new Member();
			otherCube.MergeMask = newCubeMask;
			otherCube.MemberType = MemberType.Standard;
			otherCube.Name = addedCube.OlapCube.CubeName;
			otherCube.ID = GetCubeId(addedCube.OlapCube);
			otherCube.Parent = baseCubeDimension.Root;
			baseCubeDimension.Root.Children.Add(otherCube);
			baseCubeDimension.TotalMembers++;
			//3) Merge each dimension
			foreach(Dimension addedCubeDim in addedCube.Dimensions)
			{
				Dimension baseCubeDim = baseCube.GetDimension(addedCubeDim.Name);
				//If dimension don't exist in baseCube, just add it to baseCube
				if(baseCubeDim == null)
				{
					baseCube.Dimensions.Add(addedCubeDim);
					addedCubeDim.Cube = baseCube;
					// The whole dimension belongs only to the added cube, so its masks are
					// overwritten instead of OR'ed.
					SetMask(addedCubeDim.Root,newCubeMask,true,true);
					if (addedCubeDim.DefaultMember != null)
						SetMask(addedCubeDim.DefaultMember,newCubeMask,false,true);
					SetDimensionMask(addedCubeDim, newCubeMask, true);
					continue;
				}
				else
					SetDimensionMask(baseCubeDim, newCubeMask, false);

				//Dimensions have the same name
				//roots are different
				if(baseCubeDim.Root.ID.CompareTo(addedCubeDim.Root.ID) != 0)
				{
					// Two different ordinary roots cannot be merged, so a memory root is put above
					// both of them. A memory root already in place just takes the new root as
					// another child, or merges it into a child with the same ID.
					if(baseCubeDim.Root.MemberType != MemberType.MemoryRoot)
					{
						//We have to add a "virtual"(Memory) root member as we can't merge two differents
						//root normal members(members selected of all members such as All, All(all) 
						Member memoryRoot=new Member();
						memoryRoot.MergeMask=0;
						memoryRoot.MemberType=MemberType.MemoryRoot;
						memoryRoot.Name=addedCubeDim.Name;
						memoryRoot.ID="[" + addedCubeDim.Name + "]";
						Member oldRoot = baseCubeDim.Root;
						baseCubeDim.Root = memoryRoot;
						if(memoryRoot.Children==null)
							memoryRoot.Children=new ArrayList();
						memoryRoot.Children.Add(oldRoot);
						oldRoot.Parent=memoryRoot;
						// Adds one for the memory root itself. MoveMember then adds the size of
						// the moved subtree.
						baseCubeDim.TotalMembers++;
						baseCubeDim.TotalMembers+=MoveMember(memoryRoot,addedCubeDim.Root,newCubeMask);
					}
					else
						baseCubeDim.TotalMembers+=ApplyMemberOnExistent(baseCubeDim.Root,addedCubeDim.Root,newCubeMask);
				}
				else
					//Dimensions can be merged "directly"
					baseCubeDim.TotalMembers+=MirrorMember(baseCubeDim.Root,addedCubeDim.Root,newCubeMask);
			}

			// The merged cube no longer stands for a single OLAP cube.
			baseCube.OlapCube=null;
		}


		private static void UpdateRootFormula(CalculatedMember m)
		{			
			Ixnetra.News.Olap.Helper.Functions.Sum f = new Ixnetra.News.Olap.Helper.Functions.Sum();			
			string cubeDim = Tx.Get("LBL_CUBES_DIMENSION");
			foreach(Member child in m.Children)
			{
				MemberRef mr = new MemberRef(child, cubeDim);
				f.AddArgument(mr);
			}
			m.RootFunction = f;
		}

		/// <summary>
		/// This function merge NewMember with Existent
		/// Note : Both and NewMember are supposed to have the same MemberID
		/// </summary>
		/// <param name="Existent">MUST have an ID</param>
		/// <param name="NewMember"></param>
		/// <param name="newCubeMask"></param>
		/// <returns></returns>

		private static int MirrorMember(Member Existent, Member NewMember,int newCubeMask)
		{
			int total=0;
			SetMask(Existent,newCubeMask, false, false);
			if(NewMember.Children!=null) 
			{
				foreach(Member newChild in NewMember.Children) 
				{
					total += ApplyMemberOnExistent(Existent, newChild, newCubeMask);
				}
			}	
			return total;
		}
		public static string GetCubeId(OlapCube cube)
		{
			// Includes the server, so cubes with the same name on different servers get distinct
			// IDs.
			return "[All Cubes].["+cube.Server.Server+"].["+cube.Name+"]";
		}
		/// <summary>
		/// This function give Existent new child or set the newChild on it if ExistentChild has already
		/// a child with the same name
		/// </summary>
		/// <param name="Existent"></param>
		/// <param name="newChild"></param>
		/// <param name="newCubeMask"></param>
		/// <returns></returns>
		private static int ApplyMemberOnExistent(Member Existent, Member newChild,int newCubeMask)
		{
			int total=0;
			bool isMirrored=false;
			if(Existent.Children!=null) 
			{
				

				foreach(Member existentChild in Existent.Children) 
				{
					//Check weither there is already an existent child corresponding to newChild
					if(newChild.ID.CompareTo(existentChild.ID) == 0)
					{
						total += MirrorMember(existentChild,newChild,newCubeMask);
						isMirrored=true;
						break;
					}
				}
			}
			//if corresponding child is not found then add newChild to Existent's children
			if(!isMirrored)
				total += MoveMember(Existent,newChild,newCubeMask);
			return total;
		}
		/// <summary>
		/// Add NewMember to ExistentParent's children and set the newCubeMask on it and all its descendants
		/// </summary>
		/// <param name="ExistentParent"></param>
		/// <param name="NewMember"></param>
		/// <param name="newCubeMask"></param>
		/// <returns></returns>
		private static int MoveMember(Member ExistentParent, Member NewMember,int newCubeMask)
		{
			NewMember.Parent=ExistentParent;
			if(ExistentParent.Children==null)
				ExistentParent.Children=new ArrayList();
			ExistentParent.Children.Add(NewMember);
			return SetMask(NewMember,newCubeMask,true,true);
		}

		/// <summary>
		/// Returns the number of members visited: 1 if not recursive, otherwise the subtree size.
		/// When overwriteMask is false the bit is OR'ed in, keeping the bits of other cubes.
		/// </summary>
		private static int SetMask(Member NewMember,int newCubeMask,bool recursive,bool overwriteMask)
		{
			int childCount=1;
			if(overwriteMask)
				NewMember.MergeMask=newCubeMask;
			else
				NewMember.MergeMask |= newCubeMask;

			if(recursive && NewMember.Children != null) 
			{
				foreach(Member child in NewMember.Children) 
				{
					childCount+=SetMask(child,newCubeMask,true,overwriteMask);
				}
			}
			return childCount;
		}

		private static void SetDimensionMask(Dimension dim, int newCubeMask, bool overwriteMask)
		{
			if (overwriteMask)
				dim.MergeMask = newCubeMask;
			else
				dim.MergeMask |= newCubeMask;
		}
	
	}
}
