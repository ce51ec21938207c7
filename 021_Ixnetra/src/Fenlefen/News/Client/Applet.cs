/*
 * Fetches a display label for a key through the remote "Deployment.GetLabel" rule, returning the
 * key itself when the call throws.
 */
using System.Windows.Forms;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using News;
using Ixnetra.Remoter.Interception;
using Microsoft.Win32;

namespace Fenlefen.News.Client
{
	/// <summary>
	/// Summary description for Applet.
	/// </summary>
	public class Applet
	{
		internal static string GetLabel(string label)
		{
			try
			{
				return Ixnetra.Remoter.Rules.Call("Deployment.GetLabel", label).ToString();
			}
			catch
			{
				return label;
			}
		}
	}
}
