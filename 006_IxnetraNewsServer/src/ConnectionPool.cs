using System;
using System.Collections;
using Ixnetra.News.Olap;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Server
{ 
	/// <summary>
	/// Manages physical connection to the OLAP server
	/// </summary>
	internal class ConnectionPool
	{

		/// <summary>
		/// Forgets all the idle pooled connections
		/// </summary>
		static public void Clear()
		{
			IdleConnections.Clear();			
		}

		/// <summary>
		/// The connection type is part of the key, so different connection kinds with the same
		/// string never share a pooled connection.
		/// </summary>
		static private string GetKey(IDbConnection Conn, string ConnectionString )
		{

			//The ConnectionString is not a safe way to identify a unique session
			//because the CurrentUser is not in the connection string
			//but just in the Session of the forthcomming command
			//so this complicates the things a bit at the moment we want to re-use our
			//physical pooled connections
			//therefore we combine Conn.ToString() type which gives us
			//which type of Pooled Connection is it, together with ConnectionString

			return string.Concat(Conn.GetType().ToString(), '\t', ConnectionString);

		}


		static private IDictionary IdleConnections = Hashtable.Synchronized(new Hashtable());

		static private UserCredentials UserCredentials=new UserCredentials();


        static public void OpenConnection(ref IDbConnection Conn, Credential c, OlapCube cube)
        {

            // An idle entry is taken only when it is still open; a closed one is dropped and the
            // caller's own connection is opened.
            IDbConnection PooledConn;
            lock (IdleConnections.SyncRoot)
            {
                PooledConn = (IDbConnection)IdleConnections[GetKey(Conn, Conn.ConnectionString)];
                if (PooledConn != null)
                    IdleConnections.Remove(GetKey(Conn, Conn.ConnectionString));
            }

            //If the object is not connected, then destroy

            if ((PooledConn != null) && (PooledConn.State != System.Data.ConnectionState.Open))
            {
                PooledConn = null;
            }

            if (PooledConn == null)
            {
                PooledConn = Conn;
                try
                {

                    PooledConn.Open();

                }
                catch (Exception ex)
                {

                        // On a credential failure the stored credential is reset, unless it is
                        // absent or unnamed, so the next attempt does not reuse the rejected one.
                        if (ex is Ixnetra.News.Entities.CredentialException)
                        {

                            
                            if (c!=null)
                                if (c.Name != "")
                                    UserCredentials.ResetCredential(c);

                            throw new Ixnetra.News.Entities.CredentialException("ERR_COULD_NOT_CONNECT", cube, ex.Message);
                        }

                        // A missing database is recognised only by these texts in the message, and
                        // is rethrown with the localised resource text.
                        if (ex.Message.IndexOf("Database")!=-1 && ex.Message.IndexOf("does not exists")!=-1)
                        {
                            throw new Exception(Ixnetra.News.Resources.Tx.Get("ERR_DB_DOES_NOT_EXISTS"), ex);
                        }
                        

                        throw ex;

                    }
                   

            }
                


            Conn = PooledConn;
 

        }

        /// <summary>
        /// Only open connections are parked for reuse, keyed by the string the caller asked with
        /// rather than the connection's own.
        /// </summary>
        static public void CloseConnection(IDbConnection Conn, string AskedConnectionString)
        {

            // Parking replaces any connection already idle under the same key, so at most one
            // connection per key is kept.
            if ((AskedConnectionString!=null && Conn!=null) && Conn.State==System.Data.ConnectionState.Open)
                IdleConnections[GetKey(Conn, AskedConnectionString)] = Conn;									
		}


	}

}
