/*
 * Restores an exception that Writer serialized with BinaryFormatter. A SerializationException is
 * rewrapped with a localized message, while errors opening the file or casting the result
 * propagate unchanged. The stream is closed in every case.
 */
namespace Ixnetra.News.ExceptionsManager
{
	using System;
	using System.IO;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;

	using Ixnetra.News.Resources;

	internal class Reader
	{
		internal static Exception ReadException(string FullPath)
		{
			Exception ex = null;
			// Opened outside the try, so a missing or locked file throws before the finally and
			// needs no close.
			FileStream fs = new FileStream(FullPath, FileMode.Open);
			try
			{
				BinaryFormatter serializer = new BinaryFormatter();
				ex = (Exception)serializer.Deserialize(fs);
			}
			catch(SerializationException se) 
			{
				throw new Exception(Tx.Get("ERR_FAILED_TO_DESERIALIZE", se.Message), se);
			}
			finally
			{
				fs.Close();
			}
			return ex;
		}

	}
}
