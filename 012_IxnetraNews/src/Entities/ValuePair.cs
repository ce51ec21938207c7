/*
 * A stored name and value pair. Value may be any object, but it must be serializable whenever the
 * pair is, for example inside a cube copy.
 */
using System;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for ValuePair.
    /// </summary>
    [Serializable()]
    public class ValuePair : BaseStorageElement
    {
        public ValuePair() { }
        public ValuePair(string name, object value){
            this.Name = name;
            this.Value = value;
        }

        public Object Value;
    }
}
