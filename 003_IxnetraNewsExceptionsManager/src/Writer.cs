/*
 * Serializes an exception to a file with BinaryFormatter, overwriting any existing file at that
 * path. A serialization failure is rethrown wrapped with a localized message. Manager.LogException
 * catches it and returns an empty path.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

using Ixnetra.News.Resources;

namespace Ixnetra.News.ExceptionsManager
{
	internal class Writer
	{
		internal static void WriteException(Exception ex, string FullPath)
		{
			FileStream fs = new FileStream(FullPath, FileMode.Create);
			BinaryFormatter serializer = new BinaryFormatter();
			try
			{
				serializer.Serialize(fs, ex);
			}
			catch(SerializationException se) 
			{
				throw new Exception(Tx.Get("ERR_FAILED_TO_SERIALIZE", se.Message), se);
			}
			finally
			{
				// Runs on success and on failure, so the file handle is released before any
				// rethrown error leaves the method.
				fs.Close();
			}
		}
	}
}
