using System.Collections;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;


namespace Ixnetra.News.Server
{
	/// <summary>
	/// Manages a memory hash of all the processed cube structures
	/// To help speeding up the system when the cube structure is requested again and again.
	/// </summary>
	internal class CubeCache
	{
		
		static private IDictionary IdleCubes = Hashtable.Synchronized( new Hashtable());


		static public void RemoveCube(OlapCube cube, string ConnectionString)
		{

			string key=GetCubeKey(cube, ConnectionString);
			IdleCubes.Remove(key);

		}


        
        static public void Clear()
        {
            IdleCubes.Clear();

        }
        

        static public FullCube GetCube(OlapCube cube, string ConnectionString)
        {

             string key=GetCubeKey(cube, ConnectionString);

             // Returns null when nothing is cached under the key.
             FullCube fCube=(FullCube) IdleCubes[key];
             return fCube;

        }

        static public void KeepCube(FullCube fCube, string ConnectionString)
        {
            string key=GetCubeKey(fCube.OlapCube, ConnectionString);

            IdleCubes[key]=fCube;
        }

        	
		static private string GetCubeKey(OlapCube cube, string ConnectionString)
		{
            // Without member security a cube structure is shared by all connection strings; with
            // it the connection string is part of the key, so each connection string gets its own
            // copy.
            string key = cube.Server.Name + '\t' + cube.Name;
            
            if (cube.Server.UsesMemberSecurity)
                key = key + '\t' + ConnectionString;

            return key;
		}
		

	}

}
