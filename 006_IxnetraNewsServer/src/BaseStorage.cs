/*
 * Maps slash-separated paths onto a tree of Folder records kept in the global Folder table. Each
 * storage type has a root folder with a fixed Guid derived from the type number, and that root is
 * created on first use. When the storage is relative to the user, every path is placed under a
 * folder named after the current user. baseGetFolder does the core walk, and the other lookups and
 * the option storage build on it.
 */
namespace Ixnetra.News.Server {
    using System;
    using Ixnetra.News.Server.Persistance;
    using Ixnetra.News.Entities;

    internal class BaseStorage : BaseManager {
        internal int _storageType = 0;
        bool _relativeToUser = true;
        /// <summary>
        /// Separators in the user name become dots so the whole name stays one path segment, e.g.
        /// DOMAIN\alice gives /DOMAIN.alice.
        /// </summary>
        internal string _basepath {
            get {
                if (_relativeToUser) {
                    return "/"+Environment.CurrentUser.Replace("\\",".").Replace("/",".");
                }
                return "";
            }
        }

        internal BaseStorage(int storageType, bool relativeToUser) {
            _storageType = storageType;
            _relativeToUser = relativeToUser;
        }
        internal Folder baseGetParentFolder(string childPath) {
            if (!childPath.StartsWith("/") && !childPath.StartsWith("\\")) {
                childPath = "/" + childPath;
            }
            // Cuts at the last separator: /a/b gives /a, and /a gives an empty string, which
            // baseGetFolder turns into the root; the parent is looked up without being created.
            string folder = childPath.Substring(0, childPath.LastIndexOfAny(new[]{'\\','/'}));
            return baseGetFolder(folder, false);
        }
        internal Folder baseGetFolder(string path) {
            return baseGetFolder(path, false);
        }
        internal Folder baseGetFolder(Guid guid) {
            ITable folderTable = GlobalTable.Table(typeof(Folder));
            return (Folder)folderTable.Get(guid);
        }
        internal Folder baseGetFolder(string path, bool createOnFail) {
            ITable folderTable = GlobalTable.Table(typeof(Folder));
            // The type is appended as the last hex digits, so 3 gives ...0003; a type of 10 or
            // more fills more digits of the same 12-digit last group.
            Guid storageGuid = new Guid(String.Format("00000000-0000-0000-0000-{0}", _storageType.ToString().PadLeft(12, '0')));
            // Normalises to one leading slash and no trailing slash before adding the base path,
            // so both a/b/ and \a\b become /a/b.
            path = path.Replace("\\", "/");
            if (path.EndsWith("/")) {
                path = path.Substring(0, path.Length - 1);
            }
            if (!path.StartsWith("/")) {
                path = "/" + path;
            }
            path = _basepath + path;

            Folder f = (Folder)folderTable.Get(storageGuid);
            if (f == null) {
                f = new Folder();
                f.id = storageGuid;
                f.Name = _storageType.ToString();
                f.UserModified = Environment.CurrentUser;
                f.UserCreated = Environment.CurrentUser;
                folderTable.Set(f);
            }
            // Only reached when the base path is empty; with a user base path, / becomes /user/
            // and is trimmed below.
            if (path == "/") {
                return f;
            }
            if (path.EndsWith("/")) {
                path = path.Substring(0, path.Length - 1);
            }
            // The leading slash makes the first element empty, so the walk starts at index 1:
            // /alice/news gives alice, then news, each looked up by parent id and name.
            string[] str = path.Split('/');
            Guid currentId = storageGuid;
            Folder toReturn = null;

            for (int r = 1; r < str.Length; r++) {
                toReturn = (Folder)folderTable.Get(currentId, str[r]);
                if (toReturn == null) {
                    // The user folder is created even without createOnFail when it is the whole
                    // path; any other missing segment throws unless createOnFail is set.
                    if (createOnFail || path == _basepath) {
                        toReturn = new Folder();
                        toReturn.Parent = currentId;
                        toReturn.Name = str[r];
                        if (!createOnFail)
                            toReturn.Name = _basepath.Substring(1, _basepath.Length - 1);
                        toReturn.UserModified = Environment.CurrentUser;
                        toReturn.UserCreated = Environment.CurrentUser;
                        folderTable.Set(toReturn);
                    } else {
                        throw new System.IO.FileNotFoundException(Ixnetra.News.Resources.Tx.Get("ERR_FOLDER_NOT_FOUND"));
                    }
                }
                currentId = toReturn.id;

            }
            if (toReturn == null) {
                throw new System.IO.FileNotFoundException(Ixnetra.News.Resources.Tx.Get("ERR_FOLDER_NOT_FOUND"));
            }
            return toReturn;
        }
        internal Folder[] baseGetFolders(Folder f) {
            ITable folderTable = GlobalTable.Table(typeof(Folder));
            // Lists only the direct child folders, by parent id.
            return (Folder[])folderTable.List(f.id, typeof(Folder));
        }
        internal Folder[] baseGetFolders(string path) {
            Folder f = baseGetFolder(path);
            return baseGetFolders(f);
        }
    }
}
