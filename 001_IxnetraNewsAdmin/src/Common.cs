using System.Web;
using System.Security.Principal;
using System.EnterpriseServices;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using System.Web.UI.WebControls;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for Common.
	/// </summary>
	public class Common
	{
		/// <summary>
		/// The class declares no members besides this empty constructor.
		/// </summary>
		public Common()
		{
		}

		/// <summary>
		/// Fills the list with the names of the OLAP providers in storage, in storage order.
		/// </summary>
		public static void LoadProviders(DropDownList list)
		{
			list.Items.Clear();
			OlapProvider[] providers = (OlapProvider[])Calls.Call("OlapProviders.GetProviders");
			if (providers != null)
				foreach (OlapProvider provider in providers)
					list.Items.Add(provider.Name);
		}
	}
}
