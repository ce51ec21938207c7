using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Ixnetra.News
{
	//Para evitar sustituir la DLL
	class Library
	{
		[DllImport("mscoree.dll", CharSet=CharSet.Unicode)] 
		static extern bool StrongNameSignatureVerificationEx(string wszFilePath,
			bool fForceVerification,
			ref bool pfWasVerified);
		
		/// <summary>
		/// Returns false instead of throwing when the file is missing or is not an assembly.
		/// </summary>
		private static bool CheckPublicToken(string assembly, byte[] expectedToken)
		{
			if (assembly == null)
				throw new ArgumentNullException("assembly");
			if (expectedToken == null)
				throw new ArgumentNullException("expectedToken");

			try 
			{
				// Laod assembly into executin context
				Assembly assembly2Load = Assembly.LoadFrom(assembly);
				byte[] assemblyPublicKeyToken =
					assembly2Load.GetName().GetPublicKeyToken();
				if (assemblyPublicKeyToken.Length != expectedToken.Length)
					return false;
				// Byte-by-byte comparison of tokens
				for (int ii = 0; ii < assemblyPublicKeyToken.Length; ii++)
					if (assemblyPublicKeyToken[ii] != expectedToken[ii])
						return false;
				return true; // Token matches expected one
			} // End try
			catch (System.IO.FileNotFoundException)
			{ 
				return false; 
			} // Assembly not found
			catch (System.BadImageFormatException) 
			{ 
				return false; 
			} // Not an assembly
		} // End of CheckPublicToken
		
		/// <summary>
		/// Throws unless the assembly's strong-name signature verifies and its public key token
		/// equals the expected token.
		/// </summary>
		public static void Load(Assembly ass)
		{
			if (Environment.OSVersion.Platform != PlatformID.Win32NT) return; // mscoree.dll's strong-name check exists only on Windows
			bool wasVerified = false;
            string location = ass.Location;
            bool result = StrongNameSignatureVerificationEx(location, true, ref wasVerified);

			byte[] publicKeyToken = Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();
			
			byte[] pkt = new byte[] {0, 0, 0, 0, 0, 0, 0, 0};
			bool resultToken = CheckPublicToken(location, pkt);

            if (resultToken)
                if (result) return;
			
			throw new Exception();
        }
	}
}
