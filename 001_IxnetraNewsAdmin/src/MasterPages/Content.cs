using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Ixnetra.News.Admin.MasterPages
{
	///<summary>
	///	This control allows you to specify the contents for to cutomize the contents
	///	of a region in a master page.
	///</summary>
	[ToolboxData("<{0}:Content width=300 height=100 runat=server></{0}:Content>")]
	public class Content : Panel
	{
		#region PlaceHolder Extensions
		internal string _templateSourceDirectory;
		/// <summary>
		/// Returns only what was assigned to _templateSourceDirectory; null until it is set.
		/// </summary>
		public override string TemplateSourceDirectory
		{
			get {return _templateSourceDirectory;}
		}
		#endregion
	}
}
