/*
 * Works out the storage kind and connection text from the server's storage location, and reads
 * yes/no flags from Web.Config appSettings. GetConfig starts in the application folder and climbs
 * through parent folders, calling GetWebConfigValue in each one. GetWebConfigValue looks for the
 * prefixed key first and then the bare key, both through LeeNodo.
 */
using System;
using System.IO;
using System.Xml;

using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Serializing;


namespace Ixnetra.News.Server.Persistance
{
	/// <summary>
	/// Table of global parameters of the application.
	/// </summary>
	public class GlobalSettings
	{
        static GlobalSettings()
        {
        }

		public static PersistTypeEnum ConnectionType
		{
			get
			{
				try
				{
					string s = Ixnetra.News.Server.Environment.StorageLocation;

					if (s == null)	throw new Exception("Storage location is null");
					if (s.StartsWith("file://"))   return PersistTypeEnum.FILESYSTEM;
					if (s.StartsWith("mssql://"))   return PersistTypeEnum.MSSQL;
					if (s.StartsWith("mysql://"))   return PersistTypeEnum.MYSQL;
					if (s.StartsWith("msaccess://"))   return PersistTypeEnum.MSACCESS;
					throw new Exception("StorageType for the application setting must be specified.\nConnection String: " + ConnectionString);
				}
				catch
				{
					throw;
				}
			}
		}
		
		public static string ConnectionString
		{
			get
			{
				try
				{
					string s= Ixnetra.News.Server.Environment.StorageLocation;
					
					if (s==null)	throw new Exception("Storage location is null");
					
					return s.Substring(s.IndexOf("/") + 2);
				}
				catch
				{
					throw;
				}
			}
		}
        public static bool GetConfig(string prefijo, string key)
        {
            string appSettingsKey = prefijo + key;

            string ret = null;
            string path = Ixnetra.News.Server.Environment.MapPath("");
            // Drops the last character of the mapped path so that parentOf can find the folder's
            // own parent.
            path = path.Substring(0, path.Length - 1);

            ret = GetWebConfigValue(path + "\\Web.Config", prefijo, key);

            while (ret == null)
            {
                path = parentOf(path);
                if (path == "") break;

                ret = GetWebConfigValue(path + "\\Web.Config", prefijo, key);
            }

            // Only the exact, case-sensitive value "YES" counts as true; a missing key gives
            // false.
            return ret!=null && ("YES" == ret);
        }

        private static string parentOf(string path)
        {
            int pos = path.LastIndexOf("\\");
            // A backslash at index 2 or earlier, as in "C:\app", ends the climb before the drive
            // root.
            if (pos <= 2) return "";
            return path.Substring(0, pos);
        }

        private static string GetWebConfigValue(string path, string prefijo, string key)
        {
            if (!System.IO.File.Exists(path)) return null;

            string appSettingsKey = prefijo + key;

            System.Xml.XmlDocument doc;
            string ret;

            doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(path);

            ret = LeeNodo(doc, appSettingsKey);

            if (ret == null)
                ret = LeeNodo(doc, key);

            return ret;
        }

        private static string LeeNodo(XmlDocument doc, string key)
        {
            System.Xml.XmlNode nodo = doc.SelectSingleNode("//appSettings/add[@key='" + key + "']");
            return nodo != null ? nodo.Attributes["value"].Value : null;
        }
	}
}
