/*
 * Resolves named settings for the remoting client. The HTTP server comes from an explicit value,
 * or else is derived from the assembly's own location. Timeout and size values are read from the
 * application config, with fixed defaults when absent. When the assembly was loaded from an http
 * code base, the config is skipped and the derivation is not done.
 */
namespace Ixnetra.Remoter.Interception
{
	using System;
	using System.Configuration;
	using System.Reflection;
	using Ixnetra.Remoter.Client;

	public class AppSettings
	{
		static string httpServer = null;

		public static void SetHttpServer ( string pHttpServer )
		{
			httpServer = pHttpServer;
		}

		public static string GetHttpServer ()
		{
			return httpServer ;
		}
		
		

		public static string Get ( string Name )
		{
			string codeBase		= (string) typeof(AppSettings).Assembly.CodeBase;
			// A code base beginning with http means the assembly was loaded over the web, so local
			// configuration is not read.
			bool bClient		= ( codeBase.StartsWith ("http") );

			object o			= null;
			switch (Name)
			{
				case "httpServer":
					if ( httpServer != null ) o = httpServer;
					else if ( ! bClient )
					{
						// try to get the server to use
						string Dlls = codeBase;
						string a = "" ;
						int indexOf;
						while ( a.ToLower() != "/bin" && a.ToLower() != "/dlls"  )
						{
							indexOf = Dlls.LastIndexOf ("/");
							a		= Dlls.Substring(indexOf);
							Dlls	= Dlls.Substring(0,indexOf);
						}
						Dlls		= Dlls.ToLower().Replace("client","service");
						o			= Dlls;
					}
					if ( o == null )
						throw new Exception ( "Missing httpServer value from app.config");
					return o.ToString();
				case "httpSecondsTimeout":
					if ( ! bClient )
					{
						o			= ConfigurationSettings.AppSettings["httpSecondsTimeout"];
					}

					// Default used when the key is absent or the code base is http: 15.
					if ( o == null )
						return "15";
					return o.ToString();
				case "MaxUncompressedSize":
					if ( ! bClient )
					{
						o			= ConfigurationSettings.AppSettings["MaxUncompressedSize"];
					}

					// Same fallback rule, with a default of 8.
					if ( o == null )
						return "8";
					return o.ToString();
				default:
					throw new Exception ( "Value " + Name + " is undefined");
			}
		}
	}
}
