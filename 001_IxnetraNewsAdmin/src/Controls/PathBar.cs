using System;
using System.Collections;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	///		Descripción breve de PathBar.
	/// </summary>
	public class PathBar : BaseControl
	{
		/// <summary>
		/// Public and replaceable, as Titles does; null renders nothing.
		/// </summary>
		public System.Collections.Specialized.ListDictionary PathInfo = new System.Collections.Specialized.ListDictionary();
		
		protected System.Web.UI.WebControls.Table Table1;
		protected System.Web.UI.WebControls.TableCell cell;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (this.PathInfo!=null)
			{
				int cont=0;
				foreach (System.Collections.DictionaryEntry o in this.PathInfo)
				{
					HyperLink link  = new HyperLink();
					link.CssClass = "titulos";
					// Keys appear untranslated here; the ReplaceTextsRecursive pass after Load
					// then sends each link text through Tx.Get.
					link.Text = (string)o.Key;
					link.NavigateUrl = (string)o.Value;
					cell.Controls.Add(link);
					cont++;
					// No separator follows the last entry.
					if (cont<PathInfo.Count)
					{
						Label label = new Label();
						label.CssClass="titulos";
						label.Text = " > ";
						cell.Controls.Add(label);
					}
				}
			}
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
