/*
 * Stores remembered HTTP credentials as one flat string array of triples (key, user, password),
 * serialized with Serializator into the Credentials stream. Both methods lock on the class type,
 * so the read-modify-write in a save is not interleaved with another call in the same process.
 */
using System;
using System.Collections;
using System.IO;
using Ixnetra.News.Serializing;

namespace Ixnetra.Remoter.Interception
{
	/// <summary>
	/// Remembered HTTP credentials: a file of triples (prefix-url, user, password).
	/// </summary>
	public partial class CookieMananger
	{
		public static string[] GetHTTPFile ()
		{
			lock ( typeof (CookieMananger ))
			{
				Stream stream = null;
				try
				{
					stream = GetReadStream("Credentials");
					// An empty stream means nothing has been saved yet, and it yields an empty
					// array instead of being deserialized.
					if (stream.Length == 0)
						return new string[0];
					Serializator ser = new Serializator();
					return (string[]) ser.Deserialize(stream);
				}
				finally
				{
					if ( stream != null ) stream.Close();
				}
			}
		}

		public static void SaveHTTPCredential ( string url , string user , string password , string prefix )
		{
			lock ( typeof (CookieMananger ))
			{
				ArrayList credentials = new ArrayList(GetHTTPFile());
				for ( int i=0 ; i<credentials.Count ; i+=3)
				{
					// The key is the prefix, a dash, then the url; for prefix "p" and url "u" it
					// is "p-u". A match is removed, so the new triple replaces it at the end.
					if ((string) credentials[i] == prefix + "-" + url)
					{
						credentials.RemoveRange(i, 3);
						break;
					}
				}
				credentials.AddRange(new string[] { prefix + "-" + url, user, password });

				Stream stream = null;
				try
				{
					stream = GetWriteStream("Credentials");
					Serializator ser = new Serializator();
					ser.Serialize(stream , credentials.ToArray(typeof(string)));
				}
				finally
				{
					if ( stream != null ) stream.Close();
				}
			}
		}
	}
}
