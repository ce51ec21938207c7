/*
 * Chooses a WebProxy from the current user's Internet Settings registry key. Reset builds an
 * ordered list of candidate configurations that always ends with NONE. Resolve works through that
 * list from the current index and moves to the next entry whenever GetProxy throws. Callers can
 * also step forward with TryNextConfiguration, and CanTryMoreConfigurations tells them whether
 * entries remain. All state is static and shared by the process.
 */
namespace Ixnetra.Remoter.Interception
{
	using System;
	using System.Collections;
	using System.IO;
	using System.Net;
	using Microsoft.Win32;
	using Ixnetra.Remoter.Interception.AutoProxy;

	/// <summary>
	/// The proxy of the browser's connection settings, one configuration after another:
	/// automatic detection, configuration script, explicit server and, last, no proxy.
	/// A configuration whose script can't be found or run gives way to the next one.
	/// </summary>
	public class Proxy
	{
		private const string C_SETTINGS = @"Software\Microsoft\Windows\CurrentVersion\Internet Settings";

		private static ArrayList _settings = null;
		private static int _current = 0;
		private static bool _resolved = false;
		private static WebProxy _proxy = null;

		public static void Reset ()
		{
			lock ( typeof ( Proxy ) )
			{
				_settings = new ArrayList();
				RegistryKey key = Registry.CurrentUser.OpenSubKey ( C_SETTINGS );
				if ( key != null )
				{
					RegistryKey connections = key.OpenSubKey ( "Connections" );
					byte[] flags = connections == null ? null : connections.GetValue ( "DefaultConnectionSettings" ) as byte[];
					// Automatic detection is added only when byte 8 of DefaultConnectionSettings
					// has bit value 8 set; the length check skips arrays that are too short.
					if ( flags != null && flags.Length > 8 && ( flags[8] & 8 ) != 0 )
						_settings.Add ( ProxySettingTypes.AUTOMATICALLY_DETECT );
					if ( key.GetValue ( "AutoConfigURL" ) != null )
						_settings.Add ( ProxySettingTypes.CONFIGURATION_SCRIPT );
					if ( Convert.ToInt32 ( key.GetValue ( "ProxyEnable" , 0 ) ) != 0 && key.GetValue ( "ProxyServer" ) != null )
						_settings.Add ( ProxySettingTypes.EXPLICIT_SERVER );
					key.Close();
				}
				// NONE is always added last, so the list is never empty and the fallback in
				// Resolve has an end.
				_settings.Add ( ProxySettingTypes.NONE );
				_current = 0;
				_resolved = false;
				_proxy = null;
			}
		}

		public static bool CanTryMoreConfigurations
		{
			// True while the current index is before the final NONE entry; with three entries,
			// indexes 0 and 1 give true.
			get { Init(); return _current < _settings.Count - 1; }
		}

		public static void TryNextConfiguration ()
		{
			Init();
			// The index stops at the last entry instead of running past it. Clearing _resolved
			// makes the next property read build the proxy again.
			if ( _current < _settings.Count - 1 )
				_current++;
			_resolved = false;
		}

		public static ProxySettingTypes SettingType
		{
			get { Resolve(); return (ProxySettingTypes) _settings[_current]; }
		}

		public static WebProxy WebProxy
		{
			get { Resolve(); return _proxy; }
		}

		public static string Name
		{
			get { Resolve(); return _proxy == null ? "" : _proxy.Address.Host; }
		}

		public static int Port
		{
			get { Resolve(); return _proxy == null ? 0 : _proxy.Address.Port; }
		}

		private static void Init ()
		{
			if ( _settings == null )
				Reset();
		}

		private static void Resolve ()
		{
			Init();
			lock ( typeof ( Proxy ) )
			{
				while ( ! _resolved )
				{
					try
					{
						_proxy = GetProxy ( (ProxySettingTypes) _settings[_current] );
						_resolved = true;
					}
					catch
					{
						// the last configuration (NONE) can't fail
						TryNextConfiguration();
					}
				}
			}
		}

		private static WebProxy GetProxy ( ProxySettingTypes type )
		{
			RegistryKey key = Registry.CurrentUser.OpenSubKey ( C_SETTINGS );
			switch ( type )
			{
				case ProxySettingTypes.AUTOMATICALLY_DETECT:
					// A 2048-character buffer of NULs is passed by ref, and the detected URL is
					// cut at its first NUL.
					string url = new string ( '\0' , 2048 );
					// A zero return means no script was found; the exception makes Resolve move on
					// to the next configuration.
					if ( WinINet.DetectAutoProxyUrl ( ref url , url.Length , WinINet.PROXY_AUTO_DETECT_TYPE_DHCP | WinINet.PROXY_AUTO_DETECT_TYPE_DNS_A ) == 0 )
						throw new Exception ( "No proxy configuration script was detected" );
					return FromScript ( url.Substring ( 0 , url.IndexOf ( '\0' ) ) );
				case ProxySettingTypes.CONFIGURATION_SCRIPT:
					return FromScript ( (string) key.GetValue ( "AutoConfigURL" ) );
				case ProxySettingTypes.EXPLICIT_SERVER:
					string server = (string) key.GetValue ( "ProxyServer" );
					// A per-protocol value such as "http=h:80;ftp=f:21" becomes "h:80". A single
					// "host:port" value has no http= entry and is used as it is.
					foreach ( string entry in server.Split ( ';' ) )
						if ( entry.StartsWith ( "http=" ) )
							server = entry.Substring ( 5 );
					string bypass = (string) key.GetValue ( "ProxyOverride" , "" );
					return new WebProxy ( server , bypass.IndexOf ( "<local>" ) != -1 );
				default:
					return null;
			}
		}

		/// <summary>
		/// Runs the configuration script (jsproxy.dll) for the server's address: "PROXY host:port; ..."
		/// gives the first proxy, "DIRECT" none.
		/// </summary>
		private static WebProxy FromScript ( string scriptUrl )
		{
			// The finally block deletes the temporary file even when the download or the script
			// evaluation throws.
			string file = Path.GetTempFileName();
			try
			{
				new WebClient().DownloadFile ( scriptUrl , file );
				AutoProxyHelperFunctions helperFunctions = new AutoProxyHelperFunctions();
				helperFunctions.IsResolvable	= new IsResolvableDelegate ( FuncionesPAC.IsResolvable );
				helperFunctions.GetIPAddress	= new GetIPAddressDelegate ( FuncionesPAC.GetIPAddress );
				helperFunctions.ResolveHostName	= new ResolveHostNameDelegate ( FuncionesPAC.ResolveHostName );
				helperFunctions.IsInNet			= new IsInNetDelegate ( FuncionesPAC.IsInNet );
				Uri server = new Uri ( AppSettings.Get ( "httpServer" ) );
				// Only the first answer before ';' counts. For example, "PROXY p:8080; DIRECT"
				// gives "PROXY p:8080", which becomes the address "p:8080".
				string result = WinINet.UnsafeGetProxy ( helperFunctions , file , server.AbsoluteUri , server.Host ).Split ( ';' )[0].Trim();
				if ( ! result.StartsWith ( "PROXY " ) )
					return null;
				return new WebProxy ( result.Substring ( 6 ).Trim() );
			}
			finally
			{
				File.Delete ( file );
			}
		}
	}
}
