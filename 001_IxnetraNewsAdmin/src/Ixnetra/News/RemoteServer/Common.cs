/*
 * Supplies the context for each remote call: the current user, the storage location, configuration
 * flags, and a prefix and suffix taken from the IIS metabase path. DoCall passes all of these,
 * together with the serialized call, to one of two server components. A storage location is built
 * by choosing a scheme from StorageType and, for file, SQL Server and Access storage, rewriting
 * the configured string. This rewriting makes relative paths absolute and appends the suffix to
 * the database or folder name. Most helpers read HttpContext.Current, so they need an active
 * request.
 */
using System;
using System.Collections.Specialized;
using System.Configuration;
using System.Web;
using System.Security.Principal;
using System.EnterpriseServices;
using Ixnetra.News.Server.Complus;

namespace Ixnetra.News.RemoteServer
{
	/// <summary>
	/// Summary description for Common.
	/// </summary>
	public class Common
	{
		/// <summary>
		/// Without an HTTP context, the Windows process identity is used. For authenticated
		/// requests, the authenticated name is used; otherwise an anonymous id is kept in the
		/// "user" cookie.
		/// </summary>
		public static string GetCurrentUser()
		{
			if (HttpContext.Current == null)
				return WindowsIdentity.GetCurrent().Name;
			else
			{
				if (HttpContext.Current.User.Identity.IsAuthenticated)
					return HttpContext.Current.User.Identity.Name;
				else
				{
					///////////////////////////////////////////////////
					//Uso cookies si no estoy autenticado
					///////////////////////////////////////////////////
					//////////////////////////////////////////////////
					//1-obtengo el manejador del request actual
					HttpContext hc = HttpContext.Current;
					//Obtengo la cookie del usuario de la request actual
					HttpCookie hcUsuario = hc.Request.Cookies["user"];
					
					//Obtengo la cookie para el usuario
					hcUsuario = hc.Request.Cookies["user"];
					// A missing or malformed cookie value gets a new braced GUID, which is stored
					// in a cookie lasting ten years and returned for this request.
					if (hcUsuario == null || !IsGeneratedUserId(hcUsuario.Value))
					{
						//2-si no existe generar un nuevo id, almacenarlo en una cookie y usarlo como usuario
						string id = "{" + System.Guid.NewGuid().ToString() + "}";
						hcUsuario = new HttpCookie("user", id);
						hcUsuario.Expires = DateTime.Now.AddYears(10);
						hc.Response.Cookies.Add(hcUsuario);
						return id;
					}
					else
						return hcUsuario.Value;
				}
			}

		}

		/// <summary>
		/// Accepts only the "{guid}" shape that GetCurrentUser writes: 38 characters, made of 36
		/// for the GUID plus two braces. The parsed GUID must also format back to the same text,
		/// ignoring case.
		/// </summary>
		private static bool IsGeneratedUserId(string value)
		{
			if (value == null || value.Length != 38 || !value.StartsWith("{") || !value.EndsWith("}"))
				return false;
			try
			{
				Guid g = new Guid(value.Substring(1, 36));
				return string.Compare(value, "{" + g.ToString() + "}", true) == 0;
			}
			catch (FormatException)
			{
				// The Guid constructor throws FormatException for content that is not hex, and
				// that case counts as not generated.
				return false;
			}
		}

		/// <summary>
		/// Returns each key of the DrillThroughFixedMembers/section config section joined to its
		/// value by a tab, in AllKeys order. Returns null when the section is absent.
		/// </summary>
		public static string[] GetDrillThroughFixedMembers()
		{
			NameValueCollection c = (NameValueCollection) ConfigurationSettings.GetConfig("DrillThroughFixedMembers/section");
			if (c == null)
				return null;
			string[] arrayKeys = c.AllKeys;
			string[] arrayResponse = new string[arrayKeys.Length];
			for (int i=0; i<arrayKeys.Length; i++)
				arrayResponse[i] = arrayKeys[i] + "\t" + c[arrayKeys[i]];
			return arrayResponse;
		}
		
		/// <summary>
		/// A missing setting means false. A value that Convert.ToBoolean cannot parse, such as
		/// "yes", throws FormatException.
		/// </summary>
		public static bool GetUseUnicode()
		{
			string s = ConfigurationSettings.AppSettings["UseUnicode"];
			if (s != null)
				return Convert.ToBoolean(s);
			else
				return false;		
		}

		public static bool GetHideOneMemberDimension()
		{
			string s = ConfigurationSettings.AppSettings["HideOneMemberDimension"];
			if (s != null)
				return Convert.ToBoolean(s);
			else
				return false;		
		}

		public static string GetStorageLocation()
		{
			string storageType = ConfigurationSettings.AppSettings["StorageType"];

			string dbType = null;
			switch (storageType)
			{
				case "MSSQL":
					dbType = "mssql";
					break;
				case "MYSQL":
					dbType = "mysql";
					break;
				case "FILESYSTEM":
					dbType = "file";
					break;
				case "MSACCESS":
					dbType = "msaccess";
					break;
				default:
					throw new Exception("StorageType for the application setting must be specified.");
			}

			//Si el tipo de storage es archivos, utilizar el valor de la configuración, de lo contrario la cadena de conexion
			string rawStorage = ConfigurationSettings.AppSettings["StorageLocation"];
			if (dbType=="file")
				rawStorage = GetLocationFromConnectionStringForFile(rawStorage);
			else if (dbType=="mssql")
				rawStorage = GetLocationFromConnectionStringForSql(rawStorage);
			else if (dbType=="msaccess")
				rawStorage = GetLocationFromConnectionStringForAccess(rawStorage);
				
			string storageLocation = dbType + "://" + rawStorage;

			return storageLocation;
		}

		/// <summary>
		/// Finds the DBQ= value without regard to case, and that value must end with ';'. A value
		/// that has no ':' and does not start with two backslashes is made absolute. With a
		/// non-empty suffix, "_suffix" is inserted before the first ".mdb" and ".mdw", matched with
		/// case. For example, "...\news.mdb;" with suffix "a" becomes "...\news_a.mdb;".
		/// </summary>
		private static string GetLocationFromConnectionStringForAccess(string RawConnectionString)
		{
			string location;
			string sufijo = GetSufijo();

			int foundAt = RawConnectionString.ToLower().IndexOf("dbq=");
			if(foundAt == -1)
				throw new Exception("Invalid connection string for access");
			foundAt += 4;

			int foundAt2 = RawConnectionString.ToLower().IndexOf(";", foundAt);
			if(foundAt2 == -1)
				throw new Exception("Invalid connection string for access");
			string sl = RawConnectionString.Substring(foundAt, (foundAt2-foundAt));
			//check if this is an absolute or network path
			if ((sl.IndexOf(":")!=-1) || (sl.StartsWith("\\\\")))
			{
				//do nothing if absolut path
			}
			else
				//convert a relative path to absolute
				RawConnectionString = RawConnectionString.Substring(0, foundAt) + MakeRelativeAbsolute(sl) + RawConnectionString.Substring(foundAt2, RawConnectionString.Length-foundAt2);

			if (sufijo != string.Empty)
			{
				foundAt = RawConnectionString.IndexOf(".mdb");
				if(foundAt == -1)
					throw new Exception("NEWS: ConnectionString for MSACCESS was not in the correct format (1)");
				location = RawConnectionString.Substring(0, foundAt) + "_" + sufijo + RawConnectionString.Substring(foundAt, RawConnectionString.Length-foundAt);

				foundAt = location.IndexOf(".mdw");
				if (foundAt != -1)
					location = location.Substring(0, foundAt) + "_" + sufijo + location.Substring(foundAt, location.Length-foundAt);
			}
			else
				location = RawConnectionString;

			return location;

		}

		/// <summary>
		/// With a suffix, the lower-case database= key is searched for with case, its value must
		/// end with ';', and "_suffix" is appended to it. For example, "database=news;" with suffix
		/// "a" becomes "database=news_a;". Without a suffix, the string is returned unchanged.
		/// </summary>
		private static string GetLocationFromConnectionStringForSql(string RawConnectionString)
		{
			string location;
			string sufijo = GetSufijo();

			if (sufijo != string.Empty)
			{
				int foundAt = RawConnectionString.IndexOf("database=");
				if (foundAt == -1)
					throw new Exception("NEWS: ConnectionString for MSSQL was not in the correct format (1)");
				foundAt += "database=".Length;
				int foundAt2 = RawConnectionString.IndexOf(";", foundAt);
				if (foundAt2 == -1)
					throw new Exception("NEWS: ConnectionString for MSSQL was not in the correct format (2)");
				string bdname = RawConnectionString.Substring(foundAt, foundAt2-foundAt) + "_" + sufijo;
				return RawConnectionString.Substring(0, foundAt) + bdname + RawConnectionString.Substring(foundAt2, RawConnectionString.Length-foundAt2);
			}
			else
				location = RawConnectionString;
			return location;

		}

		/// <summary>
		/// Trims the setting. A value containing ':' or starting with two backslashes is treated as
		/// absolute, and anything else is resolved against the request directory. A non-empty
		/// suffix is appended in upper case after a verbatim two-backslash separator.
		/// </summary>
		private static string GetLocationFromConnectionStringForFile(string RawConnectionString)
		{
			if (RawConnectionString == null)
				throw new Exception("StorageLocation for the application setting must be specified.\nCheck web.config settings.");
			string location;
			string sl = RawConnectionString.Trim();

			//check if this is an absolut or network path
			if ((sl.IndexOf(":")!=-1) || (sl.StartsWith("\\\\")))
			{
				location = sl;
			}
			else
				location = MakeRelativeAbsolute(sl);

			string sufijo = GetSufijo();
			if (sufijo != "")
				sufijo = @"\\" + sufijo.ToUpper();

			return location+sufijo;
		}

		/// <summary>
		/// Resolves against the directory of the current request. One leading backslash is dropped,
		/// a trailing backslash is ensured, and then EatPath consumes leading ..\ segments.
		/// </summary>
		private static string MakeRelativeAbsolute(string relativePath)
		{
			string path = HttpContext.Current.Server.MapPath(@"."); 
			if (relativePath.StartsWith(@"\"))
				relativePath = relativePath.Substring(1, relativePath.Length-1);
			if (!path.EndsWith(@"\"))
				path = path+@"\";
			EatPath(ref path, ref relativePath);
			return path+relativePath;
		}

		/// <summary>
		/// Each leading "..\" removes the last directory of path. For example, path
		/// "C:\site\admin\" and "..\data" become "C:\site\" and "data". A ".." anywhere but at the
		/// start is left alone, and climbing past the first backslash throws.
		/// </summary>
		private static void EatPath(ref string path, ref string sl)
		{
			try
			{
				if (sl.IndexOf("..")==-1)
					return;
				int found = 0; 
				while (sl.StartsWith("..\\"))
				{
					found = path.LastIndexOf(@"\", path.Length-2);
					if (found == -1)
						throw new Exception("Invalid storage location specified");
					path= path.Substring(0, found+1);
					sl = sl.Substring(3, sl.Length-3);
				}
				return;
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Reads prefijo+key, and falls back to the bare key when the prefixed setting is missing.
		/// The result is true only for the exact value "YES", so "yes" gives false.
		/// </summary>
		public static bool GetConfig(string prefijo, string key)
		{
			if (ConfigurationSettings.AppSettings[prefijo + key] == null)
				prefijo = "";
			return "YES" == ConfigurationSettings.AppSettings[prefijo + key];
		}

		/// <summary>
		/// Takes the APPL_MD_PATH segments between "ROOT/" and the last segment, joins them without
		/// slashes and lower-cases them. For example, "/LM/W3SVC/1/ROOT/news/admin" gives "news".
		/// The result is empty when there is no "ROOT/" or the application sits directly under it.
		/// </summary>
		public static string GetPrefijo()
		{
			string prefijo = "";
			string buildIndex = HttpContext.Current.Request.ServerVariables["APPL_MD_PATH"];
			int foundAt = buildIndex.ToLower().IndexOf("root/") + 4;
			if (buildIndex.ToLower().IndexOf("root/") == -1)
				return string.Empty;
			int foundAt2 = buildIndex.LastIndexOf("/", buildIndex.Length-1);
		
			if (foundAt == foundAt2)
				return string.Empty;
			
			prefijo = buildIndex.Substring(foundAt+1, foundAt2-(foundAt+1)).Replace("/", "").ToLower();

			return prefijo;
		}

		/// <summary>
		/// Steps back over at most two slashes from the end of APPL_MD_PATH, staying at or after
		/// the slash that follows "ROOT". It keeps only the segment found on the second step,
		/// lower-cased. For example, "/LM/W3SVC/1/ROOT/a/b/c" gives "a". The result is empty when
		/// there is no "ROOT/".
		/// </summary>
		public static string GetSufijo()
		{
			string sufijo = "";
			string buildIndex = HttpContext.Current.Request.ServerVariables["APPL_MD_PATH"];
			int foundAt = buildIndex.ToLower().IndexOf("root/") + 4;
			if (buildIndex.ToLower().IndexOf("root/") == -1)
				return sufijo;
			int foundAt2 = buildIndex.LastIndexOf("/");
			int foundAtCandidate = 0; //lastindex of

			int cnt = 1;
			while ((foundAt2 != -1) && (foundAt2>=foundAt) && (cnt<=2))
			{
				foundAtCandidate = buildIndex.LastIndexOf("/", foundAt2-1);
				if (cnt % 2 == 0 )  //cada dos asignaciones de divisiones del string
					sufijo = buildIndex.Substring(foundAtCandidate+1, foundAt2-foundAtCandidate-1).ToLower() + sufijo;
				foundAt2 = foundAtCandidate;
				cnt++;
			}

			return sufijo;
		}
	
		/// <summary>
		/// Gathers all context values on every call and passes them with the serialized parameters
		/// to the server component. ExpandedSize is passed by reference so the component can report
		/// a compressed response. IsIntegrated is true when the request is not authenticated.
		/// </summary>
		public static byte[] DoCall(string Call, byte[] ParametersArray, ref int ExpandedSize, int C_MAX_UNCOMPRESSED)
		{
			byte[] Response;

			string ApplicationRoot = HttpContext.Current.Server.MapPath("");
			string User= News.RemoteServer.Common.GetCurrentUser();
			bool IsIntegrated = !HttpContext.Current.User.Identity.IsAuthenticated;
			string Prefijo = News.RemoteServer.Common.GetPrefijo();
			string StorageLocation= News.RemoteServer.Common.GetStorageLocation();
			string[] DrillThroughFixedMembers = News.RemoteServer.Common.GetDrillThroughFixedMembers();
			bool UseUnicode = News.RemoteServer.Common.GetUseUnicode();
			bool HideOneMemberDimension = News.RemoteServer.Common.GetHideOneMemberDimension();

			// Windows NT 5.1 and later, including 6.x and above, use CallW2003. NT 5.0 and other
			// platforms use the Complus Call component. Both take the same arguments in the same
			// order.
			if (Environment.OSVersion.Platform == PlatformID.Win32NT && (((Environment.OSVersion.Version.Major == 5) && (Environment.OSVersion.Version.Minor != 0)) || Environment.OSVersion.Version.Major >= 6))
			{
				CallW2003 obj = new CallW2003();
				Response = obj.Go(
					ApplicationRoot,
					Call,
					ParametersArray,
					ref ExpandedSize,
					C_MAX_UNCOMPRESSED,
					User,
					StorageLocation,
					IsIntegrated,
					Prefijo,
					DrillThroughFixedMembers,
					UseUnicode,
					HideOneMemberDimension);
			}
			else
			{
				Ixnetra.News.Server.Complus.Call obj = new Ixnetra.News.Server.Complus.Call();
				Response = obj.Go(
					ApplicationRoot,
					Call,
					ParametersArray,
					ref ExpandedSize,
					C_MAX_UNCOMPRESSED,
					User,
					StorageLocation,
					IsIntegrated,
					Prefijo,
					DrillThroughFixedMembers,
					UseUnicode,
					HideOneMemberDimension);
			}

			return Response;
		}
	}
}
