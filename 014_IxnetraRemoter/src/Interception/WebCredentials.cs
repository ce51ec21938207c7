namespace Ixnetra.Remoter.Interception
{
	using System;
	using System.Net;

	/// <summary>
	/// User, password and authentication type for the web server ("WWW") or the proxy ("PROXY").
	/// Undefined sends no credentials until the server asks for them.
	/// </summary>
	[Serializable]
	public class WebCredentials
	{
		public string prefix;
		public string username;
		public string password;
		public AuthenticationType autenticationType = AuthenticationType.Undefined;

		public WebCredentials ( string prefix )
		{
			this.prefix = prefix;
		}

		/// <summary>
		/// Basic credentials are sent with the first request.
		/// </summary>
		public bool RequiresPreAuthenticate
		{
			get { return autenticationType == AuthenticationType.Basic; }
		}

		/// <summary>
		/// The credentials for url: NTLM without a user name logs on as the current user;
		/// Undefined and None give none.
		/// </summary>
		public ICredentials CreateNetworkCredentials ( string url , bool isProxy )
		{
			if ( autenticationType == AuthenticationType.NTLM && ( username == null || username == "" ) )
				return CredentialCache.DefaultCredentials;
			if ( autenticationType != AuthenticationType.NTLM && autenticationType != AuthenticationType.Basic )
				return null;

			NetworkCredential credential = new NetworkCredential ( username , password );
			if ( isProxy )
				return credential;
			CredentialCache cache = new CredentialCache();
			cache.Add ( new Uri ( url ) , autenticationType.ToString() , credential );
			return cache;
		}
	}
}
