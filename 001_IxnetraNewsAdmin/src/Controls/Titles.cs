using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	///		Descripción breve de Titles.
	/// </summary>
	public class Titles : BaseControl
	{
		#region Variables protegidas
		protected System.Web.UI.WebControls.Label lblSubtitle;
		protected System.Web.UI.WebControls.Table tblMain;
		protected System.Web.UI.WebControls.TableCell cellLine;
		protected System.Web.UI.WebControls.Label lblTitle;
		protected PathBar pathBar;
		#endregion
		#region Variables privadas
		private System.Collections.Specialized.ListDictionary _titleBar;
		/// <summary>
		/// Defaults to 1; applied to cellLine as pixels, so 3 gives a 3px line.
		/// </summary>
		private int _separatorLineWidth = 1;
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Re-adding moves tblMain to the end of this control's children.
			this.Controls.Add(tblMain);
			this.SetLineHeight();
			// A title bar replaces the title label with the path bar, which shares the same
			// dictionary.
			if (_titleBar!=null)
			{
				pathBar.PathInfo = _titleBar;
				pathBar.Visible = true;
				lblTitle.Visible = false;
			}
			else
			{
				pathBar.Visible = false;
				lblTitle.Visible = true;
			}


		}

		#region Metodos y Propiedades
		public System.Collections.Specialized.ListDictionary TitleBar
		{
			get {return _titleBar;}
			set {_titleBar = value;}
		}
		public string Title
		{
			get{return lblTitle.Text;}
			set { lblTitle.Text = value; }
		}
		public string Subtitle
		{
			get{return lblSubtitle.Text;}
			set { lblSubtitle.Text = value; }
		}
		public int SeparatorLineWidth
		{
			get{return _separatorLineWidth;}
			set
			{
				// Applied at once and again at Load, so cellLine must already exist when this is
				// set.
				_separatorLineWidth = value;
				SetLineHeight();
			}
		}

		private void SetLineHeight()
		{
			cellLine.Height = _separatorLineWidth;		
		}
		#endregion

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
