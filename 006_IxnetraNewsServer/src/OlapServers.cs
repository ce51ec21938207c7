/*
 * Manages stored OLAP server definitions under "/OlapServers" and queries live servers for
 * catalogs, cubes and named sets through OLE DB schema rowsets. Each query method resolves the
 * server's provider, creates that provider's connection type, builds a connection string through
 * OlapProviders, opens it via ConnectionPool and closes it in a finally block. GetServers merges
 * stored definitions with live cube lists, filtering them by SelectAllCubes and ExplicitCubes
 * through GetRealCubes and attaching drill-through and write flags. UpdateServer saves before
 * listing cubes because admin connection strings read the stored server record by id.
 */
using System;
using System.Data;
using System.Collections.Specialized;
using Ixnetra.News.Entities;

using Ixnetra.News.Olap;
using Ixnetra.News.Server.Persistance;
using IDbConnection = Ixnetra.News.Olap.IDbConnection;


namespace Ixnetra.News.Server
{
	public class OlapServers
	{
		/// <summary>
		/// Static storage handle shared by all instances for resolving the servers folder.
		/// </summary>
		internal static BaseStorage Base = new BaseStorage(3, false);
		/// <summary>
		/// Shared provider registry; its instance methods are reached through this field, while
		/// static members such as GetConnection and BuildConnectionString resolve to the type of
		/// the same name.
		/// </summary>
		static OlapProviders OlapProviders = new OlapProviders();

		/// <summary>
		/// The overload chain defaults to no credential override, no error rows and admin mode.
		/// </summary>
		public DataTable GetAllCubes(OlapServer ds)
		{
			return GetAllCubes(ds, (Credential)null, false);
		}
		public DataTable GetAllCubes(OlapServer ds, bool extendedInfo)
		{
			return GetAllCubes(ds, (Credential)null, extendedInfo);
		}

		public DataTable GetAllCubes(OlapServer ds, Credential c, bool extendedInfo)
		{
			return GetAllCubes(ds, c, extendedInfo, true);
		}

        /// <summary>
        /// Lists catalogs, then cubes per catalog; a catalog listing failure propagates, and
        /// catalogs whose cube query returns null are skipped. When nothing is found the result can
        /// be a table without columns.
        /// </summary>
        public DataTable GetAllCubes(OlapServer ds, Credential c, bool extendedInfo, bool isAdmin)
        {
            DataTable Catalogs = GetCatalogs(ds, isAdmin);
            DataTable res = new DataTable();
            foreach (DataRow cr in Catalogs.Rows)
            {
                DataTable cs = GetAllCubes(ds, cr["CATALOG_NAME"].ToString(), c, extendedInfo, isAdmin);
                if (cs != null)
                {
                    // A table with no rows is replaced by the next one, so the columns come from a
                    // provider-produced table; later rows are copied in with ImportRow.
                    if (res.Rows.Count == 0)
                        res = cs;
                    else
                    {
                        foreach (DataRow newrow in cs.Rows)
                            res.ImportRow(newrow);
                    }
                }

            }
            return res;
        }

		public DataTable GetAllCubes(OlapServer ds, string Catalog)
		{
			return GetAllCubes(ds, Catalog, false);
		}

        public DataTable GetAllCubes(OlapServer ds, string Catalog, bool extendedInfo)
        {
            return GetAllCubes(ds, Catalog, null, extendedInfo);
        }

        public DataTable GetAllCubes(OlapServer ds, string Catalog, Credential cOrig)
        {
            return GetAllCubes(ds, Catalog, cOrig, false);
        }

        public DataTable GetAllCubes(OlapServer ds, string Catalog, Credential cOrig, bool extendedInfo)
        {
            return GetAllCubes(ds, Catalog, cOrig, extendedInfo, true);
        }

        /// <summary>
        /// A non-null cOrig overwrites the caller's ds.Username and Password and switches to the
        /// non-admin credential search. Errors whose message contains "does not exist" yield null,
        /// or a one-row error table when extendedInfo is set; any other error is rethrown.
        /// </summary>
        public DataTable GetAllCubes(OlapServer ds, string Catalog, Credential cOrig, bool extendedInfo, bool IsAdmin)
        {
            string cs = null;
            IDbConnection cnn = null;
            try
            {
                Credential c;
                OlapProvider p;
                p = OlapProviders.GetProvider(ds.Provider);
                cnn = OlapProviders.GetConnection(p.Type);
                if (cOrig != null)
                {
                    ds.Username = cOrig.Username;
                    ds.Password = cOrig.Password;
                    IsAdmin = false;
                }
                cs = OlapProviders.BuildConnectionString(p, ds, Catalog, out c, IsAdmin);
                cnn.ConnectionString = cs;
                // cs stays null if a failure happens before it is built; CloseConnection in
                // finally receives it either way.
                ConnectionPool.OpenConnection(ref cnn, c, null);

                // Switches database only when the opened connection is on a different one than the
                // requested catalog.
                if (cnn.Database != Catalog) cnn.ChangeDatabase(Catalog);
                // The single restriction limits the Cubes rowset to this catalog.
                object[] recs = { Catalog };
                object oLevelInfo = null;
                oLevelInfo = cnn.GetOleDbSchemaTable(SchemaGuid.Cubes, recs);
                return (DataTable)oLevelInfo;
            }
            catch (Exception ex)
            {
                if (ex.Message.IndexOf("does not exist") != -1)
                {
                    if (extendedInfo)
                        return GenerateErrorDataTable(Catalog, "ERR_CANNOT_LIST_CUBES");
                    else
                        return null;
                }
                else
                    throw ex;
            }
            finally
            {
                ConnectionPool.CloseConnection(cnn, cs);
            }
        }

        /// <summary>
        /// Builds a one-row table with the cube-list column names read elsewhere (CATALOG_NAME,
        /// CUBE_NAME, IS_DRILLTHROUGH_ENABLED, IS_WRITE_ENABLED and others), so it can be merged or
        /// shown alongside real results. CUBE_NAME "ERR", CUBE_TYPE "ERROR" and DESCRIPTION holding
        /// the error code mark it; flags are false, dates DateTime.MinValue and the Guid is fresh.
        /// </summary>
        private DataTable GenerateErrorDataTable(string catalog, string errDescription)
        {
            string[] ColumnNames = {
                                       "CATALOG_NAME",
                                       "SCHEMA_NAME",
                                       "CUBE_NAME",
                                       "CUBE_TYPE",
                                       "CUBE_GUID",
                                       "CREATED_ON",
                                       "LAST_SCHEMA_UPDATE",
                                       "SCHEMA_UPDATED_BY",
                                       "LAST_DATA_UPDATE",
                                       "DATA_UPDATED_BY",
                                       "DESCRIPTION",
                                       "IS_DRILLTHROUGH_ENABLED",
                                       "IS_LINKABLE",
                                       "IS_WRITE_ENABLED",
                                       "IS_SQL_ENABLED"
                };
            Type[] ColumnTypes = {
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.Guid"),
                                     System.Type.GetType("System.DateTime"),
                                     System.Type.GetType("System.DateTime"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.DateTime"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.String"),
                                     System.Type.GetType("System.Boolean"),
                                     System.Type.GetType("System.Boolean"),
                                     System.Type.GetType("System.Boolean"),
                                     System.Type.GetType("System.Boolean")

                };
            // The names, types and values arrays are matched by index, so all three must keep the
            // same length and order.
            object[] ColumnValues = { catalog,
                                        "",
                                        "ERR",
                                        "ERROR",
                                        Guid.NewGuid(),
                                        DateTime.MinValue,
                                        DateTime.MinValue,
                                        "",
                                        DateTime.MinValue,
                                        "",
                                        errDescription,
                                        false,
                                        false,
                                        false,
                                        false
                                    };
            DataTable result = new DataTable();
            for (int col = 0; col < ColumnNames.Length; col++)
            {
                DataColumn dc = new DataColumn(ColumnNames[col], ColumnTypes[col]);
                result.Columns.Add(dc);
            }
            DataRow drow = result.NewRow();
            for (int i = 0; i < result.Columns.Count; i++)
            {
                drow[result.Columns[i]] = ColumnValues[i];
            }
            result.Rows.Add(drow);
            return result;
        }



		/// <summary>
		/// Non-admin variant: connects with the Username and Password on the passed object instead
		/// of the stored record, so settings that have not been saved can be checked.
		/// </summary>
		public DataTable GetCatalogsTestConn(OlapServer ds)
		{
			return GetCatalogs(ds, false);
		}
        public DataTable GetCatalogs(OlapServer ds)
        {
            return GetCatalogs(ds, true);
        }
        /// <summary>
        /// isAdmin true uses the stored server account found by ds.id, with catalog and cube blank;
        /// false uses the account on ds itself. A missing provider throws, and any failure is
        /// rethrown wrapped with the same message.
        /// </summary>
        public DataTable GetCatalogs(OlapServer ds, bool isAdmin)
        {
            string cs = null;
            IDbConnection cnn = null;
            Credential cred;
            try
            {
                OlapProvider p;
                p = OlapProviders.GetProvider(ds.Provider);
                if( p == null ) throw new Exception("Could not load provider " + ds.Provider + ". (OlapServers - GetCatalogs())");

                cnn = OlapProviders.GetConnection(p.Type);
                if (!isAdmin)
                    cs = OlapProviders.BuildConnectionString(p, ds, out cred);
                else
                    cs = OlapProviders.BuildConnectionString(p, ds, out cred, isAdmin);
                cnn.ConnectionString = cs;
                ConnectionPool.OpenConnection(ref cnn, cred, null);
                object oLevelInfo = null;
                // No restrictions, so every catalog visible to the account is returned.
                oLevelInfo = cnn.GetOleDbSchemaTable(SchemaGuid.Catalogs, null);
                return (DataTable)oLevelInfo;
            }
            catch (Exception err)
            {
                throw new Exception(err.Message, err );
            }
            finally
            {
                ConnectionPool.CloseConnection(cnn, cs);
            }
        }



		/// <summary>
		/// Lists the named sets of one cube in admin mode; the restriction leaves schema null and
		/// filters by catalog and cube name. Errors propagate after the connection is closed.
		/// </summary>
		public DataTable GetCubeSets(OlapCube cube)
		{
			string cs = null;
			IDbConnection cnn = null;
			try
			{
				Credential c;
				OlapProvider p;
				p = OlapProviders.GetProvider(cube.Server.Provider);
				cnn = OlapProviders.GetConnection(p.Type);
				cs = OlapProviders.BuildConnectionString(p, cube, out c, true);
				cnn.ConnectionString = cs;
				ConnectionPool.OpenConnection(ref cnn, c, null);
				if (cnn.Database != cube.Catalog) cnn.ChangeDatabase(cube.Catalog);
				object[] recs = { cube.Catalog, null, cube.CubeName };
				object oLevelInfo = null;
				oLevelInfo = cnn.GetOleDbSchemaTable(SchemaGuid.Sets , recs);
				return (DataTable)oLevelInfo;
			}
			finally
			{
				ConnectionPool.CloseConnection(cnn, cs);
			}
		}


		/// <summary>
		/// Works like the per-catalog GetAllCubes in admin mode, but without a credential override
		/// and without the "does not exist" handling.
		/// </summary>
		public DataTable GetActiveCubes(OlapServer ds, string Catalog)
		{
			string cs = null;
			IDbConnection cnn = null;
			try
			{
				Credential c;
				OlapProvider p;
				p = OlapProviders.GetProvider(ds.Provider);
				cnn = OlapProviders.GetConnection(p.Type);
				cs = OlapProviders.BuildConnectionString(p, ds, out c, true);
				cnn.ConnectionString = cs;
				ConnectionPool.OpenConnection(ref cnn, c, null);
				if (cnn.Database != Catalog) cnn.ChangeDatabase(Catalog);
				object[] recs = { Catalog };
				object oLevelInfo = null;
				oLevelInfo = cnn.GetOleDbSchemaTable(SchemaGuid.Cubes , recs);
				return (DataTable)oLevelInfo;
			}
			finally
			{
				ConnectionPool.CloseConnection(cnn, cs);
			}
		}
		
		/// <summary>
		/// Returns the stored definitions as saved, without contacting any server.
		/// </summary>
		public OlapServer[] GetServersFromStorage()
		{
			ITable table = GlobalTable.Table(typeof (OlapServer));
			Folder folder = Base.baseGetFolder("/OlapServers", true);
			return (OlapServer[])table.List(folder.id, typeof(OlapServer));
		}

        /// <summary>
        /// For each stored server, replaces Cubes with the cubes visible under its selection rules
        /// and sets Properties "TH" and "WR" from IS_DRILLTHROUGH_ENABLED and IS_WRITE_ENABLED. An
        /// exception for one server is swallowed, so the remaining servers are still returned.
        /// </summary>
        public OlapServer[] GetServers()
        {
            OlapServer[] svrs = GetServersFromStorage();
            //populate cubes and cube prop for each server with current info.
            foreach (OlapServer svr in svrs)
            {
                DataTable cubesFromDB = new DataTable();

                try
                {
                    cubesFromDB = GetAllCubes(svr);
                    svr.Cubes = GetRealCubes(svr, cubesFromDB);
                    //add extra properties
                    if (svr.Cubes != null)
                    {
                        foreach (OlapCube cube in svr.Cubes)
                        {
                            if (cube.Catalog == null)
                            {
                                continue;
                            }
                            cube.Server = svr;
                            cube.Properties = new ListDictionary();
                            // Single quotes are doubled to escape them inside the RowFilter string
                            // literal; e.g. catalog Q'1 becomes 'Q''1'.
                            string filter = "CATALOG_NAME='" + cube.Catalog.Replace("'", "''") + "' AND CUBE_NAME='" + cube.CubeName.Replace("'", "''") + "'";
                            cubesFromDB.DefaultView.RowFilter = filter;
                            if (cubesFromDB.DefaultView.Count > 0)
                            {
                                if ((bool)cubesFromDB.DefaultView[0]["IS_DRILLTHROUGH_ENABLED"])
                                    cube.Properties["TH"] = true;
                                else
                                    cube.Properties["TH"] = false;

                                if ((bool)cubesFromDB.DefaultView[0]["IS_WRITE_ENABLED"])
                                    cube.Properties["WR"] = true;
                                else
                                    cube.Properties["WR"] = false;
                            }
                        }
                    }
                }
                catch
                {
                    // if problen occurs, dont populate cubes or cube props for that server.
                }
            }
            return svrs;
        }

		/// <summary>
		/// Points the record at the servers folder and every cube back at the server, then flags it
		/// through BaseManager.setNew before storing.
		/// </summary>
		public void AddServer(OlapServer Server)
		{
		    ITable table = GlobalTable.Table(typeof (OlapServer));
		    Folder folder = Base.baseGetFolder("/OlapServers", true);

		    Server.Parent = folder.id;
            if (Server.Cubes != null)
            {
                foreach (OlapCube cube in Server.Cubes)
                    cube.Server = Server;
            }
            BaseManager.setNew(Server, true);
		    table.Set(Server);
		}

		public void UpdateServer(OlapServer Server)
		{
		    ITable table = GlobalTable.Table(typeof (OlapServer));
		    Folder folder = Base.baseGetFolder("/OlapServers", true);
		    Server.Parent = folder.id;
            if (Server.Cubes != null)
            {
                foreach (OlapCube cube in Server.Cubes)
                    cube.Server = Server;
            }

			//verify if username exists on this server server to keep current one
			if (Server.Username=="")
			{
				OlapServer current = GetServerInternal(Server.id);
				if (current!=null)
				{
					Server.Username = current.Username;
					Server.Password = current.Password;
				}
			}

			//verify if SelectAllCubes checkbox changed, this will make the list of  cubes to change (xor or and)
			OlapServer oldobj = GetServer(Server.Name);
			// Saved first because listing cubes in admin mode reads the stored server by id for
			// its account.
			table.Set(Server);
			DataTable cubesFromDB = GetAllCubes(Server);
			// When SelectAllCubes flips, ExplicitCubes becomes the cubes visible under the old
			// rule, keeping the visible set the same. E.g. cubes A, B, C with old explicit [B] and
			// SelectAllCubes true showed A, C; the new explicit list is A, C, which with
			// SelectAllCubes false still shows A, C.
			if (oldobj!=null && oldobj.SelectAllCubes != Server.SelectAllCubes)
				Server.ExplicitCubes = GetRealCubes(oldobj, cubesFromDB, true);
			//persist changes
			table.Set(Server);
		}

		/// <summary>
		/// Deletes by id alone, without checking which folder the record sits in.
		/// </summary>
		public void RemoveServer(OlapServer Server)
		{
			ITable table = GlobalTable.Table(typeof (OlapServer));
			table.Delete(Server.id);
		}

		/// <summary>
		/// Name lookup within the servers folder; sets each loaded cube's Server back to the
		/// returned object.
		/// </summary>
		public OlapServer GetServer(string name)
		{
			ITable table = GlobalTable.Table(typeof (OlapServer));
			Folder folder = Base.baseGetFolder("/OlapServers", true);
			OlapServer os = (OlapServer)table.Get(folder.id, name);
			if (os!=null && os.Cubes!=null)
			{
				foreach (OlapCube cube in os.Cubes)
					cube.Server = os;
			}
			return os;
		}

		/// <summary>
		/// Clears Password before returning; callers in this assembly that need it use
		/// GetServerInternal.
		/// </summary>
		public OlapServer GetServer(Guid id)
		{
            OlapServer os = GetServerInternal(id);
            if (os != null)
                os.Password = "";
            return os;
		}

		internal OlapServer GetServerInternal(Guid id)
		{
			ITable table = GlobalTable.Table(typeof (OlapServer));
			OlapServer os = (OlapServer)table.Get(id);			
			if (os!=null && os.Cubes!=null)
			{
				foreach (OlapCube cube in os.Cubes)
					cube.Server = os;
			}
			return os;
		}

		private OlapCube[] GetRealCubes(OlapServer olapServer, DataTable cubesInfo)
		{
			return GetRealCubes(olapServer, cubesInfo, false);
		}
		/// <summary>
		/// Matches each row against ExplicitCubes by exact catalog and cube name. SelectAllCubes
		/// true treats the list as exclusions and false as inclusions, while ForceXor returns the
		/// unlisted cubes regardless. E.g. cubes A, B, C with explicit [B]: true gives A, C and
		/// false gives B. Returned cubes carry only catalog and name.
		/// </summary>
		private OlapCube[] GetRealCubes(OlapServer olapServer, DataTable cubesInfo, bool ForceXor)
		{
			System.Collections.ArrayList tmplist = new System.Collections.ArrayList();
			
			foreach (DataRow row in cubesInfo.Rows)
			{
				bool found = false;
				foreach (OlapCube cube in olapServer.ExplicitCubes)
					if (cube.Catalog == row["CATALOG_NAME"].ToString() 
						&& cube.CubeName == row["CUBE_NAME"].ToString()) 
					{
						found = true;
						break;
					}
				// && binds tighter than ||, so this reads (not found and (all or xor)) or (found
				// and neither all nor xor).
				if (!found && (olapServer.SelectAllCubes || ForceXor)  ||  found && !olapServer.SelectAllCubes && !ForceXor)
					tmplist.Add(new OlapCube(row["CATALOG_NAME"].ToString(), row["CUBE_NAME"].ToString()));
			}
			OlapCube [] ret = new OlapCube[tmplist.Count];
			for (int j=0;j<tmplist.Count;j++) ret[j] = (OlapCube)tmplist[j];
			return ret;
		}
	}//class OlapServers
}
