/*
 * Hosts a pivot table as a Windows Forms control: a top filter panel of dimension buttons, three
 * linked grids for column headers, row headers and cell values, and a drill-through grid. User
 * actions such as drag-drop, clicks, double-clicks, the Delete key and the cell context menu
 * become calls on the PivotTable held in Content, and most are also passed to Record. Layout runs
 * DoResize, then ReordenaFiltros, then AdjustGridSizesToContent, which sizes the column headers,
 * then the row headers, and finally fits the content grid with AdjustGridContentSize. Several
 * handlers share state: _clickedCellText pairs a click with the double-click that follows it, and
 * Content._activeCell holds the cell the context-menu commands act on.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Data;
using System.Windows.Forms;
using System.Reflection;
using Ixnetra.News.Windows.Forms;
using Ixnetra.UI.Controls;
using Ixnetra.UI.Controls.Grid;
using Ixnetra.News.Resources;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Entities;
using Font=System.Drawing.Font;
using Ixnetra.News.Serializing;
using Ixnetra.News.Scripting;

namespace Ixnetra.News.UI.Controls
{
	public partial class PivotTableView:BaseControlView, IOptionable
	{
		#region Events & Handlers

        /// <summary>
        /// Any size change reruns the whole filter and grid layout.
        /// </summary>
        protected virtual void PivotTableView_Resize(object sender, EventArgs e)
        {
            DoResize();
        }
		#endregion

		#region Constants
		/// <summary>
		/// Indices into Content.PivotAxes: slot 0 is the column axis and slot 1 the row axis, the
		/// same literals ShowOptions and GetDimForCell use.
		/// </summary>
		private const int A_COLUMNS = 0;
		private const int A_ROWS = 1;
		#endregion
		#region Data Members

		/// <summary>
		/// Disposed in Dispose when disposing is true.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private GridView gridRowHeadersView;
		private GridView gridContentView;
		private Panel panSeccionSuperior;
		protected Panel panContenedorTabla;
		/// <summary>
		/// Child of panFiltros, so ReordenaFiltros subtracts one control from the filter count for
		/// it. Its Value is the first visible filter row and its Maximum is the number of filter
		/// rows that do not fit.
		/// </summary>
		private System.Windows.Forms.VScrollBar vs;
		protected Panel panFiltros;
		protected Panel panLinea;
		private nPanelBordered nPanelBordered1;
		private nSplitter nSplitter1;
		/// <summary>
		/// btnDim_MouseMove compares the mouse position against this point, and any difference
		/// while the left button is down starts a drag.
		/// </summary>
		private Point StartPoint;
		private nSplitter nSplitter2;
		private GridView gridDrillThroughView;
		protected Panel panContenedorDrill;
		private GridView gridColumnHeadersView;

		#endregion

		#region Properties
		/// <summary>
		/// Typed access to the base class's _Content; the cast fails if the base holds anything
		/// other than a PivotTable.
		/// </summary>
		public PivotTable Content
		{
			get
			{
				return(PivotTable)_Content;
			}
		}
		#endregion

		#region Methods


		/// <summary>
		/// Shown by gridContentView_Scrolling with an "n of total" position, and hidden again by
		/// the content grid's scroll-position handlers.
		/// </summary>
		private Label lblScrollbarTooltip;
		/// <summary>
		/// Filled by BuildRightClickMenu and shown by gridHeadersView_RightClick after it enables
		/// or disables the items for the clicked cell.
		/// </summary>
		protected ContextMenu mnuCellOptions;
		private MenuItem mnuSeparator;
		private MenuItem mnuSeparator1;
		private MenuItem mnuSeparator2;
		private MenuItem mnuRemove;
		private MenuItem mnuRemoveMember;
		private MenuItem mnuRemoveDimension;
		private MenuItem mnuSort;
		private MenuItem mnuSortAsc;
		private MenuItem mnuSortDesc;
		private MenuItem mnuSortNone;
		private MenuItem mnuTop;
		private MenuItem mnuTop10;
		private MenuItem mnuTop20;
		private MenuItem mnuTop50;
		private MenuItem mnuTopAll;
		private MenuItem mnuTopN;
		private MenuItem mnuBottom;
		private MenuItem mnuBottom10;
		private MenuItem mnuBottom20;
		private MenuItem mnuBottom50;
		private MenuItem mnuBottomAll;
		private MenuItem mnuBottomN;
		private MenuItem mnuDrill;
		private MenuItem mnuDrillUp;
		private MenuItem mnuDrillDown;
		/// <summary>
		/// Shown and updated by ProgressChanged while a rebuild reports progress.
		/// </summary>
		private nProgressLine progressLine;

		/// <summary>
		/// Arguments must alternate MenuItem, resource key, MenuItem, resource key. An odd count
		/// runs past the end on the final pair, and items out of order fail the casts.
		/// </summary>
		private void InitMenuLabels(params object[] elements)
		{
			for(int i=0;i<elements.Length;i+=2)
			{
				MenuItem item=(MenuItem)elements[i];
				string label=(string)elements[i+1];
				item.Text=Tx.Get(label);
			}
		}

		/// <summary>
		/// Localises the menu text, connects handlers and builds the submenu tree. Each group of
		/// sibling items shares one handler, which works out from the sender which item was chosen.
		/// </summary>
		private void BuildRightClickMenu()
		{
			InitMenuLabels(
				this.mnuSort,"LBL_SORT",
				this.mnuSortAsc,"LBL_SORT_ASC",
				this.mnuSortDesc,"LBL_SORT_DESC",
				this.mnuSortNone,"LBL_SORT_NONE",
				this.mnuRemove,"LBL_REMOVE",
				this.mnuRemoveMember,"LBL_REMOVE_MEMBER",
				this.mnuRemoveDimension,"LBL_REMOVE_DIMENSION",
				this.mnuTop,"LBL_MENU_TOP",
				this.mnuTop10,"LBL_TOP_10",
				this.mnuTop20,"LBL_TOP_20",
				this.mnuTop50,"LBL_TOP_50",
				this.mnuTopAll,"LBL_TOP_ALL",
				this.mnuTopN,"LBL_TOP_N",
				this.mnuBottom,"LBL_MENU_BOTTOM",
				this.mnuBottom10,"LBL_BOTTOM_10",
				this.mnuBottom20,"LBL_BOTTOM_20",
				this.mnuBottom50,"LBL_BOTTOM_50",
				this.mnuBottomAll,"LBL_BOTTOM_ALL",
				this.mnuBottomN,"LBL_BOTTOM_N",
				this.mnuDrill,"LBL_DRILL",
				this.mnuDrillUp,"LBL_MENU_DRILL_UP",
				this.mnuDrillDown,"LBL_MENU_DRILL_DOWN");

			// All three sort items go to mnuSort_Click, where GetSortOrderFromAscDescNone turns
			// the sender back into a SortOrder.
			mnuSortAsc.Click+=new System.EventHandler(this.mnuSort_Click);
			mnuSortDesc.Click+=new System.EventHandler(this.mnuSort_Click);
			mnuSortNone.Click+=new System.EventHandler(this.mnuSort_Click);
			// Top and bottom items share mnuTop_Click and mnuBottom_Click, and GetRowCountFromMenu
			// turns the sender into a row count.
			mnuTop10.Click+=new System.EventHandler(this.mnuTop_Click);
			mnuTop20.Click+=new System.EventHandler(this.mnuTop_Click);
			mnuTop50.Click+=new System.EventHandler(this.mnuTop_Click);
			mnuTopAll.Click+=new System.EventHandler(this.mnuTop_Click);
			mnuTopN.Click+=new System.EventHandler(this.mnuTop_Click);
			mnuBottom10.Click+=new System.EventHandler(this.mnuBottom_Click);
			mnuBottom20.Click+=new System.EventHandler(this.mnuBottom_Click);
			mnuBottom50.Click+=new System.EventHandler(this.mnuBottom_Click);
			mnuBottomAll.Click+=new System.EventHandler(this.mnuBottom_Click);
			mnuBottomN.Click+=new System.EventHandler(this.mnuBottom_Click);
			mnuDrillUp.Click+=new System.EventHandler(this.mnuDrillUp_Click);
			mnuDrillDown.Click+=new System.EventHandler(this.mnuDrillDown_Click);
			mnuRemoveMember.Click+=new EventHandler(this.mnuRemoveMember_Click);
			mnuRemoveDimension.Click+=new EventHandler(this.mnuRemoveDimension_Click);


			// A MenuItem whose text is "-" is drawn as a separator line in Windows Forms.
			this.mnuSeparator.Text="-";
			this.mnuSeparator1.Text="-";
			this.mnuSeparator2.Text="-";

			this.mnuRemove.MenuItems.AddRange(
				new MenuItem[]{this.mnuRemoveMember, this.mnuRemoveDimension});
			
			this.mnuSort.MenuItems.AddRange(
				new MenuItem[]{
								  this.mnuSortAsc,
								  this.mnuSortDesc,
								  this.mnuSortNone});
			this.mnuTop.MenuItems.AddRange(
				new MenuItem[]{
								  this.mnuTop10,
								  this.mnuTop20,
								  this.mnuTop50,
								  this.mnuTopAll,
								  this.mnuTopN});
			this.mnuBottom.MenuItems.AddRange(
				new MenuItem[]{
								  this.mnuBottom10,
								  this.mnuBottom20,
								  this.mnuBottom50,
								  this.mnuBottomAll,
								  this.mnuBottomN});
			this.mnuDrill.MenuItems.AddRange(new MenuItem[]{
															   this.mnuDrillDown,
															   this.mnuDrillUp});
			// The order of these adds is the order on screen: Remove, separator, Sort, separator,
			// Top, Bottom, separator, Drill.
			this.mnuCellOptions.MenuItems.Add(this.mnuRemove);
			this.mnuCellOptions.MenuItems.Add(this.mnuSeparator);
			this.mnuCellOptions.MenuItems.Add(this.mnuSort);
			this.mnuCellOptions.MenuItems.Add(this.mnuSeparator1);
			this.mnuCellOptions.MenuItems.Add(this.mnuTop);
			this.mnuCellOptions.MenuItems.Add(this.mnuBottom);
			this.mnuCellOptions.MenuItems.Add(this.mnuSeparator2);
			this.mnuCellOptions.MenuItems.Add(this.mnuDrill);

		}

		/// <summary>
		/// StartWait, EndWait and ResetWait only forward to the hosting ReportView, and do nothing
		/// while the control has no ReportView.
		/// </summary>
		private void StartWait()
		{
			ReportView ReportView = this.ReportView;
			if(ReportView != null)
			{
				ReportView.StartWait();
			}
		}

		private void EndWait()
		{
			ReportView ReportView = this.ReportView;
			if(ReportView != null)
			{
				ReportView.EndWait();
			}
		}
		private void ResetWait()
		{
			ReportView ReportView = this.ReportView;
			if(ReportView != null)
			{
				ReportView.ResetWait();
			}
		}

        /// <summary>
        /// After the control moves to another parent, the current Zoom is applied again to the
        /// filter buttons and all four grids, and the layout is redone.
        /// </summary>
        protected override void OnParentChanged(EventArgs e) {
            base.OnParentChanged(e);
            ZoomRefresh();
        }

        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.panContenedorTabla = new System.Windows.Forms.Panel();
            this.progressLine = new Ixnetra.News.Windows.Forms.nProgressLine();
            this.lblScrollbarTooltip = new System.Windows.Forms.Label();
            this.nSplitter2 = new Ixnetra.UI.Controls.nSplitter();
            this.gridColumnHeadersView = new Ixnetra.UI.Controls.Grid.GridView();
            this.nSplitter1 = new Ixnetra.UI.Controls.nSplitter();
            this.gridRowHeadersView = new Ixnetra.UI.Controls.Grid.GridView();
            this.gridContentView = new Ixnetra.UI.Controls.Grid.GridView();
            this.panSeccionSuperior = new System.Windows.Forms.Panel();
            this.panLinea = new System.Windows.Forms.Panel();
            this.nPanelBordered1 = new Ixnetra.News.Windows.Forms.nPanelBordered();
            this.vs = new System.Windows.Forms.VScrollBar();
            this.panFiltros = new System.Windows.Forms.Panel();
            this.gridDrillThroughView = new Ixnetra.UI.Controls.Grid.GridView();
            this.panContenedorDrill = new System.Windows.Forms.Panel();
            this.mnuCellOptions = new System.Windows.Forms.ContextMenu();
            this.mnuTop = new System.Windows.Forms.MenuItem();
            this.mnuTop10 = new System.Windows.Forms.MenuItem();
            this.mnuTop20 = new System.Windows.Forms.MenuItem();
            this.mnuTop50 = new System.Windows.Forms.MenuItem();
            this.mnuTopAll = new System.Windows.Forms.MenuItem();
            this.mnuTopN = new System.Windows.Forms.MenuItem();
            this.mnuBottom = new System.Windows.Forms.MenuItem();
            this.mnuBottom10 = new System.Windows.Forms.MenuItem();
            this.mnuBottom20 = new System.Windows.Forms.MenuItem();
            this.mnuBottom50 = new System.Windows.Forms.MenuItem();
            this.mnuBottomAll = new System.Windows.Forms.MenuItem();
            this.mnuBottomN = new System.Windows.Forms.MenuItem();
            this.mnuRemove = new System.Windows.Forms.MenuItem();
            this.mnuRemoveDimension = new System.Windows.Forms.MenuItem();
            this.mnuRemoveMember = new System.Windows.Forms.MenuItem();
            this.mnuSort = new System.Windows.Forms.MenuItem();
            this.mnuSortAsc = new System.Windows.Forms.MenuItem();
            this.mnuSortDesc = new System.Windows.Forms.MenuItem();
            this.mnuSortNone = new System.Windows.Forms.MenuItem();
            this.mnuSeparator = new System.Windows.Forms.MenuItem();
            this.mnuSeparator1 = new System.Windows.Forms.MenuItem();
            this.mnuSeparator2 = new System.Windows.Forms.MenuItem();
            this.mnuDrill = new System.Windows.Forms.MenuItem();
            this.mnuDrillUp = new System.Windows.Forms.MenuItem();
            this.mnuDrillDown = new System.Windows.Forms.MenuItem();
            this.panContenedorTabla.SuspendLayout();
            this.panSeccionSuperior.SuspendLayout();
            this.panLinea.SuspendLayout();
            this.panFiltros.SuspendLayout();
            this.panContenedorDrill.SuspendLayout();
            this.SuspendLayout();
            // 
            // panContenedorTabla
            // 
            this.panContenedorTabla.BackColor = System.Drawing.Color.White;
            this.panContenedorTabla.Controls.Add(this.progressLine);
            this.panContenedorTabla.Controls.Add(this.lblScrollbarTooltip);
            this.panContenedorTabla.Controls.Add(this.nSplitter2);
            this.panContenedorTabla.Controls.Add(this.nSplitter1);
            this.panContenedorTabla.Controls.Add(this.gridContentView);
            this.panContenedorTabla.Controls.Add(this.gridRowHeadersView);
            this.panContenedorTabla.Controls.Add(this.panSeccionSuperior);
            this.panContenedorTabla.Controls.Add(this.panLinea);
            this.panContenedorTabla.Location = new System.Drawing.Point(0, 64);
            this.panContenedorTabla.Name = "panContenedorTabla";
            this.panContenedorTabla.Size = new System.Drawing.Size(500, 168);
            this.panContenedorTabla.TabIndex = 51;
            // 
            // progressLine
            // 
            this.progressLine.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.progressLine.BarColor = System.Drawing.Color.White;
            this.progressLine.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.progressLine.CompletedColor = System.Drawing.Color.Gray;
            this.progressLine.DockPadding.Bottom = 4;
            this.progressLine.DockPadding.Left = 2;
            this.progressLine.DockPadding.Right = 2;
            this.progressLine.DockPadding.Top = 4;
            this.progressLine.Location = new System.Drawing.Point(0, 150);
            this.progressLine.Name = "progressLine";
            this.progressLine.ProgressHorizontalMargin = 2;
            this.progressLine.ProgressLineWidth = 3;
            this.progressLine.ProgressVerticalMargin = 4;
            this.progressLine.Size = new System.Drawing.Size(68, 13);
            this.progressLine.TabIndex = 58;
            this.progressLine.Value = 20F;
            this.progressLine.Visible = false;
            // 
            // lblScrollbarTooltip
            // 
            this.lblScrollbarTooltip.AutoSize = true;
            this.lblScrollbarTooltip.BackColor = System.Drawing.SystemColors.Info;
            this.lblScrollbarTooltip.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblScrollbarTooltip.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.lblScrollbarTooltip.ForeColor = System.Drawing.SystemColors.InfoText;
            this.lblScrollbarTooltip.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblScrollbarTooltip.Location = new System.Drawing.Point(218, 76);
            this.lblScrollbarTooltip.Name = "lblScrollbarTooltip";
            this.lblScrollbarTooltip.Size = new System.Drawing.Size(79, 20);
            this.lblScrollbarTooltip.TabIndex = 56;
            this.lblScrollbarTooltip.Text = "1 of 2,004,040";
            this.lblScrollbarTooltip.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblScrollbarTooltip.Visible = false;
            // 
            // nSplitter2
            // 
            this.nSplitter2.ActionArea = 3;
            this.nSplitter2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.nSplitter2.ControlToResize = this.gridColumnHeadersView;
            this.nSplitter2.Location = new System.Drawing.Point(148, 25);
            this.nSplitter2.Name = "nSplitter2";
            this.nSplitter2.Position = Ixnetra.UI.Controls.SplitterPosition.Right;
            this.nSplitter2.Size = new System.Drawing.Size(204, 3);
            this.nSplitter2.TabIndex = 55;
            this.nSplitter2.Visible = false;
            // 
            // gridColumnHeadersView
            // 
            this.gridColumnHeadersView.AllowDrag = true;
            this.gridColumnHeadersView.AllowDrop = true;
            this.gridColumnHeadersView.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.gridColumnHeadersView.Cols = 0;
            this.gridColumnHeadersView.ContainerBackColor = System.Drawing.Color.White;
            this.gridColumnHeadersView.CustomScrollArea = new System.Drawing.Size(0, 0);
            this.gridColumnHeadersView.CustomScrollPosition = new System.Drawing.Point(0, 0);
            this.gridColumnHeadersView.EnableMultiSelection = false;
            this.gridColumnHeadersView.ForceCellExistence = false;
            this.gridColumnHeadersView.GridScrollPosition = new System.Drawing.Point(0, 0);
            this.gridColumnHeadersView.Location = new System.Drawing.Point(148, 0);
            this.gridColumnHeadersView.Name = "gridColumnHeadersView";
            this.gridColumnHeadersView.Rows = 0;
            this.gridColumnHeadersView.ShowScrollbars = false;
            this.gridColumnHeadersView.Size = new System.Drawing.Size(204, 24);
            this.gridColumnHeadersView.TabIndex = 1;
            this.gridColumnHeadersView.Zoom = 1F;
            this.gridColumnHeadersView.DragOver += new System.Windows.Forms.DragEventHandler(this.panPaneles_DragOver);
            this.gridColumnHeadersView.DragDrop += new System.Windows.Forms.DragEventHandler(this.gridColumnHeadersView_DragDrop);
            // 
            // nSplitter1
            // 
            this.nSplitter1.ActionArea = 3;
            this.nSplitter1.BackColor = System.Drawing.Color.White;
            this.nSplitter1.ControlToResize = this.gridRowHeadersView;
            this.nSplitter1.Location = new System.Drawing.Point(81, 48);
            this.nSplitter1.Name = "nSplitter1";
            this.nSplitter1.Position = Ixnetra.UI.Controls.SplitterPosition.Bottom;
            this.nSplitter1.Size = new System.Drawing.Size(3, 129);
            this.nSplitter1.TabIndex = 54;
            this.nSplitter1.Visible = false;
            // 
            // gridRowHeadersView
            // 
            this.gridRowHeadersView.AllowDrag = true;
            this.gridRowHeadersView.AllowDrop = true;
            this.gridRowHeadersView.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.gridRowHeadersView.Cols = 0;
            this.gridRowHeadersView.ContainerBackColor = System.Drawing.Color.White;
            this.gridRowHeadersView.CustomScrollArea = new System.Drawing.Size(0, 0);
            this.gridRowHeadersView.CustomScrollPosition = new System.Drawing.Point(0, 0);
            this.gridRowHeadersView.EnableMultiSelection = false;
            this.gridRowHeadersView.ForceCellExistence = false;
            this.gridRowHeadersView.GridScrollPosition = new System.Drawing.Point(0, 0);
            this.gridRowHeadersView.Location = new System.Drawing.Point(0, 48);
            this.gridRowHeadersView.Name = "gridRowHeadersView";
            this.gridRowHeadersView.Rows = 0;
            this.gridRowHeadersView.ShowScrollbars = false;
            this.gridRowHeadersView.Size = new System.Drawing.Size(80, 129);
            this.gridRowHeadersView.TabIndex = 0;
            this.gridRowHeadersView.Zoom = 1F;
            this.gridRowHeadersView.DragOver += new System.Windows.Forms.DragEventHandler(this.panPaneles_DragOver);
            this.gridRowHeadersView.DragDrop += new System.Windows.Forms.DragEventHandler(this.gridRowHeadersView_DragDrop);
            // 
            // gridContentView
            // 
            this.gridContentView.AllowDrag = false;
            this.gridContentView.BackColor = System.Drawing.Color.White;
            this.gridContentView.Cols = 0;
            this.gridContentView.ContainerBackColor = System.Drawing.Color.White;
            this.gridContentView.CustomScrollArea = new System.Drawing.Size(0, 0);
            this.gridContentView.CustomScrollPosition = new System.Drawing.Point(0, 0);
            this.gridContentView.EnableMultiSelection = false;
            this.gridContentView.ForceCellExistence = true;
            this.gridContentView.GridScrollPosition = new System.Drawing.Point(0, 0);
            this.gridContentView.Location = new System.Drawing.Point(156, 48);
            this.gridContentView.Name = "gridContentView";
            this.gridContentView.Rows = 0;
            this.gridContentView.ShowScrollbars = true;
            this.gridContentView.Size = new System.Drawing.Size(296, 92);
            this.gridContentView.TabIndex = 2;
            this.gridContentView.Zoom = 1F;
            // 
            // panSeccionSuperior
            // 
            this.panSeccionSuperior.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.panSeccionSuperior.Controls.Add(this.gridColumnHeadersView);
            this.panSeccionSuperior.Dock = System.Windows.Forms.DockStyle.Top;
            this.panSeccionSuperior.Location = new System.Drawing.Point(0, 12);
            this.panSeccionSuperior.Name = "panSeccionSuperior";
            this.panSeccionSuperior.Size = new System.Drawing.Size(500, 44);
            this.panSeccionSuperior.TabIndex = 8;
            // 
            // panLinea
            // 
            this.panLinea.AllowDrop = true;
            this.panLinea.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.panLinea.Controls.Add(this.nPanelBordered1);
            this.panLinea.Dock = System.Windows.Forms.DockStyle.Top;
            this.panLinea.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.panLinea.Location = new System.Drawing.Point(0, 0);
            this.panLinea.Name = "panLinea";
            this.panLinea.Size = new System.Drawing.Size(500, 12);
            this.panLinea.TabIndex = 53;
            // 
            // nPanelBordered1
            // 
            this.nPanelBordered1.BottomBorder = true;
            this.nPanelBordered1.BottomBorderColor = System.Drawing.Color.Silver;
            this.nPanelBordered1.Dock = System.Windows.Forms.DockStyle.Top;
            this.nPanelBordered1.LeftBorder = false;
            this.nPanelBordered1.LeftBorderColor = System.Drawing.Color.Empty;
            this.nPanelBordered1.Location = new System.Drawing.Point(0, 0);
            this.nPanelBordered1.Name = "nPanelBordered1";
            this.nPanelBordered1.RightBorder = false;
            this.nPanelBordered1.RightBorderColor = System.Drawing.Color.Empty;
            this.nPanelBordered1.Size = new System.Drawing.Size(500, 4);
            this.nPanelBordered1.TabIndex = 0;
            this.nPanelBordered1.TopBorder = false;
            this.nPanelBordered1.TopBorderColor = System.Drawing.Color.Empty;
            // 
            // vs
            // 
            this.vs.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.vs.Dock = System.Windows.Forms.DockStyle.Right;
            this.vs.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.vs.LargeChange = 1;
            this.vs.Location = new System.Drawing.Point(484, 0);
            this.vs.Maximum = 1;
            this.vs.Name = "vs";
            this.vs.Size = new System.Drawing.Size(16, 56);
            this.vs.TabIndex = 0;
            this.vs.Visible = false;
            this.vs.Scroll += new System.Windows.Forms.ScrollEventHandler(this.vs_Scroll);
            // 
            // panFiltros
            // 
            this.panFiltros.AllowDrop = true;
            this.panFiltros.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.panFiltros.Controls.Add(this.vs);
            this.panFiltros.Dock = System.Windows.Forms.DockStyle.Top;
            this.panFiltros.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.panFiltros.Location = new System.Drawing.Point(0, 0);
            this.panFiltros.Name = "panFiltros";
            this.panFiltros.Size = new System.Drawing.Size(500, 56);
            this.panFiltros.TabIndex = 44;
            this.panFiltros.DragDrop += new System.Windows.Forms.DragEventHandler(this.panFiltros_DragDrop);
            this.panFiltros.DragOver += new System.Windows.Forms.DragEventHandler(this.panPaneles_DragOver);
            // 
            // gridDrillThroughView
            // 
            this.gridDrillThroughView.AllowDrag = true;
            this.gridDrillThroughView.AllowDrop = true;
            this.gridDrillThroughView.BackColor = System.Drawing.Color.Brown;
            this.gridDrillThroughView.Cols = 0;
            this.gridDrillThroughView.ContainerBackColor = System.Drawing.Color.White;
            this.gridDrillThroughView.CustomScrollArea = new System.Drawing.Size(0, 0);
            this.gridDrillThroughView.CustomScrollPosition = new System.Drawing.Point(0, 0);
            this.gridDrillThroughView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridDrillThroughView.EnableMultiSelection = false;
            this.gridDrillThroughView.ForceCellExistence = true;
            this.gridDrillThroughView.GridScrollPosition = new System.Drawing.Point(0, 0);
            this.gridDrillThroughView.Location = new System.Drawing.Point(0, 0);
            this.gridDrillThroughView.Name = "gridDrillThroughView";
            this.gridDrillThroughView.Rows = 0;
            this.gridDrillThroughView.ShowScrollbars = true;
            this.gridDrillThroughView.Size = new System.Drawing.Size(200, 76);
            this.gridDrillThroughView.TabIndex = 52;
            this.gridDrillThroughView.Zoom = 1F;
            // 
            // panContenedorDrill
            // 
            this.panContenedorDrill.Controls.Add(this.gridDrillThroughView);
            this.panContenedorDrill.Location = new System.Drawing.Point(160, 244);
            this.panContenedorDrill.Name = "panContenedorDrill";
            this.panContenedorDrill.Size = new System.Drawing.Size(200, 76);
            this.panContenedorDrill.TabIndex = 53;
            this.panContenedorDrill.Resize += new System.EventHandler(this.panContenedorDrill_Resize);
            // 
            // mnuTop
            // 
            this.mnuTop.Index = -1;
            this.mnuTop.Text = "";
            // 
            // mnuTop10
            // 
            this.mnuTop10.Index = -1;
            this.mnuTop10.Text = "";
            // 
            // mnuTop20
            // 
            this.mnuTop20.Index = -1;
            this.mnuTop20.Text = "";
            // 
            // mnuTop50
            // 
            this.mnuTop50.Index = -1;
            this.mnuTop50.Text = "";
            // 
            // mnuTopAll
            // 
            this.mnuTopAll.Index = -1;
            this.mnuTopAll.Text = "";
            // 
            // mnuTopN
            // 
            this.mnuTopN.Index = -1;
            this.mnuTopN.Text = "";
            // 
            // mnuBottom
            // 
            this.mnuBottom.Index = -1;
            this.mnuBottom.Text = "";
            // 
            // mnuBottom10
            // 
            this.mnuBottom10.Index = -1;
            this.mnuBottom10.Text = "";
            // 
            // mnuBottom20
            // 
            this.mnuBottom20.Index = -1;
            this.mnuBottom20.Text = "";
            // 
            // mnuBottom50
            // 
            this.mnuBottom50.Index = -1;
            this.mnuBottom50.Text = "";
            // 
            // mnuBottomAll
            // 
            this.mnuBottomAll.Index = -1;
            this.mnuBottomAll.Text = "";
            // 
            // mnuBottomN
            // 
            this.mnuBottomN.Index = -1;
            this.mnuBottomN.Text = "";
            // 
            // mnuRemove
            // 
            this.mnuRemove.Index = -1;
            this.mnuRemove.Text = "";
            // 
            // mnuRemoveDimension
            // 
            this.mnuRemoveDimension.Index = -1;
            this.mnuRemoveDimension.Text = "";
            // 
            // mnuRemoveMember
            // 
            this.mnuRemoveMember.Index = -1;
            this.mnuRemoveMember.Text = "";
            // 
            // mnuSort
            // 
            this.mnuSort.Index = -1;
            this.mnuSort.Text = "";
            // 
            // mnuSortAsc
            // 
            this.mnuSortAsc.Index = -1;
            this.mnuSortAsc.Text = "";
            // 
            // mnuSortDesc
            // 
            this.mnuSortDesc.Index = -1;
            this.mnuSortDesc.Text = "";
            // 
            // mnuSortNone
            // 
            this.mnuSortNone.Index = -1;
            this.mnuSortNone.Text = "";
            // 
            // mnuSeparator
            // 
            this.mnuSeparator.Index = -1;
            this.mnuSeparator.Text = "";
            // 
            // mnuSeparator1
            // 
            this.mnuSeparator1.Index = -1;
            this.mnuSeparator1.Text = "";
            // 
            // mnuSeparator2
            // 
            this.mnuSeparator2.Index = -1;
            this.mnuSeparator2.Text = "";
            // 
            // mnuDrill
            // 
            this.mnuDrill.Index = -1;
            this.mnuDrill.Text = "";
            // 
            // mnuDrillUp
            // 
            this.mnuDrillUp.Index = -1;
            this.mnuDrillUp.Text = "";
            // 
            // mnuDrillDown
            // 
            this.mnuDrillDown.Index = -1;
            this.mnuDrillDown.Text = "";
            // 
            // PivotTableView
            // 
            this.BackColor = System.Drawing.Color.Gainsboro;
            this.Controls.Add(this.panContenedorDrill);
            this.Controls.Add(this.panContenedorTabla);
            this.Controls.Add(this.panFiltros);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.Name = "PivotTableView";
            this.Size = new System.Drawing.Size(500, 332);
            this.panContenedorTabla.ResumeLayout(false);
            this.panSeccionSuperior.ResumeLayout(false);
            this.panLinea.ResumeLayout(false);
            this.panFiltros.ResumeLayout(false);
            this.panContenedorDrill.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// Makes the panel's buttons match the selection list, using each button's Left as a
		/// temporary mark: 1 means unmatched and 0 means matched. Buttons are matched to selections
		/// by reference equality on Tag. For example, with selections [A,B] and buttons for B and
		/// C: B is set to 0, A is added (new controls start at Left 0), and C is still 1, so it is
		/// removed.
		/// </summary>
		private void DimensionsCheck(ArrayList DimensionSelections,Panel panPanel)
		{
			foreach(Control ctl in panPanel.Controls)
			{
				if (ctl is DimensionButton)
				{
					ctl.Left = 1;
				}
			}
			for (int i=0; i<DimensionSelections.Count; i++)
			{
				//Hay que ver si lo tiene
				bool found=false;
				foreach(Control ctl in panPanel.Controls)
				{
					if (ctl is DimensionButton && ctl.Tag == DimensionSelections[i])
					{
						found=true;
						ctl.Left = 0;
					}
				}
				if (!found)
				{
					AddDimension((DimensionSelection)DimensionSelections[i],panPanel);
				}
			}
			// Only controls still marked 1 are removed. Vs is neither a DimensionButton nor a
			// DimensionTools, so it is never removed.
			for (int i=0;i<panPanel.Controls.Count;i++)
			{
				if(panPanel.Controls[i] is DimensionButton || panPanel.Controls[i] is DimensionTools )
				{
					if (panPanel.Controls[i].Left == 1)
					{
						panPanel.Controls.RemoveAt(i);
						// RemoveAt shifts the next control into index i, so i steps back to check
						// that control as well.
						i--;
					}
				}
			}

		}

		/// <summary>
		/// Lays the filter buttons out in equal-width columns, adds a scrollbar when the rows
		/// exceed the maximum, sets the panel height to the visible rows, then refits the grids.
		/// Every measure is multiplied by Zoom.
		/// </summary>
		private void ReordenaFiltros()
		{
			float z		= this.Zoom;
			int marginX = (int) (Constants.PIVOT_TABLE_FILTER_LEFT_MARGIN * z);
			//MANEJO DEL NUMERO DE COLUMNAS
			int Cols	= (int) ( (panFiltros.Width - 3 * z) + marginX ) /   (int) ( (Constants.PIVOT_TABLE_FILTER_MIN_WIDTH + Constants.PIVOT_TABLE_FILTER_LEFT_MARGIN) * z );
			// A panel narrower than one filter gives 0 columns. Forcing 1 keeps the later
			// divisions by Cols valid.
			if (Cols==0) Cols=1;
			int filterCount = panFiltros.Controls.Count - 1; //Resto 1 por el vscrollbar
			// (count + Cols - 1) / Cols is a ceiling division. For example, 9 filters in 4 columns
			// need 3 rows, and the scrollbar is used only when this is above the maximum row
			// count.
			bool useScrollBar = (((filterCount + (Cols-1)) / Cols) > Constants.PIVOT_TABLE_FILTER_MAX_ROWS);
			if (useScrollBar)
			{
				//Resto lugar para el vscrollbar
				Cols	= (int)( ( ( panFiltros.Width - vs.Width - 3 * z ) + marginX ) / ( (Constants.PIVOT_TABLE_FILTER_MIN_WIDTH + Constants.PIVOT_TABLE_FILTER_LEFT_MARGIN) * z ) );
				if (Cols==0) Cols=1;
			}

			int linesNeeded = (filterCount + (Cols-1)) / ( Cols );
			int ActualRows		= linesNeeded > Constants.PIVOT_TABLE_FILTER_MAX_ROWS ? Constants.PIVOT_TABLE_FILTER_MAX_ROWS : linesNeeded;
			// Hidden rows. For example, 7 rows needed with at most 3 shown gives Maximum 4. With
			// LargeChange 1 that lets Value reach every offset from 0 to 4.
			vs.Maximum = linesNeeded - ActualRows;

			// Cols buttons and Cols-1 gaps fill the usable width. For example: (500 + 5) / 4 - 5 =
			// 121 pixels each, with no scrollbar.
			int w	= (
				( panFiltros.Width + marginX ) - 
				( ( useScrollBar ) ? vs.Width + (int) ( 3 * z ) : 0 ) ) / (int) ( Cols  ) - marginX;
			int x   = 0;
			// Scrolling moves every row up by a whole row pitch per step. For example, with top
			// margin 4, button height 20 and Value 2, the first row starts at 4 - 24*2 = -44, off
			// the top of the panel.
			int y	= (int) (Constants.PIVOT_TABLE_FILTER_TOP_MARGIN * z) - (
				(int) (Constants.PIVOT_TABLE_FILTER_TOP_MARGIN * z) + 
				(int) (DimensionButton.BUTTON_HEIGHT * z) ) * 
				vs.Value;
				
			//Acomodo los botones
			int maxHeight = 0;
			for(int i=0; i< panFiltros.Controls.Count; i++)
			{
				Control ctl = panFiltros.Controls[i];

				if (ctl is DimensionButton)
				{
					((DimensionButton)ctl).Zoom = z;
					ctl.Width	=	w;
					ctl.Height	=	(int) ( DimensionButton.BUTTON_HEIGHT * z );
					// Wraps to a new row when the button would overflow. A button wider than the
					// panel itself never wraps, so it stays on the current row.
					if (x + ctl.Width > panFiltros.Width && ctl.Width <= panFiltros.Width)
					{
						x = 0;
						y = y + ctl.Height + (int) (Constants.PIVOT_TABLE_FILTER_TOP_MARGIN * z);
					}
					ctl.Location	= new Point(x,y);
					x			 += ctl.Width + marginX;
					// All buttons share one height, so the last one seen gives the row height.
					// With no buttons it stays 0.
					maxHeight = ctl.Height;
				}

			}

			// Only the visible rows count toward the height: rows × (button height + margin) + one
			// top margin. With no filters, only the margin remains.
			panFiltros.Height = 
				( ActualRows ) * ( 	maxHeight + (int) (Constants.PIVOT_TABLE_FILTER_TOP_MARGIN * z) ) 
				+ ( (int) (Constants.PIVOT_TABLE_FILTER_TOP_MARGIN * z));			

			AdjustGridContentSize();
			AdjustGridSizesToContent();
			vs.Visible = useScrollBar;

		}

		/// <summary>
		/// Runs when filter dimensions are added or removed: first the buttons are brought into
		/// line with the selections, then they are laid out again.
		/// </summary>
		private void DimensionsChanged()
		{
			DimensionsCheck(Content.FilterDimensionSelections,panFiltros);
			ReordenaFiltros();
		}

		/// <summary>
		/// The filter panel gets a DimensionButton labelled with the dimension name and its first
		/// selected member, or "&lt;-&gt;" when nothing is selected. Any other panel gets a
		/// DimensionTools. In both cases Tag holds the DimensionSelection, which DimensionsCheck
		/// matches on and the click handlers cast back.
		/// </summary>
		private void AddDimension(DimensionSelection Dimension,Panel Panel)
		{
			Control ctl;
			if (Panel == panFiltros )
			{
				DimensionButton btnDim = new DimensionButton();
				btnDim.DimensionName = Dimension.Dimension.Name + ": ";
				DimensionSelectionItem selection = Dimension.GetFirstSelected();
				if(selection != null)
				{
					btnDim.DimensionValue = TextEncoding.Decode(selection.Member.Name);
				}
				else
				{
					btnDim.DimensionValue = "<->";
				}

				// The drag handlers are attached to the inner Button, so the dragged object is
				// that button. Drop targets then reach the DimensionSelection through its Parent's
				// Tag.
				btnDim.Button.MouseMove += new MouseEventHandler(this.btnDim_MouseMove);
				btnDim.Button.MouseDown += new MouseEventHandler(this.btnDim_MouseDown);
				btnDim.Click += new EventHandler(this.btnDim_Click);
				ctl = btnDim;
			}
			else
			{
				DimensionTools tool = new DimensionTools();
				tool.MemberSelect_Click +=new DimensionTools.VoidEventHandler(this.toolDim_MemberSelect_Click);
				ctl = tool;
			}
			ctl.Tag = Dimension;
			Panel.Controls.Add(ctl);
		}

		/// <summary>
		/// Only updates the labels of the existing buttons. Buttons are added and removed by
		/// DimensionsChanged.
		/// </summary>
		private void FiltersValuesChanged()
		{
			foreach (Control ctl in panFiltros.Controls)
			{
				if (ctl is DimensionButton)
				{
					DimensionButton btnDim = (DimensionButton) ctl;
					DimensionSelection pDim = (DimensionSelection) btnDim.Tag;
					DimensionSelectionItem selection = pDim.GetFirstSelected();
					if(selection != null)
					{
						//Verifico antes de asignar, asi se evitan sobre todo, window refreshs
						if (btnDim.DimensionValue != TextEncoding.Decode(selection.Member.Name))
						{
							btnDim.DimensionValue = TextEncoding.Decode(selection.Member.Name);
						}
					}
					else
					{
						btnDim.DimensionValue = "<->";
					}
				}
			}
		}
		/// <summary>
		/// The base class handles every notification first. Only three kinds then cause changes
		/// here.
		/// </summary>
		protected override void Control_Notify(NotifyEnum Notification)
		{
			base.Control_Notify(Notification);
			switch(Notification)
			{
				case NotifyEnum.PIVOT_DIMENSION_FILTERVALUE_CHANGED:
					FiltersValuesChanged();
					break;
				case NotifyEnum.PIVOT_DIMENSION_LAYOUT_CHANGED:
					DimensionsChanged();
					break;
				// Row-header background follows the view style. When printing, the content grid is
				// flat and its scrollbars are turned off, then zoom and layout are applied again.
				case NotifyEnum.PAGE_VIEW_CHANGED:
					if(this.ReportView.ViewStyle == ViewStyleEnum.ControlLayout)
					{
						gridRowHeadersView.ContainerBackColor = Paleta.BlancoFondo;
					}
					else
					{
						gridRowHeadersView.ContainerBackColor = Color.White;
					}

					gridContentView.Flat = this.ReportView.IsForPrinting;
					if(this.ReportView.IsForPrinting)
					{
						gridContentView.ShowScrollbars = false;
					}
					ZoomRefresh();
					break;
			}

		}
		/// <summary>
		/// Zoom is pushed into every filter button and grid before DoResize, because the layout
		/// reads the zoomed sizes.
		/// </summary>
		private void ZoomRefresh()
		{
			float z = this.Zoom;
			foreach (Control ctl in panFiltros.Controls)
			{
				if (ctl is DimensionButton)
				{
					((DimensionButton)ctl).Zoom = z;
				}
			}
			gridColumnHeadersView.Zoom = z;
			gridRowHeadersView.Zoom = z;
			gridContentView.Zoom = z;
			gridDrillThroughView.Zoom = z;

			DoResize();

		}

		private void p_SelectionChanged()
		{
			RebuildContents();
		}

		/// <summary>
		/// Refresh is delegated to Content as-is. RebuildContents below also re-sizes the grids and
		/// repaints.
		/// </summary>
		public void RefreshContent()
		{
			Content.Refresh();
		}

		public void RebuildContents()
		{
            // The wait cursor is reset in finally even if Rebuild throws. Sizing and repainting
            // run only when Rebuild succeeds, because the exception propagates.
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                Content.Rebuild();
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
            AdjustGridSizesToContent();
			this.Refresh();
		}

		private void checkBox1_CheckedChanged(object sender, System.EventArgs e)
		{
			p_SelectionChanged();
		}


		/// <summary>
		/// Any move away from StartPoint with the left button held starts a Move drag of the
		/// sender, which is the inner button of a filter DimensionButton.
		/// </summary>
		private void btnDim_MouseMove(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				if (e.X != StartPoint.X || e.Y != StartPoint.Y)
				{
					Control ctl=(Control) sender;
					ctl.DoDragDrop(ctl,DragDropEffects.Move);
				}
			}
		}
		/// <summary>
		/// Allows a Move only when the dragged control is not already a direct child of the target.
		/// String drags from header cells carry no PushButton, so origen is null and they are
		/// always allowed.
		/// </summary>
		private void panPaneles_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			bool found = false;
			Control origen=(Control)e.Data.GetData(typeof(PushButton));
			foreach (Control ctlPanel in ((Control)sender).Controls)
			{
				if (ctlPanel == origen)
				{
					found =true;
				}
			}
			if (!found)
			{
				e.Effect = DragDropEffects.Move;
			}
		}

		/// <summary>
		/// String data comes from gridView_GetDragDropData, and the text before its first tab is
		/// the dimension name. Dropping header cells on the filter panel removes that dimension
		/// from its axis.
		/// </summary>
		private void panFiltros_DragDrop(object sender, DragEventArgs e)
		{
			if(e.Data.GetData(typeof(string)) != null)
			{
				DimensionSelection  selection = this.Content.GetDimensionSelectionByName(((String)e.Data.GetData(typeof(String))).Split('\t')[0]);

				Content.RemoveDimension(selection);

				Record(CommandsEnum.RemoveDimension,"Remove Dimension [" + selection.Dimension.Name + "]");


			}
		}

		/// <summary>
		/// Returns a one-item list: the Format stored under the member's ID, or a new Format when
		/// none is stored. When the item has no member, the list is empty. The cell's Tag must be a
		/// DimensionSelectionItem.
		/// </summary>
		private ArrayList GetFormatFromCell(Cell c)
		{
			ArrayList tgs = new ArrayList();
			DimensionSelectionItem dsi = (DimensionSelectionItem)c.Tag;
			if(dsi.Member != null)
			{
				if(Content.FormatsCollection[dsi.Member.ID] == null)
				{
					tgs.Add(new Format());
				}
				else
				{
					tgs.Add((Format)Content.FormatsCollection[dsi.Member.ID]);
				}
			}
			return tgs;
		}

        private void gridRowHeaders_Resized() {
			float z = this.Zoom;
			// Width is the zoomed scroll width plus the border (Width minus ClientRectangle
			// width). For example, at zoom 1 with scroll width 120 and a 2-pixel border, the width
			// is 122.
			gridRowHeadersView.Width = (int) ( z * gridRowHeadersView.CustomScrollArea.Width ) + ( gridRowHeadersView.Width - gridRowHeadersView.ClientRectangle.Width );
			// Never narrower than the constant header width at the current zoom, plus the border.
			if (gridRowHeadersView.Width < (int) ( Constants.PIVOT_TABLE_CELL_HEADER_WIDTH * z) + ( gridRowHeadersView.Width - gridRowHeadersView.ClientRectangle.Width) )
			{
				gridRowHeadersView.Width = (int) ( Constants.PIVOT_TABLE_CELL_HEADER_WIDTH * z ) + ( gridRowHeadersView.Width - gridRowHeadersView.ClientRectangle.Width);
			}
			// The column headers and the content grid start 3 zoomed pixels to the right of the
			// row headers. The progress line is kept on the row headers' bottom edge.
			gridColumnHeadersView.Left = gridRowHeadersView.Width + (int) ( 3 * z );
			gridColumnHeadersView.Width = panSeccionSuperior.ClientRectangle.Width - gridColumnHeadersView.Left;
			gridContentView.Left = gridColumnHeadersView.Left;
			progressLine.Top = gridRowHeadersView.Bottom - progressLine.Height;
			progressLine.Width = gridRowHeadersView.Width;


			AdjustGridContentSize();
		}
        /// <summary>
        /// Fits the content grid to the data, capped by the header grids' extents. Each axis gets
        /// room for a scrollbar when the other axis overflows.
        /// </summary>
        private void AdjustGridContentSize() {
			float z = this.Zoom;
			//Ajusto el grid de contenido
			int tmpWidth = gridContentView.Width;
			int tmpHeight = gridContentView.Height;

			// Two passes because the answers depend on each other: a horizontal overflow adds
			// height and a vertical overflow adds width. The second pass tests the sizes found in
			// the first.
			for (int i=0; i<2; i++)
			{
				// Zoomed width of the column headers plus 2 zoomed pixels. For example, at zoom 1
				// with scroll width 300 and overflowing rows (scrollbar width 16): 302 + 14 = 316,
				// which is then capped by gridColumnHeadersView.Width.
				int posibleWidth = (int) ( gridColumnHeadersView.CustomScrollArea.Width * z + (int) ( 2 * z ) );
				if (gridRowHeadersView.CustomScrollArea.Height > tmpHeight)
				{
					posibleWidth += (int) (vs.Width * z - z*2);
				}
				int posibleHeight = (int) ( gridRowHeadersView.CustomScrollArea.Height * z + (int) ( 2 * z ) );
				if (gridColumnHeadersView.CustomScrollArea.Width > tmpWidth)
				{
					posibleHeight += (int) (vs.Width * z - z*2);
				}

				tmpWidth = System.Math.Min(gridColumnHeadersView.Width ,posibleWidth);
				tmpHeight = System.Math.Min(gridRowHeadersView.Height ,posibleHeight);

			}

			// Size is assigned only when it changes, so unchanged layouts cause no resize.
			if (tmpWidth != gridContentView.Width || tmpHeight != gridContentView.Height )
			{
				gridContentView.Size = new Size(tmpWidth,tmpHeight);
			}
		}
		private void gridColumnHeaders_Resized() {
			float z = this.Zoom;
			// Same sizing as the row headers, but vertical, and 2 zoomed pixels are taken off
			// before applying the minimum.
			gridColumnHeadersView.Height = (int) ( z * gridColumnHeadersView.CustomScrollArea.Height ) + ( gridColumnHeadersView.Height - gridColumnHeadersView.ClientRectangle.Height );
			gridColumnHeadersView.Height -= (int) (2 * z);
			if (gridColumnHeadersView.Height < (int) ( Constants.PIVOT_TABLE_CELL_HEADER_HEIGHT * z) + ( gridColumnHeadersView.Height - gridColumnHeadersView.ClientRectangle.Height) )
			{
				gridColumnHeadersView.Height = (int) ( Constants.PIVOT_TABLE_CELL_HEADER_HEIGHT * z ) + ( gridColumnHeadersView.Height - gridColumnHeadersView.ClientRectangle.Height);
			}
			// The top section follows the header height. The row headers and content start 3
			// zoomed pixels below it, and the row headers fill the rest of the container.
			panSeccionSuperior.Height = gridColumnHeadersView.Height;
			gridRowHeadersView.Top = panSeccionSuperior.Bottom + (int) ( 3 * z );
			gridRowHeadersView.Height = panContenedorTabla.ClientRectangle.Height - gridRowHeadersView.Top;
			gridContentView.Top = gridRowHeadersView.Top;
			AdjustGridContentSize();
		}



        /// <summary>
        /// Column headers go first because they set the row headers' Top, and the row headers then
        /// set the content grid's Left. Both steps end by refitting the content grid.
        /// </summary>
        protected void AdjustGridSizesToContent()
        {
            gridColumnHeaders_Resized();
            gridRowHeaders_Resized();
        }

        protected void DoResize()
		{
            // Redraw is turned off for the whole relayout and turned back on in finally, so a
            // failure does not leave the control unpainted. The catch only rethrows.
            Window.DisableRedraw(this);
            try
            {
                ReordenaFiltros();
				AdjustGridSizesToContent();
            }
            catch
            {
                throw;
            }
            finally
            {
                Window.EnableRedraw(this);
            }

		}

		/// <summary>
		/// Accepts two kinds of drop: a filter button, found through the dragged button's parent
		/// Tag, or header-cell text, where the text before the first tab names the dimension.
		/// Unknown data leaves dim null and nothing happens.
		/// </summary>
		private void gridRowHeadersView_DragDrop(object sender, DragEventArgs e)
		{
			PushButton origen=(PushButton) e.Data.GetData(typeof(PushButton));
			DimensionSelection dim = null;
			if (origen != null)
			{
				dim=(DimensionSelection)origen.Parent.Tag;
			}
			else
			{
				if(e.Data.GetData(typeof(String)) != null)
				{
					dim = this.Content.GetDimensionSelectionByName(((String)e.Data.GetData(typeof(String))).Split('\t')[0]);
				}
			}
			if(dim == null)
			{
				return;
			}
			this.Content.AddDimensionToRows(dim);
			Record(CommandsEnum.Add,"Add Rows [" + dim.Dimension.Name + "]");

		}

		private void gridColumnHeadersView_DragDrop(object sender, DragEventArgs e)
		{
			PushButton origen=(PushButton) e.Data.GetData(typeof(PushButton));
			DimensionSelection dim=null;
			if (origen != null)
			{
				dim=(DimensionSelection)origen.Parent.Tag;
			}
			else
			{
				if(e.Data.GetData(typeof(String)) != null)
				{
					dim = this.Content.GetDimensionSelectionByName(((String)e.Data.GetData(typeof(String))).Split('\t')[0]);
				}
			}
			if(dim == null)
			{
				return;
			}
			this.Content.AddDimensionToColumns(dim);
			Record(CommandsEnum.Add,"Add Columns [" + dim.Dimension.Name + "]");


		}



		/// <summary>
		/// A double-click counts only when the cell under the mouse has the same text that the
		/// preceding click stored. Otherwise the new text is stored and the event is ignored, so
		/// the next double-click on this cell is accepted.
		/// </summary>
		private void gridHeadersView_DoubleClick(object sender, System.EventArgs e)
		{
			GridView grid=(GridView)sender;

			//Si se movio el mouse, no se toma como un doble clic
			if(grid.m_CellUnderMouse == null)
			{
				return;
			}

			if(grid.m_CellUnderMouse.ValueText != this._clickedCellText)
			{
				this._clickedCellText = grid.m_CellUnderMouse.ValueText;
				return;
			}


			DimensionSelection ds=GetDimForCell(grid.Content,grid.m_CellUnderMouse.Col,grid.m_CellUnderMouse.Row);
			int oldCount=ds.SelectedQuantity();
			PopUpDimensionSelection(ds,true);


			// A changed selection count makes the axis resizer adjust. Otherwise the grid sizes
			// are only applied again.
			if (oldCount != ds.SelectedQuantity())
			{
				RegisterChange(grid);
			}
			else
			{
				//If the user changed the Seleccction whithout using the picker
				//This should'nt be necessary!!!!
				Content.ApplySizesToGrid();
			}

		}

		/// <summary>
		/// Grids are told apart by comparing GridContent references, and the matching axis's
		/// resizer is flagged and adjusted. Content from any other grid changes nothing.
		/// </summary>
		private void RegisterChange(GridContent grid)
		{
			if (grid==gridColumnHeadersView.Content)
			{
				//Poner que se eliminaron elementos
				Content.PivotAxes[A_COLUMNS].Resizer.MembersChanged=true;

				//Ir eliminando elementos
				Content.PivotAxes[A_COLUMNS].Resizer.AdjustToNewPositions();
			}
			else if (grid==gridRowHeadersView.Content)
			{
				Content.PivotAxes[A_ROWS].Resizer.MembersChanged=true;

				//Ir eliminando elementos
				Content.PivotAxes[A_ROWS].Resizer.AdjustToNewPositions();
			}
		}

		private void RegisterChange(GridView grid)
		{
			RegisterChange(grid.Content);
		}

		/// <summary>
		/// Maps a header position to its dimension. In column headers each row is one level, and in
		/// row headers each column is one level. Each dimension takes GenCount levels in axis
		/// order.
		/// </summary>
		private DimensionSelection GetDimForCell(GridContent grid,int col,int row)
		{


			int remaining,axeIndex;
			if (grid==gridColumnHeadersView.Content)
			{
				remaining = row+1;
				axeIndex=0;
			}
			else
			{
				remaining = col+1;
				axeIndex=1;
			}

			PivotAxe Axe=Content.PivotAxes[axeIndex];


			int GenCount;
			DimensionSelection f;
			DimensionSelectionItem root;


			// For example, dimensions A (root with 3 generations) and B (1): column-header row 3
			// gives remaining 4, A leaves 1, and B leaves 0, so B is returned. Row 2 gives 3 - 3 =
			// 0, so A. A position past every level returns null.
			for (int i=0;i<Axe.DimensionSelections.Count;i++)
			{
				f=(DimensionSelection)Axe.DimensionSelections[i];
				root=f.Root;
				if( root == null)
				{
					GenCount = 1;
				}
				else
				{
					// A drill-to-bottom dimension takes one level whatever its root's generation
					// count.
					if(f.DrillToBottom)
					{
						GenCount = 1;
					}
					else
					{
						GenCount=root.GenerationCount;
					}
				}

				remaining-=GenCount;
				if (remaining<=0)
				{
					return f;
				}

			}

			return null;


		}

		private void toolDim_MemberSelect_Click(object sender)
		{
			DimensionTools sel=(DimensionTools)sender;
			DimensionSelection ds=(DimensionSelection)sel.Tag;
			PopUpDimensionSelection(ds,true);
		}

		/// <summary>
		/// Focus in one grid clears the selection of the other two, and SelectedMember is cleared
		/// whenever another grid exists. The grid that received focus keeps its own selection.
		/// </summary>
		private void gridView_GotFocus(object sender, System.EventArgs e)
		{
			//Ocultar los otros selected members
			GridView [] grids=new GridView[3];
			grids[0]=this.gridContentView;
			grids[1]=this.gridColumnHeadersView;
			grids[2]=this.gridRowHeadersView;

			foreach (GridView grid in grids)
			{
				//No me limpio a mi mismo (el que disparo el evento)
				if (grid!=sender)
				{
					Content.SelectedMember=null;
					grid.Selection.Clear();
				}


			}
		}

		private void gridContentView_VScrollPositionChanged(object sender, Ixnetra.UI.Controls.Grid.ScrollPositionChangedEventArgs e)
		{
			if(lblScrollbarTooltip.Visible)
			{
				lblScrollbarTooltip.Visible = false;
			}
			// Scrolling in content and headers each feeds the other. The equality check stops the
			// echo between this handler and gridRowHeadersView_VScrollPositionChanged.
			if(gridRowHeadersView.CustomScrollPosition.Y != e.NewValue)
			{
				gridRowHeadersView.CustomScrollPosition = new System.Drawing.Point(0,e.NewValue);
				gridRowHeadersView.Invalidate(true);
			}

		}

		private void gridContentView_HScrollPositionChanged(object sender, Ixnetra.UI.Controls.Grid.ScrollPositionChangedEventArgs e)
		{
			if(lblScrollbarTooltip.Visible)
			{
				lblScrollbarTooltip.Visible = false;
			}
			// Same echo guard for horizontal scrolling between the content grid and the column
			// headers.
			if(gridColumnHeadersView.CustomScrollPosition.X != e.NewValue)
			{
				gridColumnHeadersView.CustomScrollPosition = new System.Drawing.Point(e.NewValue,0);
				gridColumnHeadersView.Invalidate(true);
			}
		}

		private void gridColumnHeadersView_HScrollPositionChanged(object sender, Ixnetra.UI.Controls.Grid.ScrollPositionChangedEventArgs e)
		{
			if(gridContentView.CustomScrollPosition.X != e.NewValue)
			{
				gridContentView.CustomScrollPosition = new System.Drawing.Point(e.NewValue,0);
				gridContentView.Invalidate(true);
			}
		}

		private void gridRowHeadersView_VScrollPositionChanged(object sender, Ixnetra.UI.Controls.Grid.ScrollPositionChangedEventArgs e)
		{
			if(gridContentView.CustomScrollPosition.Y != e.NewValue)
			{
				gridContentView.CustomScrollPosition = new System.Drawing.Point(0,e.NewValue);
				gridContentView.Invalidate(true);
			}
		}

		/// <summary>
		/// ReordenaFiltros reads vs.Value and shifts the button rows by it.
		/// </summary>
		private void vs_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			ReordenaFiltros();
		}

		/// <summary>
		/// Moves the filter's dimension straight to the columns. Unlike the drop handlers, these
		/// two call no Record.
		/// </summary>
		private void btnDim_DimensionToColumnsClick(object sender, EventArgs e)
		{
			DimensionButton btnDim=(DimensionButton) sender;

			DimensionSelection pDim=(DimensionSelection) btnDim.Tag;
			Content.AddDimensionToColumns(pDim);
		}

		private void btnDim_DimensionToRowsClick(object sender, EventArgs e)
		{
			DimensionButton btnDim=(DimensionButton) sender;
			DimensionSelection pDim=(DimensionSelection) btnDim.Tag;
			Content.AddDimensionToRows(pDim);
		}

		/// <summary>
		/// Opens a single-select picker. Only an accepted choice is recorded with its first
		/// selected member, and it also calls FiltersChanged.
		/// </summary>
		private void btnDim_Click(object sender, System.EventArgs e)
		{
			DimensionButton btnDim=(DimensionButton) sender;


			DimensionSelection ds=(DimensionSelection) btnDim.Tag;
			if(!PopUpDimensionSelection(ds,false))
			{
				return;
			}

			Record(CommandsEnum.Filter,"Filter " + TextEncoding.Decode(ds.GetFirstSelected().Member.ID));
			Content.FiltersChanged();
		}

		/// <summary>
		/// Cells beyond the header grids' row or column counts are not rendered. Any exception from
		/// Content also returns false, so one bad cell does not stop painting. The out values
		/// always equal the inputs.
		/// </summary>
		private bool gridContentView_PreRenderCell(int row, int col, out int Realrow, out int Realcol)
		{
            Cursor PrevCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            Realrow=row;
			Realcol=col;

			//Si la primera col del summary esta ocupada, no se que hacer con esto, llega a dar pie abajo
			//por eso lo pongo antes de pedir el contenido

			if (gridRowHeadersView.Rows < row || gridColumnHeadersView.Cols < col)
			{
				return false;
			}

			try
			{
				return Content.GetContentForRender(row,col);
			}
			catch(Exception)
			{
				return false;
			}
			finally
			{
                Cursor.Current = PrevCursor;
            }
		}

		/// <summary>
		/// Written by the click and link-click handlers and read by the double-click handler to
		/// confirm a true double-click on the same cell.
		/// </summary>
		private string _clickedCellText = String.Empty;
		/// <summary>
		/// Chooses between three actions: in member-pick mode it only selects the member; with
		/// Shift held or on a leaf member it opens the picker; otherwise it drills and rebuilds.
		/// </summary>
		private void gridHeadersView_CellLinkClicked(object sender, System.EventArgs e)
		{


			Cell c = (Cell)sender;

			this._clickedCellText = c.ValueText;

			//Si es de una sin tag me voy
			if(c == null)
			{
				return;
			}

			if(c.Tag == null)
			{
				return;
			}

			// In member-pick mode the cell becomes the only selection and the report is notified.
			// Nothing is drilled or rebuilt.
			if(this.ReportView.Application.panCalculus != null && this.ReportView.Application.panCalculus.CurrentMode == Ixnetra.News.Editor.CalcSelectionMode.PickMember)
			{
				Content.SelectedMember = ((DimensionSelectionItem)c.Tag).Member;
				c.Grid.Selection.Clear();
				c.Grid.Selection.Add(c);
				this.ReportView.Content.OnSelectionChanged();
				
				return;
			}

			DimensionSelectionItem obj = (DimensionSelectionItem)c.Tag;

			if((Control.ModifierKeys == Keys.Shift || obj.Member == null ||obj.Member.Children == null || obj.Member.Children.Count == 0))
			{

				DimensionSelection ds = GetDimForCell(c.Grid,c.Col,c.Row);
				int oldCount=ds.SelectedQuantity();
            
				PopUpDimensionSelection(ds,true);

				if (oldCount != ds.SelectedQuantity())
				{
					RegisterChange(c.Grid);

				}
				else
				{
					//If the user changed the Seleccction whithout using the picker
					//This should'nt be necessary!!!
					Content.ApplySizesToGrid();
				}

			}
			else
			{
				// In drill-to-bottom mode Ctrl drills up and a plain click drills down. Otherwise
				// an item that is already expanded (ChildCount > 0), or any Ctrl-click, drills up.
				if(obj.Dimension.DrillToBottom)
				{

					if(Control.ModifierKeys == Keys.Control)
					{
						DrillUp(obj);
					}
					else
					{
						DrillDown(obj);
					}

				}
				else
				{
					if(obj.ChildCount > 0 || (Control.ModifierKeys == Keys.Control))
					{
						DrillUp(obj);
					}
					else
					{
						DrillDown(obj);
					}
				}
				RebuildContents();
			}
		}
		/// <summary>
		/// The array overloads serve multi-cell menu actions and call no Record. The single-item
		/// overloads record the member ID.
		/// </summary>
		private void DrillDown(DimensionSelectionItem []dsi)
		{
			Content.DrillDown(dsi);
		}

		private void DrillDown(DimensionSelectionItem dsi)
		{
			Content.DrillDown(dsi);
			Record(CommandsEnum.DrillDown,"DrillDown " + TextEncoding.Decode(dsi.Member.ID));
		}
		private void DrillUp(DimensionSelectionItem []dsi)
		{
			Content.DrillUp(dsi);
		}

		private void DrillUp(DimensionSelectionItem dsi)
		{
			Content.DrillUp(dsi);
			Record(CommandsEnum.DrillUp,"DrillUp " + TextEncoding.Decode(dsi.Member.ID));
		}


		/// <summary>
		/// IsShowingPopup on the application blocks a second picker while one is open. Returns
		/// false when blocked or cancelled. An accepted choice resets navigation, copies the
		/// drill-to-bottom setting to ds and rebuilds the contents.
		/// </summary>
		private bool PopUpDimensionSelection(DimensionSelection ds,bool AllowMultipleSelect)
		{

            if (this.ReportView.Application.IsShowingPopup)
            {
                return false; 
            }

            this.ReportView.Application.IsShowingPopup = true;

			DimensionPickerForm frm=new DimensionPickerForm(Content,ds,AllowMultipleSelect);
			frm.ShowDialog(this);

            this.ReportView.Application.IsShowingPopup = false;

			if (frm.DialogResult != DialogResult.Cancel)
			{
				Content.Navigation.Reset();
				ds.DrillToBottom=frm.chDrillBottom.Checked;
				p_SelectionChanged();
                return true;
			}
            return false;
		}
		/// <summary>
		/// Copies back/forward availability to the report and tells it the selection changed.
		/// </summary>
		private void Navigation_BackForwardChanged(object sender, EventArgs e)
		{
			Content.Page.Report.CanBack = Content.Navigation.CanBack;
			Content.Page.Report.CanForward = Content.Navigation.CanForward;
			Content.Page.Report.OnSelectionChanged();

			this.gridRowHeadersView.ScrollControlIntoView(this);
			this.gridColumnHeadersView.ScrollControlIntoView(this);

		}

		/// <summary>
		/// Resets the credentials and cache for each cube in order. The first failure shows one
		/// error box and skips the remaining cubes.
		/// </summary>
		public void ResetCredentials()
		{
			try
			{
				for(int i=0; i<Content.OlapCubeCount;i++)
				{
					Remoter.Rules.Call("UserCredentials.ResetCredential", new object[1]{(OlapCube)Content.OlapCube[i]});
					Ixnetra.News.Server.CubeCache.RemoveCube((OlapCube)Content.OlapCube[i],"");
				}
			}
			catch(System.Exception)
			{
				ErrorBox.Show("ERR_RESET_CREDENTIALS");
			}
		}

		/// <summary>
		/// Empty hooks for subclasses: GetExtraOptions fills extra fields before the dialog is
		/// shown, and SetExtraOptions reads them back after it is accepted.
		/// </summary>
		protected virtual void GetExtraOptions(ref PivotTableOptionsForm f)
		{
		}

		protected virtual void SetExtraOptions(ref PivotTableOptionsForm f)
		{
		}

		public void ShowOptions()
		{
			PivotTableOptionsForm f=new PivotTableOptionsForm();

			// Axis 0 is the column axis and axis 1 the row axis, matching A_COLUMNS and A_ROWS.
			f.chColumnMissing.Checked = Content.PivotAxes[0].HideMissing;
			f.chColumnZero.Checked = Content.PivotAxes[0].HideZero;
			f.chRowMissing.Checked = Content.PivotAxes[1].HideMissing;
			f.chRowZero.Checked = Content.PivotAxes[1].HideZero;

			if(Content.FormatPriority == FillDirection.COLUMNS)
			{
				f.opColumns.Checked = true;
			}
			else
			{
				f.opRows.Checked = true;
			}

			f.TablePosition = Content.TablePosition;
			f.GraphPosition = Content.GraphPosition;
			f.DrillPosition = Content.DrillPosition;

			f.chkShowDrill.Enabled = Content.DrillThroughEnabled;
			f.txtDrillLimit.Text = Content.DrillRowsLimit.ToString();

			this.GetExtraOptions(ref f);

			f.ShowDialog();

			if (f.DialogResult != DialogResult.Cancel)
			{
				Content.PivotAxes[0].HideMissing = f.chColumnMissing.Checked;
				Content.PivotAxes[0].HideZero = f.chColumnZero.Checked;
				Content.PivotAxes[1].HideMissing = f.chRowMissing.Checked;
				Content.PivotAxes[1].HideZero = f.chRowZero.Checked;

				// The hide settings are written both to the axes and to Content's per-axis arrays,
				// using the same 0/1 indices.
				Content.HideMissing[0] = f.chColumnMissing.Checked;
				Content.HideZero[0] = f.chColumnZero.Checked;
				Content.HideMissing[1] = f.chRowMissing.Checked;
				Content.HideZero[1] = f.chRowZero.Checked;

				if(f.opColumns.Checked)
				{
					Content.FormatPriority = FillDirection.COLUMNS;
				}
				else
				{
					Content.FormatPriority = FillDirection.ROWS;
				}

				Content.TablePosition = f.TablePosition;
				Content.GraphPosition = f.GraphPosition;
				Content.DrillPosition = f.DrillPosition;
				// Non-numeric text makes Convert.ToInt32 throw here, after the settings above are
				// already applied and before the extra options and rebuild.
				Content.DrillRowsLimit = Convert.ToInt32(f.txtDrillLimit.Text);

				this.SetExtraOptions(ref f);

				this.RebuildContents();
			}
		}
		/// <summary>
		/// Only the row and column header grids resize levels, and every other sender is ignored.
		/// Negative positions mark a resized column that could not be identified, and are skipped.
		/// </summary>
		private void gridView_LevelResized(object sender, ArrayList LevelsPosition,int OffSet,bool IsLevel)
		{
			GridView otherGrid = (GridView)sender;

			//Obtengo el axe
			Ixnetra.UI.Controls.Axe Axe=Ixnetra.UI.Controls.Axe.Column;
			if (otherGrid == gridRowHeadersView)
			{
				Axe=Ixnetra.UI.Controls.Axe.Row;
			}
			else
			{
				if (otherGrid == gridColumnHeadersView)
				{
					Axe=Ixnetra.UI.Controls.Axe.Column;
				}
				else
				{
					//Grids which can't be resized
					return;
				}
			}


			for (int i=0;i<LevelsPosition.Count;i++)
			{
				if ((int)LevelsPosition[i] >= 0)
				{
					Content.ResizeLevelPosition(Axe,(int)LevelsPosition[i],OffSet,IsLevel);
				}//Else hay una column para resizable, pero no se la que es

			}


		}

		/// <summary>
		/// La cantidad real de elementos ignorando los -1
		/// </summary>
		private int GetRealLength(int []arr)
		{
			// For example, {2, -1, 0} gives 2.
			int total=0;
			for (int i=0;i<arr.Length;i++)
			{
				if (arr[i] >= 0)
				{
					total++;
				}
			}
			return total;
		}





		private void gridHeadersView_MouseLeave(object sender, System.EventArgs e)
		{
			Content.SelectedMember = null;
		}

		/// <summary>
		/// Selects the clicked member and stores its text, which gridHeadersView_DoubleClick needs
		/// to accept the next double-click.
		/// </summary>
		private void gridHeadersView_Click(object sender, System.EventArgs e)
		{
			GridView grid=(GridView)sender;
			if ( grid.m_CellUnderMouse != null && grid.m_CellUnderMouse.Tag is DimensionSelectionItem)
			{
				Content.SelectedMember = ((DimensionSelectionItem)grid.m_CellUnderMouse.Tag).Member;
				this._clickedCellText = grid.m_CellUnderMouse.ValueText;
			}
		}

		private void panContenedorDrill_Resize(object sender, System.EventArgs e)
		{
			// Flags the drill-through grid to repaint at its new size.
			this.gridDrillThroughView.Content.Redraw = true;
		}

		/// <summary>
		/// Nothing happens when drill-through is disabled or the drill view is hidden. The recorded
		/// row and column are the first selected cell's indices plus one.
		/// </summary>
		private void gridContentView_DoubleClick(object sender, System.EventArgs e)
		{

			//Esta deshabilitado el drill through
			if(Content.DrillThroughEnabled == false)
			{
				return;
			}

			//Si el dock esta minimizado tampoco hago anda
			if(this.ReportView.Application.vwViewDrill.Visible == false)
			{
				return;
			}

			Content.ShowDrill = true;
			Content.UpdateDrillThrough();

			if(Content.gridContent.Selection != null)
			{
				int row = Content.gridContent.Selection[0].Row + 1;
				int col = Content.gridContent.Selection[0].Col + 1;

				Record(CommandsEnum.DrillThrough,"DrillThrough " + row.ToString() + " " + col.ToString());
			}
		}
		private void gridDrillThroughView_Click(object sender, EventArgs e)
		{
			if(this.gridDrillThroughView.CellUnderMouse != null)
			{
				// Row 0 is the header row, so clicking it sorts by that column. The selection is
				// cleared so no column stays highlighted.
				if(this.gridDrillThroughView.CellUnderMouse.Row == 0)
				{
					this.Content.SortDrillThroughGrid(this.gridDrillThroughView.CellUnderMouse.Col);

					//Por si esta seteado una columna
					this.gridDrillThroughView.Content.Selection.Clear();


				}
			}
		}



		/// <summary>
		/// The header grids render from axis 0 (columns) or axis 1 (rows). On an error the message
		/// is shown, the out values echo the inputs and the cell is skipped.
		/// </summary>
		private bool gridColumnHeadersView_PreRenderCell(int row, int col, out int Realrow, out int Realcol)
		{
			try
			{
				return Content.GetHeaderContentForRender(Content.PivotAxes[0],row,col,out Realrow,out Realcol);
			}
			catch(Exception exc)
			{
				Realrow=row;
				Realcol=col;
				ErrorBox.Show(exc);
				return false;
			}

		}

		private bool gridRowHeadersView_PreRenderCell(int row, int col, out int Realrow, out int Realcol)
		{
			try
			{
				return Content.GetHeaderContentForRender(Content.PivotAxes[1],row,col,out Realrow,out Realcol);
			}
			catch(Exception exc)
			{
				Realrow=row;
				Realcol=col;
				ErrorBox.Show(exc);
				return false;
			}

		}

		private void gridContentView_Scrolling(object sender, bool Vertical)
		{
			try
			{
				if(Vertical)
				{
					// Scroll fraction = position / (scroll area - client size). For example, Y 500
					// with area 2100 and client 100 gives 0.25, and with 400 tuples that shows row
					// 100.
					float percent	= Math.Abs((float) this.gridContentView.CustomScrollPosition.Y / (float)(this.gridContentView.CustomScrollArea.Height - this.gridContentView.ClientSize.Height));
					int maxRows  = this.Content.PivotAxes[1].TuplesManager.GetTupleCount();
					int currentRow = (int)(maxRows * percent);
					// The top of the scroll gives 0, which is shown as 1 so positions count from
					// 1.
					if(currentRow == 0)
					{
						currentRow = 1;
					}
					this.lblScrollbarTooltip.Text = this.BuildScrollString(currentRow,maxRows);
				}
				else
				{
					float percent	= Math.Abs((float) this.gridContentView.CustomScrollPosition.X / (float)(this.gridContentView.CustomScrollArea.Width - this.gridContentView.ClientSize.Width));
					int maxCols   = this.Content.PivotAxes[0].TuplesManager.GetTupleCount();
					int currentCol= (int)(maxCols * percent);
					if(currentCol == 0)
					{
						currentCol = 1;
					}
					this.lblScrollbarTooltip.Text = this.BuildScrollString(currentCol,maxCols);
				}
				// Placed only when the label first appears: to the left of the pointer for
				// vertical scrolling and above it for horizontal. Later updates change only the
				// text.
				if(!this.lblScrollbarTooltip.Visible)
				{	
					if(Vertical)
					{
						this.lblScrollbarTooltip.Location = this.lblScrollbarTooltip.Parent.PointToClient(new Point((int)(Control.MousePosition.X - this.lblScrollbarTooltip.Width * 1.1),(int)(Control.MousePosition.Y - this.lblScrollbarTooltip.Height * 0.5)));
					}
					else
					{
						this.lblScrollbarTooltip.Location = this.lblScrollbarTooltip.Parent.PointToClient(new Point((int)(Control.MousePosition.X - this.lblScrollbarTooltip.Width * 0.5),(int)(Control.MousePosition.Y - this.lblScrollbarTooltip.Height * 1.5)));
					}
					this.lblScrollbarTooltip.Visible = true;
				}
			}
			catch
			{

			}


		}

		/// <summary>
		/// Static, so every instance shares the word placed between the two numbers.
		/// </summary>
		static String lblConstDe = "";

		private string BuildScrollString(int desde, int hasta)
		{
			// Both numbers go through Format.SetThousandSeparator, and the result reads "current
			// word total".
			return Format.SetThousandSeparator(((decimal)desde).ToString()) + " " + PivotTableView.lblConstDe + " " + Format.SetThousandSeparator(((decimal)hasta).ToString());
		}

		private void gridHeadersView_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			try
			{
				// Delete removes every selected header cell's member or dimension. Errors are
				// shown as a message instead of propagating.
				if(e.KeyCode == Keys.Delete)
				{
					this.RemoverMiembrosSeleccionados((GridView) sender);
					e.Handled = true;
				}
			}
			catch(Exception exc)
			{
				ErrorBox.Show(exc.Message);
			}
		}

		private void gridHeadersView_RightClick(object sender, System.Drawing.Point pos, Ixnetra.UI.Controls.Grid.Cell c)
		{
			
			// The clicked cell is stored for the menu handlers before any check, so a click on a
			// cell without a member still replaces the previous active cell.
			this.Content._activeCell=c;
			if (this.Content._activeCell == null || !(this.Content._activeCell.Tag is DimensionSelectionItem))
			{
				return;
			}
			
			GridView grid=(GridView)sender;
			//En realidad las otras estan en el grid equivocado
			//Solo pueden estar en Rows o en Columns
			
			this.mnuSort.Enabled=true;
			this.mnuTop.Enabled=true;
			this.mnuBottom.Enabled=true;
			
			//Si esta en la ultima fila, puede estar en columns
			if (grid.Content.Equals(this.gridColumnHeadersView.Content))
			{
				// Sort, top and bottom need the innermost level: the last row of the column
				// headers or the last column of the row headers. Outer levels allow only removal.
				if (c.Row != grid.Rows-1)
				{
					//Solo el remove
					this.mnuSort.Enabled=false;
					this.mnuTop.Enabled=false;
					this.mnuBottom.Enabled=false;
				}
			}
			else
			{
				//O si no en alguna columna de rows
				if (c.Col != grid.Cols-1)
				{
					//Solo el remove
					this.mnuSort.Enabled=false;
					this.mnuTop.Enabled=false;
					this.mnuBottom.Enabled=false;
				}
			}
			
			//Si tiene solo el miembro por default
			DimensionSelectionItem item = (DimensionSelectionItem) this.Content._activeCell.Tag;
			// A dimension with at most two items left cannot lose one more member, so only
			// whole-dimension removal stays enabled.
			if (item.Dimension.Count-1 <=1 )
			{
				//No puedo sacar mas miembros, solo remove
				this.mnuRemoveMember.Enabled=false;
			}
			else
			{
				this.mnuRemoveMember.Enabled=true;
			}

			DimensionSelectionItem dsi = (DimensionSelectionItem) this.Content._activeCell.Tag;


			this.mnuDrill.Enabled = true;
			this.mnuDrillDown.Enabled = true;
			this.mnuDrillUp.Enabled = true;


			// Net effect: drill-up is off when there is no parent, or when the parent is the All
			// member and the dimension drills to bottom.
			if(dsi.Parent == null || dsi.Parent.Member.MemberType == MemberType.All)
			{
				this.mnuDrillUp.Enabled = false;
			}
			if(dsi.Parent != null &&  dsi.Parent.Member.MemberType == MemberType.All && dsi.Dimension.DrillToBottom == false)
			{
				this.mnuDrillUp.Enabled = true;
			}
			if(dsi.Member == null || dsi.Member.Children == null || dsi.Member.Children.Count == 0)
			{
				this.mnuDrillDown.Enabled = false;
			}
			// The Drill submenu is disabled only when both of its items are disabled.
			if(this.mnuDrillDown.Enabled == false && this.mnuDrillUp.Enabled == false)
			{
				this.mnuDrill.Enabled = false;
			}

			

			this.mnuCellOptions.Show((Control)sender,pos);
		}

		private void Record(CommandsEnum commandType,string fullCommand)
		{
			this.ReportView.Application.Record(commandType, fullCommand);
		}

		protected virtual void AdjustChartToTable()
		{
		}

		/// <summary>
		/// Progress of 100 or more, or -1, hides the line. While a query runs, the line is not
		/// shown when Content reports formal tuple managers.
		/// </summary>
		private void ProgressChanged()
		{
			if(Content.Progress >= 100 || Content.Progress == -1)
			{
				progressLine.Visible = false;
			}
			else
			{
				if(Content.HasFormalTuplesManagers == true)
				{
					return;
				}
				if(progressLine.Visible == false)
				{
					progressLine.Visible = true;
				}
				progressLine.Value = Content.Progress;
			}
		}
		private void TableContent_ProgressChanged(object sender, EventArgs e)
		{
			// The progress event can come from another thread, so the update is passed to the UI
			// thread with Invoke.
			if(InvokeRequired == true)
			{
				Invoke(new MethodInvoker(ProgressChanged));
				return;
			}
			ProgressChanged();
		}


		private PivotAxe GetOppositeAxe(PivotAxe Axe)
		{
			// Any axis not filling by columns gets axis 0 back, and the column axis gets axis 1.
			if (Axe.Direction!=FillDirection.COLUMNS)
			{
				return Content.PivotAxes[0];
			}
			else
			{
				return Content.PivotAxes[1];
			}
		}

		private SortOrder GetSortOrderFromAscDescNone(object sender,MenuItem mnuAsc,MenuItem mnuDesc,MenuItem mnuNone)
		{
			// Items are matched to the sender with Equals. Any other item throws.
			MenuItem mnu=(MenuItem) sender;
			if (mnu.Equals(mnuAsc))
			{
				return SortOrder.Ascending;
			}
			else
			{
				if (mnu.Equals(mnuDesc))
				{
					return SortOrder.Descending;
				}
				else
				{
					if (mnu.Equals(mnuNone))
					{
						return SortOrder.None;
					}
					else
					{
						throw new Exception("INVALID SORT ELEMENT RECEIVED");
					}
				}
			}
		}

		/// <summary>
		/// Fixed items give 10, 20 or 50, and "All" gives -1. The N item asks until the entered
		/// text converts to an int, and returns 0 on cancel. The callers treat 0 as cancel, so an
		/// entered 0 cancels too.
		/// </summary>
		private int GetRowCountFromMenu(object sender,MenuItem mnu10,MenuItem mnu20,MenuItem mnu50,MenuItem mnuAll,MenuItem mnuN)
		{
			MenuItem mnu=(MenuItem) sender;
			if (mnu.Equals(mnu10))
			{
				return 10;
			}
			else
			{
				if (mnu.Equals(mnu20))
				{
					return 20;
				}
				else
				{
					if (mnu.Equals(mnu50))
					{
						return 50;
					}
					else
					{
						if (mnu.Equals(mnuAll))
						{
							return -1;
						}
						else
						{
							if (mnu.Equals(mnuN))
							{
								Ixnetra.News.Editor.frmNumberSelection f;
								f=new Ixnetra.News.Editor.frmNumberSelection();
								while (true)
								{
									f.ShowDialog();
									if (f.DialogResult == DialogResult.OK)
									{
										try
										{
											int num=Convert.ToInt32(f.Number);
											return num;
										}
										catch
										{
											continue;
										}
									}
									else
									{
										return 0;
									}
								}

							}
							else
							{
								throw new Exception("INVALID SORT ELEMENT RECEIVED");
							}
						}
					}
				}
			}

		}



		private void mnuSort_Click(object sender, System.EventArgs e)
		{
			PivotAxe Axe;
			int Pos;

			// The active cell's axis and position choose the tuple on the opposite axis that the
			// sort is keyed on. The command is recorded before it is applied.
			Content.GetActiveCellLocation(out Axe,out Pos);

			//Obtengo la otra para tomar la tupla del eje opuesto
			PivotAxe ContraAxe =this.GetOppositeAxe(Axe);

			//Obtengo la tupla de la celda activa
			string [] tuple=ContraAxe.TuplesManager.GetTuple(Pos);

			SortOrder order = this.GetSortOrderFromAscDescNone(sender,this.mnuSortAsc,this.mnuSortDesc,this.mnuSortNone);

			Record(CommandsEnum.Sort,"Sort " + Parser.OrderToString(order) + " " + Parser.TupleToString(tuple));
			Content.SetSortOrder(Axe,order,tuple);
		}


		private void mnuDrillUp_Click(object sender, System.EventArgs e)
		{
			// With several cells selected, all their items are drilled together through the array
			// overload, which records nothing. A single cell drills and is recorded. Both paths
			// then rebuild.
			if(this.Content._activeCell.Grid.Selection.Count > 1)
			{
				DimensionSelectionItem[] dsi = new DimensionSelectionItem[this.Content._activeCell.Grid.Selection.Count];
				for(int i=0; i < dsi.Length; i++)
				{
					dsi[i] = (DimensionSelectionItem)this.Content._activeCell.Grid.Selection[i].Tag;
				}
				this.DrillUp(dsi);
			}
			else
			{
				DimensionSelectionItem dsi = (DimensionSelectionItem) this.Content._activeCell.Tag;
				this.DrillUp(dsi);
			}
			this.RebuildContents();
		}
		private void mnuDrillDown_Click(object sender, System.EventArgs e)
		{
			if(this.Content._activeCell.Grid.Selection.Count > 1)
			{
				DimensionSelectionItem[] dsi = new DimensionSelectionItem[this.Content._activeCell.Grid.Selection.Count];
				for(int i=0; i < dsi.Length; i++)
				{
					dsi[i] =(DimensionSelectionItem)this.Content._activeCell.Grid.Selection[i].Tag;
				}
				this.DrillDown(dsi);
			}
			else
			{
				DimensionSelectionItem dsi = (DimensionSelectionItem) this.Content._activeCell.Tag;
				this.DrillDown(dsi);
			}
			this.RebuildContents();
		}
		private void mnuRemoveMember_Click(object sender, EventArgs e)
		{
			DimensionSelectionItem item = (DimensionSelectionItem) this.Content._activeCell.Tag;
			// When the selected cells cover every selected member of the dimension, the whole
			// dimension is removed instead of the members, and nothing is recorded.
			if(item.Dimension.SelectedQuantity() == this.Content._activeCell.Grid.Selection.Count)
			{
				this.Content.RemoveDimension(item.Dimension);
				return;
			}
			// _activeCell.Grid is a GridContent, so it is compared with each view's Content to
			// find which GridView to remove from.
			if(this.Content._activeCell.Grid.Equals(this.gridColumnHeadersView.Content))
			{
				this.RemoverMiembrosSeleccionados(gridColumnHeadersView);
			}
			else 
			{
				if(this.Content._activeCell.Grid.Equals(this.gridRowHeadersView.Content))
				{
					this.RemoverMiembrosSeleccionados(gridRowHeadersView);
				}
			}
		}

		private void mnuRemoveDimension_Click(object sender, EventArgs e)
		{
			DimensionSelectionItem item = (DimensionSelectionItem) this.Content._activeCell.Tag;
			this.Content.RemoveDimension(item.Dimension);
			Record(CommandsEnum.RemoveDimension,"Remove Dimension [" + item.Dimension.Dimension.Name + "]");
		}

		public void RemoverMiembrosSeleccionados(GridView gv)
		{
			// The selection is copied first, so the loop is not affected if removals change the
			// grid's selection.
			ArrayList a = new ArrayList();
			foreach(Cell c in gv.Selection)
			{
				a.Add(c);
			}
			bool runQuery = false;
			bool rebuild = false;
			foreach(Cell c in a)
			{
				// _activeCell is set around each removal for Content to read, then cleared.
				this.Content._activeCell = c;
				if(c.Tag != null)
				{
					if(c.Tag is DimensionSelection)
					{
						this.Content.RemoveDimension((DimensionSelection)c.Tag);
						runQuery = false;	
					}
					else
					{
						DimensionSelectionItem item = (DimensionSelectionItem)c.Tag;
						this.Content.RemoverMiembro(item, out runQuery);
						Record(CommandsEnum.RemoveMember,"Remove Member " + TextEncoding.Decode(item.Member.ID));
					}
					// A single removal that reports no query run is enough to rebuild once after
					// the loop. Dimension removals always count.
					if(runQuery == false)
					{
						rebuild = true;
					}
				}
				this.Content._activeCell = null;
			}
			if(rebuild)
			{
				this.RebuildContents();
			}

			// The chart is recreated only when both axes still have dimensions.
			if(Content.ColumnDimensionSelections.Count > 0 && Content.RowDimensionSelections.Count > 0)
			{
				Content.ForceChartCreation();
			}
		}

		private void mnuTop_Click(object sender, System.EventArgs e)
		{
			PivotAxe Axe;
			int Pos;

			Content.GetActiveCellLocation(out Axe,out Pos);

			//Obtengo la otra para tomar la tupla del eje opuesto
			PivotAxe ContraAxe =this.GetOppositeAxe(Axe);

			//Obtengo la tupla de la celda activa
			string [] tuple=ContraAxe.TuplesManager.GetTuple(Pos);

			int Count = this.GetRowCountFromMenu(sender,this.mnuTop10,this.mnuTop20,this.mnuTop50,this.mnuTopAll,this.mnuTopN);
			// A count of 0 means the number dialog was cancelled, so nothing is recorded or
			// applied.
			if (Count == 0)
			{
				return;
			}
			Record(CommandsEnum.Top,"Top " + Count.ToString() + " " + Parser.TupleToString(tuple));
			Content.SetTopN(Axe,tuple,Count);

		}

		private void mnuBottom_Click(object sender, System.EventArgs e)
		{
			PivotAxe Axe;
			int Pos;

			Content.GetActiveCellLocation(out Axe,out Pos);

			//Obtengo la otra para tomar la tupla del eje opuesto
			PivotAxe ContraAxe =this.GetOppositeAxe(Axe);

			//Obtengo la tupla de la celda activa
			string [] tuple=ContraAxe.TuplesManager.GetTuple(Pos);


			int Count = this.GetRowCountFromMenu(sender,this.mnuBottom10,this.mnuBottom20,this.mnuBottom50,this.mnuBottomAll,this.mnuBottomN);
			if (Count == 0)
			{
				return;
			}
			Record(CommandsEnum.Bottom,"Bottom " + Count.ToString() + " " + Parser.TupleToString(tuple));
			Content.SetBottomN(Axe,tuple,Count);
		}

		/// <summary>
		/// Builds the drag text with one line per cell: dimension name, tab, member ID (when the
		/// cell has one), then newline. For example, two cells give "D\tm1\nD\tm2\n". Drop targets
		/// read only the text before the first tab.
		/// </summary>
		private void gridView_GetDragDropData(object sender, Ixnetra.UI.Controls.Grid.Cell[] cells, ref object Object)
		{

			
			string cad = String.Empty;
			foreach(Cell c in cells)
			{
				DimensionSelection ds=GetDimForCell(c.Grid,c.Col,c.Row);
				cad = cad + ds.Dimension.Name + "\t";
				if(c.Tag != null && c.Tag is DimensionSelectionItem)
				{
					DimensionSelectionItem item = (DimensionSelectionItem) c.Tag;
					if(item.Member != null)
					{
						cad += item.Member.ID;
					}
				}
				cad += "\n";
			}
			Object = cad;
		}




        private void TableContent_RebuildEvent(object sender, EventArgs e) {
            // Progress starts at 1 for a new query. Completion sets -1, the value ProgressChanged
            // treats as finished.
            Content.Progress = 1;
            panFiltros.Refresh();
            ReportView ReportView = this.ReportView;
            if (ReportView != null) {
                ReportView.AsyncQueryStart();
            }
        }

        private void TableContent_RebuildCompletedEvent(object sender, EventArgs e) {
            Content.Progress = -1;
            ReportView ReportView = this.ReportView;
            if (ReportView != null) {
                ReportView.AsyncQueryEnd();
            }

        }


		#endregion

	}
}
