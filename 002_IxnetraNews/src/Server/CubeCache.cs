/*
 * Keeps one table of FullCube objects, shared by all callers, so a cube can be stored, looked up
 * and dropped by the same key. The key is built from the server name and the cube name, and also
 * the connection string when the server uses member security. The table is a synchronized
 * Hashtable, and every static method works on it.
 */
using System;
using System.Collections;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Server
{
    class CubeCache
    {
        public static void RemoveCube(OlapCube cube, string ConnectionString)
        {
            string key = GetCubeKey(cube, ConnectionString);
            IdleCubes.Remove(key);
        }

        private static Hashtable IdleCubes = Hashtable.Synchronized(new Hashtable());
        
        public static void Clear()
        {
            IdleCubes.Clear();
        }

        public static FullCube GetCube(OlapCube cube, string ConnectionString)
        {
            string key = GetCubeKey(cube, ConnectionString);
            // A missing key gives null, not an exception.
            FullCube result = (FullCube)IdleCubes[key];
            return result;
        }

        public static void KeepCube(FullCube fCube, string ConnectionString)
        {
            string key = GetCubeKey(fCube.OlapCube,ConnectionString);
            if (IdleCubes.Contains(key))
                IdleCubes.Remove(key);
            IdleCubes[key] = fCube;
        }

        private static string GetCubeKey(OlapCube cube, string ConnectionString)
        {
            // For server "S" and cube "C", the key is "S\tC". With member security it becomes
            // "S\tC\t" plus the connection string, so each connection gets its own cube.
            string result = ((BaseStorageElement)cube.Server).Name + '\t' + ((BaseStorageElement)cube).Name;
            if (cube.Server.UsesMemberSecurity)
                result += '\t' + ConnectionString;
            return result;
        }
    }
}
