using System;

using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for ReportContent.
    /// </summary>
    /// <version name="1.0" date="27/11/2007">Inicial implementation.</version>
    [Serializable]
    [LargeEntity]
    public class ReportContent: BaseStorageElement
    {
        /// <summary>
        /// Every content item has the name "Content". Other code can tell items apart only by id
        /// and Parent.
        /// </summary>
        public ReportContent() { Name = "Content"; }
        public byte[] Blob;
    }
}
