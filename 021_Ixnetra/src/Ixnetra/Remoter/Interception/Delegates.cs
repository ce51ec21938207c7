namespace Ixnetra.Remoter.Interception
{    		
	/// <summary>
	/// Types of Autenthication supported by the PROXY in case of needing username and password
	/// </summary>
	public enum AuthenticationType
	{
		NTLM	= 1, 
		Basic	= 2,
		None	= 0,
		Undefined	= -1
	}

	/// <summary>
	/// Types of Proxy Settings supported
	/// </summary>
	public enum ProxySettingTypes 
	{
		NONE,
		AUTOMATICALLY_DETECT,
		CONFIGURATION_SCRIPT,
		EXPLICIT_SERVER
	}
}
