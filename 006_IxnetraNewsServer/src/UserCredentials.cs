/*
 * Stores data-source logins as Credential objects under option path "/Credentials" through a
 * static BaseOptionsStorage. Each is keyed by the provider, server and catalog of an OlapCube, and
 * lookups return null when nothing is stored or the stored value is not a Credential.
 */
using System;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Server
{
	public class UserCredentials
	{
		const int C_ALL=268435455;
		internal static BaseOptionsStorage Base=new BaseOptionsStorage(4,true);

		static UserCredentials()
		{
		}

		Credential GetCredential(string key)
		{
			ValuePair vp=Base.baseGetOption("/Credentials",key);
			if(vp!=null)
			{
				try
				{
					return (Credential)vp.Value;
				}
				catch(InvalidCastException)
				{
					return null;
				}
			}
			else
				return null;
		}
		internal Credential GetCredential(OlapCube ds)
		{
			string key=BuildKey(ds);
			return GetCredential(key);
		}
		public Credential GetPartialCredential(OlapCube ds)
		{
			string key=BuildKey(ds);
			Credential c=GetCredential(key);
			// The returned object has its Password blanked before it leaves this class.
			if(c!=null) c.Password="";
			return c;
		}
		public void SaveCredential(Credential credential)
		{
			// Only the empty string is refused here; the name then becomes the option key.
			if(credential.Name=="") throw new Exception("The name for the credential must be specified");
			Base.baseSetOption("/Credentials",credential.Name,credential);
		}
		public void ResetCredential(Credential credential)
		{
			credential.Password="";
			SaveCredential(credential);
		}
		public void ResetCredential(OlapCube ds)
		{
			string key=BuildKey(ds);
			Credential c=GetCredential(key);
			if(c!=null)ResetCredential(c);
		}
		public void SaveCredential(OlapCube ds,string user, string pwd)
		{
			string key=BuildKey(ds);
			Credential c=new Credential(key,user,pwd);
			SaveCredential(c);
		}

		string BuildKey(OlapCube ds)
		{
			// Example: provider P, server S and catalog C give the key "P\tS\tC".
			return ds.Server.Provider+"\t"+ds.Server.Server+"\t"+ds.Catalog;
		}

	}//end class
}//end namespace
