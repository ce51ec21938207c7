using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	///		Descripción breve de Footer.
	/// </summary>
	public abstract class Footer : BaseControl
	{
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Set during Load; the ReplaceTextsRecursive pass in BaseControl.OnLoad then hands
			// this already translated text to Tx.Get again.
			Label1.Text = Tx.Get("LBL_COPYRIGHT_FOOTER");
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
