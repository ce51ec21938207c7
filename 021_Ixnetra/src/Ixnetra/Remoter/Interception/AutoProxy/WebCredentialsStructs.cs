using System;
using System.Runtime.InteropServices;
using Ixnetra.Remoter.Interception;

namespace Ixnetra.Remoter.Interception.AutoProxy
{
	/// <summary>
	///  These are the functions that the .pac script can use:
	///  */
	///  int isResolvable(char *hostname);
	///  int32_t dnsResolve(char *hostname);
	///  int32_t myIpAddress();
	///  int isInNet(int32_t ipaddr, char *pattern, char *mask);
	/// *
	/// Delegate methods that work for this functions
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Ansi)]
	public struct AutoProxyHelperFunctions
	{
		[MarshalAs(UnmanagedType.FunctionPtr)]
		public IsResolvableDelegate IsResolvable;
		[MarshalAs(UnmanagedType.FunctionPtr)]
		public GetIPAddressDelegate GetIPAddress;
		[MarshalAs(UnmanagedType.FunctionPtr)]
		public ResolveHostNameDelegate ResolveHostName;
		[MarshalAs(UnmanagedType.FunctionPtr)]
		public IsInNetDelegate IsInNet;
	}

	/// <summary>
	/// Defines the IsResolvable method to be passed to the API call
	/// </summary>
	public delegate int IsResolvableDelegate(
		[MarshalAs (UnmanagedType.LPStr)] string lpFunction);

	/// <summary>
	/// Defines the ResolveHostName method to be passed to the API call
	/// </summary>
	public delegate int ResolveHostNameDelegate(
		[MarshalAs (UnmanagedType.LPStr)] string lpszHost, 
		int lpszIPAddress,
		ref int size);
    
	/// <summary>
	/// Defines the GetIPAddress method to be passed to the API call
	/// </summary>
	public delegate int GetIPAddressDelegate(
		int lpszIPAddress,
		ref int size);   

	/// <summary>
	/// Defines the IsInNet method to be passed to the API call
	/// </summary>
	public delegate int IsInNetDelegate(
		[MarshalAs (UnmanagedType.LPStr)] string lpszIPAddress,
		[MarshalAs (UnmanagedType.LPStr)] string dest,
		[MarshalAs (UnmanagedType.LPStr)] string mask);		
}
