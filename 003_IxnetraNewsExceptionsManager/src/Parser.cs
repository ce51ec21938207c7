/*
 * Turns exceptions into user-facing text, using localized labels from Tx for known cases. The
 * public ParseException tests the runtime type and casts to a private overload. Each overload
 * matches known message fragments to a label, or falls back to the original message. Every
 * overload catches its own errors and returns that error's message, so parsing itself does not
 * throw to the caller.
 */
namespace Ixnetra.News.ExceptionsManager
{
	using System;
	using System.Net;
	using Ixnetra.News.Resources;

	public class Parser
	{
		public static string ParseException(Exception ex)
		{
			string msg = string.Empty;

			// The is-tests run in order, so a subclass of a listed type takes that type's branch;
			// for example, ObjectDisposedException derives from InvalidOperationException. Any
			// unlisted type returns its own message.
			if(ex is WebException) 
				msg = ParseException((WebException)ex);
			else if(ex is NullReferenceException) 
				msg = ParseException((NullReferenceException)ex);
			else if(ex is InvalidOperationException) 
				msg = ParseException((InvalidOperationException)ex);
			else if(ex is System.Reflection.TargetInvocationException) 
				msg = ParseException((System.Reflection.TargetInvocationException)ex);
			else if(ex is System.Runtime.InteropServices.COMException) 
				msg = ParseException((System.Runtime.InteropServices.COMException)ex);
			else if(ex is System.Security.SecurityException) 
				msg = ParseException((System.Security.SecurityException)ex);
			else if(ex is System.Runtime.Serialization.SerializationException)
				msg = ParseException((System.Runtime.Serialization.SerializationException)ex);
			else if(ex is System.OverflowException)
				msg = ParseException((System.OverflowException)ex);
			else
				msg = ex.Message;
			return msg;
		}

		/// <summary>
		/// Matching is by substring, so any message containing "404" maps to the not-found label,
		/// even when the digits come from somewhere other than the status code.
		/// </summary>
		private static string ParseException(WebException ex)
		{
			try
			{
				string msg = ex.Message;
				if(ex.Message.IndexOf("404") != -1) 
					msg = GetLabel("ERR_HTTP_NOT_FOUND");
				else if(ex.Message.IndexOf("405") != -1) 
					msg = GetLabel("ERR_HTTP_METHOD_NOT_ALLOWED");
				else if(ex.Message.IndexOf("The underlying connection was closed") != -1) 
					msg = GetLabel("ERR_HTTP_CONNECTION_CLOSED");

				return msg;
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(NullReferenceException ex)
		{
			try
			{
				string msg = GetLabel("ERR_INTERNAL_ERROR") + "\n(" + ex.Message + ")";
				return msg;
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(InvalidOperationException ex)
		{
			try
			{
				string msg = GetLabel("ERR_INTERNAL_ERROR") + "\n(" + ex.Message + ")";
				return msg;
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.IO.FileNotFoundException ex)
		{
			try
			{
				string msg = GetLabel("LBL_FILE_NOT_FOUND") + ": " + ((System.IO.FileNotFoundException)ex.InnerException).FileName;
				return msg;
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.Reflection.TargetInvocationException ex)
		{
			try
			{
				// A missing file reported through reflection is shown as a label plus the file
				// name from the inner exception.
				if(ex.InnerException is System.IO.FileNotFoundException)
				{
					string msg = GetLabel("LBL_FILE_NOT_FOUND") + ": " + ((System.IO.FileNotFoundException)ex.InnerException).FileName;
					return msg;
				}
				else
				{
					// A message of exactly "?" is replaced by the exception's type name. Otherwise
					// the inner message is used; a null inner exception lands in the catch.
					if(ex.Message == "?")
						return ex.GetType().Name;
					else
						return ex.InnerException.Message;
				}
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.Runtime.InteropServices.COMException ex)
		{
			try
			{
				// Several message fragments map to the same label: the two drillthrough failures,
				// and the three access-denied cases below.
				if(ex.Message.IndexOf("Cannot execute drillthrough") != -1 || ex.Message.IndexOf("An unexpected internal error has occurred.") != -1)
				{
					string msg = GetLabel("ERR_CANNOT_EXECUTE_DRILLTHROUGH");
					return msg;
				}
				else if(ex.Message.IndexOf("Cannot open database requested in login") != -1)
				{
					string msg = GetLabel("ERR_DRILLTHROUGH_DB_LOGIN");
					return msg;				
				}
				else if(ex.Message.IndexOf("SQL Server does not exist or access denied") != -1 || ex.Message.IndexOf("Data source provider error") != -1 || ex.Message.IndexOf("The operation requested failed due to security problems") != -1)
				{
					string msg = GetLabel("ERR_DRILLTHROUGH_ACCESS_DENIED");
					return msg;
				}
				else
				{
					return ex.Message;
				}
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.Security.SecurityException ex)
		{
			try
			{
				if(ex.Message.IndexOf("Request of the permission of type") != -1)
				{
					// The English suffix is added after the localized label, unlocalized.
					string msg = GetLabel("ERR_DOTNET_PERMISSION_REQUIRED") + " (Permission Failed)";
					return msg;
				}
				else
				{
					return ex.Message;
				}
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.OverflowException ex)
		{
			try
			{
					string msg = GetLabel("ERR_OVERFLOW");
					return msg;
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		private static string ParseException(System.Runtime.Serialization.SerializationException ex)
		{
			try
			{
				// Takes the text between "Type " and the next space as the type name. For
				// "...Possible Version mismatch. Type MyLib.Item has...", start is just past "Type
				// ", end is the next space, and "MyLib.Item" replaces %1 in the label. If no space
				// follows, end is -1 and Substring throws, so the catch returns that error's
				// message.
				if(ex.Message.IndexOf("Possible Version mismatch") != -1)
				{
					int start = ex.Message.IndexOf("Type ") + 5;
					int end = ex.Message.IndexOf(" ", start);
					
					string TypeVersion = ex.Message.Substring(start, end - start);

					string msg = GetLabel("ERR_POSIBLE_VERSION_MISMATCH");
					msg = msg.Replace("%1", TypeVersion);
					return msg;
				}
				else
				{
					return ex.Message;
				}
			}
			catch(Exception err)
			{
				return err.Message;
			}
		}

		/// <summary>
		/// Helper method to enable easy and fast access to labels.
		/// </summary>
		/// <param name="s">The label token. (ID)</param>
		/// <returns>The localized string.</returns>
		private static string GetLabel(string s)
		{
			return Tx.Get(s);
		}
	}
}
