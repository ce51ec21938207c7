/*
 * Renames one calculated member of a cube dimension and replaces its formula, as a serializable
 * action applied to a FullCube. It keeps only the dimension name, member ID, new name and function
 * tree, so it can run against any cube whose names match. Go finds the dimension, then the member,
 * updates it, binds the formula to that dimension's cube and leaves the member in UpdatedMember.
 */
using System;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

namespace Ixnetra.News.Editor.FullCubeActions
{
    [Serializable]
    public class UpdateCalculated : FullCubeAction
    {
        string _dimension;
        string _newName;
        string _memberId;
        Function _functionRoot;
        [NonSerialized]
        public CalculatedMember UpdatedMember = null;

        public UpdateCalculated(Member member, Dimension dimension, string newName, Function newFunctionRoot)
        {
            _dimension = dimension.Name;
            _newName = newName;
            _functionRoot = newFunctionRoot;
            _memberId = member.ID;
        }

        public override void Go(FullCube cube)
        {
            Dimension d;
            d = cube.GetDimension(_dimension);
            Go(d, false);
        }

        protected void Go(Dimension d, bool IsGroup)
        {
            CalculatedMember cMemberToUpdate;
            cMemberToUpdate = (CalculatedMember)d.GetMemberByID(_memberId);

            // When no member has the stored ID, nothing changes and UpdatedMember keeps its
            // earlier value.
            if (cMemberToUpdate == null) return;

            //We update information
            cMemberToUpdate.Name = _newName;

            if (_functionRoot == null)
            {
                // A missing formula becomes an Identity over a NullElement, stored back in the
                // field so later runs reuse it.
                _functionRoot = new Identity();
                _functionRoot.AddArgument(new NullElement());
            }
            cMemberToUpdate.RootFunction = _functionRoot;

            //Bind function to new cube
            NewCalculated.RebindFunction(cMemberToUpdate.RootFunction, d.Cube);

            UpdatedMember = cMemberToUpdate;
        }
    }

}
