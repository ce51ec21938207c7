namespace Ixnetra.Remoter.Interception.AutoProxy
{
	using System;
	using System.Runtime.InteropServices;
	using System.Net;

#if false // built from 021's copy (WebCredentialsStructs.cs): its delegates fit WinINet and FuncionesPAC
	public delegate int IsResolvableDelegate (
		[ MarshalAs ( UnmanagedType.LPStr) ] string lpszIPAddress
		);

	public delegate int IsInNetDelegate ( 
		[ MarshalAs ( UnmanagedType.LPStr) ] string lpszIPAddress ,
		[ MarshalAs ( UnmanagedType.LPStr) ] string dest ,
		[ MarshalAs ( UnmanagedType.LPStr) ] string mask);

	public delegate int GetIPAddressDelegate ( int lpszIPAddress , ref int size);
	
	public delegate int ResolveHostNameDelegate (
		[ MarshalAs ( UnmanagedType.LPStr) ] string lpszHost ,
		int lpszIPAddress , ref int size ,
		int flags ,
		int timeout ,
		int buf );
#endif
	
	
	public delegate int IsInNetDelegateForCallagain ( 
	int lpszIPAddress , int dest , int mask ,
	int lpszscriptlw , int pPacIpFunctions );
	
	public delegate int ResolveHostNameDelegateForAgain (
		int lpszHost ,
		int lpszIPAddress , int size ,
		int flags,
		int timeout ,
		int buf ,
		out int result );
	
	public delegate int SortIpListDelegate ( int unknown , int pvReserved );

	public class FuncionesPAC
	{
		private const Int32 ERROR_INSUFFICIENT_BUFFER	= 122;
		private const Int32 INTERNET_ERROR_BASE			= 12000;
		private const Int32 ERROR_INTERNET_NAME_NOT_RESOLVED = INTERNET_ERROR_BASE + 7;
		private const uint INADDR_NONE					= 0xffffffff;	//in winbase.h

		[ DllImport ( "kernel32", EntryPoint="RtlMoveMemory", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true) ]
		private static extern void CopyMemoryFromString(Int32 Destination, 
			[ MarshalAs ( UnmanagedType.VBByRefStr)] ref string Source, Int32 Length );
		
		[ DllImport ( "wsock32") ]
		private static extern uint inet_addr( [ MarshalAs(UnmanagedType.VBByRefStr)] ref string ip);
		
		
		public static int GetIPAddress(int lpszIPAddress, ref int size)
		{
			string strHostname = System.Net.Dns.GetHostName();
			return ResolveHostName(strHostname, lpszIPAddress, ref size);
		}

		
		public static int IsInNet( [ MarshalAs ( UnmanagedType.LPStr) ] string lpszIPAddress ,
			[ MarshalAs ( UnmanagedType.LPStr) ] string dest ,
			[ MarshalAs ( UnmanagedType.LPStr) ] string mask)
		{
			
			try
			{
				uint jpAddr;
				uint jpAddr1 = inet_addr(ref lpszIPAddress);
				jpAddr = inet_addr(ref dest);
				uint jpMask = inet_addr(ref mask);

				if ( (jpAddr == INADDR_NONE) || (jpAddr1 == INADDR_NONE) || ((jpAddr1 & jpMask) != jpAddr) ) return 0;

				return 1;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}


		public static int IsResolvable ([ MarshalAs ( UnmanagedType.LPStr) ] string lpszHost)
		{
			try
			{
				string ret = new string(' ' , 255);
				int size = ret.Length - 1;
				if ( internalResolveHostName(lpszHost,ref ret, 0, ref size) != 0)
					return 0;
				return 1;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		public static int ResolveHostName ([ MarshalAs ( UnmanagedType.LPStr) ] string lpszHost ,
			int lpszIPAddress,
			ref int size)
		{
			try
			{
				string ret = null;
				return internalResolveHostName(lpszHost,ref ret, lpszIPAddress ,ref size);
			}
			catch (Exception ex)
			{
				throw ex;
			}			
		}

		
		private static int internalResolveHostName ([ MarshalAs ( UnmanagedType.LPStr) ] string lpszHost ,
			ref string ret,
			int lpszIPAddress,
			ref int size)
		{
			try
			{
				IPHostEntry ipHeTest = System.Net.Dns.Resolve(lpszHost);
				IPAddress[] Hostaddr = ipHeTest.AddressList;

				if (Hostaddr.Length == 0)
					return ERROR_INTERNET_NAME_NOT_RESOLVED;

				string mystr=Hostaddr[0].ToString();
				mystr=mystr+'\0';

				if (mystr.Length > size)
				{
					size = 0;
					return ERROR_INSUFFICIENT_BUFFER;
				}
				
				if (ret == null)
					CopyMemoryFromString(lpszIPAddress , ref mystr , mystr.Length);
				else 
					ret = mystr;
				
				size = mystr.Length;

				return 0;
			}
			catch
			{
				return ERROR_INTERNET_NAME_NOT_RESOLVED;
			}
		}
	}
}
