/*
 * A selection item that starts out selected, with its count of selected children plus itself set
 * to one.
 */
using System;
using System.Data.Common;

namespace Ixnetra.News.Olap.Helper
{
    [Serializable]
    public class NullDimensionSelectionItem : DimensionSelectionItem
    {
        public NullDimensionSelectionItem(DimensionSelection Dimension): base(Dimension)
        {
            setSelected(true);
            ChildrenAndSelfSelectedCount = 1;
        }

       
        
    }




}
