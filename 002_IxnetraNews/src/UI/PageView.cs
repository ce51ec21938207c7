using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
//
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.UI.Controls;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// IMPORTANTE:
	/// El origen de coordenadas de la vista es el de un view normal. Sin embargo PageView al no ser finalmente
	/// renderizado se encarga de crear el siguiente view (PageContents) y desplazar al mismo para controlar el
	/// origen de las vistas de sus controles
	/// </summary>
	public class PageView : BaseElementView
	{
		internal PageContent _PageContent;
		internal PageContent PageContent;
		internal Point PageContentLocation;
		internal Size PageContentSize;
		private System.Windows.Forms.Label label1;
		private SelectionMovingRectangle PageContentCanva;

		public Page Content
		{
			get { return (Page)(object)_Content; }
		}

		// Contenido de la página. Estas son las vistas de cada control alistado por orden de creación.
		internal ArrayList ControlViews = new ArrayList();

		// Controla el estado de cambio de vista.
		private ViewStyleEnum _PrevViewStyle = ViewStyleEnum.None;

		private System.ComponentModel.Container components = null;

		private PageView()
			: base(null)
		{
			
		}

		/// <summary>
		/// Builds the inner PageContent first and hooks its Resize to the same handler as this
		/// view, so the page-number label and canvas are repositioned whenever either control
		/// changes size.
		/// </summary>
		public PageView(BaseElement Page)
			: base(Page)
		{
			this._PageContent = new PageContent();
			Page _P = (Page)Page;

			this.Controls.Add(this._PageContent);
			this._PageContent.Location = new Point(1, 1);
			this._PageContent.Resize += new System.EventHandler(this.PageView_Resize);

			InitializeComponent();

			// Subscribes after InitializeComponent so the label exists before the first
			// notification reaches NF_Changed or NF_Resize.
			this.Content.Notify += new BaseElement.NotifyDelegate(Control_Notify);
		}
		/// <summary>
		/// Liberar los recursos que se estén utilizando.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
				if (components != null) 
					components.Dispose();
			base.Dispose(disposing);
		}

		#region Código generado por el Diseñador de componentes
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label1.AutoSize = true;
			this.label1.BackColor = System.Drawing.Color.Transparent;
			this.label1.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.label1.Location = new System.Drawing.Point(32, 88);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(53, 22);
			this.label1.TabIndex = 1;
			this.label1.Text = "Page1";
			this.label1.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.Controls.Add(this.label1);
			this.label1.BringToFront();
			this.BackColor = System.Drawing.Color.White;  
			this.ForeColor = System.Drawing.SystemColors.Window;
			
			this.Name = "PageView";
			this.Size = new System.Drawing.Size(408, 240);
			this.Resize += new System.EventHandler(this.PageView_Resize);
		}
		#endregion

		// Es importante destacar que mientras que la vista de la página se encarga de controladar la propia página,
		// los controles son atendidos por la vista del control
		/// <summary>
		/// Metodo denominado cuando Page notifica un cambio en si misma
		/// </summary>
		/// <param name="Notification"></param>
		internal void Control_Notify(NotifyEnum Notification)
		{
			// PAGE_CREATE runs resize, then view creation, then the label update; the views need
			// the page size already set, and the number label is written last.
			switch (Notification)
			{
				case NotifyEnum.PAGE_RESIZE:
					NF_Resize();
					break;
				case NotifyEnum.PAGE_CREATE:
					NF_Resize();
					// On first creation ControlViews is empty, so every control of the page gets a
					// new view here.
					NF_PagesCreateNewViews(Notification); // Necesario al crear por primera vez
					NF_Changed();
					break;
				case NotifyEnum.PAGE_CHANGED:
					NF_Changed();
					break;
				case NotifyEnum.PAGE_VIEW_CHANGED:
					NF_Resize();
					this.PagesViewChanged();
					break;
				case NotifyEnum.PAGE_MOVE:
				case NotifyEnum.PAGE_APPEND:
				case NotifyEnum.PAGE_NEW_PAGES:
					break;
				// Creation and z-order changes share one pass: it rebuilds ControlViews so its
				// order matches Content.Controls, moving existing views before creating new ones.
				case NotifyEnum.CONTROL_CREATE:
				case NotifyEnum.CONTROL_CREATING:
				case NotifyEnum.CONTROL_ZORDER_CHANGED:
					NF_PagesCreateNewViews(Notification);
					break;
			}
		}
		/// <summary>
		/// Renderiza PageDesignView
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The border and shadow are drawn only in PageLayout mode; in other view styles only
			// the base painting happens. Mono may still paint a view its report view has just
			// removed (no longer in a ReportView), which Windows parks unpainted.
			if (ReportView != null && ReportView._ViewStyle == ViewStyleEnum.PageLayout)
			{
				Pen pen = new Pen(Color.Black);
				// The outline is 3 pixels smaller than the control, which leaves a 2-pixel strip
				// on the right and bottom for the shadow lines drawn next.
				e.Graphics.DrawRectangle(pen, 0, 0, this.Width - 3, this.Height - 3);
				e.Graphics.DrawRectangle(pen, this.Width - 2, 2, 1, this.Height - 3);
				e.Graphics.DrawRectangle(pen, 2, this.Height - 2, this.Width - 3, 1);

				Brush b = new SolidBrush(SystemColors.AppWorkspace);
				// These fill the shadow's outer corners with the workspace colour so the shadow
				// looks offset rather than square.
				e.Graphics.FillRectangle(b, this.Width - 2, 0, 2, 2);
				e.Graphics.FillRectangle(b, 0, this.Height - 2, 2, 2);
			}
		}

		private void NF_Changed()
		{
			this.label1.Text = "- " + this.Content.Number.ToString() + " -";
		}

		private void NF_Resize()
		{
			this.SuspendLayout();

			PageLayout.UnitY H;
			PageLayout.UnitX W;

			// In landscape the paper width and height are swapped, with each value converted
			// between the X and Y unit types.
			if (this.Content.PaperOrientation == Ixnetra.News.PageLayout.PageOrientationEnum.Portrait)
			{
				H = this.Content.Report.PaperSize.Height;
				W = this.Content.Report.PaperSize.Width;
			}
			else
			{
				H = Ixnetra.News.PageLayout.Converter.UnitXToUnitY(this.Content.Report.PaperSize.Width);
				W = Ixnetra.News.PageLayout.Converter.UnitYToUnitX(this.Content.Report.PaperSize.Height);
			}

			// size is the printable area inside the margins and sizeout is the whole sheet, both
			// in pixels scaled by Zoom; for example Zoom 0.5 halves both.
			Size size = new Size((int)(Converter.UnitToPixelX(W - this.Content.Margins.Left - this.Content.Margins.Right) * this.Zoom), (int)(Converter.UnitToPixelY(H - this.Content.Margins.Top - this.Content.Margins.Bottom) * this.Zoom));
			Size sizeout = new Size((int)(Converter.UnitToPixelX(W) * this.Zoom), (int)(Converter.UnitToPixelY(H) * this.Zoom));

			this._PageContent.Size = sizeout;
			this.PageContentSize = size;

			// 24/01/2006 Arreglo de la sincronización en el Title View
			this.Size = new Size(sizeout.Width + 4, sizeout.Height + 4);

			if (this._PageContent.Visible)
				this.Invalidate();

			this.ResumeLayout();
		}

		private void PagesViewChanged()
		{
			// Propagamos el cambio a todos los hijos
			for (int i = 0; i < this.ControlViews.Count; i++)
			{
				BaseControlView BCV = (BaseControlView)this.ControlViews[i];
				BCV.internalControl_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
			}
		}

		private void PageView_Resize(object sender, EventArgs e)
		{
			// The label font grows with Zoom, so the label keeps its size relative to the page;
			// the label is centred horizontally and sits three label heights above the bottom
			// edge.
			this.label1.Font = new System.Drawing.Font("Arial", 12F * this.Zoom, FontStyle.Bold);
			this.label1.Left = this.Width / 2 - this.label1.Width / 2;
			this.label1.Top = this.Height - this.label1.Height * 3;
			if (PageContentCanva!= null)
			{
				PageContentCanva.Location = new Point(PageContentLocation.X, PageContentLocation.Y - 1);
				PageContentCanva.Size = new Size(PageContentSize.Width, PageContentSize.Height + 1);
			}
		}

		/// <summary>
		/// Keeps the rule that ControlViews[i] shows Content.Controls[i]. A mismatching slot is
		/// first filled by moving a later view that already shows that control, and a new view is
		/// created only when none exists.
		/// </summary>
		private void NF_PagesCreateNewViews(NotifyEnum Notification)
		{
			for (int i = 0; i < this.Content.Controls.Count; i++)
			{
				bool Create;
				if (i < this.ControlViews.Count)
					Create = ((BaseControlView)ControlViews[i]).Content != Content.Controls[i];
				else
					Create = true;

				if (Create)
				{
					// Buscamos ya que puede haber una referencia de la vista que sea igual y hay que mover
					// en lugar de crear. El caso contrario (ControlView)ControlsDesignViews[i] == null
					for (int j = i + 1; j < ControlViews.Count; j++)
					{
						if (((BaseControlView)ControlViews[j]).Content == Content.Controls[i])
						{
							BaseControlView temp = (BaseControlView)ControlViews[j];
							ControlViews.RemoveAt(j);
							ControlViews.Insert(i, temp);
							// Index 0 is the back-most control, so a moved view goes to the back
							// there and to the front otherwise.
							if (i == 0)
								temp.SendToBack();
							else
								temp.BringToFront();
							Create = false;
							break;
						}
					}

				}

				if (Create)
				{
					// Creamos la vista auxiliar que corresponda con el control y la insertamos en la colección
					// ControlDesignView tiene que ser capaz de insertarse después de otro en la colección y crearse y destruirse por si solo
					// Es exactamente igual que en CreateNewReportView
					System.Type tipo = this.Content.Controls[i].GetType();
					// Each control type must carry a ControlViewAttribute; without one, indexing
					// [0] throws. The view type named there is built with the control as its only
					// constructor argument.
					ControlViewAttribute rva = (ControlViewAttribute)tipo.GetCustomAttributes(typeof(ControlViewAttribute), false)[0];
					System.Type tipoViewer = rva.ControlType;
					object[] _params = new object[1] { this.Content.Controls[i] };
					BaseControlView oView = (BaseControlView)Activator.CreateInstance(tipoViewer, _params);

					oView.PageView = this;

					// Esto es importante. El orden en ControlViews es el mismo que en la páginas
					this.ControlViews.Insert(i, oView);

					// Los añadimos con Visible a false para evitar saltos de pantalla
					oView.Visible = false;

					// Si esta en modo de vista por controles, crear las tabs necesarias y agrupar los controles
					if (ReportView.ViewStyle == ViewStyleEnum.ControlLayout)
					{
						AddControlViewToTab(oView);
						// Inicializamos la localización y el tamaño
						oView.internalControl_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
					}
					else
					{
						// Ahora se añade al PageContent
						oView.Dock = DockStyle.None;
						PageContent.Controls.Add(oView);
					}

					// Lo mandamos al frente
					oView.BringToFront();

					// Notificamos de la creación
					oView.internalControl_Notify(Notification);

					// Si la notificación no es CONTROL_CREATING la hacemos visible en la colección
					// Esto es importante por si hay atributos definidos que no deben permitir el cambio
					// de posición o de tamaño
					if (Notification != NotifyEnum.CONTROL_CREATING)
						oView.Visible = true;
				} // Create
			} // for i


			// In ControlLayout mode tabs may have been added above, so the headers and the active
			// tab are refreshed once after the loop.
			if (ReportView.ViewStyle == ViewStyleEnum.ControlLayout)
			{
				ReportView.tabViews.RefreshTabPageHeaders();
				ReportView.CheckActiveTab();
			}

		} // NF_PagesCreateNewViews

		/// <summary>
		/// Places this page's control views where the report view's style shows them. In page
		/// layout they sit on the page's own sheet, offset by the left and top margins (with the
		/// printable area outlined when the report view shows the printing canvas). In web layout
		/// they sit on the report view's single canvas, each page below the printable areas of the
		/// pages before it, and the page views themselves are hidden. In control layout each view
		/// gets a tab. The views are moved when the style changes (and always in control layout,
		/// whose tabs are rebuilt), then placed and sized again.
		/// </summary>
		internal void RebindPageContent()
		{
			ReportView rep = this.ReportView;
			if (rep == null)
				return;
			ViewStyleEnum style = rep.ViewStyle;

			switch (style)
			{
				case ViewStyleEnum.WebLayout:
					this.PageContent = rep._PageContent;
					int top = 0;
					foreach (PageView view in rep.PageViews)
					{
						if (view == this)
							break;
						top += view.PageContentSize.Height;
					}
					this.PageContentLocation = new Point(0, top);
					this.Visible = false;
					break;
				case ViewStyleEnum.ControlLayout:
					this.PageContent = rep._PageContent;
					this.PageContentLocation = new Point(0, 0);
					this.Visible = false;
					break;
				default:
					this.PageContent = this._PageContent;
					this.PageContentLocation = new Point(
						(int)(Converter.UnitToPixelX(this.Content.Margins.Left) * this.Zoom),
						(int)(Converter.UnitToPixelY(this.Content.Margins.Top) * this.Zoom));
					this.Visible = true;
					break;
			}

			if (style == ViewStyleEnum.PageLayout && rep.ShowPrintingCanvas)
			{
				if (PageContentCanva == null)
				{
					PageContentCanva = new SelectionMovingRectangle();
					PageContentCanva.CreatingNewControl = true;
					this._PageContent.Controls.Add(PageContentCanva);
				}
				PageContentCanva.Location = new Point(PageContentLocation.X, PageContentLocation.Y - 1);
				PageContentCanva.Size = new Size(PageContentSize.Width, PageContentSize.Height + 1);
				PageContentCanva.SendToBack();
			}
			else if (PageContentCanva != null)
			{
				PageContentCanva.Parent.Controls.Remove(PageContentCanva);
				PageContentCanva = null;
			}

			if (style != _PrevViewStyle || style == ViewStyleEnum.ControlLayout)
			{
				foreach (BaseControlView view in this.ControlViews)
				{
					if (view.Parent != null)
						view.Parent.Controls.Remove(view);
					if (style == ViewStyleEnum.ControlLayout)
					{
						AddControlViewToTab(view);
					}
					else
					{
						view.Dock = DockStyle.None;
						this.PageContent.Controls.Add(view);
					}
				}
				_PrevViewStyle = style;
				if (style == ViewStyleEnum.ControlLayout && this.ControlViews.Count > 0)
				{
					rep.tabViews.RefreshTabPageHeaders();
					rep.CheckActiveTab();
				}
			}

			foreach (BaseControlView view in this.ControlViews)
				view.internalControl_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
		}

		private void AddControlViewToTab(BaseControlView ControlView)
		{
			// Primero obtenemos el título y el tooltip
			string Title = ControlView.Content.GetTitle();
			string ToolTip = ControlView.Content.GetTooltip();
			// Después creamos la Tab
			System.Windows.Forms.TabPage NewPage = new TabPage(Title);
			NewPage.BackColor = Paleta.BlancoFondo;
			NewPage.ToolTipText = ToolTip;
			// The page gets its window before the view goes in: Mono moves a view whose window exists
			// only into a parent whose window exists (else the view stays off screen).
			NewPage.CreateControl();
			NewPage.Controls.Add(ControlView);

			// Y ajustamos las medidas y posición
			ControlView.Size = NewPage.Size;
			ControlView.Dock = DockStyle.Fill;

			// Relacionamos la Tab con la ControlView
			NewPage.Tag = ControlView;

			// Añadimos las Tab al control de TabPage
			this.ReportView.tabViews.TabPages.Add(NewPage);
		} // AddControlViewToTab
	}
}
