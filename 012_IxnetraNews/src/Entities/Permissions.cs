/*
 * A serializable set of user rights in which every flag defaults to true, plus the authenticated
 * user's name, which starts as null.
 */
using System;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for Permissions.
    /// </summary>
    [Serializable()]
    public class Permissions
    {
        public bool CanAdminister = true;
        public bool CanExploreFromHome = true;
        public bool CanWriteCommonReports = true;
        public bool CanReadCommonReports = true;
        public bool CanWritePersonalReports = true;
        public bool CanReadPersonalReports = true;
        public string AuthenticatedUser = null;
    }
}
