/*
 * Sends the browser to Show_Error.aspx with the message URL-encoded in the E parameter. The
 * exception overload logs through Manager first and then shows the exception's Message.
 */
using System;
using System.Web;
using Ixnetra.News.ExceptionsManager;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for ErrorHandler.
	/// </summary>
	public class ErrorHandler
	{
		public ErrorHandler()
		{
		}

		public static void Show(string text, HttpResponse response)
		{
			response.Redirect ("Show_Error.aspx?E="  + HttpContext.Current.Server.UrlEncode(text));
		}

		/// <summary>
		/// Logging happens before the redirect, because Response.Redirect ends the response.
		/// </summary>
		public static void Show(System.Exception ex, HttpResponse response)
		{
			Manager.LogException(ex);
			Show(ex.Message, response);
		}

	}
}
