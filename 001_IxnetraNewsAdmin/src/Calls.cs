/*
 * Sends a named remote call. Params is serialized and passed to RemoteServer.Common.DoCall, and
 * the byte response is inflated if needed and then deserialized. A result that is an Exception is
 * thrown instead of returned.
 */
using System;
using System.Web;
using System.Reflection;
using System.IO;
using System.Security.Principal;
using System.EnterpriseServices;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Ixnetra.News.RemoteServer;
using Ixnetra.News.Serializing;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for Calls.
	/// </summary>
	public class Calls
	{
		public static object Call(string classAndMethod, params object[] Params)
		{
			Serializator s = new Serializator();
			
			MemoryStream msp = new MemoryStream();
			s.Serialize(msp, Params);
			byte[] buffer = msp.ToArray();
			msp.Close();

			int C_MAX_UNCOMPRESSED = 10;
			// Stays -1 unless DoCall reports a compressed response, which is then read through an
			// InflaterInputStream.
			int ExpandedSize = -1; 
			byte[] Response = null;

			try
			{
				Response = Ixnetra.News.RemoteServer.Common.DoCall(classAndMethod, buffer, ref ExpandedSize, C_MAX_UNCOMPRESSED);
			}
			catch (Exception e)
			{
				throw e;
			}

			// A null or empty response yields null, so callers get no result rather than an error.
			if (Response == null || Response.Length == 0)
				return null;

			Stream stream;
			
			if (ExpandedSize != -1)
				stream = new InflaterInputStream(new MemoryStream(Response, false));
			else
				stream = new MemoryStream(Response, false); 
			object returnObj = s.Deserialize(stream);
			stream.Close();
			if (returnObj is Exception)
			{
				// A TargetInvocationException is unwrapped so that the caller gets the exception
				// thrown by the invoked method.
				if (returnObj.GetType() == typeof(System.Reflection.TargetInvocationException))
					throw((Exception)returnObj).InnerException;
				
				throw (Exception)returnObj;
			}
			return returnObj;
		}
	}
}
