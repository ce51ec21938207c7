using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.UI.Controls.Grid;

namespace Ixnetra.News.UI.Controls
{
	public partial class PivotTableView
	{
		public PivotTableView()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// The view of a pivot: each grid shows the pivot's grid of the same part, asks the pivot
		/// for its cells before drawing them, and sends its clicks, scrolls and drags to the
		/// handlers below; the pivot's progress, rebuild and waiting events reach the view, and the
		/// dimensions already placed as filters get their buttons.
		/// </summary>
		public PivotTableView(BaseControl Control) : base(Control)
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			BuildRightClickMenu();

			gridColumnHeadersView.Content = Content.gridColumnHeaders;
			gridRowHeadersView.Content = Content.gridRowHeaders;
			gridContentView.Content = Content.gridContent;
			gridDrillThroughView.Content = Content.gridDrillThrough;

			gridColumnHeadersView.PreRenderCellEvent = new GridView.CoordinateHandler(gridColumnHeadersView_PreRenderCell);
			gridRowHeadersView.PreRenderCellEvent = new GridView.CoordinateHandler(gridRowHeadersView_PreRenderCell);
			gridContentView.PreRenderCellEvent = new GridView.CoordinateHandler(gridContentView_PreRenderCell);

			foreach (GridView grid in new GridView[] { gridColumnHeadersView, gridRowHeadersView })
			{
				grid.Click += new EventHandler(gridHeadersView_Click);
				grid.DoubleClick += new EventHandler(gridHeadersView_DoubleClick);
				grid.CellLinkClicked += new EventHandler(gridHeadersView_CellLinkClicked);
				grid.MouseLeave += new EventHandler(gridHeadersView_MouseLeave);
				grid.KeyUp += new KeyEventHandler(gridHeadersView_KeyUp);
				grid.RightClick += new GridView.RightClickHandler(gridHeadersView_RightClick);
				grid.GetDragDropData += new GridView.GetDragDropDataDelegate(gridView_GetDragDropData);
				grid.LevelPositionResized += new GridView.LevelPositionResizedDelegate(gridView_LevelResized);
			}
			foreach (GridView grid in new GridView[] { gridColumnHeadersView, gridRowHeadersView, gridContentView })
				grid.GotFocus += new EventHandler(gridView_GotFocus);

			gridColumnHeadersView.HScrollPositionChanged += new ScrollPositionChangedEventHandler(gridColumnHeadersView_HScrollPositionChanged);
			gridRowHeadersView.VScrollPositionChanged += new ScrollPositionChangedEventHandler(gridRowHeadersView_VScrollPositionChanged);
			gridContentView.HScrollPositionChanged += new ScrollPositionChangedEventHandler(gridContentView_HScrollPositionChanged);
			gridContentView.VScrollPositionChanged += new ScrollPositionChangedEventHandler(gridContentView_VScrollPositionChanged);
			gridContentView.Scrolling += gridContentView_Scrolling;
			gridContentView.DoubleClick += new EventHandler(gridContentView_DoubleClick);
			gridDrillThroughView.Click += new EventHandler(gridDrillThroughView_Click);

			Content.ProgressChanged += new EventHandler(TableContent_ProgressChanged);
			Content.RebuildEvent += new PivotTable.RebuildDelegate(TableContent_RebuildEvent);
			Content.RebuildCompletedEvent += new PivotTable.RebuildDelegate(TableContent_RebuildCompletedEvent);
			Content.StartedWaiting += new ReportView.VoidDelegate(StartWait);
			Content.EndedWaiting += new ReportView.VoidDelegate(EndWait);
			Content.ResetWaiting += new ReportView.VoidDelegate(ResetWait);
			Content.Navigation.BackForwardChanged += new EventHandler(Navigation_BackForwardChanged);

			this.Resize += new EventHandler(PivotTableView_Resize);

			DimensionsChanged();
			// a rebuild or a resize changes what the header grids hold: the grids are laid out again
			Content.gridColumnHeaders.RecalculateScrollBarEvent += delegate { gridColumnHeaders_Resized(); };
			Content.gridRowHeaders.RecalculateScrollBarEvent += delegate { gridRowHeaders_Resized(); };
		}

		/// <summary>
		/// Remembers where the press on a filter button was, so btnDim_MouseMove starts a drag only
		/// once the mouse leaves that point.
		/// </summary>
		private void btnDim_MouseDown(object sender, MouseEventArgs e)
		{
			StartPoint = new Point(e.X, e.Y);
		}
	}
}
