// Stand-in for the licence component KeyManager.ManagerClass, which can't be had here.
// It holds no licence and makes none: validation and activation always fail, it reports no
// licence, and it creates no activation number. The messages are the ones the callers look for
// (006 Deployment.GetClientVersion, 001 License_Activate).
using System;

namespace KeyManager
{
	public class ManagerClass
	{
		/// <summary>
		/// No licence is installed, so the server's licence counts as expired.
		/// </summary>
		public void ValidateServer()
		{
			throw new Exception("License expired: no license is installed in this server.");
		}

		/// <summary>
		/// No key is valid here.
		/// </summary>
		public void ActivateServer(string rik)
		{
			throw new Exception("Invalid key.");
		}

		/// <summary>
		/// No licence: no registered connections and no expiration date.
		/// </summary>
		public void GetServerInformation(ref int maxConns, ref object expiration)
		{
			maxConns = 0;
			expiration = "";
		}

		/// <summary>
		/// No activation number is made for any serial.
		/// </summary>
		public string CreateActivationNumber(string serial)
		{
			throw new Exception("Invalid key.");
		}
	}
}
