using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	///		Descripción breve de Header.
	/// </summary>
	public abstract class Header : BaseControl
	{
		/// <summary>
		/// Does nothing; the only Load work is BaseControl's text replacement for Label, HyperLink
		/// and Button children.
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
			// The Load handler is attached before base.OnInit runs.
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
