using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Implements a panel which serves as the page content container.
	/// </summary>
	public class PageContent : System.Windows.Forms.Panel
	{
		public PageContent()
		{
			// Page content is painted white regardless of the surrounding designer colours.
			this.BackColor = Color.White;
			this.Name = "PageContent";
		}
	}
}
