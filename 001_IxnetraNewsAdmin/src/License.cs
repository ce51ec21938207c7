/*
 * Reads license data from the server when constructed: the registered connection count and the
 * expiration date. An expiration value that differs from the text form of DateTime.MaxValue is
 * kept, and it marks the license as a trial.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin
{	
	/// <summary>
	/// Summary description for License.
	/// </summary>
	public class License
	{
		private object[] _licenseInfo;
		private string _expirationDate;

		public License()
		{
			_licenseInfo = GetLicenseInfo();  
            string licenseKey = _licenseInfo[1].ToString();
            // Builds day/month/year from DateTime.MaxValue without zero padding, giving
            // "31/12/9999". The server value must match this text exactly to count as no expiry.
            object[] dateComparer = new object[]{DateTime.MaxValue.Day, "/", DateTime.MaxValue.Month, "/", DateTime.MaxValue.Year};
            if(!licenseKey.Equals(string.Concat(dateComparer)))
			    _expirationDate = _licenseInfo[1].ToString();
            
           
		}

		private string FormatDate(DateTime d)
		{
			return d.Day.ToString("00")+"/"+d.Month.ToString("00")+"/"+d.Year.ToString("0000");
		}
		
		/// <summary>
		/// Index 0 is the current time, 1 is the expiration value, 2 is the connection count and 3
		/// is a plain object.
		/// </summary>
		private object[] GetLicenseInfo()
		{
			int registeredConn = (int)Calls.Call("SystemOptions.GetRegisteredConnections");
			object expirationDate = Calls.Call("SystemOptions.GetExpirationDate");
			return new object[] {DateTime.Now, expirationDate, registeredConn, new object()};
		}

		private object[] DeserializeAndDecryptMark(MemoryStream m)
		{
			BinaryFormatter b = new BinaryFormatter();
			b.Binder = new MarkBinder();
			object[] result = (object[])b.Deserialize(m);
			return result;
		}

		/// <summary>
		/// Resolves only object arrays, object, DateTime, int and string, by type name and ignoring
		/// the assembly name. Any other type throws SerializationException.
		/// </summary>
		private sealed class MarkBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				Type t = Type.GetType(typeName);
				if (t == typeof(object[]) || t == typeof(object) || t == typeof(DateTime) || t == typeof(int) || t == typeof(string))
					return t;
				throw new SerializationException("Unexpected type in license mark: " + typeName);
			}
		}

		public string GetLicenseQuantity()
		{
			// A count of -1 shows the translated unlimited label.
			return _licenseInfo[2].ToString()=="-1" ? Tx.Get("LBL_UNLIMITED") : _licenseInfo[2].ToString();
		}

		public string GetExpirationDate()
		{
			return _expirationDate!=null ? _expirationDate : "";
		}

		public bool IsTrial
		{
			get {return _expirationDate!=null;}
		}
	}
}
