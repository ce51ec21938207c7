/*
 * Wraps the Windows auto-proxy entry points: WinINet proxy URL detection and the jsproxy.dll
 * functions that run a downloaded PAC script. UnsafeGetProxy initialises the script engine with a
 * table of helper callbacks, then asks it for the proxy of one URL and host. It copies the answer
 * into a managed string and finally deinitialises the engine, so the three jsproxy calls must run
 * in that order.
 */
namespace Ixnetra.Remoter.Interception.AutoProxy
{
	using System;
	using System.Runtime.InteropServices;

	public class WinINet
	{
		public WinINet()
		{
		}

		/// <summary>
		/// Flags for DetectAutoProxyUrl that select DHCP or DNS A-record discovery.
		/// </summary>
		public const short PROXY_AUTO_DETECT_TYPE_DHCP	= 1;
		public const short PROXY_AUTO_DETECT_TYPE_DNS_A	= 2;

		[ DllImport( "wininet" , CharSet=CharSet.Ansi , SetLastError=true , ExactSpelling=true ) ]
		public static extern int DetectAutoProxyUrl ( 
			[ MarshalAs(UnmanagedType.VBByRefStr) ] ref string lpBuffer, int nSize, int Flags );
		
		[ DllImport ( "kernel32", EntryPoint="RtlMoveMemory", CharSet=CharSet.Ansi , SetLastError=true , ExactSpelling=true ) ]
		private static extern void CopyMemoryString ( 
			[ MarshalAs(UnmanagedType.VBByRefStr) ]
			ref string Destination, int Source, int Length );

		[ DllImport("kernel32", EntryPoint="RtlMoveMemory", CharSet=CharSet.Ansi , SetLastError=true, ExactSpelling=true ) ]
		private static extern void CopyMemoryStruct ( ref int destination  ,
			[ MarshalAs(UnmanagedType.Struct) ] ref AutoProxyHelperFunctions Source , int Length);
		
		[ DllImport ( "jsproxy.dll" ) ] 
		private static extern int InternetInitializeAutoProxyDll ( int dwVersion , 
			[ MarshalAs(UnmanagedType.LPStr)] string lpszDownloadedTempFile,
			int lpszMime,
			int lpAutoProxyHelperFunctions,
			int lpAutoProxyScriptBuffer);

		[ DllImport ( "jsproxy.dll" , CharSet=CharSet.Ansi , SetLastError=true , ExactSpelling=true ) ] 
		private static extern int InternetDeInitializeAutoProxyDll (int lpszMime, int reserved);

		[ DllImport (  "jsproxy.dll" ) ]
		private static extern int InternetGetProxyInfo ( 
			[ MarshalAs(UnmanagedType.LPStr) ] string lpszUrl , 
			int dwUrlLength , 
			[ MarshalAs(UnmanagedType.LPStr) ] string  lpszUrlHostName, 
			int dwUrlHostNameLength , 
			ref int lplpszProxyHostName , 
			ref int lpdwProxyHostNameLength );

		/// <summary>
		/// Calls the native entry points of jsproxy.dll to run the PAC file and
		/// returns the proxy to use for the given URL and host.
		/// </summary>
		unsafe internal static string UnsafeGetProxy ( AutoProxyHelperFunctions helperFunctions , string PACFile , string URL , string HOST)
		{
			try
			{
				// Builds the table layout passed to jsproxy: element 0 holds the address of
				// element 1, and elements 1 to 4 receive the 16 bytes of helperFunctions, which is
				// four 32-bit function pointers.
				int[] vtablePtrPtr = new int[5] ;
				CopyMemoryStruct ( ref vtablePtrPtr[1] , ref helperFunctions , 16);

				// Pinning keeps the array at one address while native code holds a pointer into
				// it; addresses are stored in int, so this layout only fits 32-bit pointers.
				fixed ( int *vtablePtr = &vtablePtrPtr[0] )
				{	
					vtablePtrPtr[0] = (int)vtablePtr + 4;
					// Zero means failure; the PAC file is passed by path, with no MIME type and no
					// in-memory script buffer.
					int ret = InternetInitializeAutoProxyDll ( 0 , PACFile , 0 , (int)vtablePtr , 0 );

					if ( ret == 0 )
						throw new Exception ( "Could not call InternetInitializeAutoProxyDll" );

					int lpszProxyHostName = 0;int lpdwProxyHostNameLength = 0;

					// On success the engine fills in a native pointer to the proxy string and a
					// length that is treated as including a terminating null.
					ret = InternetGetProxyInfo ( URL , URL.Length , HOST , HOST.Length , 
						ref lpszProxyHostName , ref lpdwProxyHostNameLength );

					if (ret == 0)
						throw new Exception  ( "Failed to invoke InternetGetProxyInfo");
					// Subtracting one drops that null; for example, a reported length of 15 gives
					// a 14-character proxy string copied from the native pointer.
					string proxyName = new string(' ',lpdwProxyHostNameLength-1);
					CopyMemoryString(ref proxyName,lpszProxyHostName,lpdwProxyHostNameLength -1);
					// Deinitialisation comes only after the string has been copied out of the
					// engine's memory.
					ret = InternetDeInitializeAutoProxyDll(0,0);
					if (ret == 0)
						throw new Exception ( "Could not call InternetDeInitializeAutoProxyDll" );

					return proxyName;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}
