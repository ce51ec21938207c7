/*
 * Persists per-user HTTP state in a News folder under local application data. This covers a cookie
 * container in a file named Cookies, plus saved credentials looked up by prefix and URL. The
 * methods here lock on the CookieMananger type. Monitor locks are re-entrant, so public methods
 * can call the private stream helpers while already holding the lock.
 */
using System;
using System.IO;
using Ixnetra.News.Serializing;
using System.Net;
using System.Runtime.Serialization.Formatters.Binary;

namespace Ixnetra.Remoter.Interception
{
	public partial class CookieMananger
	{
		private static Stream GetWriteStream (string name)
		{
			lock ( typeof (CookieMananger ))
			{
				// FileMode.Create truncates any existing file, so each save replaces the previous
				// cookies.
				FileStream fs = new FileStream(GetUserPath()+name,FileMode.Create,FileAccess.Write);
				return fs;
			}
		}

		private static string GetUserPath ()
		{
			lock ( typeof (CookieMananger ))
			{
				string userPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\News";
				if (!Directory.Exists(userPath))
					Directory.CreateDirectory(userPath);
				return userPath + @"\";
			}
		}

		private static Stream GetReadStream (string name)
		{
			lock ( typeof (CookieMananger ))
			{
				// OpenOrCreate makes a first read create an empty file, which GetContainer treats
				// as having no cookies yet.
				FileStream fs = new FileStream(GetUserPath()+name,FileMode.OpenOrCreate,FileAccess.Read);
				return fs;
			}
		}

		public static CookieContainer GetContainer()
		{
			lock ( typeof (CookieMananger ))
			{
				Stream stream = null;
				try
				{
					
					stream = GetReadStream("Cookies");
					CookieContainer cc = null;

					if (stream.Length == 0)
						cc = new CookieContainer (5,5,128 );
					else
					{
						Serializator ser = new Serializator();
						// Read back through Serializator, while SaveContainer writes with
						// BinaryFormatter.
						cc = (CookieContainer) ser.Deserialize(stream);
					}
					return cc;
				}
				finally
				{
					if ( stream != null ) stream.Close();
				}
			}
		}

		public static void SaveContainer ( CookieContainer c )
		{
			lock ( typeof (CookieMananger ))
			{
				Stream stream = null;
				try
				{
					BinaryFormatter f = new BinaryFormatter();
					stream = GetWriteStream("Cookies");
					f.Serialize(stream , c);
				}
				finally
				{
					if ( stream != null ) stream.Close();
				}
			}
		}

		public static void LoadHTTPCredential ( string url , out string user ,out string password , string prefix )
		{
			lock ( typeof (CookieMananger ))
			{
				user = null;password = null;
				string[] credentials = GetHTTPFile();

				for ( int i=0 ; i<credentials.Length ; i+=3)
				{
					if (credentials[i] == prefix + "-" + url)
					{
						user = credentials[i+1];
						password = credentials[i+2];
						break;
					}
				}
			}
		}
	}
}
