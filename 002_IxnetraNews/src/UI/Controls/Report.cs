/*
 * Holds a paged report of controls and drives its editing, layout, persistence and export. Pages
 * own controls. SaveToBag writes a header bag, then a page bag and a page-controls bag for each
 * page. Open reads that sequence back by position, and Clone relies on this round trip for a deep
 * copy. ActiveSelection holds the current selection, and OnSelectionChanged derives
 * CanBack/CanForward from it before raising SelectionChanged. RearrangeControls flattens every
 * control across pages and refits them into fixed slot grids, creating or removing pages.
 * ExportXLS and ExportMHT refresh controls for export and turn their CellToExport grids into a
 * workbook or a set of template-filled HTML files.
 */
namespace Ixnetra.News.UI.Controls
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.IO;
	using System.Text;
	using System.Threading;
	using System.Windows.Forms;
	using Ixnetra.News.UI.Components;
	using Ixnetra.News.PageLayout;
	using Ixnetra.News.Serializing;
	using Ixnetra.News.Scripting;
	using Ixnetra.News.ExceptionsManager;
	using Ixnetra.News.Entities;

	[Serializable()]
	public class Report : BaseElement
	{
		/// <summary>
		/// Bind copies this flag into each PivotTable's IsExportPivot.
		/// </summary>
		[DoNotSave()]
		public bool IsExportReport = false;
		/// <summary>
		/// Target path that ExportXLS opens and then saves the workbook to; it has to be set before
		/// that method runs.
		/// </summary>
		[DoNotSave()]
		public string ExportFilename = "";
		[DoNotSave()]
		public PagesCollection Pages = new PagesCollection();
		public int CalculatedQty = 1;
		public bool Saved = false;
		[DoNotSave()]
		public int ControlQuantity;
		private Selection _activeSelection = null;
		/// <summary>
		/// The parameterless and page-index RearrangeControls overloads use this layout.
		/// </summary>
		private Layout _layout = Layout.Two;
		private PageViewLayout _activePageViewLayout = PageViewLayout.TabLayout;
		public Ixnetra.News.Entities.Folder Folder;
		public bool FolderIsPersonal = false;

		public string Title;
		public bool PanelsOpened = true;
		public int SelectedTabIndex = 0;

		/// <summary>
		/// Characters that XMLEncode replaces. The entry at index i pairs with the entity name at
		/// XML_Tokens[i], so both arrays must keep the same length and order.
		/// </summary>
		private char[] XML_Codes = new char[]{(char)193,(char)225,(char)194,(char)226,(char)180,(char)198,(char)230,(char)192,(char)224,(char)913,(char)38,(char)197,(char)195,(char)227,(char)196,(char)228,(char)199,(char)231,(char)162,(char)201,(char)233,(char)202,(char)234,(char)200,(char)232,(char)203,(char)235,(char)205,(char)237,(char)206,(char)238,(char)161,(char)204,(char)236,(char)191,(char)207,(char)239,(char)8216,(char)60 ,(char)62 ,(char)183,(char)8722,(char)924,(char)8211,(char)209,(char)241,(char)211,(char)243,(char)212,(char)244,(char)338,(char)339,(char)210,(char)242,(char)214,(char)246,(char)8242,(char)218,(char)250,(char)219,(char)251,(char)217,(char)249,(char)220,(char)252,(char)221,(char)253,(char)165,(char)255,(char)376,(char)160,(char)34};
		private string[] XML_Tokens = new string[]{"Aacute","aacute","Acirc","acirc","acute","AElig","aelig","Agrave","agrave","Alpha","amp","Aring","Atilde","atilde","Auml","auml","Ccedil","ccedil","cent","Eacute","eacute","Ecirc","ecirc","Egrave","egrave","Euml","euml","Iacute","iacute","Icirc","icirc","iexcl","Igrave","igrave","iquest","Iuml","iuml","lsquo","lt","gt","middot","minus","Mu","ndash","Ntilde","ntilde","Oacute","oacute","Ocirc","ocirc","OElig","oelig","Ograve","ograve","Ouml","ouml","prime","Uacute","uacute","Ucirc","ucirc","Ugrave","ugrave","Uuml","uuml","Yacute","yacute","yen","yuml","Yuml","nbsp","quot"};

		/// <summary>
		/// Selections is created before ActiveSelection is assigned, and that setter already raises
		/// SELECTION_CHANGED during construction. A new report starts on A4 paper with the default
		/// margin on all four sides.
		/// </summary>
		public Report()
		{
			Selections = new ArrayList();
			ActiveSelection = new Selection(this);
			_margins = new ReportMargins(this, Constants.DEFAULT_PAGE_MARGINX, Constants.DEFAULT_PAGE_MARGINY, Constants.DEFAULT_PAGE_MARGINX, Constants.DEFAULT_PAGE_MARGINY);
			_PaperSize = new Ixnetra.News.PageLayout.PaperSize.A4();
		}


		/// <summary>
		/// RecordCommandEvent receives whatever is passed to Record; with no subscriber, Record
		/// does nothing.
		/// </summary>
		public delegate void RecordDelegate(CommandsEnum commandType, string fullCommand);
		public event RecordDelegate RecordCommandEvent;

		/// <summary>
		/// SetActive raises this event, with null event args, whenever it replaces the selection.
		/// </summary>
		public event EventHandler FixToolbarButtonsEvent;

		/// <summary>
		/// Create a new Page
		/// </summary>
		public void CreatePage()
		{
			// The new page inherits the orientation of the current last page, or stays Undefined
			// when there are no pages. It is appended at index Pages.Count and raises PAGE_APPEND,
			// whereas the other overloads raise PAGE_NEW_PAGES.
			Ixnetra.News.PageLayout.PageOrientationEnum pageOrientation = Ixnetra.News.PageLayout.PageOrientationEnum.Undefined;
			if(Pages.Count > 0)
				pageOrientation = (Ixnetra.News.PageLayout.PageOrientationEnum)(((Page)Pages[(Pages.Count - 1)]).PaperOrientation);

			Pages.Add(this, pageOrientation, Pages.Count);
			RaiseNotify(NotifyEnum.PAGE_APPEND);
		}
		/// <summary>
		/// Create a new Page
		/// </summary>
		/// <param name="PageOrientation"></param>
		public void CreatePage(Ixnetra.News.PageLayout.PageOrientationEnum PageOrientation)
		{
			// This overload inserts at position 0, ahead of the existing pages.
			Pages.Add(this, PageOrientation, 0);
			RaiseNotify(NotifyEnum.PAGE_NEW_PAGES);
		}
		/// <summary>
		/// Create a new Page
		/// </summary>
		/// <param name="Position"></param>
		public void CreatePage(int Position)
		{
			// Orientation is left Undefined; RearrangeControls gives Undefined pages the landscape
			// slot grid.
			Pages.Add(this, Ixnetra.News.PageLayout.PageOrientationEnum.Undefined, Position);
			RaiseNotify(NotifyEnum.PAGE_NEW_PAGES);
		}
		/// <summary>
		/// Create a new Page
		/// </summary>
		/// <param name="PageOrientation"></param>
		public void CreatePage(Ixnetra.News.PageLayout.PageOrientationEnum PageOrientation, int Position)
		{
			Pages.Add(this, PageOrientation, Position);
			RaiseNotify(NotifyEnum.PAGE_NEW_PAGES);
		}
		/// <summary>
		/// Remove a page
		/// </summary>
		/// <param name="Position"></param>
		public void RemovePage(int Position)
		{
			// RearrangeControls calls this for pages beyond the count it needs.
			Pages.Remove(Position);
			RaiseNotify(NotifyEnum.PAGE_REMOVED);
		}

		public PropertyBag SaveToBag()
		{
			// Bag order is the contract with Open. Index 0 is the Header, then each page
			// contributes its properties followed by its controls bag. Open reads these by
			// position, not by the Page/PageControls keys. The outer bag's type name is that of
			// PropertyBag itself.
			PropertyBag ReportBag = new PropertyBag();
			ReportBag.TypeFullNamespace = ReportBag.GetType().FullName;
			ReportBag.Version = ReportBag.internalVersion;
			PropertyBag PropertyBag;

			// Load Report properties
			PropertyBag = new PropertyBag();
			PropertyBag.TypeFullNamespace = this.GetType().FullName;
			PropertyBag.Version = this.Version;
			this.SaveProperties(PropertyBag);
			ReportBag.Add("Header", PropertyBag);


			foreach(Page pg in this.Pages)
			{
				PropertyBag = new PropertyBag();
				PropertyBag.TypeFullNamespace = pg.GetType().FullName;
				PropertyBag.Version = pg.Version;
				pg.SaveProperties(PropertyBag);

				ReportBag.Add("Page" + pg.Number, PropertyBag);

				// Load the Controls
				PropertyBag = new PropertyBag();
				int ControlIndex = 1;
				PropertyBag PropertyBagcontrols;
				foreach(BaseControl control in pg.Controls)
				{
					PropertyBagcontrols = new PropertyBag();
					// Controls store the assembly-qualified type name so Open can rebuild them
					// with Type.GetType and Activator. Pages and the header store only the full
					// name.
					PropertyBagcontrols.TypeFullNamespace = control.GetType().AssemblyQualifiedName;
					PropertyBagcontrols.Version = control.Version;
					control.SaveProperties(PropertyBagcontrols);
					// Keys combine the page number and a 1-based control index; for example, the
					// second control on page 3 is Page3_Control2.
					PropertyBag.Add("Page" + pg.Number + "_Control" + ControlIndex, PropertyBagcontrols);
					ControlIndex++;
				}
				ReportBag.Add("PageControls" + pg.Number, PropertyBag);
			}

			return ReportBag;
		}

		/// <summary>
		/// true if there is no controls in the report
		/// </summary>
		/// <returns></returns>
		public bool IsEmpty()
		{
			// A report with no pages, or with only empty pages, counts as empty.
			foreach (Page pg in Pages)
			{
				if (pg.Controls.Count > 0)
				{
					return false;
				}
			}

			return true;
		}

		public void Open(PropertyBag ReportBag)
		{
			// Load Report properties
			PropertyBag PropertyBag = (PropertyBag)ReportBag[0];
			// ReportBag[0] must be the header bag that SaveToBag writes first.
			this.LoadProperties(PropertyBag);

			// Each pass consumes two entries: the page bag and, after the extra iOuter++, its
			// controls bag. With a header and two pages the count is 5, read as entries 1–2 and
			// 3–4.
			for(int iOuter = 1;iOuter<ReportBag.Count;iOuter++)
			{
				PropertyBag = (PropertyBag)ReportBag[iOuter];
				Page pg;

				// Get Page properties
				pg = this.Pages.Add(this, PageOrientationEnum.Portrait, this.Pages.Count);
				// Pages are appended in bag order with Portrait orientation, and only then receive
				// their saved properties.
				pg.LoadProperties(PropertyBag);
				iOuter++;

				// Get Control collection
				PropertyBag = (PropertyBag)ReportBag[iOuter];

				// Load ech control
				for(int i = 0;i<(PropertyBag.Count);i++)
				{
					// Controls are restored in the order they were saved, which is the order of
					// the page's Controls collection.
					PropertyBag ctrlBag = (PropertyBag)PropertyBag[i];
					string BasetypeFullNameSpace = ctrlBag.TypeFullNamespace;
					// Leading spaces in the stored type name are trimmed before the type is
					// resolved.
					if(BasetypeFullNameSpace.StartsWith(" "))
						BasetypeFullNameSpace = BasetypeFullNameSpace.TrimStart();
					Type ctrlType = System.Type.GetType(BasetypeFullNameSpace);
					// The control is built with its parameterless constructor and added to the
					// page. Only after that does it get its saved properties and the CONTROL_LOAD
					// notification.
					BaseControl ctrl = (BaseControl)System.Activator.CreateInstance(ctrlType);
					pg.Controls.Add(ctrl);
					ctrl.LoadProperties(ctrlBag);
					ctrl.internalRaiseNotify(NotifyEnum.CONTROL_LOAD);
				}
			}
		}



		public void RefreshFormattingWindow()
		{
			// Re-runs the selection evaluation without changing the selection itself.
			OnSelectionChanged();
		}
		internal void Record(CommandsEnum commandType, string fullCommand)
		{
			if (RecordCommandEvent != null)
				RecordCommandEvent(commandType, fullCommand);
		}

		[DoNotSave()]
		public Selection ActiveSelection
		{
			get
			{
				return _activeSelection;
			}
			set
			{
				_activeSelection = value;
				// Only replacing the whole Selection raises SELECTION_CHANGED. Adding or clearing
				// controls inside it, as SetActive does, does not.
				RaiseNotify(NotifyEnum.SELECTION_CHANGED);
			}
		}


		[DoNotSave()]
		public bool CanBack = false;
		[DoNotSave()]
		public bool CanForward = false;

		/// <summary>
		/// Sets the specified control in the selection
		/// </summary>
		/// <param name="c">The control to selected</param>
		public bool SetActive(BaseControl c)
		{
			// Returns false, changing nothing, when c is already the only selected control.
			// Otherwise the selection is emptied and refilled with c alone.
			if (this.ActiveSelection.Controls.Count == 1 && this.ActiveSelection.Controls[0] == c)
				// Its Alredy the active Control
				return false;
			else
			{
				this.ActiveSelection.Clear();
				this.ActiveSelection.Controls.Add(c);

				// CanBack and CanForward are not recomputed here; OnSelectionChanged does that.
				if (FixToolbarButtonsEvent != null)
					FixToolbarButtonsEvent(this, null);


				return true;
			}
		}


		[DoNotSave()]
		public PivotTable ActivePivotTable
		{
			get
			{
				// Returns the first PivotTable in selection order. A null or empty selection, or
				// one holding no table, throws the same localized error.
				Selection sel = ActiveSelection;
				if (sel == null || sel.Controls.Count == 0)
				{
					throw new Exception(Ixnetra.News.Resources.Tx.Get("ERR_NO_TABLE_SELECTED"));
				}
				foreach (BaseControl ctrl in sel.Controls)
				{
					if (ctrl is PivotTable)
					{
						return (PivotTable)ctrl;
					}
				}
				throw new Exception(Ixnetra.News.Resources.Tx.Get("ERR_NO_TABLE_SELECTED"));
			}
		}


		public void ChangedDrillState(bool state)
		{
			// Only selected controls that implement ISplittable are notified; the others are
			// skipped.
			foreach (BaseControl activeControl in this.ActiveSelection.Controls)
			{
				if (activeControl is ISplittable)
					((ISplittable)activeControl).ShowDrillChanged(state);
			}
		}

		public void ChangedControlType(ControlType ct)
		{
			foreach (BaseControl activeControl in this.ActiveSelection.Controls)
			{
				if (activeControl is ISplittable)
					((ISplittable)activeControl).ViewTypeChanged(ct);
			}

			// After the view type changes, the selection is re-evaluated so the navigation flags
			// and SelectionChanged subscribers follow the new view.
			OnSelectionChanged();
		}


		public event EventHandler SelectionChanged;
		public void OnSelectionChanged()
		{
			// Navigation is offered only when exactly one control is selected and it implements
			// INavigatable. Zero controls, several controls or a non-navigatable control all clear
			// both flags.
			if (ActiveSelection.Controls.Count > 1 || ActiveSelection.Controls.Count == 0)
			{
				this.CanBack = false;
				this.CanForward = false;
			}
			else if (ActiveSelection.Controls[0] is INavigatable)
			{
				this.CanBack = ((INavigatable)ActiveSelection.Controls[0]).CanBack;
				this.CanForward = ((INavigatable)ActiveSelection.Controls[0]).CanForward;
			}
			else
			{
				this.CanBack = false;
				this.CanForward = false;
			}

			if (SelectionChanged != null)
				SelectionChanged(this, new System.EventArgs());
		}


		/// <summary>
		/// SaveToBag writes this value into the header bag.
		/// </summary>
		public override short Version { get { return 100; } }

		/// <summary>
		/// Uses the stored layout and rearranges from the first page, since -1 selects page 0.
		/// </summary>
		public void RearrangeControls()
		{
			RearrangeControls(this._layout);
		}

		/// <summary>
		/// Uses the stored layout but leaves the controls that fill the slots of earlier pages
		/// where they are.
		/// </summary>
		public void RearrangeControls(int pageIndex){
			this.RearrangeControls(this._layout, pageIndex);
		}

		public void RearrangeControls(Layout layout)
		{
			RearrangeControls(layout, -1);
		}

		/// <summary>
		/// Flattens controls in page order, then control order; this order decides which slot each
		/// control receives.
		/// </summary>
		private ArrayList GetReportControls()
		{
			ArrayList reportControls = new ArrayList();
			foreach (Page pg in Pages)
			{
				foreach (BaseControl ctrl in pg.Controls)
				{
					reportControls.Add(ctrl);
				}
			}
			return reportControls;
		}

		public void RearrangeControls(Layout layout, int pageIndex)
		{
			// A different layout is stored first, so even Layout.None is remembered before the
			// early return.
			if (_layout != layout)
				this.Layout = layout;

			if (layout == Layout.None)
				return;

			// Gap between slots. Each slot gives up half of it on the side facing a neighbour, so
			// adjacent slots end up 2600 units apart.
			UnitX XSpacing = new UnitX(2600);
			UnitY YSpacing = new UnitY(2600);

			// The number of pages needed treats the layout's integer value as slots per page. For
			// example, 5 controls with a value of 2 give ceil(5 / 2.0) = 3 pages.
			ArrayList reportControls = this.GetReportControls();

			//	How many Pages we need for the report
			int pQty = (int)Math.Ceiling((double)reportControls.Count / (double)(int)layout);

			// Half the printable width and half the printable height inside the margins; the
			// portrait slots are built from these.
			UnitX PartialPaperWidth = (PaperSize.Width - Margins.Left - Margins.Right) / 2;
			UnitY PartialPaperHeight = (PaperSize.Height - Margins.Top - Margins.Bottom) / 2;

			// On non-portrait pages, width and height swap roles. The paper width minus the top
			// and bottom margins gives the landscape height, and the paper height minus the side
			// margins gives its width; Converter moves each value between axes.
			UnitX FullLandscapeWidth = (PaperSize.Width - Converter.UnitYToUnitX(Margins.Top + Margins.Bottom)) / 2;
			UnitY FullNonLandscapeHeight = (PaperSize.Height - Converter.UnitXToUnitY(Margins.Left + Margins.Right)) / 2;

			ArrayList wcontrols = new ArrayList();

			ArrayList lcontrols = new ArrayList();

			switch (layout)
			{
				case Layout.One:
					wcontrols = new ArrayList();
					// A single slot that covers the whole printable area.
					wcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(PartialPaperWidth * 2), (int)(PartialPaperHeight * 2)));

					lcontrols = new ArrayList();
					lcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) * 2), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) * 2)));
					break;

				case Layout.Two:
					wcontrols = new ArrayList();
					// Two slots stacked vertically. With a half height of h, the top slot is
					// h−1300 tall at y=0 and the bottom slot starts at h+1300, leaving 2600 units
					// between them.
					wcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(PartialPaperWidth * 2), (int)(PartialPaperHeight - (YSpacing / 2))));
					wcontrols.Add(new System.Drawing.Rectangle(0, (int)(PartialPaperHeight + (YSpacing / 2)), (int)(PartialPaperWidth * 2), (int)(PartialPaperHeight - (YSpacing / 2))));

					lcontrols = new ArrayList();
					// On landscape pages the two slots sit side by side instead.
					lcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) * 2)));
					lcontrols.Add(new System.Drawing.Rectangle((int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) + (Converter.UnitYToUnitX(YSpacing) / 2)), 0, (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) * 2)));
					break;

				case Layout.Four:
					wcontrols = new ArrayList();
					// Four quadrants, each shrunk by half the spacing on both axes.
					wcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(PartialPaperWidth - (XSpacing / 2)), (int)(PartialPaperHeight - (YSpacing / 2))));
					wcontrols.Add(new System.Drawing.Rectangle((int)(PartialPaperWidth + (XSpacing / 2)), 0, (int)(PartialPaperWidth - (XSpacing / 2)), (int)(PartialPaperHeight - (YSpacing / 2))));
					wcontrols.Add(new System.Drawing.Rectangle(0, (int)(PartialPaperHeight + (YSpacing / 2)), (int)(PartialPaperWidth - (XSpacing / 2)), (int)(PartialPaperHeight - (YSpacing / 2))));
					wcontrols.Add(new System.Drawing.Rectangle((int)(PartialPaperWidth + (XSpacing / 2)), (int)(PartialPaperHeight + (YSpacing / 2)), (int)(PartialPaperWidth - (XSpacing / 2)), (int)(PartialPaperHeight - (YSpacing / 2))));

					lcontrols = new ArrayList();
					lcontrols.Add(new System.Drawing.Rectangle(0, 0, (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) - (Converter.UnitXToUnitY(XSpacing) / 2))));
					lcontrols.Add(new System.Drawing.Rectangle((int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) + (Converter.UnitYToUnitX(YSpacing) / 2)), 0, (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) - (Converter.UnitXToUnitY(XSpacing) / 2))));
					lcontrols.Add(new System.Drawing.Rectangle(0, (int)(Converter.UnitXToUnitY(FullLandscapeWidth) + (Converter.UnitXToUnitY(XSpacing) / 2)), (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) - (Converter.UnitXToUnitY(XSpacing) / 2))));
					lcontrols.Add(new System.Drawing.Rectangle((int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) + (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) + (Converter.UnitXToUnitY(XSpacing) / 2)), (int)(Converter.UnitYToUnitX(FullNonLandscapeHeight) - (Converter.UnitYToUnitX(YSpacing) / 2)), (int)(Converter.UnitXToUnitY(FullLandscapeWidth) - (Converter.UnitXToUnitY(XSpacing) / 2))));
					break;
			}

			// A pageIndex of -1 means start at the first page.
			int startPage = pageIndex == -1 ? 0 : pageIndex;

			// Index in the flattened list of the first control to place. For example, pageIndex 2
			// with a layout value of 4 starts at index 8, the ninth control.
			int ripEnd = startPage * (int)layout;


			for (int i = startPage; i < pQty; i++)
			{
				Page pg;
				// Missing pages are appended with CreatePage, which copies the last page's
				// orientation.
				if (i < Pages.Count)
					pg = (Page)Pages[i];
				else
				{
					this.CreatePage();
					pg = (Page)Pages[Pages.Count - 1];
				}

				ArrayList rects;
				// Portrait pages use wcontrols; every other orientation, including Undefined, uses
				// lcontrols.
				if (pg.PaperOrientation == PageOrientationEnum.Portrait)
					rects = wcontrols;
				else
					rects = lcontrols;

				foreach (System.Drawing.Rectangle rect in rects)
				{
					// The remaining slots are skipped once every control is placed. Otherwise the
					// control is sized to the slot first. A control held by another page is then
					// moved here with MoveToPage, while one already on this page only gets a new
					// Location.
					if (ripEnd >= reportControls.Count)
					{
						break;
					}
					((BaseControl)(reportControls[ripEnd])).Size = new SizeUnit(new UnitX(rect.Width), new UnitY(rect.Height));
					if (!pg.Controls.Contains((BaseControl)reportControls[ripEnd]))
						((BaseControl)(reportControls[ripEnd])).MoveToPage(pg, new PointUnit(new UnitX(rect.Left), new UnitY(rect.Top)));
					else
						((BaseControl)(reportControls[ripEnd])).Location = new PointUnit(new UnitX(rect.Left), new UnitY(rect.Top));
					ripEnd++;
				}
				// The loop stops once every control has a slot, so pages after the last used one
				// are not visited.
				if (ripEnd >= reportControls.Count) break;
			}

			// Pages above pQty are removed from the highest count downward, passing the current
			// count as the position.
			for (int j = Pages.Count; j > pQty; j--)
				RemovePage(j);

			// The selection ends up holding the last control of the flattened list, or nothing
			// when the report has no controls.
			ActiveSelection.Clear();

			if (reportControls.Count > 0)
				ActiveSelection.Controls.Add((BaseControl)reportControls[reportControls.Count - 1]);
		}

		/// <summary>
		/// This total sizes ExportXLS's progress range, so it has to track the rows
		/// GetReportToExport will write.
		/// </summary>
		private int GetReportRowsQuantity(Report report)
		{
			int rows = 0;
			foreach(Page page in report.Pages)
			{
				foreach (BaseControl ctrl in page.Controls)
				{
					// Only tables are exported, as in GetReportToExport. Each table with an
					// additional page adds its drill-through rows plus one.
					if (!(ctrl is PivotTable)) continue;
					rows += ((PivotTable)ctrl).gridRowHeaders.Rows;
					if (ctrl.HasAdditionalPageToExport)
						rows += ((PivotTable)ctrl).gridDrillThrough.Rows + 1;
				}
			}

			return rows;
		}

		/// <summary>
		/// Each PivotTable yields one sheet named by GetTitle, plus a second sheet with the same
		/// title when it has an additional page. Before each extraction the table is flagged for
		/// export and refreshed. Other control types are skipped.
		/// </summary>
		public ReportToExport GetReportToExport(IProgressCallback progress)
		{
			ReportToExport reportToExport = new ReportToExport();
			SheetToExport sheet;

			foreach (Page page in Pages)
			{
				foreach (BaseControl ctrl in page.Controls)
				{
					if (ctrl is PivotTable)
					{
						PivotTable pt = (PivotTable)ctrl;

						sheet = reportToExport.AddSheet(pt.GetTitle());
						pt.IsExportPivot = true;
						pt.RefreshForExport();
						sheet.Cells = pt.GetCellsToExport(progress);

						if (pt.HasAdditionalPageToExport)
						{
							sheet = reportToExport.AddSheet(pt.GetTitle());
							pt.IsExportPivot = true;
							pt.RefreshForExport();
							sheet.Cells = pt.GetCellsToExportAdditional(progress);
						}
					}
				}
			}
			return reportToExport;
		}

		/// <summary>
		/// Return the value in calculation quantity for the percentage
		/// </summary>
		/// <param name="per">the percentage to calculate</param>
		/// <param name="total">the total quantity to work</param>
		/// <returns>the Percentage of the total quantity</returns>
		int getValuePercentage(int per, int total)
		{
			// Integer arithmetic truncates; for example, 33 percent of 10 is 330 / 100 = 3.
			return (total * per) / 100;
		}

		/// <summary>
		/// status must be an IProgressCallback, or the cast throws before anything starts. The
		/// current thread is registered with the callback, and progress begins on a 0–100 scale.
		/// </summary>
		public void ExportXLS(Object status)
		{
			System.IO.StreamWriter outFile = null;
			int qty = 0;
			int progressEndQty = 0;

			IProgressCallback progress = (IProgressCallback)status;
			progress.SetWorkingThread(Thread.CurrentThread);
			progress.Begin(0, 100);
			progress.SetText(Ixnetra.News.Resources.Tx.Get("LBL_EXPORTING_REPORT"));
			// These 4 steps and the later 8 count on the initial 0–100 scale, before the range is
			// redefined.
			progress.Increment((3 + 1));

			try
			{
				//off screen generation of the Pivot Tables report
				this.Bind();
				progress.Increment(8);
				qty = GetReportRowsQuantity(this);

				// The range is scaled so the per-row work, twice the row count, fills 89 percent
				// of it. For example, 445 rows give 890 * 100 / 89 = 1000.
				int percentForCalc = 11;
				progressEndQty = (qty * 2) * 100 / (100 - percentForCalc);
				progress.RedimRange(0, progressEndQty);

				try
				{
					// The file is opened in append mode before the workbook is built. If another
					// process holds it, the message test catches this, an error box is shown and
					// the method returns, with finally still ending progress. Any other failure is
					// rethrown.
					outFile = new StreamWriter(ExportFilename, true);
				}
				catch (Exception e)
				{
					if (e.Message.IndexOf("The process cannot access the file") != -1)
					{
						Ixnetra.News.UI.ErrorBox.Show("LBL_CANNOT_EXPORT_FILE_USED");
						return;
					}
					else
					{
						throw e;
					}
				}

				ReportToExport reportToExport = this.GetReportToExport(progress);
				Excel8.ExcelWorkbook excel;
				Excel8.ExcelWorksheet excelSheet;
				Excel8.ExcelCell excelCell;
				Excel8.ExcelCellStyle excelStyleText;
				Excel8.ExcelCellStyle excelStyleNumeric;
				Excel8.ExcelFormat excelFormat;

				// Header cells get a grey solid fill with top-left alignment; text cells get a
				// white fill; numeric cells are right- and bottom-aligned. All three styles use
				// thin black borders.
				Excel8.ExcelCellStyle styleHeader = new Excel8.ExcelCellStyle();
				styleHeader.BorderColour = Excel8.Enums.enumColours.cBlack;
				styleHeader.BorderLineStyle = Excel8.Enums.enumLineStyle.xfbtThin;
				styleHeader.Pattern = Excel8.Enums.enumFill.xffSolid;
				styleHeader.PatternForeColour = Excel8.Enums.enumColours.cGrey_25;
				styleHeader.VerticalAlignment = Excel8.Enums.enum_V_Alignment.xfvaTop;
				styleHeader.HorizontalAlignment = Excel8.Enums.enum_H_Alignment.xfhaLeft;

				Excel8.ExcelCellStyle styleText = new Excel8.ExcelCellStyle();
				styleText.BorderColour = Excel8.Enums.enumColours.cBlack;
				styleText.BorderLineStyle = Excel8.Enums.enumLineStyle.xfbtThin;
				styleText.PatternForeColour = Excel8.Enums.enumColours.cWhite;
				styleText.Pattern = Excel8.Enums.enumFill.xffSolid;

				Excel8.ExcelCellStyle styleNumeric = new Excel8.ExcelCellStyle();
				styleNumeric.BorderColour = Excel8.Enums.enumColours.cBlack;
				styleNumeric.BorderLineStyle = Excel8.Enums.enumLineStyle.xfbtThin;
				styleNumeric.Pattern = Excel8.Enums.enumFill.xffSolid;
				styleNumeric.PatternForeColour = Excel8.Enums.enumColours.cWhite;
				styleNumeric.VerticalAlignment = Excel8.Enums.enum_V_Alignment.xfvaBottom;
				styleNumeric.HorizontalAlignment = Excel8.Enums.enum_H_Alignment.xfhaRight;

				// Sheets are written in the order GetReportToExport produced them, one workbook
				// sheet per SheetToExport.
				excel = new Excel8.ExcelWorkbook();
				for(int ci = 0; ci < reportToExport.Sheets.Count; ci++)
				{
					bool newSheet = true;
					SheetToExport sheet = ((SheetToExport)(reportToExport.Sheets[ci]));

					excelSheet = excel.CreateSheet(sheet.Name, ref newSheet);
					CellToExport[][] cells = sheet.Cells;

					// Rows are capped at Int16.MaxValue and columns at 255, and both are turned
					// into 1-based short indexes for the workbook.
					for (short row = 0; row < System.Math.Min(cells.Length, Int16.MaxValue); row++)
					{
						for (short col = 0; col < System.Math.Min(cells[row].Length, 255); col++)
						{
							short xlCol = (short)(col + 1);
							short xlRow = (short)(row + 1);
							if (cells[row][col] != null)
							{
								excelCell = excelSheet.GetCell(xlCol, xlRow);
								string value = cells[row][col].Value;

								// A leading '=' is dropped, so '=A1' is written as 'A1'. Header
								// and data cells use this stripped value; other cells write the
								// raw Value.
								if (value != string.Empty)
									if (value.Substring(0, 1) == "=")
									{
										value = value.Substring(1);
									}

								if (cells[row][col].IsHeader)
								{
									excelStyleText = styleHeader;
									excelCell.Value = value;
								}
								else if (cells[row][col].IsDataCell)
								{
									// The numeric test uses NumberStyles.Float with the invariant
									// culture. '1234.5' passes and is stored as a double, while
									// '1,234.5' has a thousands separator and stays text.
									if (IsNumber(value))
									{
										// The numeric style is cloned for each cell, so one cell's
										// decimal format does not change the shared template.
										excelStyleNumeric = styleNumeric.Clone();
										excelFormat = new Excel8.ExcelFormat();
										excelFormat.FormatString = GetFormatString(cells[row][col].Decimals);
										excelStyleNumeric.Format_Renamed = excelFormat;
										excelStyleText = excelStyleNumeric;
										excelCell.Value = Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture.NumberFormat);
									}
									else
									{
										excelStyleText = styleText;
										excelCell.Value = value;
									}
								}
								else
								{
									excelCell.Value = cells[row][col].Value;
									excelStyleText = styleText;
								}

								// Only visible cells merge. A cell with both spans merges only
								// across columns, and merges are clamped to column 255 and row
								// 65534.
								if (cells[row][col].IsVisible)
								{
									if (cells[row][col].ColSpan > 1)
									{
										excelSheet.MergeCells(xlCol, xlRow, (short)System.Math.Min(xlCol + cells[row][col].ColSpan - 1, 255), xlRow);
									}
									else if (cells[row][col].RowSpan > 1)
									{
										excelSheet.MergeCells(xlCol, xlRow, xlCol, (short)System.Math.Min(xlRow + cells[row][col].RowSpan - 1, 65534));
									}
								}

								excelCell.Style = excelStyleText;
							}
						}

						// Advances progress by one step for each row written.
						progress.Increment(1);
					}
				}
				excel.OpenExcelInstance = false;
				// The file opened earlier is closed before the workbook is saved to the same path.
				outFile.Close();

				excel.Save(ExportFilename);
			}
			catch (ThreadAbortException) {}
			catch (ThreadInterruptedException) {}
			finally
			{
				// This also runs after a thread abort or interrupt, which end the export without
				// an error. In every case the file is closed and progress is ended.
				if (outFile != null)
					outFile.Close();
				if (progress != null)
					progress.End();
			}
		}

		private string GetFormatString(int decimals)
		{
			// Builds a grouped number format with the given number of decimals. 2 gives
			// '#,##0.00'; 0 keeps the trailing dot, giving '#,##0.'.
			string format = "#,##0.";
			for (int i = 0; i < decimals; i++)
			{
				format = format + "0";
			}
			return format;
		}

		private bool ArrayHasString(string[] SheetsTitle, string Title)
		{
			// The comparison is case-sensitive, and null slots that are not yet filled are
			// skipped.
			foreach (string sheetTitle in SheetsTitle)
			{
				if (sheetTitle != null)
				{
					if (sheetTitle.Equals(Title))
						return true;
				}
			}
			return false;
		}


		public Report Clone()
		{
			// Deep copy made by round-tripping through SaveToBag, the Serializator and Open on a
			// fresh Report, so the copy holds only what the bags carry. Locking on this serialises
			// concurrent clones of the same report.
			lock (this)
			{
				// Crear una propertyBag y serializar a memoria
				PropertyBag bag = this.SaveToBag();
				MemoryStream ms = new MemoryStream();
				Serializator ser = new Serializator();
				ser.Serialize(ms, bag);

				// Deserializar a una nueva propertyBag y crear nuevo reporte con esa propertyBag
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				PropertyBag reportBag = (PropertyBag)ser.Deserialize(ms);
				ms.Close();
				Report report = new Report();
				report.Open(reportBag);
				return report;
			}
		}

		/// <summary>
		/// Connect all the BaseControl (Tables and Images) Linked Object and Refresh.
		/// </summary>
		public void Bind()
		{
			// PivotTables are flagged from IsExportReport and have their rebuild events relayed to
			// AsyncQueryEvent and AsyncQueryCompletedEvent. Every control, table or not, is then
			// connected.
			foreach (Page pg in Pages)
			{
				foreach (BaseControl ctrl in pg.Controls)
				{
					if (ctrl is PivotTable)
					{
						((PivotTable)ctrl).IsExportPivot = this.IsExportReport;
						((PivotTable)ctrl).RebuildEvent += new PivotTable.RebuildDelegate(Report_RebuildEvent);
						((PivotTable)ctrl).RebuildCompletedEvent += new PivotTable.RebuildDelegate(Report_RebuildCompletedEvent);
					}
					ctrl.Connect();
					// The UI message queue is pumped after each control connects.
					System.Windows.Forms.Application.DoEvents();
				}
			}
		}





		/// <summary>
		/// Writes filename as the main page, plus a &lt;name&gt;_Files folder holding
		/// stylesheet.css, tabstrip.htm, one sheetNNN.htm per entry and filelist.xml. Unlike the
		/// XLS path, every control type is exported, not only PivotTables, and Bind is not called
		/// first.
		/// </summary>
		public void ExportMHT(string filename)
		{
			// Get all Controls
			ArrayList controls = new ArrayList();
			foreach (Page pg in this.Pages)
			{
				foreach (BaseControl ctrl in pg.Controls)
				{
					controls.Add(ctrl);
					// A control with an additional page is listed twice in a row; later loops
					// detect the second entry by comparing it with the previous element.
					if (ctrl.HasAdditionalPageToExport)
						controls.Add(ctrl);
				}
			}
			// Create Tittle Arrays
			string[] sheetsTitle = new string[controls.Count];

			// Fill Titles
			BaseControl lastCtrll = null;
			for (int i = 0; i < controls.Count; i++)
			{
				string t;
				// The repeated entry takes GetTitleAdditional instead of GetTitle.
				if(lastCtrll != controls[i])
					t = ((BaseControl)controls[i]).GetTitle();
				else
					t = ((BaseControl)controls[i]).GetTitleAdditional();

				// Duplicate titles get the first free suffix; a third 'Sales' becomes 'Sales_2' if
				// 'Sales' and 'Sales_1' already exist. Suffixes stop at 299, and if all are taken
				// the slot stays null, which XMLEncode later writes as empty.
				if (ArrayHasString(sheetsTitle, t))
				{
					for (int j = 1; j < 300; j++)
					{
						if (!ArrayHasString(sheetsTitle, t + "_" + j.ToString()))
						{
							sheetsTitle[i] = t + "_" + j.ToString();
							break;
						}
					}
				}
				else
				{
					sheetsTitle[i] = t;
				}

				lastCtrll = ((BaseControl)controls[i]);
			}

			// Write HTLM file
			try
			{
				// For 'C:\out\rep.mht' this yields 'rep.mht', and File becomes 'rep' without the
				// extension.
				string fileNameWithouPath = filename.Substring(
					filename.LastIndexOf(@"\", filename.Length) + 1, 
					filename.Length - (filename.LastIndexOf(@"\", filename.Length) + 1));
				string File = fileNameWithouPath.Substring(0, 
					fileNameWithouPath.LastIndexOf(@".", fileNameWithouPath.Length));
				ListDictionary dic;
				StringBuilder sb;

				// First File
				dic = (ListDictionary)Remoter.Rules.Call("SystemOptions.GetTemplate", "XLS_2000");

				// Each template is a ListDictionary of parts containing $...$ placeholders, which
				// are replaced and concatenated in part order.
				sb = new StringBuilder();
				sb.Append(((string)dic["Part1"]).Replace("$NAME$", File));
				for (int i = 0; i < controls.Count; i++)
				{
					// $NUMBER$ takes 1-based three-digit numbers from Format3, while $NUMBER_0$
					// below takes the 0-based index.
					sb.Append(((string)dic["Part2r"]).Replace("$NUMBER$", this.Format3(i + 1)).Replace("$NAME$", File));
				}
				sb.Append(((string)dic["Part3"]).Replace("$SHEET_COUNT$", controls.Count.ToString()));
				for (int i = 0; i < controls.Count; i++)
				{
					string Title = sheetsTitle[i];
					sb.Append(((string)dic["Part4r"]).Replace("$SHEET_NAME$", this.XMLEncode(Title)).Replace("$NUMBER_0$", i.ToString()));
				}
				sb.Append((string)dic["Part5"]);
				for (int i = 0; i < controls.Count; i++)
				{
					string s = (string)dic["Part6r"], Title;
					Title = sheetsTitle[i];
					s = s.Replace("$SHEET_NAME$", this.XMLEncode(Title));
					s = s.Replace("$NUMBER$", Format3(i + 1));
					s = s.Replace("$NAME$", File);
					sb.Append(s);
				}
				sb.Append(((string)dic["Part7"]).Replace("$NAME$", File));

				StreamWriter sw = new StreamWriter(filename);
				sw.Write(sb.ToString());
				sw.Close();

				// Create Files directory
				string path = filename.Replace(fileNameWithouPath, "") + File + @"_Files\";
				Directory.CreateDirectory(path);

				dic = (ListDictionary)Remoter.Rules.Call("SystemOptions.GetTemplate", "XLS_2000_STYLESHEET");

				sb = new StringBuilder();
				sb.Append((string)dic["Part1"]);
				sw = new StreamWriter(path + "stylesheet.css");
				sw.Write(sb.ToString());
				sw.Close();

				// Second File
				dic = (ListDictionary)Remoter.Rules.Call("SystemOptions.GetTemplate", "XLS_2000_TABSTRIP");

				sb = new StringBuilder();
				sb.Append(((string)dic["Part1"]).Replace("$FILENAME$", fileNameWithouPath));
				for (int i = 0; i < controls.Count; i++)
				{
					string s = (string)dic["Part2"], Title;
					Title = sheetsTitle[i];
					s = s.Replace("$SHEET_NAME$", this.XMLEncode(Title));
					s = s.Replace("$NUMBER$", Format3(i + 1));
					sb.Append(s);
				}
				sb.Append((string)dic["Part3"]);
				sw = new StreamWriter(path + "tabstrip.htm");
				sw.Write(sb.ToString());
				sw.Close();

				//Sheets and child
				BaseControl pivotOld = null;
				// Each entry in controls produces one sheetNNN.htm, and the sheet template is
				// fetched again for every sheet.
				for (int i = 0; i < controls.Count; i++)
				{
					dic = (ListDictionary)Remoter.Rules.Call("SystemOptions.GetTemplate", "XLS_2000_SHEETXXX");

					sb = new StringBuilder();
					sb.Append(((string)dic["Part10rA"])
						.Replace("$NUMBER$", Format3(i + 1)).Replace("$SHEET_NUMBER_0$", i.ToString())
						.Replace("$FILENAME$", fileNameWithouPath));

					((BaseControl)controls[i]).RefreshForExport();
					CellToExport[][] cells;
					// pivotOld equals the current entry only for a control's second listing, which
					// exports its additional cells.
					if(pivotOld == controls[i])
						cells = ((BaseControl)controls[i]).GetCellsToExportAdditional();
					else
						cells = ((BaseControl)controls[i]).GetCellsToExport();

					for (int row = 0; row < cells.Length; row++)
					{
						sb.Append((string)dic["Part10rCr"]);
						for (int col = 0; col < cells[row].Length; col++)
						{
							string span;
							string s;
							// Null cells and cells that are neither header nor data use the blank
							// template. Headers use the header template, and data cells use the
							// number template.
							if (cells[row][col] == null)
							{
								s = (string)dic["Part10rDrBlanca"];
								span = "";
							}
							else
							{
								if (cells[row][col].IsHeader)
									s = (string)dic["Part10rDrEncabezado"];
								else if (cells[row][col].IsDataCell)
									s = (string)dic["Part10rDrNumero"];
								else
									s = (string)dic["Part10rDrBlanca"];

								span = "";
								// Spans are written as attribute text; for example, ColSpan 3 and
								// RowSpan 2 give 'colspan=3D3 rowspan=3D2'.
								if (cells[row][col].ColSpan > 1) span = "colspan=3D" + cells[row][col].ColSpan;
								if (cells[row][col].RowSpan > 1) span = span + " rowspan=3D" + cells[row][col].RowSpan;
							}

							s = s.Replace("$SPAN$", span); 

							string content;
							if (cells[row][col] != null)
								content = this.XMLEncode(cells[row][col].Value);
							else
								content = "";

							s = s.Replace("$CONTENT$", content);

							// $CONTENT_NUMBER$ repeats the encoded content only for numeric cells
							// and is blanked for all others.
							if (cells[row][col] != null && cells[row][col].IsNumeric)
							{
								s = s.Replace("$CONTENT_NUMBER$", content);
							}
							else
								s = s.Replace("$CONTENT_NUMBER$", "");
							sb.Append(s);
						}
						sb.Append(dic["Part10rE0"]);
					}
					sb.Append(dic["Part10rE"]);

					// Write file
					string iString = ("00" + ((i + 1).ToString()));
					sw = new StreamWriter(path + "sheet" + iString.Substring(iString.Length - 3, 3) + ".htm");
					sw.Write(sb.ToString());
					sw.Close();
					pivotOld = (BaseControl)controls[i];
				}

				// Third File
				dic = (ListDictionary)Remoter.Rules.Call("SystemOptions.GetTemplate", "XLS_2000_FILELIST");

				sb = new StringBuilder();
				sb.Append(((string)dic["Part1"]).Replace("$FILENAME$", fileNameWithouPath));
				for (int i = 0; i < controls.Count; i++)
				{
					sb.Append(((string)dic["Part2"]).Replace("$NUMBER$", Format3(i + 1)));
				}
				sb.Append(dic["Part3"]);
				sw = new StreamWriter(path + "filelist.xml");
				sw.Write(sb.ToString());
				sw.Close();
			}
			catch (Exception)
			{
				throw;
			}
		}


		/// <summary>
		/// 7 gives '007' and 42 gives '042'; 100 and above are returned unpadded.
		/// </summary>
		private string Format3(int i)
		{
			if (i < 10)
				return "00" + i;

			if (i < 100)
				return "0" + i;

			return i.ToString();
		}

		/// <summary>
		/// Accepts anything double.TryParse reads with NumberStyles.Float and the invariant
		/// culture: signs, a decimal point and exponents, but no thousands separators.
		/// </summary>
		private static bool IsNumber(string s)
		{
			double val;
			if(double.TryParse(s,System.Globalization.NumberStyles.Float,System.Globalization.NumberFormatInfo.InvariantInfo, out val))
				return true;

			return false;
		}
		private string XMLEncode(string s)
		{
			// A null input encodes to an empty string.
			if (s == null) return "";
			// Ampersands are escaped first and skipped in the loop, so the '&' of entities added
			// later is not escaped again.
			s = s.Replace("&", "&amp;");
			for (int i = 0; i < XML_Codes.Length; i++)
			{
				if (XML_Codes[i] == '&')
					continue;
				if (s.IndexOf(XML_Codes[i]) != -1)
				{
					// Each table character is replaced by '&' plus its paired token plus ';'.
					s = s.Replace(XML_Codes[i].ToString(), ("&" + XML_Tokens[i]) + ";");
				}
			}
			return s;
		}

		/// <summary>
		/// Relays the start of a table rebuild to AsyncQueryEvent, with the report as sender.
		/// </summary>
		private void Report_RebuildEvent(object sender, EventArgs e)
		{
			this.OnAsyncQuery();
		}

		/// <summary>
		/// Relays a finished table rebuild to AsyncQueryCompletedEvent, with the report as sender.
		/// </summary>
		private void Report_RebuildCompletedEvent(object sender, EventArgs e)
		{
			this.OnAsyncQueryCompleted();
		}

		public delegate void AsyncQueryDelegate(object sender, EventArgs e);
		public event AsyncQueryDelegate AsyncQueryEvent;
		public event AsyncQueryDelegate AsyncQueryCompletedEvent;

		public void OnAsyncQuery()
		{
			if (AsyncQueryEvent != null)
				AsyncQueryEvent(this, new System.EventArgs());
		}
		public void OnAsyncQueryCompleted()
		{
			if (AsyncQueryCompletedEvent != null)
				AsyncQueryCompletedEvent(this, new System.EventArgs());
		}

		private Ixnetra.News.PageLayout.PaperSize.IPaperSize _PaperSize;
		public Ixnetra.News.PageLayout.PaperSize.IPaperSize PaperSize
		{
			get{return _PaperSize;}
			set
			{
				// Changing the paper size raises PAGE_RESIZE; controls are not rearranged here.
				_PaperSize = value;
				RaiseNotify(NotifyEnum.PAGE_RESIZE);
			}
		}
		private Ixnetra.News.PageLayout.ReportMargins _margins;
		/// <summary>
		/// Margins has no setter, so the object created in the constructor stays for the life of
		/// the report.
		/// </summary>
		public Ixnetra.News.PageLayout.ReportMargins Margins
		{
			get{return _margins;}
		}

		[DoNotSave()]
		internal ArrayList Selections;	//collection of selections
		/// <summary>
		/// Setting Layout only stores the value; RearrangeControls applies it.
		/// </summary>
		public Layout Layout
		{
			get{return this._layout;}
			set{this._layout = value;}
		}
		public PageViewLayout ActivePageViewLayout
		{
			get{return this._activePageViewLayout;}
			set{this._activePageViewLayout = value;}
		}

	}
}
