/*
 * A stored provider entry with a description, type, query generation type and connection template.
 */
using System;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    [Serializable()]
    public class OlapProvider: BaseStorageElement
    {
        public string Description;
        public string Type;
        public string QueryGenType;
        public string ConnectionTemplate;
    }
}
