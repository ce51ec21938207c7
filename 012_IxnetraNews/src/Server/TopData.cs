using System;

namespace Ixnetra.News.Server
{
    /// <summary>
    /// Summary description for TopData.
    /// </summary>
    [Serializable()]
    public class TopData
    {
        /// <summary>
        /// The field initializer of 1 is always replaced by AccessedQuantity here.
        /// </summary>
        public TopData(Guid id, int AccessedQuantity) {
            ReportID = id;
            Accessed = AccessedQuantity;
        }
        /// <summary>
        /// A report seen for the first time counts one access.
        /// </summary>
        public TopData(Guid id) : this (id, 1) { }
        public Guid ReportID;
        /// <summary>Quantity of time that the report was requested</summary>
        public int Accessed = 1;

    }
}
