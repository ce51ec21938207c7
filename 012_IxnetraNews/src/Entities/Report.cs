using System;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for Report.
    /// </summary>
    [Serializable()]
    public class Report: BaseStorageFileElement
    {
        /// <summary>
        /// Starts as Guid.Empty and stays that way until a child id is assigned.
        /// </summary>
        public Guid ChildId = System.Guid.Empty;
    }
}
