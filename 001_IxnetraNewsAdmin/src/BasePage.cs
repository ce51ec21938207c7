/*
 * Applies the same text translation to every Label, HyperLink and Button on a page, after the
 * page's Load handlers have run.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for BasePage.
	/// </summary>
	public class BasePage : System.Web.UI.Page
	{
		public BasePage()
		{
		}

		
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			BaseControl.ReplaceTextsRecursive(this);
		}
	}
}
