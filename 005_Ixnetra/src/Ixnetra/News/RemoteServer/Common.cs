/*
 * Resolves per-request settings for a web service and forwards a serialized call to a COM+ server
 * component. DoCall is the entry point: it gathers the caller's identity, an application-derived
 * prefix, a storage location built from configuration, and several configuration flags. It hands
 * all of these, with the call name and parameter bytes, to one of two Complus classes chosen by OS
 * version. GetStorageLocation, the connection-string rewriters and GetSufijo work together so that
 * each IIS application path can map to its own database or folder. Most members read
 * HttpContext.Current, so they need a live ASP.NET request.
 */
using System;
using System.Security.Principal;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Configuration;
using System.Collections.Specialized;
using Ixnetra.News.Serializing;

namespace Ixnetra.News.RemoteServer
{
	public class Common
	{
     /// <summary>
     /// Returns the process Windows identity when there is no HTTP context, the authenticated name
     /// when the request is logged in, and otherwise an anonymous id kept in the "user" cookie. A
     /// missing or malformed cookie is replaced by a fresh brace-wrapped GUID, written to the
     /// response with a DateTime.MaxValue expiry, so the same browser presents the same id on later
     /// requests.
     /// </summary>
     public static string GetCurrentUser()
     {
      // If HttpContext is null, then its not a web client so use win*.NET users
      if (HttpContext.Current == null)
       return WindowsIdentity.GetCurrent().Name;
      else
      {
       // If login was activated then use NT username
       if (HttpContext.Current.User.Identity.IsAuthenticated)
        return HttpContext.Current.User.Identity.Name;
       else // Else identify user by cookies
       {
        HttpContext context = HttpContext.Current;  // Use context only once
        HttpCookie cookie = context.Request.Cookies["user"];
        cookie = context.Request.Cookies["user"];
        
        // Any cookie value not in the generated shape is discarded and replaced, just as if no
        // cookie had been sent.
        if (cookie==null || !IsGeneratedUserId(cookie.Value))
        {
         string user = "{" + Guid.NewGuid().ToString() + "}";
         cookie = new HttpCookie("user",user);
         cookie.Expires = DateTime.MaxValue;
         context.Response.Cookies.Add(cookie);
         return user;
        }
        else return cookie.Value;
       }
      }
     }

     /// <summary>
     /// Accepts only the form written by GetCurrentUser: 38 characters, a leading "{" and trailing
     /// "}", and 36 inner characters that parse as a hyphenated GUID. Null, a wrong length or a
     /// parse failure give false.
     /// </summary>
     private static bool IsGeneratedUserId(string value)
     {
      if (value == null || value.Length != 38 || !value.StartsWith("{") || !value.EndsWith("}"))
       return false;
      try
      {
       // The constructed Guid is discarded; only whether parsing throws FormatException matters.
       new Guid(value.Substring(1, 36));
       return true;
      }
      catch (FormatException)
      {
       return false;
      }
     }

     /// <summary>
     /// Reads the configuration section "DrillThroughFixedMembers/section" as name/value pairs and
     /// returns one "key&lt;TAB&gt;value" string per distinct key, or null when the section is
     /// absent. A key listed more than once yields its values joined by commas, as the
     /// NameValueCollection indexer does.
     /// </summary>
     public static string[] GetDrillThroughFixedMembers()
     {
      NameValueCollection coll = (NameValueCollection)
       ConfigurationSettings.GetConfig("DrillThroughFixedMembers/section");
      

      if (coll ==null)
       return null;

      string[] Keys = coll.AllKeys;
      string[] ToReturn = new string[Keys.Length];

      for (int i=0; i < Keys.Length; i++)
       ToReturn[i] = Keys[i]+"\t"+coll[Keys[i]];

      return ToReturn;
     }

     /// <summary>
     /// A missing "UseUnicode" setting means false; a present value goes through Convert.ToBoolean,
     /// so anything other than true or false in any case throws FormatException.
     /// </summary>
     public static bool GetUseUnicode()
     {
      string s = ConfigurationSettings.AppSettings["UseUnicode"];
      if (s != null)
       return Convert.ToBoolean(s);
      else
       return false;
     }

 
     /// <summary>
     /// Same rules as GetUseUnicode, applied to the "HideOneMemberDimension" setting.
     /// </summary>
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
      string st = ConfigurationSettings.AppSettings["StorageType"];
      string storageType=null;
      switch (st)
      {
       case "MSSQL":
        storageType="mssql";
        break;

       case "MYSQL":
        storageType="mysql";
        break;

       case "FILESYSTEM":
        storageType="file";
        break;

       case "MSACCESS":
        storageType="msaccess";
        break;

       default:
        throw new Exception("StorageType for the application setting must be specified.");
      }

      string storageLocation = ConfigurationSettings.AppSettings["StorageLocation"];
      if (storageType == "file")
       storageLocation = GetLocationFromConnectionStringForFile(storageLocation);
      else
       if (storageType == "mssql")
        storageLocation = GetLocationFromConnectionStringForSql(storageLocation);
       else
        if (storageType == "msaccess")
         storageLocation = GetLocationFromConnectionStringForAccess(storageLocation);

      return storageType +"://"+storageLocation;
     }

     /// <summary>
     /// Finds the DBQ= value case-insensitively, which must be followed by ";". It makes that value
     /// absolute when it holds no ":" and does not start with "\\". When GetSufijo is non-empty, it
     /// inserts "_" plus the suffix before the first ".mdb" and the first ".mdw". Example:
     /// "DBQ=data\news.mdb;" under folder C:\site\ with suffix "a" becomes
     /// "DBQ=C:\site\data\news_a.mdb;".
     /// </summary>
     private static string GetLocationFromConnectionStringForAccess(string RawConnectionString)
     {
      string ConnectionString;
      string prefijo = GetSufijo();
      int index = RawConnectionString.ToLower().IndexOf("dbq=");
      if (index == -1)
       throw new Exception("Invalid connection string for access");
      // Moves index past "dbq=" so it points at the first character of the path.
      index += 4;

      int index2 = RawConnectionString.ToLower().IndexOf(";",index);
      if (index2 == -1)
       throw new Exception("Invalid connection string for access");

      string storageLocation = RawConnectionString.Substring(index,index2-index);

      if (storageLocation.IndexOf(":") != -1 || storageLocation.StartsWith(@"\\"))
      {
       // Its an absolute path so leave it alone
      }
      else
       // Its a relative path so must be made absolute
       RawConnectionString = RawConnectionString.Substring(0,index) + MakeRelativeAbsolute(storageLocation) + RawConnectionString.Substring(index2,RawConnectionString.Length-index2);

      if (prefijo != "")
      {
       // Case-sensitive search, so a string containing only ".MDB" throws here.
       int i = RawConnectionString.IndexOf(".mdb"); 
       if(i == -1)
        throw new Exception("NEWS: ConnectionString for MSACCESS was not in the correct format (1)");
       ConnectionString = RawConnectionString.Substring(0,i)+"_"+prefijo+RawConnectionString.Substring(i,RawConnectionString.Length-i);
       
       // Allow for a security database as well.
       i = ConnectionString.IndexOf(".mdw"); 
       // Absence of ".mdw" is not an error; the string then keeps only the .mdb rename.
       if(i != -1)
			ConnectionString = ConnectionString.Substring(0,i)+"_"+prefijo+ConnectionString.Substring(i,ConnectionString.Length-i);
       
      }
      else
       ConnectionString = RawConnectionString;

      return ConnectionString;

     }


     /// <summary>
     /// With no suffix the string is returned unchanged. Otherwise the value after the
     /// case-sensitive "database=" up to the next ";" gets "_" plus the suffix appended; a missing
     /// "database=" or trailing ";" throws.
     /// </summary>
     private static string GetLocationFromConnectionStringForSql(string RawConnectionString)
     {
      string ConnectionString;
      string prefijo = GetSufijo();
      if (prefijo != "")
      {
       //si lo multiplexamos, hay que ejecutar el cambio que se espera aqui abajo

       int index = RawConnectionString.IndexOf("database=");
       if (index == -1)
        throw new Exception("NEWS: ConnectionString for MSSQL was not in the correct format (1)");
       index += "database=".Length;
       int index2 = RawConnectionString.IndexOf(";",index);
       if (index2 == -1)
        throw new Exception("NEWS: ConnectionString for MSSQL was not in the correct format (2)");
       string database = RawConnectionString.Substring(index,index2-index)+"_"+prefijo;
       ConnectionString = RawConnectionString.Substring(0,index) + database+RawConnectionString.Substring(index2,RawConnectionString.Length-index2);
      }
      else
       ConnectionString = RawConnectionString;

      return ConnectionString;
     }

     /// <summary>
     /// Trims the setting and keeps it when it contains ":" or starts with "\\", otherwise resolves
     /// it against the application folder. When GetSufijo is non-empty it then appends two
     /// backslashes and the upper-cased suffix. A missing setting throws.
     /// </summary>
     private static string GetLocationFromConnectionStringForFile(string RawConnectionString)
     {
      if (RawConnectionString == null)
       throw new Exception("StorageLocation for the application setting must be specified.\nCheck web.config settings.");
		
      string StorageLocation;
      string TmpLocation = RawConnectionString.Trim();

      // Check for a UNC or absolute path
      if (TmpLocation.IndexOf(":") != -1 || TmpLocation.StartsWith(@"\\"))
       StorageLocation = TmpLocation;
      else
       StorageLocation = MakeRelativeAbsolute(TmpLocation);

      string prefijo = GetSufijo();
      if (prefijo !="")
       prefijo = @"\\"+prefijo.ToUpper();

      return StorageLocation + prefijo;
     }

     /// <summary>
     /// Joins a relative path onto the physical folder of the current request, given by
     /// MapPath("."). One leading backslash is dropped and a trailing one ensured on the base, so
     /// the join has one separator; EatPath then resolves leading "..\" parts. Example: base
     /// "C:\site\app" and "..\data" give "C:\site\data".
     /// </summary>
     private static string MakeRelativeAbsolute(string relativePath)
     {
      string absolutePath = HttpContext.Current.Server.MapPath(".");

      // Strip off the leading \ if its there
      if (relativePath.StartsWith(@"\"))
       relativePath = relativePath.Substring(1, relativePath.Length-1);

      if (!absolutePath.EndsWith(@"\"))
       absolutePath += @"\";

      EatPath(ref absolutePath, ref relativePath);

      absolutePath += relativePath;

      return absolutePath;
     }

     /// <summary>
     /// Consumes each leading "..\" of sl by cutting the last folder from path, which must end in a
     /// backslash. For path "C:\site\app\" and sl "..\..\db" the loop yields "C:\site\", then
     /// "C:\", leaving sl "db". A ".." anywhere other than the start stays in sl.
     /// </summary>
     private static void EatPath(ref string path, ref string sl)
     {
      try
      {
       // If there are no more '..'s to process, just return
       if (sl.IndexOf("..") == -1)
        return;

       int index = 0;

       // We may have multiple '..'s
       while (sl.StartsWith(@"..\"))
       {
        // Find the 2nd last index of '\'
        index = path.LastIndexOf(@"\",path.Length-2);
        // More "..\" groups than the path has folders throws, rather than producing a partial
        // path.
        if (index == -1)
         throw new Exception("Invalid storage location specified");

        path = path.Substring(0, index+1);
        sl = sl.Substring(3,sl.Length-3);
       }
      }
      catch { throw; }
     }

     /// <summary> Gets a value for a key </summary>
     /// <param name="prefijo"> Prefix to use for the key </param>
     /// <param name="key"> The Key </param>
     /// <returns> true if Config value equals YES, FALSE in other cases.</returns>  
     public static bool GetConfig(string prefijo, string key)
     {        
		// Falls back to the unprefixed key only when the prefixed key is absent; for example,
		// prefix "ab" and key "Flag" read "abFlag" if set, else "Flag". The comparison with "YES"
		// is case-sensitive, so "yes" gives false.
		if ( ConfigurationSettings.AppSettings[ prefijo + key ]==null)
			prefijo = "";
		return "YES" == ConfigurationSettings.AppSettings[prefijo + key];
	 }

     /// <summary>
     /// Concatenates in lower case every segment of APPL_MD_PATH between "ROOT/" and the last "/".
     /// For "/LM/W3SVC/1/ROOT/a/b/c" that is "a/b", which becomes "ab"; an application directly
     /// under ROOT, such as ".../ROOT/app", gives an empty string.
     /// </summary>
     public static string GetPrefijo()
     {
      
	  string prefijo = "";
      string pathCompleto = HttpContext.Current.Request.ServerVariables["APPL_MD_PATH"];//path completo del metabase

      int scaIni = pathCompleto.ToLower().IndexOf("root/") + 4;//inicio del path a la aplicación sin "LM/W3SVC/1/ROOT"

      if (pathCompleto.ToLower().IndexOf("root/") == -1)
       return string.Empty;
      int scaFin = pathCompleto.LastIndexOf(@"/", pathCompleto.Length - 1);//el ultimo "/" del path (el de mas a la drcha)
      if (scaFin == scaIni)
       return string.Empty;



      prefijo = pathCompleto.Substring(scaIni + 1, scaFin - (scaIni + 1)).Replace("/", "").ToLower();


      return prefijo;
     }

     /// <summary>
     /// Returns in lower case only the third-from-last segment of APPL_MD_PATH, when it lies after
     /// "ROOT/". For "/LM/W3SVC/1/ROOT/a/b/c", the first pass steps from the slash before "c" to
     /// the one before "b", and the second steps to the one before "a" and takes "a". With fewer
     /// than three segments after ROOT, such as ".../ROOT/a/b", the result is empty.
     /// </summary>
     public static string GetSufijo()
     {
      string prefijo = "";
      string pathCompleto = HttpContext.Current.Request.ServerVariables["APPL_MD_PATH"];//path completo del metabase

      int scaIni = pathCompleto.ToLower().IndexOf("root/") + 4;//inicio del path a la aplicación sin "LM/W3SVC/1/ROOT"

      if (pathCompleto.ToLower().IndexOf("root/") == -1)
       return prefijo;
      int scaFin = pathCompleto.LastIndexOf(@"/");//el ultimo "/" del path (el de mas a la drcha)
      int scaFin2 = 0;
      // Runs at most two passes and stops once scaFin reaches the slash right after ROOT; only the
      // even pass captures a segment.
      for (int i = 1; scaFin != -1 && (scaFin >= scaIni+1 && i <= 2); scaFin = scaFin2, i++)
      {
       scaFin2 = pathCompleto.LastIndexOf(@"/", scaFin - 1);
       if (i % 2 == 0)
        prefijo = pathCompleto.Substring(scaFin2 + 1, scaFin - scaFin2 - 1).ToLower() + prefijo;
      }

      return prefijo;
     }

     /// <summary>
     /// Needs a live request, since it reads MapPath, User and APPL_MD_PATH directly. All settings
     /// are read afresh on each call, and GetStorageLocation throws before any component is created
     /// when StorageType is missing or unknown. ExpandedSize is passed by reference straight
     /// through to Go.
     /// </summary>
     public static byte[] DoCall(string Call, byte[] ParametersArray, ref int ExpandedSize, int C_MAX_UNCOMPRESSED)
     {
      byte[] Result;
      string xmlFilesLocation = HttpContext.Current.Server.MapPath("");
      string user = GetCurrentUser();
      bool anon = !HttpContext.Current.User.Identity.IsAuthenticated;
      string prefix = GetPrefijo();
      string storageLocation = GetStorageLocation();
      string[] drillthroughmembers = GetDrillThroughFixedMembers();
      bool useUnicode = GetUseUnicode();
      bool hideOneMemberDimension = GetHideOneMemberDimension();

      if (Environment.OSVersion.Platform == PlatformID.Win32NT)
      {
       // Windows NT 5.1 and later use CallW2003, while NT 5.0 and non-NT platforms use Call; both
       // receive identical arguments.
       if ((Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor != 0) || Environment.OSVersion.Version.Major >= 6) // Windows XP, 2003 ó Vista
       {
        Ixnetra.News.Server.Complus.CallW2003 x = new Ixnetra.News.Server.Complus.CallW2003();
        Result = x.Go(xmlFilesLocation, Call, ParametersArray, ref ExpandedSize, C_MAX_UNCOMPRESSED, user, storageLocation, anon, prefix, drillthroughmembers, useUnicode, hideOneMemberDimension);
       }
       else
       {
        Ixnetra.News.Server.Complus.Call objCall = new Ixnetra.News.Server.Complus.Call();
        Result = objCall.Go(xmlFilesLocation, Call, ParametersArray, ref ExpandedSize, C_MAX_UNCOMPRESSED, user, storageLocation, anon, prefix, drillthroughmembers, useUnicode, hideOneMemberDimension);
       }
      }
      else
      {
       Ixnetra.News.Server.Complus.Call objCall = new Ixnetra.News.Server.Complus.Call();
       Result = objCall.Go(xmlFilesLocation, Call, ParametersArray, ref ExpandedSize, C_MAX_UNCOMPRESSED, user, storageLocation, anon, prefix, drillthroughmembers, useUnicode, hideOneMemberDimension);
      }
      return Result;
     }

    }

}
