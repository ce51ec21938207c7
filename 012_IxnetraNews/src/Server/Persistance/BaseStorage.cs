using System;

namespace Ixnetra.News.Server.Persistance
{
    /// <summary>
    /// Every stored item derives from this base, so these fields go into each item's serialized
    /// form.
    /// </summary>
    [Serializable()]
    public class BaseStorageElement
    {
        public string Name;
        public Guid Parent;
        /// <summary>
        /// Each instance gets a fresh Guid when created; deserializing restores the stored id
        /// instead.
        /// </summary>
        public Guid id = Guid.NewGuid();
        /// <summary>
        /// New objects start marked as new; BaseManager reads and sets this flag.
        /// </summary>
        internal bool isNew = true;
        public BaseStorageElement(){}
    }
}

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for BaseStorageElement.
    /// </summary>
#if ENTITIES_BASESTORAGEELEMENT // twin of Server.Persistance.BaseStorageElement (the fuller copy, built): both visible made the name ambiguous
    [Serializable()]
    public class BaseStorageElement: Server.Persistance.BaseStorageElement
    {
        public BaseStorageElement(){}
    }
#endif

    /// <summary>
    /// Summary description for BaseStorageFileElement.
    /// </summary>
    [Serializable()]
    public class BaseStorageFileElement: Server.Persistance.BaseStorageElement
    {
        public string Description;
        public DateTime Modified = DateTime.Now;
        public DateTime Created = DateTime.Now;
        public string UserCreated;
        public string UserModified;
        public bool InheritsPermissions = true;
        public ValuePair[] Permissions;
    }
}
