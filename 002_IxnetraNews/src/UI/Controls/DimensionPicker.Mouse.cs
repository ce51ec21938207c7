using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.UI.Controls
{
    public partial class DimensionPicker
    {
        /// <summary>
        /// Starts a selection sweep on the row under the mouse: the row takes the opposite of its
        /// state (in single select mode it is always selected), and tree_MouseMove gives the same
        /// state to the rows the mouse passes until tree_MouseUp. Clicks on the expander never
        /// get here, the tree keeps them.
        /// </summary>
        private void tree_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left || tree.IsEditing)
            {
                return;
            }
            int index = tree.IndexFromPoint(e.X, e.Y);
            if (index < 0 || index >= tree.Items.Count)
            {
                return;
            }
            if (tree.GetMemberByIndex(index).MemberType == MemberType.Cross)
            {
                return;
            }
            ResetBackupState();
            _mouseDown = true;
            StartPoint = new Point(e.X, e.Y);
            StartActionNode = index;
            StartSetState = _multipleSelect ? !GetSelected(index) : true;
            SetSelected(index, StartSetState);
        }
    }
}
