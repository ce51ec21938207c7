/*
 * Renders the control views of one report page into a Graphics, and can open a metafile to draw
 * into. OpenMetaFile creates OutputMetafile against this form's device context, optionally framed
 * to a target pixel size through the page layout Converter, and CloseMetafile disposes it.
 * RenderToGraphics picks the PageView with the requested page number and walks the report's page
 * content controls back to front. It hands each visible control view that overlaps the page to
 * RenderControl, which paints it and then recurses into its children. Rich text boxes are drawn
 * through PrintAndExportRiched, with their rectangles converted to twips.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using Ixnetra.News.PageLayout;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Windows.Forms;


namespace Ixnetra.News.UI.Controls
{
	internal class PrintAndExport : frmOutput
	{
		/// <summary>
		/// Must be set before RenderToGraphics, which reads its PageViews and _PageContent.
		/// </summary>
		public ReportView	ReportView;
		public Metafile			OutputMetafile = null;

		public PrintAndExport()
		{
		}

	
		public void OpenMetaFile(string Filename, Size targetSize)
		{
			OpenMetaFile(Filename, Size, null);
		}

		/// <summary>
		/// The frame rectangle of this Metafile constructor is in hundredths of a millimetre, so
		/// the centimetre size is multiplied by 1000 to match that unit before the fixed 1.38888
		/// factor is applied.
		/// </summary>
		public void OpenMetaFile(string Filename, Size targetSize, Control c)
		{
			Graphics gs = this.CreateGraphics();
			// The device context is held only while the metafile is created and is released right
			// after.
			IntPtr Hdc = gs.GetHdc();

			// Si c es null no necesitamos el tamaño del destino
			if (c == null)
				OutputMetafile = new Metafile(Filename, Hdc);
			else
			{
				Ixnetra.News.PageLayout.Converter conv = new Ixnetra.News.PageLayout.Converter(c.CreateGraphics());
				OutputMetafile = new Metafile(Filename, Hdc
					, new Rectangle(0, 0
					, (int)((double)(1.38888) * (double)(Ixnetra.News.PageLayout.Converter.UnitToCmX(conv.PixelToUnitX(targetSize.Width) * 1000)))
					, (int)((double)(1.38888) * (double)(Ixnetra.News.PageLayout.Converter.UnitToCmY(conv.PixelToUnitY(targetSize.Height) * 1000)))));
			}
			gs.ReleaseHdc(Hdc);
			gs.Dispose();
		}

		/// <summary>
		/// Unlike the file overload, c is dereferenced without a null check, so a control is
		/// required here.
		/// </summary>
		public void OpenMetaFile(Stream stream, Size targetSize, Control c)
		{
			Graphics gs=this.CreateGraphics();
			IntPtr Hdc=gs.GetHdc();

			Ixnetra.News.PageLayout.Converter conv=new Ixnetra.News.PageLayout.Converter(c.CreateGraphics());
			OutputMetafile=new Metafile(stream, Hdc
				, new Rectangle(0, 0
				, (int)((double)(1.38888)*(double)(Ixnetra.News.PageLayout.Converter.UnitToCmX(conv.PixelToUnitX(targetSize.Width)*1000)))
				, (int)((double)(1.38888)*(double)(Ixnetra.News.PageLayout.Converter.UnitToCmY(conv.PixelToUnitY(targetSize.Height)*1000)))));
			gs.ReleaseHdc(Hdc);
			gs.Dispose();
		}

		/// <summary>
		/// Does nothing when no metafile has been opened.
		/// </summary>
		public void CloseMetafile()
		{
			if (OutputMetafile != null)
				OutputMetafile.Dispose();
		}

		// Recibe destino, dimensiones de la página y renderiza el control con todos sus hijos
		internal void RenderControl(Graphics g, Control c, Point Location, System.Drawing.Rectangle totalSize)
		{
			bool visibleControl = true;
			Point location = c.Location;
			System.Drawing.Rectangle rectangle = new Rectangle(0, 0 , c.Width, c.Height);
			if (!(c is BaseControlView))
			{
				// Clips the control's rectangle against each ancestor, up to the nearest
				// BaseControlView or the top-level parent, with location accumulating offsets so
				// each ancestor is in c's coordinates. For example, c at (10,10) in a 50x50 parent
				// gives an ancestor rectangle of (-10,-10,50,50), which clips a 100x100 control to
				// (0,0,40,40).
				for (Control parent = c.Parent; ; parent = parent.Parent)
				{
					System.Drawing.Rectangle rectangle2 = new Rectangle(-location.X, -location.Y, parent.Width, parent.Height);
					if (rectangle.IntersectsWith(rectangle2))
						rectangle.Intersect(rectangle2);
					else
					{
						// A control wholly outside an ancestor is not painted, but its children
						// are still visited below.
						visibleControl = false;
						break;
					}
					location.Offset(parent.Left, parent.Top);
					if ((parent is BaseControlView) || (parent.Parent == null))
						break;
				}
			}
			
			// Solamente si el control no está fuera de la ventana
			if (visibleControl) 
			{
				// http://support.microsoft.com/kb/814945/es
				PaintEventArgs arguments = new PaintEventArgs(g, new System.Drawing.Rectangle(rectangle.Left, rectangle.Top, rectangle.Width, rectangle.Height));
				// Location is the control's offset on the page. Translating makes the control
				// paint at its own origin, and the clip keeps drawing within its visible part.
				g.TranslateTransform(Location.X, Location.Y);
				g.Clip = new Region(new System.Drawing.Rectangle(0, 0, rectangle.Width, rectangle.Height));
				c.Invalidate();		
				this.InvokePaintBackground(c, arguments);

				// If the control is a Rich Text Box convert it to text box
				if (c is RichTextBox)
				{
					try
					{
						int printFrom = 0;
						PrintAndExportRiched printAndExport = new PrintAndExportRiched((RichTextBox)c);
						// The bounds and page rectangle are identical, in twips, with the width
						// reduced by 3 and the height doubled. At 96 dpi, a 300x100 box at (96,48)
						// becomes location (1440,720) and size (4455,3000).
						PrintPageEventArgs ppeArg = new PrintPageEventArgs(arguments.Graphics,
							new System.Drawing.Rectangle(this.ScaleConvertToTwips(arguments.Graphics, Location), 
							this.ScaleConvertToTwips(arguments.Graphics, new Size(c.Width - 3, c.Height*2))),
							new System.Drawing.Rectangle(this.ScaleConvertToTwips(arguments.Graphics, Location), 
							this.ScaleConvertToTwips(arguments.Graphics, new Size(c.Width - 3, c.Height*2))),
							(PageSettings)null);

						printFrom = printAndExport.FormatRange(false, ppeArg, printFrom, ((RichTextBox)c).TextLength);
						printAndExport.FormatRangeDone();
					}
					catch (System.Security.SecurityException e)
					{
						e.Message.Length.ToString();	// Evitamos el warning
						// On a SecurityException an error box is shown and rendering continues
						// with the reset and the children. Any other exception propagates.
						ErrorBox.Show("ERR_EXPORT_RESTRICTED");
					}
					catch (Exception ex)
					{
						throw ex;
					}
					
				}
				else
					this.InvokePaint(c, arguments);

				// Resetting keeps the next control's translation from stacking on this one.
				g.ResetTransform();
			}


			// Children run from the last index to the first, so index 0 paints last and ends on
			// top. Each child's page position is the parent's position plus the child's offset.
			// Hidden children and their whole subtrees are skipped.
			for (int zOrder = c.Controls.Count - 1; zOrder >= 0; zOrder--)
			{
				Control childCtl = c.Controls[zOrder];
		
				if (childCtl.Visible) 
					RenderControl(g, childCtl, new Point(Location.X + childCtl.Left, Location.Y + childCtl.Top), totalSize);
			}
		}
		public void RenderToGraphics(Graphics g, Size target, int Page)
		{
			RenderToGraphics(g, target, Page, null);
		}
			public void RenderToGraphics(Graphics g, Size target, int Page, BaseControl specificControl)
		{
			// Buscamos el PageView que interesa
			foreach (PageView PV in this.ReportView.PageViews)
			{
				if (PV.Content.Number == Page)
				{
					// Controls are drawn relative to this rectangle's top-left corner. With the
					// page content at (0,500), a control at (20,530) is drawn at (20,30).
					Rectangle pageSize = new Rectangle(PV.PageContentLocation, PV.PageContentSize);
					// 15/03/2006 Cambiado ReportView por PageContent para mejorar las exportaciones
					// back to front (index 0 is the front view), as RenderControl paints children
					for (int i = this.ReportView._PageContent.Controls.Count - 1; i >= 0; i--)
					{
						Control c = this.ReportView._PageContent.Controls[i];
						if (c is BaseControlView && c.Visible)
						{
							// With specificControl set, only the view whose Content equals it is
							// rendered.
							if (specificControl == null || ((BaseControlView)c).Content.Equals(specificControl))
							{
								// Analizar si c esta dentro del Page
								if ( pageSize.IntersectsWith(new Rectangle(c.Location, c.Size)) )
								{
									RenderControl(g, c, new Point(c.Left - pageSize.Left, c.Top - pageSize.Top),
										new Rectangle(0, 0, c.Width, c.Height));
								}
							}
						}
					}
				}
			}
		}

		public void ExportToPDF(string FileName, PrintDocument d)
		{
		}
		
		
		#region "Inicializaciones"
		private void InitializeComponent()
		{
			// 
			// pictureBox1
			// 
			this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pictureBox1.Location = new System.Drawing.Point(0, 0);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(508, 361);
			// 
			// PrintAndExport
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(508, 361);
			this.Name = "PrintAndExport";


		}
		#endregion

		#region "PrintAndExport functions"

		/// Scale and convert a point.
		private System.Drawing.Point ScaleConvertToTwips(Graphics g, System.Drawing.Point p)
		{
			// One inch is 1440 twips, so at 96 dpi each pixel is 15 twips, and a point at (96,48)
			// becomes (1440,720).
			return new Point((int)((float)p.X * 1440.0f / (float)g.DpiX), (int)((float)p.Y * 1440.0f / (float)g.DpiY));
		}

		/// Scale and convert a size.
		private System.Drawing.Size ScaleConvertToTwips(Graphics g, Size p)
		{
			return new Size((int)((float)p.Width * 1440.0f / (float)g.DpiX), (int)((float)p.Height * 1440.0f / (float)g.DpiY));
		}
		#endregion


	}
}
