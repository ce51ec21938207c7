/*
 * Writes exceptions to dated log files and reads them back. LogException builds a per-day folder
 * under Settings.LogDirectory, picks a time-based file name with GetFileName, and hands the
 * exception to Writer for binary serialization. GetException passes a stored path to Reader, which
 * restores the exception object.
 */
using System;
using System.IO;
using System.Security.Permissions;
using Ixnetra.News.Resources;

namespace Ixnetra.News.ExceptionsManager
{
	/// <summary>
	/// The Manager will handle all exception related action.
	/// </summary>
	public class Manager
	{
		public Manager()
		{
		}

		/// <summary>
		/// Returns the full path of the written file, or an empty string on any failure, including
		/// an empty log directory, since the catch below swallows everything.
		/// </summary>
		public static string LogException(Exception ex)
		{
			try
			{
				string R = Ixnetra.News.ExceptionsManager.Settings.LogDirectory;
				if(R == String.Empty)
					throw new Exception( Tx.Get("ERR_LOGGING_EXCEPTION"), ex);
				if(!R.EndsWith("\\"))
					R += "\\";

				// Adds a yyyyMMdd subfolder, so each day's logs share one directory.
				R += DateTime.Now.Year.ToString("0000") +
					DateTime.Now.Month.ToString("00") +
					DateTime.Now.Day.ToString("00") +
					"\\";

				if(!Directory.Exists(R))
					Directory.CreateDirectory(R);

				string FileName = GetFileName(R);
				Writer.WriteException(ex, R + FileName);

				return R + FileName;
			}
			catch
			{
				return "";
			}
		}


		public static Exception GetException(string FullPath)
		{
			return Reader.ReadException(FullPath);
		}

		private static string GetFileName(string Dir)
		{
			// Builds a name like "14_05_09.exc" for 14:05:09.
			string Name = DateTime.Now.Hour.ToString("00") + "_" +
				DateTime.Now.Minute.ToString("00") + "_" +
				DateTime.Now.Second.ToString("00") + ".exc";

			// When that name is taken, the name is rebuilt from the clock without separators,
			// repeating until no file of that name exists.
			while(File.Exists(Dir + Name))
				Name = DateTime.Now.Hour.ToString("00") +
					DateTime.Now.Minute.ToString("00") +
					DateTime.Now.Second.ToString("00") + ".exc";
			return Name;
		}
	}
}
