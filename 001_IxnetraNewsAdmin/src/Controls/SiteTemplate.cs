using System;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Admin.MasterPages;


namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	///		Descripción breve de SiteTemplate.
	/// </summary>
	public class SiteTemplate : UserControl
	{
		
		/// <summary>
		/// Three Region placeholders, each with its own naming scope.
		/// </summary>
		protected MasterPages.Region Header;
		protected MasterPages.Region Content;
		protected MasterPages.Region Footer;

		/// <summary>
		/// Empty; this derives from UserControl, not BaseControl, so the control translates no
		/// texts itself.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		#region Código generado por el Diseñador de Web Forms
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: esta llamada es requerida por el Diseñador de Web Forms de ASP.NET.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Método necesario para admitir el Diseñador. No se puede modificar
		///		el contenido del método con el editor de código.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
