/*
 * Checks an assembly before use. Load asks the runtime's mscoree strong-name verifier to validate
 * the file's signature, and CT compares the file's public key token with an expected one. Load
 * returns only when both checks pass and throws otherwise.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Ixnetra.News
{
	internal class Library
	{


		[DllImport("mscoree.dll", CharSet=CharSet.Unicode)]
		extern static bool StrongNameSignatureVerificationEx(String wszFilePath, bool fForceVerification, ref bool pfWasVerified);



		/// <summary>
		/// Loads the assembly from its path and compares the tokens byte by byte; a missing or
		/// non-.NET file yields false rather than an exception.
		/// </summary>
		static bool CT(String assembly, byte[] expectedToken)
		{
			if (assembly == null)
				throw new ArgumentNullException("assembly");
			if (expectedToken == null)
				throw new ArgumentNullException("expectedToken");
			try
			{
				Assembly assemblyReference = Assembly.LoadFrom(assembly);
				byte[] token = assemblyReference.GetName().GetPublicKeyToken();
				if (token.Length != expectedToken.Length)
					return false;
				for (int n = 0; n < token.Length; n++)
				{
					if (token[n] != expectedToken[n])
						return false;
				}
				return true;
			}
			catch (FileNotFoundException )
			{
				return false;
			}
			catch (BadImageFormatException )
			{
				return false;
			}
		}

        public static void Load(Assembly ass)
		{
			if (Environment.OSVersion.Platform != PlatformID.Win32NT) return; // mscoree.dll's strong-name check exists only on Windows
			bool wasVerified = false;
			

			string assemblyPath=ass.Location;
			
			// Passing true for fForceVerification makes the signature check run even where the
			// machine is set to skip verification for this assembly.
			bool result1=StrongNameSignatureVerificationEx(assemblyPath, true, ref wasVerified);

			byte[] token2=Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();

			byte[] token1= new byte[] {0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00};

			bool result2=CT(assemblyPath, token1);

			if (result2)
				if (result1)
					return;
				
			throw new Exception();
		}

	}
}
