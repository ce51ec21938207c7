/*
 * Keeps OLAP provider records in the "/OlapProviders" storage folder and turns a provider's
 * connection template into a concrete connection string for a server, catalog or cube. The catalog
 * and server-only BuildConnectionString overloads mostly funnel into the cube-based one, which
 * fills {$SERVER}, {$CATALOG} and {$CUBE} and then picks an account: per-user credentials widened
 * from cube to catalog to server, or, in admin mode, the stored server record read through the
 * shared OlapServers instance. GetConnection and GetQueryGen create provider-specific classes from
 * a type name loaded by reflection.
 */
using System;
using System.Data;
using System.Reflection;

using Ixnetra.News.Entities;

using Ixnetra.News.Server.Persistance;

using Ixnetra.News.Olap;
using IDbConnection = Ixnetra.News.Olap.IDbConnection;

/// <summary>
/// OlapProvider Server Services
/// </summary>
namespace Ixnetra.News.Server
{
	public class OlapProviders
	{
		/// <summary>
		/// Static, so every instance shares one storage handle for resolving the providers folder.
		/// </summary>
		internal static BaseStorage Base = new BaseStorage(3, false);

		/// <summary>
		/// Per-user credential store, queried by catalog and cube in the non-admin branch of
		/// BuildConnectionString.
		/// </summary>
		internal static UserCredentials UserCredentials = new UserCredentials();
		/// <summary>
		/// Read here only at the admin branch of BuildConnectionString, to get the stored server
		/// account with its password.
		/// </summary>
		internal static OlapServers OlapServers = new OlapServers();

		/// <summary>
		/// Lists records whose parent is the providers folder; AddProvider sets that parent, so
		/// providers added there appear here and in GetProvider(name).
		/// </summary>
		public OlapProvider[] GetProviders()
		{
			ITable table = GlobalTable.Table(typeof (OlapProvider));

			Folder folder = Base.baseGetFolder("/OlapProviders", true);
			return (OlapProvider[])table.List(folder.id, typeof(OlapProvider));
		}

		public void AddProvider(OlapProvider provider)
		{
			ITable table = GlobalTable.Table(typeof (OlapProvider));
			Folder folder = Base.baseGetFolder("/OlapProviders", true);
			provider.Parent = folder.id;
			table.Set(provider);
		}

		/// <summary>
		/// Deletes by id alone, without checking which folder the record sits in.
		/// </summary>
		public void RemoveProvider(OlapProvider provider)
		{
			ITable table = GlobalTable.Table(typeof (OlapProvider));
			table.Delete(provider.id);
		}

		/// <summary>
		/// Name lookup is scoped to the providers folder, while GetProvider(Guid) below looks up by
		/// id in the whole table.
		/// </summary>
		public OlapProvider GetProvider(string name)
		{
			ITable table = GlobalTable.Table(typeof (OlapProvider));
			Folder folder = Base.baseGetFolder("/OlapProviders", true);
			return (OlapProvider)table.Get(folder.id, name);
		}
		public OlapProvider GetProvider(Guid id)
		{
			ITable table = GlobalTable.Table(typeof (OlapProvider));
			return (OlapProvider)table.Get(id);
		}

		internal static string BuildConnectionString(OlapProvider p, OlapServer svr, out Credential Credential, bool IsAdmin)
		{
			return BuildConnectionString(p, svr, "", out Credential, IsAdmin);
		}

		internal static string BuildConnectionString(OlapProvider p, OlapServer svr, string Catalog, out Credential Credential)
		{
			return BuildConnectionString(p, svr, Catalog, out Credential, false);
		}

		/// <summary>
		/// Wraps the catalog in an OlapCube with an empty cube name, so {$CUBE} becomes "" and a
		/// non-admin credential search starts at catalog level.
		/// </summary>
		internal static string BuildConnectionString(OlapProvider p, OlapServer svr, string Catalog, out Credential Credential, bool IsAdmin)
		{
			OlapCube ods = new OlapCube(Catalog, "");
			ods.Server = svr;
			return BuildConnectionString(p, ods, out Credential, IsAdmin);
		}

		internal static string BuildConnectionString(OlapProvider p, OlapCube ds, out Credential Credential)
		{
			return BuildConnectionString(p, ds, out Credential, false);
		}

		/// <summary>
		/// The out Credential is null only on the early return for templates without {$USER} in
		/// non-admin mode; otherwise a missing credential or empty user name throws
		/// CredentialException. Non-admin trace for cube "Sales" in catalog "Fin": UserCredentials
		/// is asked for (Fin, Sales), then (Fin, ""), then ("", ""), stopping at the first hit.
		/// </summary>
		internal static string BuildConnectionString(OlapProvider p, OlapCube oc, out Credential Credential, bool IsAdmin)
		{
			string template = p.ConnectionTemplate;
			string server = oc.Server.Server;
			string catalog = oc.Catalog;
			string cube = oc.CubeName;
			Credential credential = null;
			string ConnString;
			while (true)
			{
				ConnString = template;
				ConnString = ConnString.Replace("{$SERVER}", server);
				ConnString = ConnString.Replace("{$CATALOG}", oc.Catalog);
				ConnString = ConnString.Replace("{$CUBE}", oc.CubeName);
				Credential = null;
				bool hasUser = template.IndexOf("{$USER}") > -1;
				if (!hasUser && !IsAdmin)
					return ConnString;
				// Admin mode needs a place for the server account, so templates lacking {$USER}
				// get User Id and Password placeholders appended.
				if (!hasUser)
					ConnString += ";User Id={$USER};Password={$PASSWORD}";
				if (!IsAdmin)
				{
					OlapCube ods = new OlapCube(catalog, cube);
					ods.Server = oc.Server;
					credential = UserCredentials.GetCredential(ods);
					// Each continue widens only the credential lookup scope; the string keeps the
					// requested cube and catalog.
					if (credential == null && cube != "")
					{
						cube = "";
						continue;
					}
					if (credential == null && catalog != "")
					{
						catalog = "";
						continue;
					}
					break;
				}
				// Uses GetServerInternal because GetServer(Guid) blanks the password.
				OlapServer current = OlapServers.GetServerInternal(oc.Server.id);
				if (current != null)
				{
					credential = new Credential("", current.Username, current.Password);
					break;
				}
				// Stored server not found: the next pass rebuilds ConnString from the template as
				// a non-admin request, which returns it without credentials when the template has
				// no {$USER}.
				IsAdmin = false;
			}

			//esta listo con los parametros, pero necesitamos ver que usuario y password vamos a usar.
			if (credential == null) throw new CredentialException("ERR_NO_USER_OR_PASSWORD", oc);
			string user = credential.Username;
			string pass = credential.Password;

			if (user == "") throw new CredentialException("ERR_USER_NULL", oc);
			Credential = credential;
			ConnString = ConnString.Replace("{$USER}", user);
			ConnString = ConnString.Replace("{$PASSWORD}", pass);

			return ConnString;
		}

		/// <summary>
		/// Fills the template for the server alone, with catalog and cube blank, and always uses
		/// the Username and Password carried on the given object, never stored or per-user
		/// credentials, appending placeholders when the template lacks {$USER}.
		/// </summary>
		internal static string BuildConnectionString(OlapProvider p, OlapServer os, out Credential Credential)
		{
			string template = p.ConnectionTemplate;
			string ConnString = template;
			ConnString = ConnString.Replace("{$SERVER}", os.Server);
			ConnString = ConnString.Replace("{$CATALOG}", "");
			ConnString = ConnString.Replace("{$CUBE}", "");
			if (template.IndexOf("{$USER}") == -1)
				ConnString += ";User Id={$USER};Password={$PASSWORD}";
			string user = os.Username;
			string pass = os.Password;
			Credential = new Credential("", os.Username, os.Password);
			ConnString = ConnString.Replace("{$USER}", user);
			ConnString = ConnString.Replace("{$PASSWORD}", pass);
			return ConnString;
		}

		internal static IDbConnection GetConnection(string type)
		{
			Type t = LoadType(type, false);
			return (IDbConnection)Activator.CreateInstance(t);
		}
	
		/// <summary>
		/// Returns null for a null or empty name. If the case-insensitive Type.GetType lookup
		/// fails, the text after the first comma is loaded as an assembly by partial name and the
		/// text before it is looked up there case-sensitively, throwing if absent; e.g. "Ns.Conn,
		/// ProvAsm" loads ProvAsm, then Ns.Conn.
		/// </summary>
		private static Type LoadType( string className, bool callingAssembly )
		{
			Type type = null;

			if ( className != null && className.Length > 0 )
			{
				if ( callingAssembly )
					type = Assembly.GetCallingAssembly().GetType(className.Trim(), false, true);
				else
					type = Type.GetType(className.Trim(), false, true);

				if ( type == null )
				{
					string[] qualifiedTypeName = className.Split(',');					
					Assembly asm = System.Reflection.Assembly.LoadWithPartialName(GetAssemblyName(className));

					if (asm == null)
						throw new TypeLoadException(string.Format("Could't load assembly '{0}' from the RelativeSearchPath '{1}'\nVerify if the type '{2}' syntaxt is correct.",
							qualifiedTypeName[1], AppDomain.CurrentDomain.SetupInformation.PrivateBinPath, className));

					type = asm.GetType(qualifiedTypeName[0].Trim(), true);
				}
			}

			return type;
		}

		/// <summary>
		/// Only the second comma-separated part is used, so trailing parts such as Version are
		/// ignored; a name without a comma throws.
		/// </summary>
		private static string GetAssemblyName( string qualifiedTypeName )
		{
			string[] typeParts = qualifiedTypeName.Split(',');

			if ( typeParts.Length < 2 )
				throw new ArgumentException("Invalid qualified type name: " + qualifiedTypeName );

			return typeParts[1].Trim();
		}

		internal static IQueryGen GetQueryGen(string type)
		{
			Type t = LoadType(type, false);
			return (IQueryGen)Activator.CreateInstance(t);
		}
	}//class OlapProviders
}
