/*
 * Keeps menu items under string names and finds an item's name by scanning the entries in order.
 */
using System.Windows.Forms;
using System.Collections.Specialized;

namespace Ixnetra.News.Editor
{
    public class NameObjectCollection : NameObjectCollectionBase
    {
        public void Add(string Name,MenuItem i)
        {
            BaseAdd(Name,i);
        }

        public MenuItem[] GetAllValues()
        {
            return (MenuItem[])BaseGetAllValues(typeof(MenuItem));
        }

        public string GetValueName(MenuItem sender)
        {
            // Compares by reference: an item added under several names yields the first one, and
            // an item that was never added yields null.
            for (int x=0;x<this.Count;x++)
                if (this.BaseGet(x)==sender)
                    return this.BaseGetKey(x);
            return null;
        }
    }
}
