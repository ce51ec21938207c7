/*
 * A stored cube reference, named from its catalog and cube name and linked to the OlapServer it
 * belongs to, with permission pairs, properties and further string settings.
 */
using System;
using System.Collections.Specialized;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for OlapCube.
    /// </summary>
    [Serializable()]
    public class OlapCube: BaseStorageElement
    {
        public OlapCube() {}

        public OlapCube(string CatalogName, string CubeName)
        {
            this.Catalog = CatalogName;
            this.CubeName = CubeName;
            // Name becomes "Catalog/CubeName", so "Sales" and "Q1" give "Sales/Q1". The
            // parameterless constructor leaves Name null.
            this.Name = this.Catalog + "/" + this.CubeName;
        }

        /// <summary>
        /// Prefixes Name with the server's name, or with "&lt;&gt;" when no server is set: server
        /// "S1" with Name "Sales/Q1" gives "S1/Sales/Q1".
        /// </summary>
        public string GetFullId()
        {
            if (this.Server != null)
                return this.Server.Name + "/" + this.Name;
            else
                return "<>/" + this.Name;
        }			

        private OlapServer _server;
        public OlapServer Server
        {
            get { return this._server; }
            set { this._server = value; }
        }

        public string Catalog;
        public string CubeName;
        public string Attribute1;
        public string Attribute2;
        public ValuePair[] Permissions;
        public ListDictionary Properties;

        public string DrillThroughFixedMembers;
    }
}
