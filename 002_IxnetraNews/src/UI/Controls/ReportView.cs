/*
 * Shows a report in an editor in one of three layouts: page views stacked with rulers and scroll
 * bars, a single web canvas sized to fit its control views, or a tab control with one tab per
 * control. Report notifications arrive through Control_Notify. It creates, removes, resizes or
 * re-zooms page views, then lays out the pages again and moves the selection frames, with layout
 * and redraw suspended throughout. Scrolling moves the pages or the canvas by hand and tracks the
 * applied offset in scrolledX and scrolledY. Mouse clicks from every nested child go to one
 * handler that updates the report's active selection, while keys and create-mode clicks go through
 * a hidden radio button that holds focus.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;

using Ixnetra.News.Serializing;
using Ixnetra.News.Entities;
using Ixnetra.UI.Controls;
using Ixnetra.UI.Controls.Grid;


namespace Ixnetra.News.UI.Controls {
    //Transform the ReportView and add functionality to create new page with paper binded and rulers
    public class ReportView : BaseElementView {
		#region APIs

		/// <summary>
		/// Win32 calls that take the window handle as an int; IsWindowEnabled returns nonzero when
		/// the window accepts input. AsyncQueryStart and AsyncQueryEnd use them to disable and
		/// re-enable the application window.
		/// </summary>
		[DllImport("user32")]
		public static extern int IsWindowEnabled(int hwnd);
		[DllImport("user32")]
		public static extern int EnableWindow(int hwnd, int fEnable);

		#endregion

		/// <summary>
		/// Gap in pixels between pages and around them at zoom 1. PagesRearrange scales it by Zoom,
		/// so zoom 1.5 gives 15. The web canvas offset and RecalculaWebLayoutBounds use it
		/// unscaled.
		/// </summary>
		private const int SPACE_BETWEEN_PAGES = 10;
        /// <summary>
        /// One PageView per report page, in the same order as Content.Pages. PagesCreateNewViews
        /// and PagesViewRemoved keep the two aligned by index, and the export methods read it at
        /// page number minus one.
        /// </summary>
        internal System.Collections.ArrayList PageViews;
        /// <summary>
        /// Selection frames currently drawn around selected control views; SelectionChanged adds
        /// and removes them and RearrangeSelection moves them.
        /// </summary>
        internal System.Collections.ArrayList SelectionViews;
        private float _Zoom;
        /// <summary>
        /// Builds only the child controls and menus. The page lists, web canvas, application and
        /// zoom are set only by the constructor that takes the editor.
        /// </summary>
        public ReportView() {
            InitializeComponent();
        }
        /// <summary>
        /// A view of the editor's report: its lists of page views and selection frames start
        /// empty, the web canvas (hidden until the web style shows it) goes into the workspace and
        /// follows the moves of the control views put on it, and the tab control of the control
        /// style reports tab changes and right clicks. Zoom starts at 100%.
        /// </summary>
        public ReportView(Ixnetra.News.Editor.ApplicationEditor application) {
            this.Application = application;
            this.PageViews = new System.Collections.ArrayList();
            this.SelectionViews = new System.Collections.ArrayList();
            this._Zoom = 1F;
            InitializeComponent();
            this._PageContent = new PageContent();
            this._PageContent.Visible = false;
            this._PageContent.ControlAdded += new ControlEventHandler(this._PageContent_ControlAdded);
            this._PageContent.ControlRemoved += new ControlEventHandler(this._PageContent_ControlRemoved);
            // Adding the canvas to Workspace raises Workspace.ControlAdded, so
            // ReportView_ControlAdded hooks mouse, focus and click events on it and on everything
            // later put inside it.
            this.Workspace.Controls.Add(this._PageContent);
            this.tabViews.SelectedIndexChanged += new EventHandler(this.tabViews_SelectedIndexChanged);
            this.tabViews.RightClick += new MouseEventHandler(this.tabViews_RightClick);
        }
        
        // Connected with ReportView
        internal bool Cancelled;
        public delegate void VoidDelegate();
        /// <summary>
        /// Raised at the end of ResetActions, once create mode has been cleared.
        /// </summary>
        public event VoidDelegate ActionsReset;
        private bool _ShowPrintingCanvas;
        internal PageContent _PageContent;
        /// <summary>
        /// Smallest size the web canvas may take: the far right and bottom of its control views
        /// plus SPACE_BETWEEN_PAGES. RecalculaWebLayoutBounds writes it and PagesRearrange reads
        /// it.
        /// </summary>
        internal Size _PageContentMinSize;
        private Page _CurrentPage;
        public event VoidDelegate CurrentPageChanged;
        /// <summary>
        /// True from StartCreate until ResetActions. While it is set, the hidden focus button's
        /// mouse handlers switch the cursor and start the creation drag.
        /// </summary>
        public bool _ActionCreating;
        /// <summary>
        /// Type and parameter passed to StartCreate; ResetActions clears both.
        /// </summary>
        internal Type TypeCreating;
        internal object TypeCreatingParameter;
        /// <summary>
        /// Set by ReceiveActive and cleared by ReleaseActive, together with the visibility of the
        /// selection frames.
        /// </summary>
        internal bool _Active;
        private bool _rulers;
        /// <summary>
        /// Stores the user's choice and shows or hides both rulers at once. UnhideRulers shows them
        /// only while this is true, but HideRulers in the control layout hides them whatever its
        /// value.
        /// </summary>
        public bool Rulers {
            get { return _rulers; }
            set {
                _rulers = value;
                this.rulerLeft.Visible = value;
                this.rulerTop.Visible = value;
            }
        }

        public bool ActionCreating {
            get { return _ActionCreating; }
        }

        /// <summary>
        /// Setting it sends PAGE_VIEW_CHANGED, so each page view is told of the change and the
        /// layout, rulers and selection frames are recomputed.
        /// </summary>
        public bool ShowPrintingCanvas {
            get { return _ShowPrintingCanvas; }
            set {
                _ShowPrintingCanvas = value;
                this.Control_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
            }
        }
        /// <summary>
        /// Stores the units and pushes them into each ruler that has already been created.
        /// </summary>
        public Units Units {
            get { return this._units; }
            set {
                this._units = value;
                if (this.rulerLeft != null)
                    this.rulerLeft.Units = this._units;
                if (this.rulerTop != null)
                    this.rulerTop.Units = this._units;
            }
        }

        public ViewStyleEnum _ViewStyle;
        public Ixnetra.News.Editor.ApplicationEditor Application;
        public bool IsForPrinting;

        /// <summary>
        /// Setting it raises CurrentPageChanged even when the page does not change. Once Content is
        /// bound, that refreshes the rulers.
        /// </summary>
        public Page CurrentPage {
            get { return _CurrentPage; }
            set {
                _CurrentPage = value;
                if (CurrentPageChanged != null)
                    CurrentPageChanged();
            }
        }
        /// <summary>
        /// Linear search for the view of the current page. It gives null when no page is current or
        /// that page has no view, and RefreshRullers then does nothing.
        /// </summary>
        private PageView CurrentPageView {
            get {
                foreach (PageView pv in PageViews)
                    if (pv.Content == this._CurrentPage)
                        return pv;
                return null;
            }
        }
        /// <summary>
        /// Null is rejected before anything is stored. The new style is stored first so
        /// ViewStyleChanged lays out for it, and layout and redraw are restored in finally even if
        /// that throws.
        /// </summary>
        public ViewStyleEnum ViewStyle {
            get { return this._ViewStyle; }
            set {
                if (value == ViewStyleEnum.Null) throw new Exception("Viewstyle cannot be set to null");
                this._ViewStyle = value;

                this.SuspendLayout();
                Ixnetra.News.Windows.Forms.Window.DisableRedraw(this);
                try { this.ViewStyleChanged(); } catch { throw; }
                finally { this.ResumeLayout(); Ixnetra.News.Windows.Forms.Window.EnableRedraw(this); }
            }
        }

        /// <summary>
        /// Binds the report once. Null is ignored, and a second report throws. The order matters:
        /// the view subscribes to the report's notifications, PAGE_CREATE builds the page views and
        /// lays them out, and then the first page becomes current, which refreshes the rulers
        /// through the handler added just before.
        /// </summary>
        public new Report Content {
            get { return (Report)base.Content; }
            set {
                if (value == null) return;
                if (this._Content != null) throw new Exception("Rehuse of ReportView is not implemented.");
                // While _initializing is set, tabViews_SelectedIndexChanged still activates the
                // tab's control, but it does not write the index back into the report when the
                // saved tab is restored below.
                this._initializing = true;
                this._Content = value;
                this.Content.Notify += new BaseElement.NotifyDelegate(Control_Notify);
                this.Control_Notify(NotifyEnum.PAGE_CREATE);
                this.CurrentPageChanged += new VoidDelegate(ReportView_CurrentPageChanged);

                if (this.Content.Pages.Count > 0) this.CurrentPage = (Page)this.Content.Pages[0];
                this.tabViews.SelectedIndex = this.Content.SelectedTabIndex;

                this._initializing = false;
            }
        }
        /// <summary>
        /// No range check. PagesRearrange multiplies the page spacing by this value, and
        /// RefreshRullers passes it to both rulers and scales the margins by it.
        /// </summary>
        public float Zoom {
            get { return this._Zoom; }
            set {
                this._Zoom = value;
                Control_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
            }
        }
        public void StartCreate(Type type) {
            this.StartCreate(type, null);
        }
        /// <summary>
        /// Enters create mode. The hidden button takes focus and captures the mouse, so every move
        /// and the next click reach dummyFocus_MouseMove and dummyFocus_MouseDown wherever the
        /// pointer is.
        /// </summary>
        public void StartCreate(Type type, object Parameter) {
            this.SetNeutralFocus();
            this.dummyFocus.Capture = true;
            this.TypeCreating = type;
            this.TypeCreatingParameter = Parameter;
            this._ActionCreating = true;
        }
        /// <summary>
        /// Leaves create mode. It releases the capture and restores the cursor before clearing the
        /// type and raising ActionsReset.
        /// </summary>
        public void ResetActions() {
            this.dummyFocus.Capture = false;
            this.dummyFocus.Cursor = Cursors.Default;
            this.TypeCreating = null;
            this.TypeCreatingParameter = null;
            this._ActionCreating = false;
            if (ActionsReset != null)
                ActionsReset();
        }
        // Cambios que se producen en Content
        internal void Control_Notify(NotifyEnum Notification) {
            if (this._Content == null) return;
            this.SuspendLayout();
            Ixnetra.News.Windows.Forms.Window.DisableRedraw(this);
            try {
                switch (Notification) {
                    case NotifyEnum.PAGE_APPEND:
                        //When new page is created, the view must be noticed
                        this.PagesCreateNewViews(); break;
                    // PAGE_APPEND, just above, only adds views. These cases also redo the layout
                    // and move the selection frames.
                    case NotifyEnum.PAGE_NEW_PAGES:
                        this.PagesCreateNewViews();
                        this.ViewStyleChanged();
                        this.RearrangeSelection(); break;
                    case NotifyEnum.PAGE_CREATE:
                        this.PagesCreateNewViews();
                        this.ViewStyleChanged();
                        this.RearrangeSelection(); break;
                    case NotifyEnum.PAGE_RESIZE:
                        this.PagesResize();
                        this.ViewStyleChanged();
                        this.RearrangeSelection(); break;
                    case NotifyEnum.PAGE_VIEW_CHANGED:
                        this.PagesViewChanged();
                        this.ViewStyleChanged();
                        this.RearrangeSelection(); break;
                    // SELECTION_CHANGED adds and removes frames, while SELECTION_CHANGING only
                    // moves the existing ones.
                    case NotifyEnum.SELECTION_CHANGED:
                        this.SelectionChanged(); break;
                    case NotifyEnum.SELECTION_CHANGING:
                        this.RearrangeSelection(); break;
                    case NotifyEnum.PAGE_REMOVED:
                        this.PagesViewRemoved();
                        this.ViewStyleChanged();
                        this.RearrangeSelection(); break;
                }
            }
            catch { throw; }
            finally {
                this.ResumeLayout();
                Ixnetra.News.Windows.Forms.Window.EnableRedraw(this);
            }
        }

        protected override void Dispose(bool disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer generated code

        /// <summary>
        /// Builds the child controls. The radio button sits at x -40, outside the visible area, so
        /// it can hold focus unseen. Workspace and tabViews send ControlAdded to
        /// ReportView_ControlAdded so that every control placed in them is hooked. Both rulers
        /// report margin drags to ruler_MarginChanged and both scroll bars report to the scroll
        /// handlers. The tab context menu is built here but only shown by OnSelectionRightClick.
        /// </summary>
        private void InitializeComponent() {
            this.dummyFocus = new RadioButton();
            this.Workspace = new Panel();
            this.tabViews = new Ixnetra.News.Windows.Forms.nTabControl();
            this.rulerLeft = new Ixnetra.News.UI.Controls.RulerLeft();
            this.rulerTop = new Ixnetra.News.UI.Controls.RulerTop();
            this.hs = new Ixnetra.News.UI.Controls.HorizontalScrollbar();
            this.panel1 = new Panel();
            this.vs = new Ixnetra.News.UI.Controls.VerticalScrollbar();
            this.tabContextMenu = new System.Windows.Forms.ContextMenu();
            this.mnuTabRenombrar = new System.Windows.Forms.MenuItem();
            this.mnuRenombrarSeparador = new System.Windows.Forms.MenuItem();
            this.mnuTabOptions = new System.Windows.Forms.MenuItem();
            this.mnuTabOpcionesSeparador = new System.Windows.Forms.MenuItem();
            this.mnuRefresh = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.mnuResetCredentials = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.mnuTabQuitar = new System.Windows.Forms.MenuItem();
            this.Workspace.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // dummyFocus
            // 
            this.dummyFocus.Location = new Point(-40, 40);
            this.dummyFocus.Name = "dummyFocus";
            this.dummyFocus.Size = new Size(24, 24);
            this.dummyFocus.TabIndex = 0;
            this.dummyFocus.KeyDown += new KeyEventHandler(this.dummyFocus_KeyDown);
            this.dummyFocus.MouseMove += new MouseEventHandler(this.dummyFocus_MouseMove);
            this.dummyFocus.MouseDown += new MouseEventHandler(this.dummyFocus_MouseDown);
            // 
            // Workspace
            // 
            this.Workspace.BackColor = SystemColors.AppWorkspace;
            this.Workspace.Controls.Add(this.tabViews);
            this.Workspace.Dock = DockStyle.Fill;
            this.Workspace.Location = new Point(25, 24);
            this.Workspace.Name = "Workspace";
            this.Workspace.Size = new Size(383, 248);
            this.Workspace.TabIndex = 2;
            this.Workspace.ControlAdded += new ControlEventHandler(this.ReportView_ControlAdded);
            // 
            // tabViews
            // 
            this.tabViews.Appearance = TabAppearance.FlatButtons;
            this.tabViews.Dock = DockStyle.Fill;
            this.tabViews.Location = new Point(0, 0);
            this.tabViews.Name = "tabViews";
            this.tabViews.SelectedIndex = 0;
            this.tabViews.Size = new Size(383, 248);
            this.tabViews.TabIndex = 0;
            this.tabViews.Visible = true;
            this.tabViews.MouseDown += new MouseEventHandler(this.ReportView_MouseDown);
            this.tabViews.ControlAdded += new ControlEventHandler(this.ReportView_ControlAdded);
            // 
            // rulerLeft
            // 
            this.rulerLeft.BackColor = SystemColors.Control;
            this.rulerLeft.Dock = DockStyle.Left;
            this.rulerLeft.Location = new Point(0, 24);
            this.rulerLeft.MarginBottom = 20;
            this.rulerLeft.MarginTop = 20;
            this.rulerLeft.Name = "rulerLeft";
            this.rulerLeft.PageSize = 200;
            this.rulerLeft.Scroll = 0;
            this.rulerLeft.Size = new Size(25, 248);
            this.rulerLeft.StartPagePos = 0;
            this.rulerLeft.TabIndex = 3;
            this.rulerLeft.Units = Units.Mm;
            this.rulerLeft.ZoomFactor = 1F;
            this.rulerLeft.MarginChanged += new ReportView.MarginChangedDelegate(this.ruler_MarginChanged);
            // 
            // rulerTop
            // 
            this.rulerTop.Dock = DockStyle.Top;
            this.rulerTop.Location = new Point(0, 0);
            this.rulerTop.MarginLeft = 20;
            this.rulerTop.MarginRight = 20;
            this.rulerTop.Name = "rulerTop";
            this.rulerTop.PageSize = 200;
            this.rulerTop.Scroll = 0;
            this.rulerTop.Size = new Size(408, 24);
            this.rulerTop.StartPagePos = 0;
            this.rulerTop.TabIndex = 6;
            this.rulerTop.Units = Units.Mm;
            this.rulerTop.ZoomFactor = 1F;
            this.rulerTop.MarginChanged += new ReportView.MarginChangedDelegate(this.ruler_MarginChanged);
            // 
            // hs
            // 
            this.hs.BackColor = SystemColors.Control;
            this.hs.Dock = DockStyle.Bottom;
            this.hs.Location = new Point(0, 272);
            this.hs.Name = "hs";
            this.hs.Size = new Size(408, 16);
            this.hs.TabIndex = 5;
            this.hs.hScroll.Scroll += new ScrollEventHandler(this.hScroll_Scroll);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.Workspace);
            this.panel1.Controls.Add(this.rulerLeft);
            this.panel1.Controls.Add(this.hs);
            this.panel1.Controls.Add(this.rulerTop);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(408, 288);
            this.panel1.TabIndex = 6;
            // 
            // vs
            // 
            this.vs.Dock = DockStyle.Right;
            this.vs.Location = new Point(408, 0);
            this.vs.Name = "vs";
            this.vs.Size = new Size(16, 288);
            this.vs.TabIndex = 7;
            this.vs.vScroll.Scroll += new ScrollEventHandler(this.vScroll_Scroll);
            // 
            // tabContextMenu
            // 
            this.tabContextMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
          this.mnuTabRenombrar,
          this.mnuRenombrarSeparador,
          this.mnuTabOptions,
          this.mnuTabOpcionesSeparador,
          this.mnuRefresh,
          this.menuItem2,
          this.mnuResetCredentials,
          this.menuItem3,
          this.mnuTabQuitar});
            // 
            // mnuTabRenombrar
            // 
            this.mnuTabRenombrar.Index = 0;
            this.mnuTabRenombrar.Text = "LBL_RENOMBRAR...";
            this.mnuTabRenombrar.Click += new EventHandler(this.mnuTabRenombrar_Click);
            // 
            // mnuRenombrarSeparador
            // 
            this.mnuRenombrarSeparador.Index = 1;
            this.mnuRenombrarSeparador.Text = "-";
            this.mnuRenombrarSeparador.Visible = false;
            // 
            // mnuTabOptions
            // 
            this.mnuTabOptions.Index = 2;
            this.mnuTabOptions.Text = "LBL_OPTIONS...";
            this.mnuTabOptions.Click += new EventHandler(this.mnuTabOptions_Click);
            // 
            // mnuTabOpcionesSeparador
            // 
            this.mnuTabOpcionesSeparador.Index = 3;
            this.mnuTabOpcionesSeparador.Text = "-";
            // 
            // mnuRefresh
            // 
            this.mnuRefresh.Index = 4;
            this.mnuRefresh.Text = "LBL_REFRESH";
            this.mnuRefresh.Click += new EventHandler(this.mnuRefresh_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Index = 5;
            this.menuItem2.Text = "-";
            // 
            // mnuResetCredentials
            // 
            this.mnuResetCredentials.Index = 6;
            this.mnuResetCredentials.Text = "LBL_RESET_CREDENTIALS";
            this.mnuResetCredentials.Click += new EventHandler(this.mnuResetCredentials_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Index = 7;
            this.menuItem3.Text = "-";
            // 
            // mnuTabQuitar
            // 
            this.mnuTabQuitar.Index = 8;
            this.mnuTabQuitar.Text = "LBL_QUITAR";
            this.mnuTabQuitar.Click += new EventHandler(this.mnuTabQuitar_Click);
            // 
            // ReportView
            // 
            this.BackColor = SystemColors.Control;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.dummyFocus);
            this.Controls.Add(this.vs);
            this.Name = "ReportView";
            this.Size = new Size(424, 288);
            this.MouseDown += new MouseEventHandler(this.ReportView_MouseDown);
            this.Workspace.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Walks PageViews with i and Content.Pages with j together. A view past the last page, or
        /// one that does not match the next expected page, is removed, and i steps back so the view
        /// that slides into slot i is checked as well. For pages [A,C] and views [A,B,C], A
        /// matches, B is removed, and C then matches at index 1.
        /// </summary>
        private void PagesViewRemoved() {
            int j = 0;
			for (int i = 0; i < this.PageViews.Count; i++) {
				if (j > this.Content.Pages.Count - 1) {
					this.RemovePageView(i);
					i--;
				}
				else if (this.Content.Pages[j] != ((PageView)this.PageViews[i]).Content) {
                    this.RemovePageView(i);
                    i--;
                }
                // Si es una page que sigue en la vista
                else
                    j++;
            }
        }

        /// <summary>
        /// Detaches the view from its parent control before dropping it from the list.
        /// </summary>
        private void RemovePageView(int n) {
            PageView view = (PageView)this.PageViews[n];
            if (view.Parent != null) {
                view.Parent.Controls.Remove(view);
            }
            this.PageViews.RemoveAt(n);
        }

        /// <summary>
        /// Tells each page view about the change, then updates the rulers for the current page.
        /// </summary>
        private void PagesViewChanged() {
            foreach (PageView view in this.PageViews)
                view.Control_Notify(NotifyEnum.PAGE_VIEW_CHANGED);
            this.RefreshRullers();
        }

        private void PagesResize() {
            foreach (PageView view in this.PageViews)
                view.Control_Notify(NotifyEnum.PAGE_RESIZE);
            this.RefreshRullers();
        }

        /// <summary>
        /// Walks pages by index. Wherever the view at that index is missing or shows another page,
        /// a new view is inserted there, so later views shift right and stay aligned. For pages
        /// [A,B,C] and views [A,C], B is inserted at index 1 and C then matches at index 2. Each
        /// new view is added to Workspace, which hooks its events, before it is rebound and sent
        /// PAGE_CREATE.
        /// </summary>
        private void PagesCreateNewViews() {
            //Create views for new pages by sorting PageViews
            int i;
            bool NewView;
            PageView view;
            bool SelectPage = false;
            for (i = 0; i < this.Content.Pages.Count; i++) {
                //If no visual page is assigned, or the visual page does no correspond
                NewView = i >= this.PageViews.Count ||
                    ((PageView)this.PageViews[i]).Content != this.Content.Pages[i];
                if (NewView) {
                    view = new PageView(this.Content.Pages[i]);
                    this.PageViews.Insert(i, view);
                    this.Workspace.Controls.Add(view);
                    view.RebindPageContent();
                    view.Control_Notify(NotifyEnum.PAGE_CREATE);
                    // Only the first view created in this pass becomes current, so
                    // CurrentPageChanged is raised at most once here.
                    if (!SelectPage) { this.CurrentPage = view.Content; SelectPage = true; }
                }
            }
        }

        /// <summary>
        /// Places pages, canvas or tabs for the current ViewStyle and resets both scroll bars while
        /// keeping roughly the same part of the content in view. It first records the fraction of
        /// the content at the middle of the viewport, then moves everything back to unscrolled
        /// positions and computes the total size. Finally it scrolls to that fraction of the new
        /// total, minus half the viewport.
        /// </summary>
        private void PagesRearrange() {
            int TotalWidth = 0, TotalHeight = 0;
            float VerticalSpacing;
            // Fraction of the content at the viewport's middle: 0 at the top and 1 at the very
            // end. With Value 300, Maximum 1000 and a workspace 200 high, it is (300 + 100) /
            // (1000 + 200), about 0.333.
            if (this.vs.vScroll.Maximum == 0 || this.vs.vScroll.Value == 0)
                VerticalSpacing = 0;
            else {
                if (this.vs.vScroll.Value == this.vs.vScroll.Maximum) VerticalSpacing = 1;
                else VerticalSpacing = (float)(this.vs.vScroll.Value + this.Workspace.Height / 2) / (float)(this.vs.vScroll.Maximum + this.Workspace.Height);
            }

            float HorizontalSpacing;
            if (this.hs.hScroll.Maximum == 0 || this.hs.hScroll.Value == 0)
                HorizontalSpacing = 0;
            else {
                if (this.hs.hScroll.Value == this.hs.hScroll.Maximum) HorizontalSpacing = 1;
                else HorizontalSpacing = (float)(this.hs.hScroll.Value + this.Workspace.Width / 2) / (float)(this.hs.hScroll.Maximum + this.Workspace.Width);
            }

            // The scroll values and scrolledX/scrolledY are reset together, because the layout
            // below uses unscrolled positions and the scroll handlers move by the difference from
            // scrolledX/scrolledY.
            this.vs.vScroll.Value = 0;
            this.hs.hScroll.Value = 0;
            this.scrolledX = this.scrolledY = 0;

            int ControlsSpacing = (int)(SPACE_BETWEEN_PAGES * this.Zoom);
            int Y = ControlsSpacing;
            switch (this.ViewStyle) {
                // Pages stack downwards, each centred but never closer to the left edge than the
                // spacing. With a workspace 400 wide, a page 300 wide starts at x 50, and a page
                // 500 wide starts at 10. TotalWidth is the farthest right page edge plus the
                // spacing, and TotalHeight ends with two spacings after the last page.
                case ViewStyleEnum.PageLayout:
                    int left;
                    foreach (PageView view in this.PageViews) {
                        left = this.Workspace.Width / 2 - view.Width / 2;
                        if (left < ControlsSpacing) left = ControlsSpacing;
                        view.Location = new Point(left, Y);
                        Y = Y + view.Height + ControlsSpacing;
                        if (TotalWidth < view.Right + ControlsSpacing)
                            TotalWidth = view.Right + ControlsSpacing;
                    }
                    TotalHeight = Y + ControlsSpacing;
                    // The tab control is taken out of Workspace, not only hidden. The control
                    // layout adds it back, which raises Workspace.ControlAdded again.
                    this.tabViews.Visible = false;
                    if (this.Workspace.Controls.Contains(this.tabViews))
                        this.Workspace.Controls.Remove(this.tabViews);
                    this._PageContent.Visible = false;
                    break;

                // The canvas sits at an unscaled offset and takes the larger of its minimum size
                // and the room the offset leaves on both sides. With a workspace 400 wide, the
                // room is 380, so a minimum of 300 gives 380 and a minimum of 500 gives 500.
                case ViewStyleEnum.WebLayout:
                    this._PageContent.Location = new Point(SPACE_BETWEEN_PAGES, SPACE_BETWEEN_PAGES);
                    int NecesaryWidth = this._PageContentMinSize.Width;
                    int NecesaryHeight = this._PageContentMinSize.Height;
                    int SobranteWidth = this.Workspace.Width - this._PageContent.Left *2;
                    int SobranteHeight = this.Workspace.Height - this._PageContent.Top *2;

                    if (NecesaryWidth < SobranteWidth)
                        this._PageContent.Width = SobranteWidth;
                    else
                        this._PageContent.Width = NecesaryWidth;

                    if (NecesaryHeight < SobranteHeight)
                        this._PageContent.Height = SobranteHeight;
                    else
                        this._PageContent.Height = NecesaryHeight;

                    TotalHeight = this._PageContent.Height + 20;
                    TotalWidth = this._PageContent.Right;
                    this.tabViews.Visible = false;
                    if (this.Workspace.Controls.Contains(this.tabViews))
                        this.Workspace.Controls.Remove(this.tabViews);
                    this._PageContent.Visible = true;
                    break;

                // The tab control fills the workspace. The totals are zero, so both scroll bars
                // are reset and disabled below.
                case ViewStyleEnum.ControlLayout:
                    int widthWorkSpace = this.Workspace.Width;
                    int heightWorkSpace = this.Workspace.Height;
                    this.tabViews.Size = new Size(widthWorkSpace, heightWorkSpace);
                    this.tabViews.Visible = true;
                    if (!this.Workspace.Controls.Contains(this.tabViews))
                        this.Workspace.Controls.Add(this.tabViews);
                    this._PageContent.Visible = false;
                    TotalHeight = 0; TotalWidth = 0;
                    break;
            }
            // Target offset that puts the recorded fraction back at the viewport's middle: a total
            // of 1200, a fraction of 0.333 and a viewport 200 high give 400 - 100 = 300.
            int OffsetY = (int)(TotalHeight * VerticalSpacing) - this.Workspace.Height / 2;
            int OffsetX = (int)(TotalWidth * HorizontalSpacing) - this.Workspace.Width / 2;

            // The bar is enabled only when the content is taller than the workspace. LargeChange
            // is the visible share of the Maximum, so a total of 1200 in a workspace 200 high
            // gives 200. The offset is clamped to Maximum, and vScroll_Scroll is called directly
            // because setting Value from code does not raise Scroll.
            if (TotalHeight - this.Workspace.Height > 0) {
                this.vs.vScroll.Maximum = TotalHeight;
                this.vs.vScroll.LargeChange = (int)(this.vs.vScroll.Maximum * ((float)this.Workspace.Height / (float)TotalHeight));
                this.vs.vScroll.Enabled = true;
                if (OffsetY > 0) {
                    if (OffsetY > this.vs.vScroll.Maximum)
                        OffsetY = this.vs.vScroll.Maximum;
                    this.vScroll_Scroll(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, OffsetY));
                    this.vs.vScroll.Value = OffsetY;
                    this.rulerLeft.Scroll = -OffsetY;
                }
            }
            else {
                // The content fits, so the bar and the ruler return to zero and the bar is
                // disabled.
                this.vs.vScroll.Value = 0;
                this.vs.vScroll.Maximum = 0;
                this.rulerLeft.Scroll = 0;
                this.vs.vScroll.Enabled = false;
            }

            // Same as the vertical case, with the workspace width, OffsetX and the top ruler.
            if (TotalWidth - this.Workspace.Width > 0) {
                this.hs.hScroll.Maximum = TotalWidth;
                this.hs.hScroll.LargeChange = (int)(this.hs.hScroll.Maximum * ((float)this.Workspace.Width / (float)TotalWidth));
                this.hs.hScroll.Enabled = true;
                if (OffsetX > 0) {
                    if (OffsetX > this.hs.hScroll.Maximum)
                        OffsetX = this.hs.hScroll.Maximum;
                    this.hScroll_Scroll(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, OffsetX));
                    this.hs.hScroll.Value = OffsetX;
                    this.rulerTop.Scroll = -OffsetX;
                }
            }
            else {
                this.hs.hScroll.Value = 0;
                this.hs.hScroll.Maximum = 0;
                this.rulerTop.Scroll = 0;
                this.hs.hScroll.Enabled = false;
            }
        }

        /// <summary>
        /// Mark and sweep over the selection frames. Every frame is marked first. For each selected
        /// control, every control view showing it on any page either keeps its frame, or gets a new
        /// frame when the report layout is Custom. Frames still marked are destroyed, and the
        /// survivors are brought to the front.
        /// </summary>
        private void SelectionChanged() {
            // Mark all SelectionViews for deletion
            Selection ActiveSelection = this.Content.ActiveSelection;
            foreach (SelectionView sview in this.SelectionViews)
                sview.MarkedForDeletion = true;
            // Mark or add all controls
            foreach (BaseControl ctrl in ActiveSelection.Controls)
                foreach (PageView view in this.PageViews)
                    foreach (BaseControlView cview in view.ControlViews) {
                        if (cview.Content == ctrl) {
                            // Search if the element already has a selectionView
                            bool found = false;
                            foreach (SelectionView sview in this.SelectionViews)
                                if (sview.ContentView == cview) {
                                    found = true;
                                    sview.MarkedForDeletion = false;
                                    break;
                                }
                            // Outside the Custom layout no new frames are made, though existing
                            // frames of controls that stay selected are kept.
                            if (!found && this.Content.Layout == Ixnetra.News.UI.Controls.Layout.Custom) {
                                // Create a view
                                SelectionView v = new SelectionView(cview);
                                this.SelectionViews.Add(v);
                                v.Rearrange();
                            }
                        }
                    }
            // Remove marked for deletion
            for (int i = SelectionViews.Count - 1; i >= 0; i--) {
                SelectionView sview = (SelectionView)SelectionViews[i];
                if (sview.MarkedForDeletion) {
                    sview.Destroy();
                    SelectionViews.Remove(sview);
                }
                else
                    // Bring to front
                    sview.BringSelectionToFront();
            }
            // If in controlLayout change active tabpage
            if (this._ViewStyle == ViewStyleEnum.ControlLayout)
                if (ActiveSelection.Controls.Count == 1)
                    foreach (TabPage p in this.tabViews.TabPages)
                        if (((BaseElementView)p.Tag).Content == ActiveSelection.Controls[0]) {
                            this.tabViews.SelectedTab = p;
                            break;
                        }
        }

        /// <summary>
        /// Asks each existing frame to follow its control; no frames are added or removed here.
        /// </summary>
        private void RearrangeSelection() {
            Selection ActiveSelection = this.Content.ActiveSelection;
            foreach (SelectionView sview in this.SelectionViews)
                sview.Changing();
        }

        /// <summary>
        /// Hooked on this control and on every nested child. It raises GotFocus and then does
        /// nothing more in the control layout. Otherwise it climbs from the clicked control through
        /// its parents until it reaches a control view, a resize rectangle or a child of one, and
        /// notes any page view passed on the way as the page under the mouse.
        /// </summary>
        internal void ReportView_MouseDown(object sender, MouseEventArgs e) {
            this.OnGotFocus(e);
            if (this._ViewStyle == ViewStyleEnum.ControlLayout)
                return;
            Control cevent = (Control)sender; //Get control from Event Sender
            Point MousePosScreen = cevent.PointToScreen(new System.Drawing.Point(e.X, e.Y));
            Page MousePage = null;
            if (cevent is Ixnetra.News.UI.PageView)
                MousePage = ((Ixnetra.News.UI.PageView)cevent).Content;
            while (cevent != null
                && !(cevent is Ixnetra.News.UI.Controls.BaseControlView)
                && !(cevent is Ixnetra.News.UI.Controls.SelectionRectangle)
                && !(cevent.Parent is Ixnetra.News.UI.Controls.SelectionRectangle)) {
                cevent = cevent.Parent;
                if (cevent is PageView)
                    MousePage = ((PageView)cevent).Content;
            }
            // True only when Ctrl is the sole modifier; Ctrl+Shift counts as a plain click.
            bool ctrlKey = ModifierKeys == Keys.Control;
            // A click on empty page or workspace area. The selection is cleared unless Ctrl is
            // held, the page under the mouse becomes current, and ActiveSelectionChanged is raised
            // either way.
            if (cevent == null) {
                //Not a control, reset selection
                if (!ctrlKey)
                    this.Content.ActiveSelection.Clear();
                if (MousePage != null)
                    this.CurrentPage = MousePage;
                OnActiveSelectionChanged();
                return;
            }
            //Gets activeselection
            if (cevent is SelectionRectangle) {
                //Sets the control as the active to make the resizing]
                this.CurrentPage = ((SelectionRectangle)cevent).SelectionView.ContentView.Content.Page;
                this.SetNeutralFocus();
                return;
            }
            // A click on a child of a handle. When the frame has no content view, only the focus
            // moves.
            if (cevent.Parent is SelectionRectangle) {
                if (((SelectionRectangle)cevent.Parent).SelectionView.ContentView != null)
                    this.CurrentPage = ((SelectionRectangle)cevent.Parent).SelectionView.ContentView.Content.Page;
				this.SetNeutralFocus();
				return;
			}
			// Screen position of the control's corner. A click counts as inside only when it is
			// more than 1 pixel past the left and top edges and more than 2 pixels before the
			// right and bottom edges. For a control at screen x 100 and 50 wide, that is x 102 to
			// 147.
			Point CePos = cevent.Parent.PointToScreen(new Point(cevent.Left, cevent.Top));
			if (!(CePos.X + 1 < MousePosScreen.X &&
				CePos.Y + 1 < MousePosScreen.Y &&
				CePos.X + cevent.Width - 2 > MousePosScreen.X &&
				CePos.Y + cevent.Height - 2 > MousePosScreen.Y))
			{
			    //Click on the border of the Control (the resizer rectangles), not inside it.
			    //Inside clicks leave the focus to the control itself.
			    this.SetNeutralFocus();
			}
			else if (!((Control)sender).Focused)
			    // Mono moves the focus on a click only while the form holds it, and leaves it on a
			    // control taken out of the form (the tab layout's, once the page view replaces it).
			    ((Control)sender).Focus();
			// Ctrl on the control that is already the only one selected is treated as a plain
			// click when it is passed to Add.
			if (ctrlKey && 
			        this.Content.ActiveSelection.Controls.Count == 1 && 
			        this.Content.ActiveSelection.Controls.Contains(((BaseControlView)cevent).Content))
			    ctrlKey = false;
    		// The clicked control's page becomes current before the control is added to the
    		// selection.
    		this.CurrentPage = ((BaseControlView)cevent).Content.Page;
			this.Content.ActiveSelection.Controls.Add(((BaseControlView)cevent).Content, ctrlKey);
			// If several controls are now selected, or the clicked one ended up unselected, the
			// hidden button takes focus so Delete and Escape reach dummyFocus_KeyDown. Otherwise
			// the control keeps focus and ActiveSelectionChanged is raised.
			if (this.Content.ActiveSelection.Controls.Count > 1 ||
			    !this.Content.ActiveSelection.Controls.Contains(((BaseControlView)cevent).Content))
			    this.SetNeutralFocus();
			else
    			this.OnActiveSelectionChanged();
    	}

    	public event EventHandler ActiveSelectionChanged;
    	public void OnActiveSelectionChanged() {
    		if (this.ActiveSelectionChanged != null)
    			this.ActiveSelectionChanged(this, new EventArgs());
    	}

    	/// <summary>
    	/// Hooks a control added anywhere inside Workspace. Its own ControlAdded is hooked so
    	/// controls added to it later are hooked too, and MouseDown, GotFocus and Click are routed
    	/// to this view. Then the same four are bound on all the children it already has.
    	/// </summary>
    	private void ReportView_ControlAdded(object sender, ControlEventArgs e) {
            Control ctlNewControl = e.Control;
            // Link the new control's events, and those of its children
            ctlNewControl.ControlAdded += new ControlEventHandler(this.ReportView_ControlAdded);
            ctlNewControl.MouseDown += new MouseEventHandler(this.ReportView_MouseDown);
            ctlNewControl.GotFocus += new EventHandler(this.ReportView_GotFocus);
            ctlNewControl.Click += new EventHandler(this.ReportView_Click);
            this.BindEventOnChilds(ctlNewControl, "ControlAdded");
            this.BindEventOnChilds(ctlNewControl, "MouseDown");
            this.BindEventOnChilds(ctlNewControl, "GotFocus");
            this.BindEventOnChilds(ctlNewControl, "Click");
        }

        /// <summary>
        /// Depth-first over every descendant of parent, but not parent itself. Each handler is
        /// removed before it is added, so a child reached a second time holds it once. Any other
        /// event name throws.
        /// </summary>
        private void BindEventOnChilds(Control parent, string methodName) {
            foreach (Control ctrl in parent.Controls) {
                this.BindEventOnChilds(ctrl, methodName);

                switch (methodName) {
                    case "ControlAdded":
                        ctrl.ControlAdded -= new ControlEventHandler(this.ReportView_ControlAdded);
                        ctrl.ControlAdded += new ControlEventHandler(this.ReportView_ControlAdded);
                        break;
                    case "MouseDown":
                        ctrl.MouseDown -= new MouseEventHandler(this.ReportView_MouseDown);
                        ctrl.MouseDown += new MouseEventHandler(this.ReportView_MouseDown);
                        break;
                    case "GotFocus":
                        ctrl.GotFocus -= new EventHandler(this.ReportView_GotFocus);
                        ctrl.GotFocus += new EventHandler(this.ReportView_GotFocus);
                        break;
                    case "Click":
                        ctrl.Click -= new EventHandler(ReportView_Click);
                        ctrl.Click += new EventHandler(ReportView_Click);
                        break;
                    default:
                        throw new Exception("Method bind not supported!");
                }
            }
        }
        /// <summary>
        /// Does not move input focus; it only raises this control's GotFocus through
        /// ReportView_GotFocus.
        /// </summary>
        public void Focus() {
            this.ReportView_GotFocus(this, new EventArgs());
        }

        /// <summary>
        /// AutoScrollPosition.Y is zero or negative, so the hidden button moves to one pixel below
        /// the current scroll top while staying at x -40. Focusing it takes key input away from the
        /// control views.
        /// </summary>
        internal void SetNeutralFocus() {
            this.dummyFocus.Top = -base.AutoScrollPosition.Y + 1;
            this.dummyFocus.Focus();
        }

        /// <summary>
        /// Delete or Backspace removes the selection only when the report holds more than one
        /// control, or when the first selected control is a PivotTable whose cube count is not 1.
        /// Escape leaves create mode and sets Cancelled.
        /// </summary>
        private void dummyFocus_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
                if( this.Content.ControlQuantity > 1 || (this.Content.ActiveSelection.Controls.Count > 0 &&
                	this.Content.ActiveSelection.Controls[0] is PivotTable && ((PivotTable)this.Content.ActiveSelection.Controls[0]).OlapCubeCount != 1) )
                    this.Content.ActiveSelection.Delete();
            if (e.KeyCode == Keys.Escape) {
                if (this.ActionCreating)
                    this.ResetActions();
                this.Cancelled = true;
            }
        }

        private void dummyFocus_MouseDown(object sender, MouseEventArgs e) {
            if (this.ActionCreating) {
                // A creation drag starts only when the cursor had been switched to a cross, which
                // happens over a page. In every case the create mode ends after this click. (The
                // button's own cursor: Mono's Cursor.Current does not follow a control's cursor.)
                if (this.dummyFocus.Cursor == Cursors.Cross) {
                    // The drag starts from the click point in screen coordinates, with its
                    // bottom-right corner set as the one that moves.
                    MouseAction act = new MouseAction(MouseActionTypeEnum.Create);
                    act.StartPoint = this.dummyFocus.PointToScreen(new Point(e.X, e.Y));
                    act.Corner = MouseActionCornerEnum.BottomRight;
                    act.StartDrag(e.Button, this);
                }
                this.ResetActions();
            }
        }

        /// <summary>
        /// e is relative to the button, so adding its Left and Top gives this control's client
        /// coordinates, which PageFromPoint expects. Capture makes these moves arrive wherever the
        /// pointer is, and the cursor becomes a cross only over a page's content area.
        /// </summary>
        private void dummyFocus_MouseMove(object sender, MouseEventArgs e) {
            if (this.ActionCreating) {
                if (this.PageFromPoint(new Point(e.X + this.dummyFocus.Left, e.Y + this.dummyFocus.Top)) != null)
                    this.dummyFocus.Cursor = Cursors.Cross;
                else
                    this.dummyFocus.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// pt is in this control's client coordinates. Each page's content rectangle is mapped
        /// through screen coordinates into the same space, and the first page containing the point
        /// is returned; null means no page.
        /// </summary>
        internal PageView PageFromPoint(Point pt) {
            Point ptlZero = new Point(0, 0);
            foreach (PageView page in this.PageViews) {
                Rectangle r = new Rectangle(this.PointToClient(page.PageContent.PointToScreen(page.PageContentLocation)),
                    page.PageContentSize);
                if (r.Contains(pt))
                    return page;
            }
            return null;
        }

        /// <summary>
        /// Every resize lays out again, then refreshes the rulers. RecalculaWebLayoutBounds and the
        /// remove menu also call it with null to force a relayout.
        /// </summary>
        protected override void OnResize(EventArgs e) {
            base.OnResize(e);
            this.PagesRearrange();
            this.RefreshRullers();
        }

        /// <summary>
        /// Scrolling is done by moving the pages themselves by the difference between the value
        /// they stand at and the new scroll value. That value is kept here rather than read from
        /// vScroll.Value: Mono raises a dragged thumb's Scroll after Value has changed.
        /// </summary>
        private int scrolledX, scrolledY;
        /// <summary>
        /// Moves each page by the difference between the offset already applied and the new value.
        /// Starting from scrolledY 0, a value of 120 raises every page by 120, and a later value of
        /// 100 lowers them by 20. The control layout moves nothing but still records the value.
        /// </summary>
        private void vScroll_Scroll(object sender, ScrollEventArgs e) {
            //Move Pages to simulate scroll
            switch (this.ViewStyle) {
                case ViewStyleEnum.PageLayout:
                    foreach (PageView view in this.PageViews)
                        view.Top += this.scrolledY - e.NewValue;
                    this.rulerLeft.Scroll = -e.NewValue;
                    break;
                case ViewStyleEnum.ControlLayout:
                    break;
                case ViewStyleEnum.WebLayout:
                    this._PageContent.Top += this.scrolledY - e.NewValue;
                    break;
            }
            this.scrolledY = e.NewValue;
        }

        /// <summary>
        /// Top of the current page at zoom 1 when unscrolled. Number counts from 1, so the loop
        /// sums the views of the pages before it. Page 3 after two pages 500 high gives 10 + 510 +
        /// 510 = 1030.
        /// </summary>
        private int GetPageOffset() {
            int OffsetY = SPACE_BETWEEN_PAGES;
            for (int i = this.CurrentPage.Number - 2; i >= 0; i--)
                    OffsetY += ((PageView)this.PageViews[i]).Height + SPACE_BETWEEN_PAGES;
            return OffsetY;
        }

        /// <summary>
        /// Horizontal counterpart of vScroll_Scroll, using scrolledX, Left and the top ruler.
        /// </summary>
        private void hScroll_Scroll(object sender, ScrollEventArgs e) {
            switch (this.ViewStyle) {
                case ViewStyleEnum.PageLayout:
                    foreach (PageView view in this.PageViews)
                        view.Left += this.scrolledX - e.NewValue;
                    this.rulerTop.Scroll = -e.NewValue;
                    break;
                case ViewStyleEnum.ControlLayout:
                    break;
                case ViewStyleEnum.WebLayout:
                    this._PageContent.Left += this.scrolledX - e.NewValue;
                    break;
            }
            this.scrolledX = e.NewValue;
        }

        /// <summary>
        /// Lays out again first, then sets the workspace colour for the style. Every page view is
        /// then rebound to the new style, the canvas and rulers are shown or hidden, and the rulers
        /// are refreshed last.
        /// </summary>
        private void ViewStyleChanged() {
            this.PagesRearrange();
            switch (this.ViewStyle) {
                case ViewStyleEnum.PageLayout:
                    this.Workspace.BackColor = SystemColors.AppWorkspace;
                    break;
                case ViewStyleEnum.WebLayout:
                    this.Workspace.BackColor = SystemColors.Window;
                    break;
                case ViewStyleEnum.ControlLayout:
                    // Tab pages are emptied here, before the page views are rebound below.
                    this.tabViews.TabPages.Clear();
                    this.tabViews.RefreshTabPageHeaders();
                    this.Workspace.BackColor = SystemColors.Control;
                    break;
            }
            //Rebinder la visualizacin de las pginas
            foreach (PageView view in this.PageViews)
                view.RebindPageContent();

            switch (this.ViewStyle) {
                case ViewStyleEnum.WebLayout:
                    this._PageContent.Visible = true;
                    // It can call OnResize, which lays out again with the new minimum canvas size.
                    this.RecalculaWebLayoutBounds();
                    this.UnhideRulers();
                    break;
                case ViewStyleEnum.ControlLayout:
                    this._PageContent.Visible = true;
                    this.HideRulers();
                    break;
                case ViewStyleEnum.PageLayout:
                    this._PageContent.Visible = false;
                    this.UnhideRulers();
                    break;
            }
            this.RefreshRullers();
        }

        /// <summary>
        /// Each control view placed on the canvas gets its Move hooked, so dragging one recomputes
        /// the canvas bounds; _PageContent_ControlRemoved unhooks it.
        /// </summary>
        private void _PageContent_ControlAdded(object sender, ControlEventArgs e) {
            if (e.Control is BaseControlView) {
                e.Control.Move += new EventHandler(this.Control_Move);
            }
        }

        private void Control_SelectionChanged() {
            this.Content.RefreshFormattingWindow();
        }

        private void Control_Move(object sender, EventArgs e) {
            this.RecalculaWebLayoutBounds();
        }

        /// <summary>
        /// Finds the far right and bottom of the canvas's control views, ignoring other children. A
        /// minimum size is updated when it differs from the canvas size plus spacing, and a
        /// relayout follows. Views reaching 600 by 400 give a minimum of 610 by 410.
        /// </summary>
        private void RecalculaWebLayoutBounds() {
            int Right = 0; int Bottom = 0;
            foreach (Control ctrl in _PageContent.Controls) {
                if (ctrl is BaseControlView) {
                    if (ctrl.Right > Right)
                        Right = ctrl.Right;
                    if (ctrl.Bottom > Bottom)
                        Bottom = ctrl.Bottom;
                }
            }
            bool DenyRedraw = false;
            if (Right != this._PageContent.Width + SPACE_BETWEEN_PAGES) {
                _PageContentMinSize.Width = Right + SPACE_BETWEEN_PAGES;
                DenyRedraw = true;
            }
            if (Bottom != this._PageContent.Height + SPACE_BETWEEN_PAGES) {
                _PageContentMinSize.Height = Bottom + SPACE_BETWEEN_PAGES;
                DenyRedraw = true;
            }

            if (DenyRedraw)
                this.OnResize(null);
        }

        private void _PageContent_ControlRemoved(object sender, ControlEventArgs e) {
            if (e.Control is BaseControlView) {
                e.Control.Move -= new EventHandler(this.Control_Move);
            }
        }

        #region Export and print

        /// <summary>
        /// Page counts from 1. EMF is written straight to filename. Other formats go through a
        /// temporary metafile that is loaded, copied into a bitmap of the same size, saved in the
        /// chosen format and then deleted.
        /// </summary>
        public void SaveToImage(ExportFormatEnum format, string filename, int Page, BaseControl specificControl) {
            string sTempName;
            if (format != ExportFormatEnum.EMF)
                sTempName = Path.GetTempFileName();
            else
                sTempName = filename;

            this.SaveToMetaFile(sTempName, Page, specificControl);

            if (format != ExportFormatEnum.EMF) {
                int w, h;
                // Path.GetTempFileName creates an empty file, so a length of 0 means the metafile
                // recorded nothing and the page is drawn directly into a bitmap instead.
                Image imagen = new FileInfo(sTempName).Length > 0 ? Image.FromFile(sTempName) : this.GetPageImage(Page);
                w = imagen.Width; h = imagen.Height;
                Bitmap bitmap = new Bitmap(imagen, w, h);
                bitmap.Save(filename, this.GetImageFormat(format));
                imagen.Dispose();
                bitmap.Dispose();
                File.Delete(sTempName);
            }
        }

        /// <summary>
        /// JPG and JPEG share a format, and anything else, EMF included, falls back to JPEG.
        /// </summary>
        private ImageFormat GetImageFormat(ExportFormatEnum format) {
            switch (format) {
                case ExportFormatEnum.BMP:
                    return ImageFormat.Bmp;
                case ExportFormatEnum.JPG:
                case ExportFormatEnum.JPEG:
                    return ImageFormat.Jpeg;
                case ExportFormatEnum.GIF:
                    return ImageFormat.Gif;
                case ExportFormatEnum.PNG:
                    return ImageFormat.Png;
                default:
                    return ImageFormat.Jpeg;
            }
        }

        /// <summary>
        /// Page counts from 1 and selects PageViews[Page - 1]; the page content size becomes the
        /// metafile size. A white outline of that size is drawn before the page, and the Graphics
        /// is disposed before the metafile is closed.
        /// </summary>
        public void SaveToMetaFile(string filename, int Page, BaseControl specificControl) {
            PrintAndExport report = new PrintAndExport();
            report.ReportView = this;
            Size pagesize;
            PageView pview = (PageView)report.ReportView.PageViews[Page - 1];
            pagesize = pview.PageContentSize;
            report.OpenMetaFile(filename, pagesize);
            Graphics g = Graphics.FromImage(report.OutputMetafile);
            g.DrawRectangle(Pens.White, 0, 0, pagesize.Width, pagesize.Height);
            report.RenderToGraphics(g, pagesize, Page);
            g.Dispose();
            report.CloseMetafile();
        }

        /// <summary>
        /// Same steps as SaveToMetaFile but recorded into a memory stream with the page view passed
        /// along. The metafile is returned without CloseMetafile being called.
        /// </summary>
        public Metafile GetMetaFile(int Page) {
            PrintAndExport report = new PrintAndExport();
            MemoryStream memStream = new MemoryStream();
            report.ReportView = this;
            Size pagesize;
            PageView pview = (PageView)report.ReportView.PageViews[Page - 1];
            pagesize = pview.PageContentSize;
            report.OpenMetaFile(memStream, pagesize, pview);
            Graphics g = Graphics.FromImage(report.OutputMetafile);
            g.DrawRectangle(Pens.White, 0, 0, pagesize.Width, pagesize.Height);
            report.RenderToGraphics(g, pagesize, Page);
            g.Dispose();
            return report.OutputMetafile;
        }

        /// <summary>
        /// The page drawn straight into a bitmap, for a GDI+ that records nothing into a metafile
        /// (Mono's libgdiplus leaves it empty).
        /// </summary>
        public Image GetPageImage(int Page) {
            PrintAndExport report = new PrintAndExport();
            report.ReportView = this;
            Size pagesize = ((PageView)this.PageViews[Page - 1]).PageContentSize;
            Bitmap bitmap = new Bitmap(pagesize.Width, pagesize.Height);
            Graphics g = Graphics.FromImage(bitmap);
            // A new Bitmap starts transparent, so it is cleared to white first; whatever the
            // rendering does not cover stays white.
            g.Clear(Color.White);
            report.RenderToGraphics(g, pagesize, Page);
            g.Dispose();
            return bitmap;
        }

        /// <summary>
        /// Uses the page view's whole Size, not the content size used by the exports.
        /// </summary>
        public void RenderToGraphics(Graphics g, int PageNumber) {
            PrintAndExport report = new PrintAndExport();
            report.ReportView = this;
            Size pagesize = ((PageView)this.PageViews[PageNumber - 1]).Size;
            report.RenderToGraphics(g, pagesize, PageNumber);
        }

        #endregion

        #region Rulers

        private void ReportView_GotFocus(object sender, EventArgs e) {
            this.OnGotFocus(e);
        }

        /// <summary>
        /// Hides every selection frame along with clearing the flag.
        /// </summary>
        public void ReleaseActive() {
            this._Active = false;
            this.SetAllSelectionCanvasVisibility(false);
        }

        /// <summary>
        /// Shows the frames again and, in the control layout, reactivates the selected tab's
        /// control. CheckActiveTab then lines the selection up with that tab.
        /// </summary>
        public void ReceiveActive() {
            this._Active = true;
            if (this.ViewStyle == ViewStyleEnum.ControlLayout)
                if (this.tabViews.TabPages.Count > 0)
                    this.SetActive(this.tabViews.TabPages[this.tabViews.SelectedIndex]);
            this.SetAllSelectionCanvasVisibility(true);


            this.CheckActiveTab();
        }

        private void SetAllSelectionCanvasVisibility(bool state) {
            foreach (SelectionView sv in this.SelectionViews)
                sv.Visibility = state;
        }

        private void ReportView_CurrentPageChanged() {
            this.RefreshRullers();
        }

        /// <summary>
        /// In the page layout, each ruler spans the current page view inset by 1 pixel at the start
        /// and 4 in length: a view 600 wide at x 50 gives a ruler 596 long starting at 51. Margins
        /// are converted from units to pixels and scaled by Zoom. In the other layouts the rulers
        /// span the canvas with no margins.
        /// </summary>
        public void RefreshRullers() {
            PageView pview = this.CurrentPageView;
            if (pview == null) return;
            if (this.ViewStyle == ViewStyleEnum.PageLayout) {
                this.rulerTop.PageSize = pview.Width - 4;
                this.rulerTop.StartPagePos = pview.Left + 1;
                this.rulerTop.MarginLeft = (int)(Converter.UnitToPixelX(this.CurrentPage.Margins.Left) * this.Zoom);
                this.rulerTop.MarginRight = (int)(Converter.UnitToPixelX(this.CurrentPage.Margins.Right) * this.Zoom);
                this.rulerTop.ZoomFactor = this.Zoom;
                this.rulerTop.Scroll = -this.hs.hScroll.Value;

                this.rulerLeft.PageSize = pview.Height - 4;
                this.rulerLeft.StartPagePos = pview.Top + 1;
                this.rulerLeft.MarginTop = (int)(Converter.UnitToPixelY(this.CurrentPage.Margins.Top) * this.Zoom);
                this.rulerLeft.MarginBottom = (int)(Converter.UnitToPixelY(this.CurrentPage.Margins.Bottom) * this.Zoom);
                this.rulerLeft.ZoomFactor = this.Zoom;
                this.rulerLeft.Scroll = -this.vs.vScroll.Value;
            }
            else {
                this.rulerTop.PageSize = this._PageContent.Width;
                this.rulerTop.StartPagePos = this._PageContent.Left;
                this.rulerTop.MarginLeft = 0;
                this.rulerTop.MarginRight = 0;
                this.rulerTop.ZoomFactor = this.Zoom;
                this.rulerTop.Scroll = -this.hs.hScroll.Value;

                this.rulerLeft.PageSize = this._PageContent.Height;
                this.rulerLeft.StartPagePos = this._PageContent.Top;
                this.rulerLeft.MarginTop = 0;
                this.rulerLeft.MarginBottom = 0;
                this.rulerLeft.ZoomFactor = this.Zoom;
                this.rulerLeft.Scroll = -this.vs.vScroll.Value;
            }
        }

        /// <summary>
        /// Hides both scroll bars as well as the rulers.
        /// </summary>
        public void HideRulers() {
            this.rulerLeft.Visible = false;
            this.rulerTop.Visible = false;
            this.hs.Visible = false;
            this.vs.Visible = false;
        }

        /// <summary>
        /// Always shows the scroll bars, but shows the rulers only when Rulers is set.
        /// </summary>
        public void UnhideRulers() {
            if (this._rulers) {
                this.rulerLeft.Visible = true;
                this.rulerTop.Visible = true;
            }
            this.hs.Visible = true;
            this.vs.Visible = true;
        }

        private void Control_Click(object sender, EventArgs e) {
            this.Content.RefreshFormattingWindow();
        }

        private void Control_LostFocus(object sender, EventArgs e) {
            this.Content.RefreshFormattingWindow();
        }
        #endregion

        #region Control Layout
        /// <summary>
        /// The tab's Tag holds the control view. The activation is recorded with the application,
        /// quoting the tab text, only when the report's SetActive returns true.
        /// </summary>
        private void SetActive(TabPage p) {
            BaseControl ctl = ((BaseControlView)p.Tag).Content;
            if (this.Content.SetActive(ctl))
                this.Application.Record(Ixnetra.News.Scripting.CommandsEnum.ActivateView, 
                    "Activate \"" + p.Text + "\"");
        }

        /// <summary>
        /// An index of -1 or past the last tab is ignored.
        /// </summary>
        private void tabViews_SelectedIndexChanged(object sender, EventArgs e) {
            if (this.tabViews.SelectedIndex >= this.tabViews.TabPages.Count ||
                this.tabViews.SelectedIndex == -1)
                return;
            TabPage p = this.tabViews.TabPages[this.tabViews.SelectedIndex];
            if (p == null) return;
            this.SetActive(p);
            if (!this._initializing)
                this.Content.SelectedTabIndex = this.tabViews.SelectedIndex;
        }

        /// <summary>
        /// Senders whose exact type is GridView skip the refresh; subclasses of it do not.
        /// </summary>
        private void ReportView_Click(object sender, EventArgs e) {
            if (sender.GetType() != typeof(Ixnetra.UI.Controls.Grid.GridView))
                this.Content.RefreshFormattingWindow();
        }

        bool _initializing;
        System.Windows.Forms.MenuItem mnuTabRenombrar;
        System.Windows.Forms.MenuItem mnuTabQuitar;
        System.Windows.Forms.MenuItem mnuTabOptions;
        System.Windows.Forms.MenuItem mnuRenombrarSeparador;
        System.Windows.Forms.MenuItem mnuResetCredentials;
        System.Windows.Forms.MenuItem menuItem3;
        System.Windows.Forms.MenuItem menuItem2;
        System.Windows.Forms.MenuItem mnuRefresh;
        System.Windows.Forms.MenuItem mnuTabOpcionesSeparador;
        /// <summary>
        /// Tab button last right-clicked; a rename writes the new name into it.
        /// </summary>
        private Ixnetra.News.Windows.Forms.nTabButton _activeTab;

        private void tabViews_RightClick(object sender, MouseEventArgs e) {
            this._activeTab = (Ixnetra.News.Windows.Forms.nTabButton)sender;
            this.OnSelectionRightClick(sender, e);
        }

        /// <summary>
        /// Rebuilds the remove item on every call: the old one is dropped and a new one with
        /// localized text is appended. With no selection it returns without showing the menu.
        /// Options appear only for a single selected control whose view type implements
        /// IOptionable, and the menu opens at the click point relative to sender.
        /// </summary>
        internal void OnSelectionRightClick(object sender, MouseEventArgs e) {
            this.tabContextMenu.MenuItems.Remove(this.mnuTabQuitar);
            this.mnuTabQuitar = new System.Windows.Forms.MenuItem();
            this.mnuTabQuitar.Index = 8;
            this.mnuTabQuitar.Text = Resources.Tx.Get("LBL_QUITAR");
            this.mnuTabQuitar.Click += new EventHandler(this.mnuTabQuitar_Click);
            this.tabContextMenu.MenuItems.Add(this.mnuTabQuitar);

            if (this.Content.ActiveSelection == null) return;
            if (this.Content.ActiveSelection.Controls.Count == 0) return;

            // Determine if has options to display
            bool hasOptions;
            if (this.Content.ActiveSelection.Controls.Count > 1)
                hasOptions = false;
            else {
                Type t = this.Content.ActiveSelection.Controls[0].GetType();
                // The selected control's type is expected to carry a ControlViewAttribute, whose
                // ControlType is the type checked for IOptionable.
                ControlViewAttribute cva = (ControlViewAttribute)t.GetCustomAttributes(typeof(ControlViewAttribute), false)[0];
                Type[] iface = cva.ControlType.GetInterfaces();
                hasOptions = false;
                foreach (Type i in iface)
                    if (i == typeof(IOptionable)) {
                        hasOptions = true;
                        break;
                    }
            }
            mnuTabOpcionesSeparador.Visible = hasOptions;
            mnuTabOptions.Visible = hasOptions;

            if (this.Content.ActiveSelection.Controls.Count == 0) return;
			// Remove is disabled when the report holds at most one control, unless the first
			// selected control is a PivotTable whose cube count is not 1. For one control in the
			// report holding a pivot table with 3 cubes, remove stays enabled with a submenu:
			// three cube names, a separator at index 3, and a whole-view item at 4 that is
			// disabled.
			if (this.Content.ControlQuantity <= 1
				&& (!(this.Content.ActiveSelection.Controls[0] is PivotTable) || ((PivotTable)this.Content.ActiveSelection.Controls[0]).OlapCubeCount == 1)) // el pivot se borra si hay mas de un control y mas de un cubo
				this.mnuTabQuitar.Enabled = false;
			else {
            	this.mnuTabQuitar.Enabled = true;
	            this.mnuTabQuitar.MenuItems.Clear();
	            if (this.Content.ActiveSelection.Controls.Count == 1 &&
	                this.Content.ActiveSelection.Controls[0] is IOlapCubesEnumeratable) {
	                IOlapCubesEnumeratable i = (IOlapCubesEnumeratable)this.Content.ActiveSelection.Controls[0];
	                if (i.OlapCubeCount > 1) {
	                    for (int n = 0; n < i.OlapCubeCount; n++) {
	                        System.Windows.Forms.MenuItem m = new System.Windows.Forms.MenuItem();
	                        m.Text = i.GetOlapCube(n).CubeName;
	                        m.Click += new EventHandler(mItem1_Click);
	                        this.mnuTabQuitar.MenuItems.Add(m);
	                        m.Index = n;
	                    }
	                    System.Windows.Forms.MenuItem s = new System.Windows.Forms.MenuItem();
	                    s.Text = "-";
	                    this.mnuTabQuitar.MenuItems.Add(s);
	                    s.Index = i.OlapCubeCount;
	                    System.Windows.Forms.MenuItem t = new System.Windows.Forms.MenuItem();
	                    t.Text = Resources.Tx.Get("LBL_VIEW");
	                    t.Click += new EventHandler(mnuTabQuitar_Click);
	                    this.mnuTabQuitar.MenuItems.Add(t);
	                    t.Index = i.OlapCubeCount + 1;
	                    if (this.Content.ControlQuantity <= 1)
	                        t.Enabled = false;
	                }
	            }
	        }
            this.tabContextMenu.Show((Control)sender, new Point(e.X, e.Y));
        }

        /// <summary>
        /// Deletes the selection and syncs the tab with it. It then has the report rearrange its
        /// controls and forces a relayout.
        /// </summary>
        private void mnuTabQuitar_Click(object sender, EventArgs e) {
            this.Content.ActiveSelection.Delete();
            this.CheckActiveTab();
            this.Content.RearrangeControls();
            this.OnResize(null);
        }

        /// <summary>
        /// Renames only when exactly one control is selected and the box returns text. The name
        /// goes to the control and to the right-clicked tab, and a PivotChart is refreshed to show
        /// it.
        /// </summary>
        private void mnuTabRenombrar_Click(object sender, System.EventArgs e) {
            if (this.Content.ActiveSelection != null)
                if (this.Content.ActiveSelection.Controls.Count == 1) {
                    string name = InputBox.Show(
                        "LBL_RENOMBRAR",
                        "LBL_NEW_NAME_DESC",
                        "LBL_NEW_NAME",
                        this.Content.ActiveSelection.Controls[0].GetTitle());
                    if (name != "") {
                        this.Content.ActiveSelection.Controls[0].Name = name;
                        this._activeTab.Text = name;
                        this.tabViews.RefreshTabPageHeaders();
                        if (this.Content.ActiveSelection.Controls[0] is PivotChart)
                            ((PivotChart)this.Content.ActiveSelection.Controls[0]).Refresh();
					}
            	}
        }

		/// <summary>
		/// active is the control of the selected tab, or null when no valid tab is selected. An
		/// empty selection receives that control. Otherwise, when the first selected control
		/// differs from it, the tab whose control is active is looked up and its index selected.
		/// </summary>
		internal void CheckActiveTab() {
			if (this.Content == null) return;
			BaseControl active = null;
			
			if (this.tabViews.SelectedIndex >= 0 && this.tabViews.SelectedIndex < this.tabViews.TabPages.Count)
				active = ((BaseControlView)((Control)this.tabViews.SelectedTab).Tag).Content;

			//Verify controlement
			if (this.Content.ActiveSelection.Controls.Count == 0) {
				if (active != null)
					this.Content.ActiveSelection.Controls.Add(active);
			} else if (this.Content.ActiveSelection.Controls[0] != active) {
				for (int i = 0; i < this.tabViews.TabPages.Count; i++)
					if (((BaseControlView) ((Control)this.tabViews.TabPages[i]).Tag).Content == active) {
						this.tabViews.SelectedIndex = i;
						break;
					}
			}
		}

		/// <summary>
		/// The break leaves only the inner loop, so every page view holding a view of the selected
		/// control is asked to show its options.
		/// </summary>
		private void mnuTabOptions_Click(object sender, EventArgs e) {
			if (this.Content.ActiveSelection != null && this.Content.ActiveSelection.Controls.Count == 1) {
				foreach (PageView pview in this.PageViews)
					foreach (BaseControlView cview in pview.ControlViews)
						if (cview.Content == this.Content.ActiveSelection.Controls[0]) {
							((IOptionable)cview).ShowOptions();
							break;
						}
			}
		}

		/// <summary>
		/// The clicked item's text is matched against cube names. The first cube with that name is
		/// removed and the control reconnects, and only when it holds more than one cube.
		/// </summary>
		private void mItem1_Click(object sender, EventArgs e) {
			System.Windows.Forms.MenuItem s = (System.Windows.Forms.MenuItem)sender;
			if (this.Content.ActiveSelection.Controls[0] is IOlapCubesEnumeratable) {
				IOlapCubesEnumeratable v = (IOlapCubesEnumeratable)this.Content.ActiveSelection.Controls[0];
				if (v.OlapCubeCount > 1) {
					for (int t = 0; t < v.OlapCubeCount; t++) {
						if (s.Text == v.GetOlapCube(t).CubeName) {
							v.RemoveOlapCube(t);
							v.ReConnect();
							break;
						}
					}
				}
			}
		}
        #endregion

		#region Async Execution
		#region FUNCIONES DELEGADO
        // General events
        public event VoidDelegate StartedWaiting;
        /// <summary>
        /// StartWait, ResetWait and EndWait only raise these events, and do nothing without
        /// subscribers.
        /// </summary>
        public event VoidDelegate EndedWaiting;
        public event VoidDelegate ResetWaiting;
        // General functions
        public void StartWait() {
            if (this.StartedWaiting != null)
                this.StartedWaiting();
        }
        public void ResetWait() {
            if (this.ResetWaiting != null)
                this.ResetWaiting();
        }
        public void EndWait() {
            if (this.EndedWaiting != null)
                this.EndedWaiting();
        }
        #endregion

		public void ExportText(string filename){
			this.ExportText(null, filename);
		}

		/// <summary>
		/// Any existing file is deleted first. Then the cells of every control view, or only of
		/// views whose content equals t, are appended with their title. The third argument is true
		/// only when exporting all controls.
		/// </summary>
		public void ExportText(PivotTable t, string filename){
		
			//Delete the file
			if (File.Exists(filename))
				File.Delete(filename);
			CellToExport[][] cell;
			foreach (PageView s in PageViews)
				foreach (BaseControlView v in s.ControlViews)
					if (v.Content.Equals(t) || t == null) 
					{
						cell = v.Content.GetCellsToExport();
						CellToExport.CellArrayToFile(filename, cell, (t == null ? true : false), v.Content.GetTitle(), false);
					}
		}

		/// <summary>
		/// After a Yes to the confirmation, every view of each selected control is asked to reset
		/// its credentials. Each such view is cast to IOptionable.
		/// </summary>
		private void mnuResetCredentials_Click(object sender, EventArgs e) {
			if (this.Content.ActiveSelection != null && this.Content.ActiveSelection.Controls.Count > 0) {
				if (Ixnetra.News.Windows.Forms.nMessageBox.Show(
					Resources.Tx.Get("MSG_CONFIRM_CREDENTIALS"), "NEWS"
					, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != System.Windows.Forms.DialogResult.Yes)
					return;

				foreach (BaseControl control in this.Content.ActiveSelection.Controls)
					foreach (PageView pview in this.PageViews)
						foreach (BaseControlView cview in pview.ControlViews)
							if (cview.Content == control) {
								((IOptionable)cview).ResetCredentials();
								break;
							}
			}
		}

		/// <summary>
		/// Same walk as the credential reset, with no confirmation, calling RefreshContent on each
		/// view.
		/// </summary>
		private void mnuRefresh_Click(object sender, EventArgs e) {
			if (this.Content.ActiveSelection != null && this.Content.ActiveSelection.Controls.Count > 0) {
				foreach (BaseControl control in this.Content.ActiveSelection.Controls)
					foreach (PageView pview in this.PageViews)
						foreach (BaseControlView cview in pview.ControlViews)
							if (cview.Content == control) {
								((IOptionable)cview).RefreshContent();
								break;
							}
			}
		}
		#endregion

		/// <summary>
		/// Value is in pixels; ruler_MarginChanged converts it to units.
		/// </summary>
		public delegate void MarginChangedDelegate(object sender, MarginsEnum Margin, int Value);
        public Ixnetra.UI.Controls.Units _units;
        
		/// <summary>
		/// Converts the dragged margin from pixels to units and stores it in the report's Margins.
		/// It then refreshes the page setup numbers, raises PAGE_RESIZE on the report and has it
		/// rearrange its controls.
		/// </summary>
		private void ruler_MarginChanged(object sender, MarginsEnum Margin, int Value) {

			switch (Margin) {
				case MarginsEnum.Top: this.Content.Margins.Top = Converter.PixelToUnitY(Value); break;
				case MarginsEnum.Bottom: this.Content.Margins.Bottom = Converter.PixelToUnitY(Value); break;
				case MarginsEnum.Left: this.Content.Margins.Left = Converter.PixelToUnitX(Value); break;
				case MarginsEnum.Right: this.Content.Margins.Right = Converter.PixelToUnitX(Value); break;
			}
			this.Application.panPrinting.frmPageSetup1.InitNumerics();

			this.Content.internalRaiseNotify(NotifyEnum.PAGE_RESIZE);
			this.Content.RearrangeControls();
		}

		/// <summary>
		/// Disables the application window only when it is enabled and the Designer feature is
		/// absent. AsyncQueryEnd enables it only when it is disabled, so repeated calls do not
		/// toggle it.
		/// </summary>
		public void AsyncQueryStart() {
			int hWnd = this.Application.Handle.ToInt32();
			bool is_enabled = IsWindowEnabled(hWnd)==0?false:true;
			if (is_enabled && !Features.Current.ContainsKey(FeaturesEnum.Designer))
				EnableWindow(this.Application.Handle.ToInt32(), 0);
		}

		public void AsyncQueryEnd() {
			int hWnd = this.Application.Handle.ToInt32();
			bool is_enabled = IsWindowEnabled(hWnd)==0?false:true;
			if (!is_enabled && !Features.Current.ContainsKey(FeaturesEnum.Designer))
				EnableWindow(this.Application.Handle.ToInt32(), 1);
		}

        public MouseAction ActiveMouseAction = new MouseAction(MouseActionTypeEnum.None);
        /// <summary>
        /// Off-screen radio button that holds key focus for the selection and captures the mouse in
        /// create mode.
        /// </summary>
        private RadioButton dummyFocus;
        private Panel Workspace;
        private Panel panel1;
        private VerticalScrollbar vs;
        private RulerTop rulerTop;
        private RulerLeft rulerLeft;
        private HorizontalScrollbar hs;
        public Ixnetra.News.Windows.Forms.nTabControl tabViews;
        private System.Windows.Forms.ContextMenu tabContextMenu;
        #region Component Designer generated code
        /// <summary> 
        /// Variable del diseñador requerida.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion
    }
}
