/*
 * A stored OLAP server entry with its address, provider, credentials, cubes and permissions. The
 * constructor starts it with empty cube arrays and with InheritsPermissions and SelectAllCubes on.
 */
using System;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for OlapServer.
    /// </summary>
    [Serializable()]
    public class OlapServer: BaseStorageElement
    {
        public OlapServer() 
        {
            // Default is server member security administration.
            this.UsesMemberSecurity = false;
            // Uses empty arrays rather than null, so a new server's cubes can be iterated at once.
            // Permissions is still left null.
            OlapCube[] theCubes = new OlapCube[0];
            this.Cubes = theCubes;
            OlapCube[] explicitCubes = new OlapCube[0];
            this.ExplicitCubes = explicitCubes;
            this.InheritsPermissions = true;
            this.SelectAllCubes = true;
        }

        public string Description = "";
        public string Server;
        public string Provider;
        public string Username;
        public string Password;
        public bool UsesMemberSecurity;
        public OlapCube[] Cubes;
        public OlapCube[] ExplicitCubes;
        public ValuePair[] Permissions;
        public bool InheritsPermissions = true;
        public bool SelectAllCubes = true;
    }
}
