/*
 * Translates the visible text of a user control after it loads. The current text of each Label,
 * HyperLink and Button in its control tree is replaced by Tx.Get of that text.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin
{
	/// <summary>
	///		Descripción breve de BaseControl.
	/// </summary>
	public class BaseControl : System.Web.UI.UserControl
	{
		

		public BaseControl()
		{
			
		}
		
		protected override void OnLoad(EventArgs e)
		{
			// base.OnLoad raises the Load event first, so text set in Load handlers is also
			// translated afterwards.
			base.OnLoad(e);
			
			ReplaceTextsRecursive(this);
		}
		/// <summary>
		/// Works depth-first: the descendants of a control are handled before the control itself is
		/// checked.
		/// </summary>
		internal static void ReplaceTextsRecursive(Control co)
		{
			foreach (Control c in co.Controls)
			{	
				ReplaceTextsRecursive(c);

				if (c is Label)
					((Label)c).Text = Tx.Get(((Label)c).Text);
				
				else if (c is HyperLink)
					((HyperLink)c).Text = Tx.Get(((HyperLink)c).Text);

				else if (c is Button)
					((Button)c).Text = Tx.Get(((Button)c).Text);
			}
		}
	}
}
