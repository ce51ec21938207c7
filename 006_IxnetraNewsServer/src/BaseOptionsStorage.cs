/*
 * Keeps named option values as ValuePair records inside the folder tree of BaseStorage, with one
 * record per folder and name. Each method resolves the path with folder creation turned on, so
 * reading or removing an option also creates any missing folders. The record is then looked up by
 * its parent folder id and its name.
 */
namespace Ixnetra.News.Server {
    using System;
    using Ixnetra.News.Entities;
    using Ixnetra.News.Server.Persistance;

    internal class BaseOptionsStorage : BaseStorage {

        internal BaseOptionsStorage(int storageType, bool relativeToUser) : base(storageType, relativeToUser) {
        }

        internal ValuePair baseGetOption(string path, string name) {
            Folder toStore = null;
            toStore = this.baseGetFolder(path, true);
            ITable OptionTable = GlobalTable.Table(typeof(ValuePair));
            return (ValuePair)OptionTable.Get(toStore.id, name);
        }
        internal void baseSetOption(string path, string name, object value) {
            ITable OptionTable = GlobalTable.Table(typeof(ValuePair));
            Folder toStore = this.baseGetFolder(path, true);
            // Setting works as an upsert: a new record gets a fresh Guid and the folder as its
            // parent, while an existing record only has its value replaced.
            ValuePair op = (ValuePair)OptionTable.Get(toStore.id, name);
            if (op == null) {
                op = new ValuePair();
                op.Parent = toStore.id;
                op.id = System.Guid.NewGuid();
                op.Name = name;
                op.Value = value;
            } else {
                op.Value = value;
            }
            OptionTable.Set(op);
        }
        internal void baseRemoveOption(string path, string name) {
            Folder toStore = null;
            toStore = this.baseGetFolder(path, true);

            ITable OptionTable = GlobalTable.Table(typeof(ValuePair));
            ValuePair op = (ValuePair)OptionTable.Get(toStore.id, name);
            // Removing an option that does not exist does nothing.
            if (op != null) {
                OptionTable.Delete(op.id);
            }
        }
    }
}
