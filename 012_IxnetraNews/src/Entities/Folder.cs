/*
 * A stored file element whose Content array can hold objects of any type.
 */
using System;

namespace Ixnetra.News.Entities
{
    [Serializable()]
    public class Folder: BaseStorageFileElement
    {
        public object[] Content;
    }
}
