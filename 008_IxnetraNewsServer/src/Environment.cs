using System;
using System.IO;
using Microsoft.Win32;
using System.Threading;


namespace Ixnetra.News.Server
{
	/// <summary>
	/// NEWS Server environment.
	/// </summary>
	public class Environment
	{
		/// <summary>
		/// These settings are process-wide statics shared by every thread, unlike the current user.
		/// </summary>
		private static string _route = null;
		private static string _appName = null;
		private static string _storageLocation = null;
		private static string[] _drillThroughFixedMembers = null;
		private static bool _useUnicode = false;
		private static bool _HideOneMemberDimension;

		/// <summary>
		/// The current NEWS user.
		/// </summary>
		/// <exception cref="Exception">If the current identity could not be obtained.</exception>
		public static string CurrentUser
		{
			get {
				string user = GetCurrentUserFromThread();
				if (user != null)
					return user;
				throw new Exception("NEWS: The current identity could not be obtained.");
			}
		}

        /// <summary>
		/// To check if the user is anonymous.
		/// </summary>
		public static bool IsAnonymous
		{
			get {
				string data = GetDataFromThread();
				if (data != null)
					return data.StartsWith("X");
				// With no user stored on this thread, the caller is treated as anonymous.
				return true;
			}
        }

		private static string GetDataFromThread()
		{
			// The slot is per thread, so a user set on one thread is not seen on another.
			LocalDataStoreSlot slot = Thread.GetNamedDataSlot("NwUserId");
			if (slot != null)
				return (string)Thread.GetData(slot);
			return null;
		}

		/// <summary>
		/// Sets the file system path of the news server's root.
		/// </summary>
		/// <param name="path">Root Path.</param>
		public static void SetRoot(string path)
		{
			_route = path;
		}

		/// <summary>
		/// Sets the name of the application that is being served by this server.
		/// </summary>
		/// <param name="appName">Application Name.</param>
		public static void SetAppName (string appName)
		{
			_appName = appName;
		}

		/// <summary>
		/// Gets the name of the application.
		/// </summary>
		/// <value>The name of the applicaiton.</value>
		public static string AppName
		{
			get
			{
				return _appName;
			}
		}

		/// <summary>
		/// Maps a filename to the file system.
		/// </summary>
		/// <param name="filename">File name.</param>
		public static string MapPath(string filename)
		{
			if (_route == null)
				throw new Exception("Path could not be mapped");
				
			// The root is joined with a single backslash, so a root given with a trailing
			// backslash yields a doubled separator.
			return _route + @"\" + filename;
		}

		/// <summary>
		/// Sets the current NEWS user and indicates if it is an anonymous ID.
		/// </summary>
		/// <param name="user">User.</param>
		/// <param name="isAnonymousId">If anonymous id is true.</param>
		public static void SetCurrentUser(string user, bool isAnonymousId)
		{
			// The stored value is a one-character marker followed by the user name: "A" for a
			// known user, "X" for an anonymous one. For example, user "jo" set as anonymous is
			// stored as "Xjo" and read back as "jo".
			LocalDataStoreSlot slot = Thread.GetNamedDataSlot("NwUserId");
			if (!isAnonymousId)
				Thread.SetData(slot, "A" + user);
			else
				Thread.SetData(slot, "X" + user);
		}

		/// <summary>
		/// Clears the stored user.
		/// </summary>
		public static void ClearUser()
		{
			// Stores null in this thread's slot rather than freeing the named slot, so later reads
			// on this thread see no user until SetCurrentUser runs again.
			LocalDataStoreSlot slot = Thread.GetNamedDataSlot("NwUserId");
			Thread.SetData(slot, null);
		}

		private static string GetCurrentUserFromThread()
		{
			string data = GetDataFromThread();
			// Drops the one-character marker added by SetCurrentUser, so the caller gets the name
			// exactly as it was set.
			if (data != null)
				return data.Substring(1);
			return null;
		}

		/// <summary>
		///  Sets the database name
		/// </summary>
		/// <param name="location">Database name</param>
		public static void SetStorageLocation(string location)
		{
			_storageLocation = location;
		}
		public static string StorageLocation
		{
			get
			{
				return _storageLocation;
			}
		}

		/// <summary>
		/// Sets the fixed members configuration for drill through.
		/// </summary>
		/// <param name="info">[Type, Dimension, Value]</param>
		public static void SetDrillThroughFixedMembers(string[] info)
		{
			_drillThroughFixedMembers = info;
		}
		public static string[] DrillThroughFixedMembers
		{
			get
			{
				return _drillThroughFixedMembers;
			}
		}

		/// <summary>
		/// For use unicode for Greek 
		/// </summary>
		/// <param name="useUnicode">boolean</param>
		public static void SetUseUnicode(bool useUnicode)
		{
			_useUnicode = useUnicode;
		}
		public static bool UseUnicode
		{
			get
			{
				return _useUnicode;
			}
		}

		/// <summary>
		/// Turns display of dimension information on or off for one member dimensions
		/// </summary>
		/// <param name="HideOneMemberDimension">boolean</param>
		public static void SetHideOneMemberDimension(bool HideOneMemberDimension)
		{
			_HideOneMemberDimension = HideOneMemberDimension;
		}
		public static bool HideOneMemberDimension
		{
			get
			{
				return _HideOneMemberDimension;
			}
		}
		
		/// <summary>
		/// Gets the installation path of NEWS.
		/// </summary>
		public static string InstallPath
		{
			get
			{
				RegistryKey lm = Registry.LocalMachine;
				RegistryKey news = lm.OpenSubKey(@"SOFTWARE\Ixnetra\NEWS");
				// Stays empty when the key is missing, so the check below throws for a missing key
				// as well as a missing or non-string value.
				string path = "";
				if (news != null)
				{
					path = news.GetValue("InstallPath") as string;
					news.Close();
				}

				lm.Close();

				if (path == null || path == "")
					throw new Exception("NEWS: Could not find InstallPath value.");

				// Ensures a trailing backslash so callers can append file names directly.
				if (!path.EndsWith(@"\"))
					path+=@"\";
				return path;

			}
		}
	}
}
