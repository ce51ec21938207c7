/*
 * A PlaceHolder that is also a naming container, so the IDs of controls placed in it are scoped to
 * the region.
 */
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Ixnetra.News.Admin.MasterPages
{
	/// <summary>
	/// Summary description for PlaceHolder.
	/// </summary>
	public class Region : PlaceHolder, INamingContainer
	{
		#region Constructor

		public Region()
		{
		}

		

		#endregion
		
	}
}
