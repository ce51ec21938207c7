namespace Ixnetra.News.ExceptionsManager
{
	using System;
	using Ixnetra.News.Resources;

	public class Settings
	{
		private const string REL_LOG_DIR = "log";

		/// <summary>
		/// Gets this applications current directory.
		/// </summary>
		/// <returns>The Current Directory</returns>
		private static string GetCurrentDirectory()
		{
			return Tx.FullPathToResource.Replace("news.resource.dat", "");
		}


		public static string LogDirectory = GetCurrentDirectory() + Settings.REL_LOG_DIR;
	}
}
