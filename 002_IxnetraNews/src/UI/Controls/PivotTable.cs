/*
 * Runs an OLAP pivot table control. Connect loads the configured cubes (from CubeCache or a remote
 * Rules.Call), merges extra cubes into the first with one mask bit per cube, replays saved cube
 * actions and rebinds the column, row and filter selections. Rebuild builds totals members and a
 * tuple manager per axis, sizes the two header grids and starts filling, either inline or on a
 * pool thread. GetContentForRender fetches content on demand in page rectangles, loaded through
 * LoadCS and InsertaCelda and tracked in DataRectangles. RefreshId, RebuildId and ConsultaId mark
 * older results stale. Drill-through, drilling, formatting and export work on the same state.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using Ixnetra.News.Serializing;
using Ixnetra.News.Entities;
using Ixnetra.News.Server;
using Ixnetra.News.ExceptionsManager;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.Resources;
using Ixnetra.News.Editor.FullCubeActions;
using Ixnetra.News.Scripting;
using Ixnetra.Remoter;
using Ixnetra.UI.Controls;
using Ixnetra.UI.Controls.Grid;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Summary description for PivotTable.
	/// </summary>
	[ControlView(typeof(PivotTableView))]
	[Serializable]
	public partial class PivotTable : BaseControl, Ixnetra.UI.Controls.IFormattableControl, Ixnetra.News.UI.INavigatable, ICalculatedMemberCapable, IOlapCubesEnumeratable
	{

        /// <summary>
        /// Index of the column axis in Axes and in each two-slot per-axis array (HideMissing,
        /// SortTuple, PositionSizes, DefaultHeaderFormats and the rest); A_ROWS is the row axis.
        /// SetAxeArrangement and the content formatting index the same arrays with
        /// (int)Axe.Direction or (int)FillDirection. They therefore rely on FillDirection.COLUMNS
        /// and ROWS converting to these same two values.
        /// </summary>
        protected const int A_COLUMNS = 0;
        protected const int A_ROWS = 1;
        protected const int QUEUE_RECTANGLE_TIMEOUT = 5000;

        #region Members -------------------------------------------------------------

        /// <summary>
        /// Guards the one-time setup in Connect. Structures, event handlers and constant grid
        /// properties are created on the first call only, so a later Connect or ReConnect reuses
        /// them instead of subscribing the handlers a second time.
        /// </summary>
        [DoNotSave]
        private bool bInitialized = false;
        /// <summary>
        /// Content ranges already requested, with x as column and y as row. GetContentForRender
        /// returns true for a cell inside any of them and shifts new requests away from them.
        /// ClearRectangles empties the list on refresh and on each later batch of tuples, which
        /// forces cells to be requested again. The ArrayList.Synchronized wrapper serializes each
        /// single add, insert and clear.
        /// </summary>
        [DoNotSave]
        internal ArrayList DataRectangles = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// Ranges checked after DataRectangles: a cell inside one makes GetContentForRender return
        /// false without sending a new query. ClearRectangles empties it together with
        /// DataRectangles.
        /// </summary>
        [DoNotSave]
        internal ArrayList ErrorRectangles = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// When true, Rebuild takes the synchronous branch even if the AsyncPivot feature is on, so
        /// the header fill runs on the calling thread instead of the thread pool.
        /// </summary>
        [DoNotSave]
        public bool IsExportPivot = false;

        /// <summary>
        /// RefreshForExport returns at once while this is true; internalRefresh sets it back to
        /// false every time it clears the content grid.
        /// </summary>
        [DoNotSave]
        private bool HasAllData = false;

        /// <summary>
        /// Header filler that each partial Rebuild creates with the ConsultaId, RefreshId and
        /// RebuildId current at that moment. Its FillTableContent runs either on a pool thread or
        /// inline.
        /// </summary>
        [DoNotSave]
        private PivotTableRunningQueries qPivotTableRunningQueries;

        /// <summary>
        /// Control through which TuplesManager_TuplesReceived sends grid updates with DoInvoke
        /// (RefreshTable, AddColsToContent, AddRowsToContent). Connect and
        /// InitializeConstantProperties create its handle before it is used, and its Table field is
        /// pointed at this table.
        /// </summary>
        [DoNotSave]
        public Ixnetra.News.UI.Controls.Invoker Invoker = new Ixnetra.News.UI.Controls.Invoker();

        /// <summary>
        /// Decimal separator of the current culture, taken in the constructor. InsertaCelda
        /// replaces both '.' and ',' in numeric strings with it before double.Parse, which also
        /// reads the current culture.
        /// </summary>
        [DoNotSave]
        private char separator;

        // Publicas -----

        // Formatting
        public FillDirection FormatPriority = FillDirection.COLUMNS;

        // Positions
        public Ixnetra.UI.Controls.LayoutPosition TablePosition;
        public Ixnetra.UI.Controls.LayoutPosition GraphPosition;
        public Ixnetra.UI.Controls.LayoutPosition DrillPosition;

        // Persistencia de propiedades de Ordenamiento y Resizing 
        public bool[] HideMissing = new bool[2];
        /// <summary>
        /// Per-axis persisted flags, indexed by A_COLUMNS and A_ROWS like HideMissing above.
        /// Connect copies HideMissing and HideZero into the PivotAxes, and ExecuteQueryHeaders
        /// turns the axis flags into the "ZEROS" and "MISSING" markers sent with the header query.
        /// </summary>
        public bool[] HideZero    = new bool[2];
        public bool[] HideNoAccess    = new bool[2];

        /// <summary>
        /// Persisted sort tuple per axis. The tuple stored for one axis is a tuple of the opposite
        /// axis: Rebuild discards the columns entry when the rows' formal tuples no longer contain
        /// it, and the rows entry in the same way. Connect copies both into the PivotAxes, and
        /// SetAxeArrangement writes them back.
        /// </summary>
        public string[][] SortTuple = new String[2][];
        /// <summary>
        /// Persisted sort direction per axis. For SortOrder.None, SetAxeArrangement also drops the
        /// sort tuple.
        /// </summary>
        public System.Windows.Forms.SortOrder[]  SortOrder             = new System.Windows.Forms.SortOrder[2];
        /// <summary>
        /// Persisted ranking count per axis. SetTopN and SetBottomN store their row count and plain
        /// SetSortOrder stores -1. Rebuild hands the axis value to a PartialTuples manager.
        /// </summary>
        public int[] Ranking                                           = new int[2];
        /// <summary>
        /// Per-axis map from grid position to size. On a first connect these are null and the
        /// Resizers keep the empty ListDictionary made in InitializeStructs. Connect then stores
        /// the Resizers' own dictionaries here, so later resizes land directly in the persisted
        /// object.
        /// </summary>
        public ListDictionary[] PositionSizes                          = new ListDictionary[2];
        /// <summary>
        /// Per-axis level sizes keyed by dimension name, a tab and the generation index, for
        /// example the Time name, a tab and "0". ApplySizesToGrid reads them, and Connect shares
        /// them with the Resizers in the same way as PositionSizes.
        /// </summary>
        public Hashtable[] DimensionLevelSizes                         = new Hashtable[2];
        /// <summary>
        /// Persisted header formats per axis. InitializeStructs copies the axis default into an
        /// empty or uninitialized slot and otherwise pushes the persisted format into the axis.
        /// CheckAxisForEmptyGrids draws placeholder headers with them.
        /// </summary>
        public Ixnetra.UI.Controls.Grid.CellVisualProperties[] DefaultHeaderFormats = new Ixnetra.UI.Controls.Grid.CellVisualProperties[2];
        /// <summary>
        /// Cube actions that every Connect replays on the freshly loaded cube, in list order.
        /// AddCalculatedMember and UpdateCalculatedMember append the action they apply, and
        /// AddFullCubeActionsToQueue appends a batch without running it.
        /// </summary>
        public ArrayList FullCubeActionsList = new ArrayList();
        /// <summary>
        /// Calculated members waiting to be recreated. During Connect, RecoverOldCalculatedMembers
        /// rebinds and re-adds each one and then clears the list.
        /// </summary>
        private ArrayList _savedCalculatedMembers=new ArrayList();

        /// <summary>
        /// Direction passed to the drill-through sort. SortDrillThroughGrid inverts it after every
        /// sort, so sorting the same column again reverses the order.
        /// </summary>
        public bool DrillThroughSortDirection;
        /// <summary>
        /// Int32.MaxValue marks a drill-through grid that was never sorted; SortDrillThroughGrid()
        /// then uses column 0.
        /// </summary>
        public int DrillThroughLastSortedCol = Int32.MaxValue;

        #region events -------------------------------------------------

        /// <summary>
        /// Backing delegate of ProgressChanged. The Progress setter raises it through
        /// OnProgressChanged, with this table as sender and null arguments.
        /// </summary>
        private EventHandler ProgressChangedEvent;

        /// <summary>
        /// Accessors marked MethodImplOptions.Synchronized lock on this instance, so handlers added
        /// or removed from different threads are not lost. The events below use the same pattern,
        /// and FillTableHeaders locks the same monitor with lock(this).
        /// </summary>
        public event EventHandler ProgressChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.ProgressChangedEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.ProgressChangedEvent -= value; }
        }

        #endregion

        /// <summary>
        /// Header cell the user last acted on. GetActiveCellLocation and CheckCellPosition require
        /// it to be set, and RemoverMiembro checks it for null before calling them.
        /// </summary>
        internal Ixnetra.UI.Controls.Grid.Cell _activeCell = null;
        
        /// <summary>
        /// Backing field of ShowDrill. The setter may turn it back to false when the drill-through
        /// update fails.
        /// </summary>
        private bool _showDrill = false;
        /// <summary>
        /// Backing field of DrillThroughEnabled. Connect sets it to true only for a single cube
        /// whose properties pass CheckDrillThrough.
        /// </summary>
        private bool _drillThroughEnabled = false;
        
        /// <summary>
        /// La cantidad de renglones cargados en el DrillThrough.
        /// En lo posible, debería ser igual a cant_filas_en_pantalla + 50.
        /// </summary>
        public int DrillRowsLimit = 100;

        // Ids utilizados para control de tildados
        
        // ConsultaId: se utiliza para el dibujado asincrónico de consultas (llamadas 
        // a TablaDinamica.FillTableContent).
        [DoNotSave]
        private int ConsultaId = 1;

        // RefreshId: utilizado para cuando se presiona F5. El procedimiento de refresco
        // puede estar ejecutándose asincrónicamente
        [DoNotSave]
        internal int RefreshId = 1;

        // RebuildId: se utiliza para el armado de la plantilla
        [DoNotSave]
        internal int RebuildId = 1;

        // Puntero a las tablas de renderizado
        [DoNotSave]
        public Ixnetra.UI.Controls.Grid.GridContent gridContent = new Ixnetra.UI.Controls.Grid.GridContent();
        /// <summary>
        /// Grid shown by drill-through. gridDrillThroughFill writes column captions into row 0 and
        /// data from row 1 on, and the export, sort and cell-value helpers read it.
        /// </summary>
        [DoNotSave]
        public Ixnetra.UI.Controls.Grid.GridContent gridDrillThrough = new Ixnetra.UI.Controls.Grid.GridContent();

        // Array de atributos -----
        public Hashtable FormatsCollection = new Hashtable();

        // Variables para el refresco de datos en el DrillThrough
        public string[] CellForDrillThroughTupleX;
        /// <summary>
        /// Column and row tuples of the content cell last drilled through, saved by
        /// internalDrillThrough. After new content arrives, ClearDots looks them up again to
        /// reselect the same cell even if its position moved.
        /// </summary>
        public string[] CellForDrillThroughTupleY;

        // Arreglo utilizado al momento de hacer las queries.
        protected PivotAxe[] Axes = new PivotAxe[] { new PivotAxe(), new PivotAxe() };

        // Propiedad para guardar los cubos seleccionados
        public ArrayList OlapCube = new ArrayList();

        /// <summary>
        /// True while Rebuild is building headers. Rebuild sets it, the synchronous partial branch
        /// clears it, and the Progress setter clears it when progress reaches 100 or -1.
        /// </summary>
        [DoNotSave]
        public bool IsGettingHeaders = false;

        // Modificador de progreso para generacion del pivot.
        [DoNotSave]
        private float _progress;

        /// <summary>
        /// Undo and redo history for drilling, created in InitializeStructs. Adding a dimension to
        /// an axis or to the filters resets it, and so does Filter.
        /// </summary>
        [DoNotSave]
        public Navigation Navigation;

        /// <summary>
        /// True while the drill-through grid holds only the caption row and blank rows;
        /// SortDrillThroughGrid then does nothing.
        /// </summary>
        private bool _gridDrillIsEmpty = true;

        #endregion

        /// <summary>
        /// Fixed version number of this control type.
        /// </summary>
        public override short Version
        {
            get { return 100; }
        }

        #region Grids y ejes -------------------------------------------------------

        [DoNotSave]
        public Ixnetra.UI.Controls.Grid.GridContent gridRowHeaders
        {
            // Row header grid, which is the header grid of Axes[A_ROWS]. InitializeStructs assigns
            // it, so Connect subscribes handlers to it only afterwards, in InitializeEvents.
            get { return Axes[1].gridHeader; }
        }

        [DoNotSave]
        public Ixnetra.UI.Controls.Grid.GridContent gridColumnHeaders
        {
            // Column header grid, the header grid of Axes[A_COLUMNS]. Its rows are header levels
            // and its columns are tuple positions.
            get { return Axes[0].gridHeader; }
        }

        public PivotAxe[] PivotAxes
        {
            // Returns the Axes array field itself, so callers change the same axes that the
            // queries use.
            get { return Axes; }
        }

        public PivotAxe RowAxe
        {
            get { return Axes[1]; }
        }

        public PivotAxe ColumnAxe
        {
            get { return Axes[0]; }
        }

        #endregion

        #region FullCube properties -------------------------------------------------
        Ixnetra.News.Olap.Helper.FullCube _cube;
        /// <summary>
        /// The merged cube the selections are bound to. Connect assigns it after all cubes have
        /// loaded and merged, and DefaultPivotInitialization does nothing while it is null.
        /// </summary>
        [DoNotSave]
        public Ixnetra.News.Olap.Helper.FullCube Cube
        {
            get { return _cube; }
            set { _cube = value; }
        }
        #endregion

        #region Implementación de PivotTable : BaseControl, ICloneable --------------

        /// <summary>
        /// Clones through BaseControl, then connects the copy with interactive credentials so it
        /// loads and binds its own cube before it is returned. Connect's result is ignored, so a
        /// cancelled credential prompt leaves the copy unconnected.
        /// </summary>
        public override BaseControl Clone()
        {
            PivotTable newTable = (PivotTable) base.Clone();
            newTable.Connect(true);
            return newTable;
        }

        #endregion

        #region Variables impresc. de formateo --------------------------------------
        // El formato por defecto de la celdas del pivot
        [DoNotSave]
        public Ixnetra.UI.Controls.Grid.CellVisualProperties DefaultCellFormat = FormatDefaults.GenerateCellDefault();

        // Formatos por defecto de las celdas usadas en el DrillThrough
        private Ixnetra.UI.Controls.Grid.CellVisualProperties DrillHeaderFormat;
        private Ixnetra.UI.Controls.Grid.CellVisualProperties DrillNumericFormat;
        private Ixnetra.UI.Controls.Grid.CellVisualProperties DrillStringFormat;
        private Ixnetra.UI.Controls.Grid.CellVisualProperties[] _drillColumnFormat;
        #endregion

        #region DimensionSelections -------------------------------------------------

        /// <summary>
        /// ArrayLists con los datos de cada dimensión, y qué está seleccionado, además de sus totales, etc.
        /// </summary>
        public ArrayList ColumnDimensionSelections = new ArrayList();
        public ArrayList RowDimensionSelections = new ArrayList();
        public ArrayList FilterDimensionSelections = new ArrayList();

        #endregion

        #region Events declaration --------------------------------------------------

        private ReportView.VoidDelegate StartedWaitingEvent;
        private ReportView.VoidDelegate EndedWaitingEvent;
        private ReportView.VoidDelegate ResetWaitingEvent;

        #endregion

        #region Events delegates implementation -------------------------------------

        public event ReportView.VoidDelegate StartedWaiting
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.StartedWaitingEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.StartedWaitingEvent -= value; }
        }

        public event ReportView.VoidDelegate EndedWaiting
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.EndedWaitingEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.EndedWaitingEvent -= value; }
        }

        public event ReportView.VoidDelegate ResetWaiting
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.ResetWaitingEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.ResetWaitingEvent -= value; }
        }

        private ReportView.VoidDelegate ViewChangedEvent;

        public event ReportView.VoidDelegate ViewChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.ViewChangedEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.ViewChangedEvent -= value; }
        }


        #endregion

        #region Events dispatchers --------------------------------------------------

        /// <summary>
        /// Raises ViewChanged. The ShowDrill and DrillThroughEnabled setters call it.
        /// </summary>
        protected void OnViewChanged()
        {
            if (this.ViewChangedEvent != null)
            {
                this.ViewChangedEvent();
            }
        }

        /// <summary>
        /// Raises StartedWaiting unless SilentWait is set. OnEndedWaiting follows the same rule,
        /// while OnResetWaiting fires regardless, so a silent operation can still reset the waiting
        /// indicator.
        /// </summary>
        protected void OnStartedWaiting()
        {
            if (!SilentWait && this.StartedWaitingEvent != null)
            {
                this.StartedWaitingEvent();
            }
        }

        protected void OnEndedWaiting()
        {
            if (!SilentWait && this.EndedWaitingEvent != null)
            {
                this.EndedWaitingEvent();
            }
        }

        /// <summary>
        /// Raises ResetWaiting. The credential loop in getFullCube calls it, and so does the
        /// content selection handler after an exception.
        /// </summary>
        protected void OnResetWaiting()
        {
            if (this.ResetWaitingEvent != null)
            {
                this.ResetWaitingEvent();
            }
        }

        #endregion
                
        /// <summary>
        /// Suppresses StartedWaiting and EndedWaiting while true.
        /// </summary>
        internal bool SilentWait = false;

        // En el caso de columnas auto, es necesario que primero se llegen todas las columnas
        // ya que se necesita tener la info de las columnas para llegar a los totales. 
        // El flag HasFormalTuples se activa en caso de que los calculos se hayan tomado desde
        // cero, para hacer que se actualizen las anchos de las columnas.
        [DoNotSave]
        public bool HasFormalTuplesManagers
        {
            // True only when both axes currently use the FormalTuplesManager built by Rebuild.
            // Rebuild does that for axes whose Encabezado is Completo; an axis with a
            // PartialTuples manager makes this false.
            get
            {
                bool result = 
                    PivotAxes[0].TuplesManager.Equals(PivotAxes[0].FormalTuplesManager) &&
                    PivotAxes[1].TuplesManager.Equals(PivotAxes[1].FormalTuplesManager);
                return result;
            }
        }

        // Esta variable se utiliza para saltear el recalculo de la estructura de resizing, 
        // ya que en algunos momentos (ej: al volver de alguna expansión) algunos datos 
        // podrían ser innecesarios. 
        public bool IsHidingHeaders = false;

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void RefreshLayout()
        {
        }

        // Internal refresh (refresca grid y gráfico)
        private void internalRefresh(bool WaitForPaint)
        {
            // RemoverMiembro sets IsHidingHeaders after cutting rows or columns out of the grids
            // directly. The next refresh then runs a full Rebuild instead of only reloading
            // content, and Rebuild clears the flag.
            if (IsHidingHeaders)
            {
                Rebuild();
                return;
            }
            OnStartedWaiting();
            try
            {
                // A new RefreshId makes the results of content queries started earlier stale:
                // QueryToContent compares it with the id the query carried and drops the data when
                // they differ.
                RefreshId++;

                this.HasAllData = false;
                // With _refreshed false, the next tuples batch triggers a whole-table refresh in
                // TuplesManager_TuplesReceived instead of an incremental add.
                _refreshed = false;

                // Forgets all loaded and failed ranges, so every cell is requested again when it
                // is next drawn.
                ClearRectangles();

                // f is true when the content grid already has Redraw off because an outer caller
                // such as Rebuild suspended painting. In that case redraw is neither turned off
                // nor back on here, and the caller stays in control.
                bool f = !this.gridContent.Redraw;

                if (!f)
                {
                    this.gridContent.Redraw = false;
                    this.gridRowHeaders.Redraw = false;
                    this.gridColumnHeaders.Redraw = false;
                }

                this.gridContent.Clear();

                // HACK:: 
                // Para el correcto funcionamiento de los grids, es necesario que el grid de 
                // contenido posea la misma cantidad de filas y columnas que los grids de headers
                // HACK 2::
                // se pasa por generación la primera vez para refrescar correctamente los headers

                if (this.gridContent.Cols != this.gridColumnHeaders.Cols) this.gridContent.Cols = this.gridColumnHeaders.Cols;
                if (this.gridContent.Rows != this.gridRowHeaders.Rows) this.gridContent.Rows = this.gridRowHeaders.Rows;

                // Without WaitForPaint the first page is requested right away.
                // GetContentForRender(0, 0) centers a page-size rectangle on the origin and shifts
                // its negative corner to 0, so rows and columns from 0 up to the page sizes are
                // queried.
                if (!WaitForPaint && this.gridContent.Rows > 0 && this.gridContent.Cols > 0) GetContentForRender(0, 0);

                if (!f)
                {
                    this.gridContent.Redraw = true;
                    this.gridRowHeaders.Redraw = true;
                    this.gridColumnHeaders.Redraw = true;
                }

                // Virtual hook, empty here, through which subclasses refresh a chart from the
                // reloaded data.
                RefreshDataInChart();
            }
            finally
            {
                // EndedWaiting is raised even when clearing or requesting content throws, matching
                // the StartedWaiting raised above.
                OnEndedWaiting();
            }
        }

        /// <summary>
        /// Returns true only when the cube's Properties dictionary exists and holds a "TH" entry
        /// equal to true; a missing dictionary or key gives false. Connect uses it to enable
        /// drill-through for a single cube.
        /// </summary>
        private bool CheckDrillThrough(OlapCube cube)
        {
            if(cube.Properties != null &&
               cube.Properties["TH"] != null &&
               (bool) cube.Properties["TH"] == true)
            {
                return true;
            }
            return false;
        }

		/// <summary>
		/// Parses with NumberStyles.Any and the invariant culture, so signs, exponents, the
		/// invariant currency sign, parentheses and ',' group separators are accepted; "1,5" counts
		/// as numeric, while "abc" and "" do not. The result picks the drill-through cell format
		/// and decides whether InsertaCelda stores a number or text.
		/// </summary>
		private bool IsNumeric(string s)
		{
			double d;
			
			if (Double.TryParse(s, System.Globalization.NumberStyles.Any, 
				System.Globalization.NumberFormatInfo.InvariantInfo, out d))
			{
				return true;
			}
			else
			{
				return false;
			}

		}

        #region DrillThrough implementation -----------------------------------------

        /// <summary>
        /// Rebuilds the drill-through grid from the tables returned by the remote drill-through
        /// call. Row 0 holds the column captions of the first table, then the rows of each table
        /// follow in order, each cell formatted as number or text. An empty array only clears the
        /// grid. If the first table has no rows, 20 blank rows are added and the grid is marked
        /// empty. Exceptions reach the caller.
        /// </summary>
        private void gridDrillThroughFill(DataTable[] data)
        {
            try
            {
                this.gridDrillThrough.Clear();

                if (data.Length == 0) return;

                // Insertamos renglón de encabezados
                this.gridDrillThrough.AddRow(0);

                Ixnetra.UI.Controls.Grid.Cell c;

                // The first table defines the columns; later tables are written against the same
                // column indexes.
                for (int co = 0; co < data[0].Columns.Count; co++)
                {
                    this.gridDrillThrough.AddColumn(co);
                    c = new Ixnetra.UI.Controls.Grid.Cell(this.gridDrillThrough, data[0].Columns[co].Caption);
                    this.gridDrillThrough[0, co] = c;
                    
                    c.VisualProperties = gridDrillThrough_CalculateVisualProperties(0,co,false);
                }

                // Si no hay datos, insertamos filas en blanco
                if (data[0].Rows.Count == 0)
                {
                    // Blank rows 1 to 20 give the grid a body under the captions;
                    // _gridDrillIsEmpty keeps SortDrillThroughGrid from sorting them.
                    for (int ro = 1; ro < 21; ro++) this.gridDrillThrough.AddRow(ro);
                    _gridDrillIsEmpty = true;
                    return;
                }

                _gridDrillIsEmpty = false;

                // row keeps counting across tables, so tables of 3 and 2 rows fill grid rows 1-3
                // and 4-5.
                int row = 1;
                for (int n = 0; n < data.Length; n++)
                {
                    // All rows of a table are added in one call at the current position before its
                    // cells are set.
                    if (data[n].Rows.Count > 0)
                        this.gridDrillThrough.AddRow(row, data[n].Rows.Count);

                    for (int i= 0; i<data[n].Rows.Count; i++)
                    {
                        for (int j = 0; j < data[0].Columns.Count; j++)
                        {
                            if (j >= data[n].Columns.Count) break;  //Caso especial mientras estén mal armadas las queries. 

                            c = new Ixnetra.UI.Controls.Grid.Cell(this.gridDrillThrough, data[n].Rows[i][j]);
                            this.gridDrillThrough[row, j] = c;
                            // Numeric text (by IsNumeric) gets the shared numeric format; anything
                            // else gets the top-left aligned string format.
                            c.VisualProperties = c.VisualProperties = gridDrillThrough_CalculateVisualProperties(row, j, IsNumeric(c.ValueText));
                        }
                        row++;
                    }
                }
                // Marks the caption row as the grid's one fixed row. Only reached when data rows
                // were written.
                this.gridDrillThrough.FixedRows = 1;
            }
            catch (Exception e)
            {
                throw (e);
            }
        }

        #endregion

        #region Constructor ---------------------------------------------------------

        /// <summary>
        /// The second character of 1.5 formatted in the current culture is that culture's decimal
        /// separator, '.' under an English culture and ',' under a Spanish one. Tables start
        /// positioned on the left.
        /// </summary>
        public PivotTable() : base()
        {
            double v = 1.5;
            separator = v.ToString()[1];
            TablePosition = LayoutPosition.Left;
        }

        /// <summary>
        /// Conecta la pivot al/los cubo/s, carga la estructura del pivot
        /// </summary>
        public bool Connect(bool CredentialInteractive)
        {
            // One-time setup, in the order the calls need. InitializeStructs creates the header
            // grids and Navigation before InitializeEvents subscribes to those grids, and
            // InitializeConstantProperties then builds the drill formats from the axis header
            // format the first call prepared.
            if (!this.bInitialized)
            {
                this.InitializeStructs();
                this.InitializeEvents();
                this.InitializeConstantProperties();

                bInitialized = true;
                Application.DoEvents();
            }

            // The Invoker needs a window handle before TuplesManager_TuplesReceived calls DoInvoke
            // on it.
            if (!Invoker.IsHandleCreated) Invoker.CreateControl();

            // The first cube is the base of the merge. A null result (credential prompt cancelled)
            // makes Connect return false before Cube or the selections change.
            FullCube fc = getFullCube((OlapCube)OlapCube[0], CredentialInteractive);
            if (fc == null) return false;

            // 1. Inicializaciones obligatorias al FullCube 

            // Configuración de los bits de MergeMask
            int bitCounter = 1;

            // Drill-through is only considered with exactly one cube. With several cubes it is
            // disabled, content selection is turned off and an open drill view is closed.
            bool thEnabled = false;
            if (OlapCubeCount == 1)
            {
                thEnabled = CheckDrillThrough((OlapCube)OlapCube[0]);
            }

            this.DrillThroughEnabled = thEnabled;
            this.gridContent.AllowSelect = thEnabled;
            if (!thEnabled && OlapCubeCount > 1 && ShowDrill)
                ShowDrill = false;

            // Each further cube is loaded and merged into the first with its own bit. bitCounter
            // starts at 1 for the first cube and doubles before each merge, so the second cube
            // gets 2, the third 4 and the fourth 8. AddMemberToRootNodeDimensionArrayWithMask and
            // GetCurrentMask read the same bit positions to route members to the query of their
            // cube.
            for (int nC = 1; nC < this.OlapCubeCount; nC++)
            {
                FullCube fc2 = getFullCube((OlapCube)OlapCube[nC], CredentialInteractive);
                // If a later cube is cancelled the connection is abandoned: the partly merged
                // first cube is discarded and Cube keeps its previous value.
                if (fc2 == null) return false;

                bitCounter <<= 1;
                // Fusión del cubo
                FullCubeMerger.FullCubeMerge(fc, fc2, bitCounter);
            }

            // Cube must be set before RecoverOldCalculatedMembers, which rebinds functions and
            // adds members against this.Cube. The replayed actions receive fc directly.
            Cube = fc;
            // RebindAllDimensions, ¡OJO! antes, para que no se regenere la selección de las dimensiones a la original
            ReApplyFullCubeActions(fc);

            // Rebinding drops selections whose dimension no longer binds to the new cube. Saved
            // calculated members are then recreated in the remaining selections, and any cube
            // dimension held by no list is finally added to the filters.
            RebindAllDimensions();
            RecoverOldCalculatedMembers();
            CheckAllDimensionAreInAxes();

            // Creamos PivotAxes
            this.PivotAxes[0].HideMissing = this.HideMissing[0];
            this.PivotAxes[0].HideZero = this.HideZero[0];
            this.PivotAxes[1].HideMissing = this.HideMissing[1];
            this.PivotAxes[1].HideZero = this.HideZero[1];
            this.PivotAxes[1].SortTuple = this.SortTuple[1];
            this.PivotAxes[0].SortTuple = this.SortTuple[0];
            this.PivotAxes[1].SortOrder = this.SortOrder[1];
            this.PivotAxes[0].SortOrder = this.SortOrder[0];
            // Persisted size maps, when present, replace the empty dictionaries InitializeStructs
            // gave the Resizers.
            if (this.PositionSizes[1] != null)
                this.PivotAxes[1].Resizer.PositionSizes = this.PositionSizes[1];
            if (this.DimensionLevelSizes[1] != null)
                this.PivotAxes[1].Resizer.DimensionLevelSizes = this.DimensionLevelSizes[1];
            if (this.PositionSizes[0] != null)
                this.PivotAxes[0].Resizer.PositionSizes = this.PositionSizes[0];
            if (this.DimensionLevelSizes[0] != null)
                this.PivotAxes[0].Resizer.DimensionLevelSizes = this.DimensionLevelSizes[0];
            this.PivotAxes[0].OppositeAxe = this.PivotAxes[1];
            this.PivotAxes[1].OppositeAxe = this.PivotAxes[0];
            this.PivotAxes[1].Ranking = this.Ranking[1];
            this.PivotAxes[0].Ranking = this.Ranking[0];
            // Stores the Resizers' dictionaries back, so after the first connect the persisted
            // arrays and the Resizers share the same objects and later resizes are saved without
            // copying.
            this.PositionSizes[0] = this.Axes[0].Resizer.PositionSizes;
            this.DimensionLevelSizes[0] = this.Axes[0].Resizer.DimensionLevelSizes;
            this.PositionSizes[1] = this.Axes[1].Resizer.PositionSizes;
            this.DimensionLevelSizes[1] = this.Axes[1].Resizer.DimensionLevelSizes;

            // Refrescamos si hay alguna dimensión en alguno de los dos ejes, en caso contrario
            // no tiene sentido hacerlo
            if (this.RowDimensionSelections.Count + this.ColumnDimensionSelections.Count > 0)
                Rebuild();

            return true;
        }

        #endregion        
        
        /// <summary>
        /// Recreates each saved calculated member. Its function is rebound to the new Cube, then
        /// AddCalculatedMember adds it to its dimension's selection under its old name with a newly
        /// generated id, records a NewCalculated action and rebuilds. The list is cleared
        /// afterwards, so each saved member is recreated once.
        /// </summary>
        private void RecoverOldCalculatedMembers()
        {
            foreach (MemberRef item in SavedCalculatedMembers)
            {
                Ixnetra.News.Editor.FullCubeActions.NewCalculated.RebindFunction(
                    ((CalculatedMember)item.Member).RootFunction
                    , Cube);
                AddCalculatedMember(GetDimensionSelectionByName(item.Dimension)
                    , ((CalculatedMember)item.Member).RootFunction, item.Member.Name, null);
            }
            SavedCalculatedMembers.Clear();
        }

        /// <summary>
        /// Replays the recorded cube actions on the cube in list order. An action that throws is
        /// skipped and the rest still run.
        /// </summary>
        private void ReApplyFullCubeActions(FullCube res)
        {
            for (int nActions = 0; nActions < this.FullCubeActionsList.Count; nActions++)
                try
                {
                    ((Ixnetra.News.Editor.FullCubeActions.FullCubeAction)this.FullCubeActionsList[nActions]).Go(res);
                }
                catch
                {
                    // exception silenciada 
                } 
        }

        // Rebindeo en dimension selections
        private void RebindAllDimensions()
        {
            // Rebinds the filter, row and column selections to Cube and removes any selection
            // whose Rebind returns false. Each list is walked from the end, so RemoveAt cannot
            // shift an item still waiting to be visited.
            DimensionSelection ds;
            foreach (ArrayList a in 
                new ArrayList[] 
                {
                     this.FilterDimensionSelections
                    ,this.RowDimensionSelections
                    ,this.ColumnDimensionSelections
                })
            {
                for (int n = a.Count - 1; n >= 0; n--)
                {
                    ds = (DimensionSelection) a[n];
                    if (!ds.Rebind(Cube))
                        a.RemoveAt(n);
                }
            }
        }

        // Chequea que todas las dimensiones estén en alguno de los 3 ejes. En caso contrario, las agrega como 
        // filtro.
        private void CheckAllDimensionAreInAxes()
        {
            // Each cube dimension that no selection in the three lists refers to (compared by
            // reference) gets a new selection on the filters with its default member selected,
            // without a rebuild.
            foreach (Ixnetra.News.Olap.Helper.Dimension d in _cube.Dimensions)
            {
                bool bExists = false;
                foreach (ArrayList a in
                    new ArrayList[] 
                    {
                         this.FilterDimensionSelections
                        ,this.RowDimensionSelections
                        ,this.ColumnDimensionSelections
                    })
                {
                    foreach (DimensionSelection ds in a)
                    {
                        if (ds.Dimension == d)
                        {
                            bExists = true;
                            break;
                        }
                    }
                    if (bExists) break;
                }
                if (!bExists)
                {
                    DimensionSelection ds = new DimensionSelection();
                    ds.SetDimension(d);
                    AddDimensionToFilters(ds, false);
                }
            }
        }


        /// <summary>
        /// Establece las dimensiones seleccionadas por defecto
        /// </summary>
        public void DefaultPivotInitialization() 
        {
            // Lays out a default table. The three lists are cleared and every cube dimension goes
            // to the filters. Then the first Time dimension moves to columns and the first
            // Accounts dimension to rows. An axis still empty is filled by name (time-like names
            // for columns, measure-like ones for rows) or else with the first remaining filter,
            // and the table is rebuilt.
            this.RowDimensionSelections.Clear();
            this.ColumnDimensionSelections.Clear();
            this.FilterDimensionSelections.Clear();

            // Si la variable cube es nula, se sale inmediatamente
            if (this._cube == null) return;

            // Colocamos todas las dimensiones en filter
            DimensionSelection ds;
            foreach (Ixnetra.News.Olap.Helper.Dimension d in _cube.Dimensions)
            {
                ds = new DimensionSelection();
                ds.SetDimension(d);
                AddDimensionToFilters(ds, false);
            }
            int n;
            DimensionSelection ds2;

            {
                #region El procedimiento “Default()” hace para acomodar la tabla:

                // FILAS (solo si el cubo es para mostrar la tabla):
                // -La Primer Dimensión Tipo Measures se muestra como Filas.
                // -Si no existe, ponemos la Primer Dimensión Plana (Tipo Standard) en Filas.
                // -Si todavía no existe, mostramos la Primer Dimensión que haya en Filters en Filas.

                // COLUMNAS (solo si el cubo es para mostrar la tabla):
                // -La Primer Dimensión Tipo Time se muestra como Columnas.
                // -Si no existe, mostramos la Primer Dimensión que haya en Filters en Columnas.
                #endregion

                #region Algoritmo Inicialización TablaDinamica (Default)
                /*
                DefaultPivotInitialization
                {
                    Nos paramos en la primer Dimensión de Filtro
                
                    Mientras esa Dimensión (la que estoy mirando) no sea la última Dimensión de Filtros
                    {
                        Si me encuentro con la primer Dimensión Tipo Time y el Eje de Columnas está vacío
                        {
                            La muevo a Columnas y me paro en la siguiente Dimensión de Filtro
                        }
                        Si me encuentro con la primer Dimensión Tipo Measures y el Eje de Filas está vacío
                        {
                            La muevo a Filas y me paro en la siguiente Dimensión de Filtro
                        }

                        Si me encuentro con la siguiente Dimensión de Filtro
                        {
                            Me paro en ella.
                        }
                    }

                    Si los Ejes de Fila y de Columna siguen vacíos
                    {
                        Mirando en el pasado, busco la primera Dimensión que se llame: Tiempo, Time, Fecha

                        Si la encuentro
                        {
                            La muevo a Columnas.
                        }
                        Sino
                        {
                            Tomo la primer Dimensión de las vigentes y la muevo a Columnas
                        }

                        Ahora buscamos en Filters:
                        Busco la primer Dimensión que se llame: Medidas, Measures, Accounts

                        Si la encuentro
                        {
                            La muevo a Filas.
                        }
                        Sino
                        {
                            Tomo la primer Dimension de las vigentes y la muevo a Filas
                        }
                    }
                }
                */        
                #endregion

                #region Código
                
                // Ponemos en Columnas el Tiempo
                for (n = 0; n < this.FilterDimensionSelections.Count; n++)
                {
                    ds = (DimensionSelection)this.FilterDimensionSelections[n];

                    int DType = (int)ds.Dimension.DimensionType;

                    switch (DType)
                    {
                        case (int) Ixnetra.News.Olap.Helper.DimensionTypeEnum.Time:
                            if (this.ColumnDimensionSelections.Count == 0)
                            {
                                AddDimensionToColumns(ds, false);
                            }
                            // AddDimensionToColumns removes the selection from the filter list,
                            // which shifts the next item into index n; stepping n back lets the
                            // loop's n++ land on it. With filters [Time, Accounts, Geo], Time
                            // moves, n becomes -1, and the next pass reads Accounts at index 0. A
                            // second Time dimension stays in the filters and is passed over
                            // normally.
                            if (!this.FilterDimensionSelections.Contains(ds)) n--;
                            break;

                        case (int) Ixnetra.News.Olap.Helper.DimensionTypeEnum.Accounts:
                            if (this.RowDimensionSelections.Count == 0)
                            {
                                AddDimensionToRows(ds, false);
                            }
                            if (!this.FilterDimensionSelections.Contains(ds)) n--;
                            break;
                    }

                    // Si ya están las dos dimensiones pertinentes armadas
                    if(this.ColumnDimensionSelections.Count != 0 &&
                        this.RowDimensionSelections.Count != 0)
                    {
                        // Stops scanning once both axes have a dimension.
                        break;
                    }
                }

                // Si todavía no hay Columnas o todavia no hay filas seleccionadas
                // Qué hace el código: Busca primero en las filas una fila de nombre especial, y si no la encuentra
                // mete la primera dimensión seleccionada como fila. 
                if (this.ColumnDimensionSelections.Count == 0 && this.FilterDimensionSelections.Count>0)
                {

                    DimensionSelection dsColumna = null;

                    // Names are tried in this order, each against every filter before the next, as
                    // case-insensitive substrings. With filters "Fecha Alta" and "Time", "time" is
                    // tried before "fecha", so Time goes to columns; "Timeline" would also match
                    // "time".
                    foreach (string nombre in new string[]{"tiempo", "time", "anio", "year", "año", "month", "mes", "fecha"})
                    {
                        for (n = 0; n < this.FilterDimensionSelections.Count; n++)
                        {
                            ds2 = (DimensionSelection)this.FilterDimensionSelections[n];
                            if(ds2.Dimension.Name.ToLower().IndexOf(nombre)>-1)
                            {
                                dsColumna = ds2;
                                break;
                            }
                        }
                        if (dsColumna != null) break;
                    }

                    // When no name matched, the first remaining filter goes to columns.
                    if (dsColumna == null && this.FilterDimensionSelections.Count>0)
                        dsColumna = (DimensionSelection)this.FilterDimensionSelections[0];
       
                    if(dsColumna!=null) AddDimensionToColumns(dsColumna, false);
                }

                if (this.RowDimensionSelections.Count == 0 && this.FilterDimensionSelections.Count>0)
                {
                    DimensionSelection dsFila = null;

                    // Same search for rows with measure-like names. The column step may already
                    // have taken a filter, so the row fallback takes whatever is first at this
                    // point.
                    foreach (string nombre in new string[] { "measure", "medidas", "account"})
                    {
                        for (n = 0; n < this.FilterDimensionSelections.Count; n++)
                        {
                            ds2 = (DimensionSelection)this.FilterDimensionSelections[n];
                            if(ds2.Dimension.Name.ToLower().IndexOf(nombre)>-1)
                            {
                                dsFila = ds2;
                                break;
                            }
                        }
                        if (dsFila != null) break;
                    }

                    if (dsFila == null && this.FilterDimensionSelections.Count>0) 
                        dsFila = (DimensionSelection)this.FilterDimensionSelections[0];

                    if (dsFila != null) AddDimensionToRows(dsFila, false);
                }

                #endregion

                // Rebuild runs even when no dimension was placed, for example for a cube without
                // dimensions.
                Rebuild();

            }
        }

        #region Inicializaciones varias ---------------------------------------------

        /// <summary>
        /// Inicializa los arreglos y las arreglos-compuestos que posee la PivotTable
        /// antes de comenzar a utilizarlos.
        /// </summary>
        protected virtual void InitializeStructs()
        {
            // Navigation must exist before any AddDimensionTo* call, because those calls reset it.
            this.Navigation = new Navigation(this);

            // COLUMNAS
            this.Axes[A_COLUMNS].Direction = FillDirection.COLUMNS;
            this.Axes[A_COLUMNS].gridHeader = new Ixnetra.UI.Controls.Grid.GridContent();
            // The axis keeps a reference to the ColumnDimensionSelections list itself, so every
            // later add, remove or in-place replacement on that list is seen by the axis. The rows
            // below work the same way.
            this.Axes[A_COLUMNS].DimensionSelections = this.ColumnDimensionSelections;
            // Each Resizer starts with an empty position map that Connect may replace with a
            // persisted one. Its SizesChanged event re-applies all sizes to the grids.
            this.Axes[A_COLUMNS].Resizer = new Resizer(this.Axes[0]);
            this.Axes[A_COLUMNS].Resizer.PositionSizes = new ListDictionary();
            this.Axes[A_COLUMNS].Resizer.SizesChanged += 
                new EventHandler(this.Resizer_SizesChanged);
            // An initialized persisted header format is pushed into the axis. Otherwise the axis
            // default is stored so that it gets persisted.
            if (this.DefaultHeaderFormats[A_COLUMNS] == null ||
                !this.DefaultHeaderFormats[A_COLUMNS].Format.IsInitialized)
                this.DefaultHeaderFormats[A_COLUMNS] = this.Axes[A_COLUMNS].DefaultHeaderFormat;
            else
                this.Axes[A_COLUMNS].DefaultHeaderFormat = this.DefaultHeaderFormats[A_COLUMNS];


            // FILAS
            this.Axes[A_ROWS].Direction = FillDirection.ROWS;
            this.Axes[A_ROWS].gridHeader = new Ixnetra.UI.Controls.Grid.GridContent();
            this.Axes[A_ROWS].DimensionSelections = this.RowDimensionSelections;
            this.Axes[A_ROWS].Resizer = new Resizer(this.Axes[1]);
            this.Axes[A_ROWS].Resizer.PositionSizes = new ListDictionary();
            this.Axes[A_ROWS].Resizer.SizesChanged +=
                new EventHandler(this.Resizer_SizesChanged);
            if (this.DefaultHeaderFormats[A_ROWS] == null ||
                !this.DefaultHeaderFormats[A_ROWS].Format.IsInitialized)
                this.DefaultHeaderFormats[A_ROWS] = this.Axes[A_ROWS].DefaultHeaderFormat;
            else
                this.Axes[A_ROWS].DefaultHeaderFormat = this.DefaultHeaderFormats[A_ROWS];

            // Recreates the default cell format if none was loaded or it was never initialized.
            if (this.DefaultCellFormat == null ||
                !this.DefaultCellFormat.Format.IsInitialized)
                this.DefaultCellFormat = FormatDefaults.GenerateCellDefault();
        }

        /// <summary>
        /// Inicializa los eventos que posee la PivotTable antes de utilizarla
        /// </summary>
        private void InitializeEvents()
        {
            // eventos internos
            Notify += 
                new BaseElement.NotifyDelegate(this.PivotTable_Notify);

            // eventos para selección exclusiva sobre los grids
            this.gridRowHeaders.SelectionChange +=
                new System.EventHandler(this.gridRowHeaders_SelectionChange);
            // Header and content selections are kept exclusive: a selection in one grid clears the
            // other grids in these handlers.
            this.gridColumnHeaders.SelectionChange +=
                new System.EventHandler(this.gridColumnHeaders_SelectionChange);

            // The content handler also drives drill-through for the selected cell.
            this.gridContent.SelectionChange +=
                new System.EventHandler(this.gridContent_SelectionChange);
        }

        /// <summary>
        /// Inicializa las propiedades constantes que no cambian 
        /// en el transcurso normal de las operaciones.
        /// </summary>
        private void InitializeConstantProperties()
        {
            // Columnas
            this.gridColumnHeaders.HyperLinkCells = true;
            this.gridColumnHeaders.AllowXResize = true;
            this.gridColumnHeaders.AllowYResize = true;

            // Filas
            this.gridRowHeaders.HyperLinkCells = true;
            this.gridRowHeaders.AllowXResize = true;
            this.gridRowHeaders.AllowYResize = true;

            // Campo
            this.gridContent.AllowSelect = false;

            // Primary Orientation
            this.gridRowHeaders.PrimaryOrientation =
                System.Windows.Forms.Orientation.Horizontal;
            // CheckAxisForEmptyGrids reads these orientations to lay out placeholder headers: the
            // horizontal row headers get one row with a cell per dimension, and the vertical
            // column headers get one row per dimension.
            this.gridColumnHeaders.PrimaryOrientation =
                System.Windows.Forms.Orientation.Vertical;

            // DrillThroughGrid
            this.gridDrillThrough.AllowSelect = false;

            // Drill-through formats are built once here: captions from the column axis header
            // format, numbers from the default cell format, and text from the same format aligned
            // top-left.
            DrillHeaderFormat = new Ixnetra.UI.Controls.Grid.CellVisualProperties();
            DrillHeaderFormat.Format = this.PivotAxes[0].DefaultHeaderFormat.Format.Clone();

            DrillNumericFormat = new Ixnetra.UI.Controls.Grid.CellVisualProperties();
            DrillNumericFormat.Format = this.DefaultCellFormat.Format.Clone();

            DrillStringFormat = new Ixnetra.UI.Controls.Grid.CellVisualProperties();
            DrillStringFormat.Format = this.DefaultCellFormat.Format.Clone();
            DrillStringFormat.Format.Alignment = System.Drawing.ContentAlignment.TopLeft;

            this.Invoker.Table = this;
            if (!this.Invoker.IsHandleCreated)
                this.Invoker.CreateControl();
        }

        #endregion

        #region Rebuild -------------------------------------------------------------

        /// <summary>
        /// Export entry point. When the data is marked complete it returns at once; otherwise it
        /// refreshes synchronously and requests the first content page.
        /// </summary>
        public override void RefreshForExport()
        {

            try
            {
                if (HasAllData)
                {
                    return; //Si ya se trajeron todos los datos, no los traigo de nuevo. 
                }

                this.internalRefresh(false);
            }
            catch
            {
                throw;
            }

        }

        // Refresca la TablaDinamica. Requiere que todos los elementos estén inicializados.
        public void Refresh(bool WaitForPaint)
        {
            this.internalRefresh(WaitForPaint);
        }

        // Refresca la TablaDinamica. Requiere que todos los elementos estén inicializados.
        public void Refresh()
        {
            this.internalRefresh(false);
        }

        #endregion
        

        #region Rebuild (ordenamiento, plantillas, etc) -----------------------------

        public delegate void RebuildDelegate(object sender, EventArgs e);

        public event RebuildDelegate RebuildEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.RebuildEventInternal += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.RebuildEventInternal -= value; }
        }

        public event RebuildDelegate RebuildCompletedEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.RebuildCompletedEventInternal += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.RebuildCompletedEventInternal -= value; }
        }

        private RebuildDelegate RebuildEventInternal;
        private RebuildDelegate RebuildCompletedEventInternal;

        /// <summary>
        /// Raised at the start of each Rebuild, after the content grid is cleared and before the
        /// header grids are.
        /// </summary>
        public void OnRebuild()
        {
            if (this.RebuildEventInternal != null)
                this.RebuildEventInternal(this, new EventArgs());
        }

        /// <summary>
        /// Raised when a rebuild finishes or a header or content query is cancelled. Afterwards,
        /// any axis whose header grid came out empty gets placeholder headers naming its
        /// dimensions.
        /// </summary>
        public void OnRebuildCompleted()
        {
            if (this.RebuildCompletedEventInternal != null)
                this.RebuildCompletedEventInternal(this, new EventArgs());
            CheckAxisesForEmptyGrids();
        }

        private void CheckAxisesForEmptyGrids()
        {
            CheckAxisForEmptyGrids(1, this.gridRowHeaders, RowDimensionSelections);
            CheckAxisForEmptyGrids(0, this.gridColumnHeaders, ColumnDimensionSelections);
        }

        /// <summary>
        /// Fills an empty header grid with one "[Dimension]" cell per selection, tagged with the
        /// selection and drawn with the axis default header format. With Product and Region on
        /// rows, the row header grid gets a single row [Product] [Region]; the vertical column
        /// headers would get the same two as two rows. A grid with at least one row and one column
        /// is left as it is.
        /// </summary>
        private void CheckAxisForEmptyGrids(int axe, Ixnetra.UI.Controls.Grid.GridContent grid, ArrayList dimensionSelections)
        {
            if((grid.Rows==0 || grid.Cols==0)) 
            {
                // Hay que mostrar por lo menos las dimensiones correspondientes                
                Ixnetra.UI.Controls.Grid.Cell[] arrayHeaders
                    = new Ixnetra.UI.Controls.Grid.Cell[dimensionSelections.Count];

                for(int i=0;i<dimensionSelections.Count;++i)
                {
                    arrayHeaders[i]
                        = new Ixnetra.UI.Controls.Grid.Cell(grid, "[" 
                        + ((DimensionSelection)dimensionSelections[i]).Dimension.Name + "]");
                    arrayHeaders[i].Tag = dimensionSelections[i];

                    arrayHeaders[i].VisualProperties = this.DefaultHeaderFormats[axe];
                }

                grid.Clear();

                if(grid.PrimaryOrientation==System.Windows.Forms.Orientation.Horizontal)
                {                    
                    grid.AddRow(0, arrayHeaders);
                }
                else
                {
                    for(int i=0;i<dimensionSelections.Count;++i)
                    {
                        grid.AddRow(i, arrayHeaders[i]);
                    }
                }
            }
        }

        /// <summary>
        /// Recomputes the table layout. For each axis it rebuilds positions and formal tuples,
        /// creates totals members, picks a complete or partial tuple manager and sizes the header
        /// grid. Content is then filled inline or on the pool thread. Painting is suspended
        /// meanwhile, and the content scroll position is restored at the end.
        /// </summary>
        public virtual void Rebuild()
        {
            // A new RebuildId makes FillTableHeaders calls still running for an earlier rebuild
            // throw ThreadCancelException instead of loading old headers.
            this.RebuildId++;

            this.gridContent.Redraw = false;
            this.gridRowHeaders.Redraw = false;
            this.gridColumnHeaders.Redraw = false;

            // Saved so the view scrolls back to the same place once the rebuilt grids are drawn;
            // PreScrollValue is emptied meanwhile.
            System.Drawing.Point oldScrollPosition = System.Drawing.Point.Empty;

            if(this.gridContent.ActiveGridView!=null)
            {
                this.gridContent.ActiveGridView.PreScrollValue 
                    = System.Drawing.Point.Empty;
                oldScrollPosition 
                    = this.gridContent.ActiveGridView.CustomScrollPosition;
            }


            this.gridContent.Clear();

            // IsGettingHeaders stays true until the header fill finishes or progress reports
            // completion.
            this.IsGettingHeaders = true;
            OnRebuild();
            // A full Rebuild is what RemoverMiembro asked for with this flag, so the flag is
            // cleared.
            this.IsHidingHeaders = false;

            // Añadir sumarizaciones en cada SelectionDimension de cada eje
            foreach (int n in new int[] { A_COLUMNS, A_ROWS })
            {
                // For each axis the resizer is backed up, old headers are cleared, each
                // selection's positions are recomputed, and a fresh CalculatedTuples is built from
                // them. Sort tuples are checked against this formal manager below.
                Axes[n].Resizer.SaveBackUp();
                Axes[n].gridHeader.Clear();
                foreach (DimensionSelection ds in Axes[n].DimensionSelections)
                {
                    ds.RebuildPositions();
                }
                Axes[n].FormalTuplesManager = new CalculatedTuples(Axes[n]);
            }

            // Totals are built from the innermost dimension outwards. The innermost total sums
            // that dimension's selected members; each outer total is a Bound over the sum of its
            // own members and the next inner total. With Year and Product on an axis, Product's
            // total is Sum(products) and Year's is Bound(Sum(years), Product total).
            foreach (PivotAxe a in this.Axes)
            {
                if (a.ShowTotals)
                {                    
                    CalculatedMember lastTotal = null;
                    string lastDimensionName = null;

                    for (int i = a.DimensionSelections.Count - 1; i >= 0; i--)
                    {
                        Sum s=new Sum();
                        DimensionSelection ds = (DimensionSelection)a.DimensionSelections[i];

                        foreach (DimensionSelectionItem dsi in ds)
                        {
                            s.AddArgument(new MemberRef(dsi.Member, ds.Dimension.Name));
                        }

                        CalculatedMember cm = new CalculatedMember();
                        // The id is the encoded form of "[<dimension>].[Total]" followed by a tab,
                        // so totals of different dimensions get different ids.
                        cm.ID = Ixnetra.News.Olap.Helper.TextEncoding.Encode("[" + 
                            ds.Dimension.Name + "].[Total]\t");
                        cm.IsTotal = true;
                        if(lastTotal==null)
                        {
                            cm.RootFunction = s;
                        }
                        else
                        {
                            Bound b=new Bound();
                            b.AddArgument(s);
                            b.AddArgument(new MemberRef(lastTotal, lastDimensionName));
                            cm.RootFunction = b;
                        }

                        ds.TotalsMember = cm;
                        lastTotal = cm;
                        lastDimensionName = ds.Dimension.Name;
                    }
                }
                else
                {
                    // Without totals, each selection on the axis drops any totals member left from
                    // an earlier rebuild.
                    for(int i=a.DimensionSelections.Count-1;i>=0;--i)
                    {
                        DimensionSelection ds 
                            = (DimensionSelection)a.DimensionSelections[i];
                        ds.TotalsMember=null;
                    }
                }
            }

            // TupleAxe maps each axis to the opposite one: a columns sort tuple is looked up among
            // the rows' tuples, and a rows sort tuple among the columns' tuples.
            int[] AxeOrder = new int[] { A_COLUMNS, A_ROWS };
            int[] TupleAxe = new int[] { A_ROWS, A_COLUMNS };

            // Crear objetos de tuplesMember
            foreach (int n in AxeOrder)
            {
                if (Axes[n].SortTuple != null)
                {
                    // A sort tuple that is no longer among the rebuilt opposite axis's tuples is
                    // dropped, so the axis stops being sorted instead of pointing to a position
                    // that no longer exists.
                    if (Axes[TupleAxe[n]].FormalTuplesManager.GetTuplePosition(Axes[n].SortTuple) == -1)
                    {
                        Axes[n].SortTuple = null;
                    }
                }

                // Unsubscribes from the manager about to be replaced so batches it still delivers
                // no longer reach this table; TuplesManager_TuplesReceived also ignores managers
                // that are not current.
                if(PivotAxes[n].TuplesManager!=null)
                {
                    this.PivotAxes[n].TuplesManager.TuplesReceived-=
                        new TuplesManagerBase.TuplesReceivedEventHandler(this.TuplesManager_TuplesReceived);
                }

                int TuplesCount = 0;

                // No se convierte en un manager parcial
                if  (Axes[n].Encabezado == EncabezadoEnum.Completo)
                {
                    // Complete headers use the formal manager, whose tuple count is known at once.
                    this.PivotAxes[n].TuplesManager = this.PivotAxes[n].FormalTuplesManager;
                    TuplesCount = this.PivotAxes[n].TuplesManager.GetTupleCount();
                }
                else //es Parcial o Seriado. En cualquiera de los dos casos es Partial
                {
                    // Partial or serial headers get a PartialTuples manager that starts empty and
                    // reports tuples through TuplesReceived. It also receives the axis ranking for
                    // top or bottom N.
                    this.PivotAxes[n].TuplesManager = new PartialTuples(this.PivotAxes[n]);
                    this.PivotAxes[n].TuplesManager.TuplesReceived +=
                        new TuplesManagerBase.TuplesReceivedEventHandler(this.TuplesManager_TuplesReceived);
                    TuplesCount = 0;
                    ((PartialTuples)this.PivotAxes[n].TuplesManager).Ranking = 
                            PivotAxes[n].Ranking;
                }

                // One formatting slot per known tuple. For partial axes this starts at zero, and
                // TuplesReceived resizes it as tuples arrive.
                this.PivotAxes[n].CellFormatByPosition = 
                    new Ixnetra.UI.Controls.Grid.VirtualCellVisualPropertiesArray(TuplesCount);


                int rows, cols;

                // Column headers are stored transposed, with tuples running across and levels
                // running down. Twelve months on two levels give a column header grid of 2 rows by
                // 12 columns; fifty row tuples on three levels give 50 rows by 3 columns.
                if (n == A_COLUMNS) //Columnas se envían trasnpuestas
                {
                    cols = PivotAxes[n].TuplesManager.GetTupleCount();
                    rows = PivotAxes[n].TuplesManager.GetTupleLevels();
                }
                else
                {
                    cols = PivotAxes[n].TuplesManager.GetTupleLevels();
                    rows = PivotAxes[n].TuplesManager.GetTupleCount();
                }

                this.Axes[n].gridHeader.Redim(rows, cols);
            }

            // If any axis is partial, headers come from queries: both axes hand their sort order
            // to their managers, and a new PivotTableRunningQueries is created with the current
            // ids.
            if (this.PivotAxes[0].TuplesManager is PartialTuples
                || this.PivotAxes[1].TuplesManager is PartialTuples)
            {
                this.PivotAxes[0].SetOrderToTuplesManager();
                this.PivotAxes[1].SetOrderToTuplesManager();

                this.qPivotTableRunningQueries = new PivotTableRunningQueries(this, this.ConsultaId, this.RefreshId, this.RebuildId);

                // Asynchronous branch: the header fill runs on a new pool thread and this method
                // returns without waiting for it. With _refreshed false, the first tuples batch
                // refreshes the whole table. When an axis has no dimension, the completion event
                // is raised right here.
                if (Features.Current.ContainsKey(FeaturesEnum.AsyncPivot) && !IsExportPivot)
                {
                    System.Threading.ThreadStart promedio = new System.Threading.ThreadStart(this.qPivotTableRunningQueries.FillTableContent);
                    _threadPool.InitializeNewThread(promedio);
                    _threadPool.CurrentThread.Start();
                    _refreshed = false;
                    if (ColumnDimensionSelections.Count == 0 || RowDimensionSelections.Count == 0) OnRebuildCompleted();
                }
                else
                {
                    // Synchronous branch: headers and content are filled inline with the scroll
                    // position restored first, then completion is raised and the table refreshed.
                    this.IsGettingHeaders = false;

                    if (this.gridContent.ActiveGridView != null)
                    {
                        this.gridContent.ActiveGridView.PreScrollValue = oldScrollPosition;
                    }

                    this.qPivotTableRunningQueries.FillTableContent();
                    OnRebuildCompleted();
                    this.Refresh();
                }
            }
            else
            {
                // Agregado para que se refresque el chart en caso de drillingtrough
                this.Refresh();
                OnRebuildCompleted(); 
            }

            // Sizes are applied on every branch, even while an asynchronous fill is still running.
            ApplySizesToGrid();

            // Painting resumes and the saved scroll position is put back.
            this.gridContent.Redraw = true;
            this.gridRowHeaders.Redraw = true;
            this.gridColumnHeaders.Redraw = true;

            if (this.gridContent.ActiveGridView != null)
            {
                this.gridContent.ActiveGridView.PreScrollValue = oldScrollPosition;
            }
        }

        /// <summary>
        /// Returns the axis opposite to the one whose formal tuples contain the tuple: a row tuple
        /// gives the column axis, a column tuple gives the row axis, and an unknown tuple gives
        /// null. Rows are checked first.
        /// </summary>
        public PivotAxe GetOppositeAxeByTuple(string[] tuple)
        {
            if (this.Axes[1].FormalTuplesManager.GetTuplePosition(tuple) != -1)
                return this.Axes[0];
            else if (this.Axes[0].FormalTuplesManager.GetTuplePosition(tuple) != -1)
                return this.Axes[1];
            return null;
        }

        #endregion

        #region Resizing methods ----------------------------------------------------

        // Resetea todos los tamaños del grid especificado.
        private void ResetSizes(PivotAxe Axe)
        {
            foreach(int n in Axe.Resizer.ModifiedLevels)
            {
                if (Axe.Direction == FillDirection.ROWS)
                    Axe.gridHeader.SetColWidth(n, Axe.Resizer.DEFAULT_WIDTH);
                else
                    Axe.gridHeader.SetRowHeight(n, Axe.Resizer.DEFAULT_HEIGHT);
            }
            foreach (int n in Axe.Resizer.ModifiedPositions)
            {
                if (Axe.Direction == FillDirection.COLUMNS)
                {
                    Axe.gridHeader.SetColWidth(n, Axe.Resizer.DEFAULT_WIDTH);
                    this.gridContent.SetColWidth(n, Axe.Resizer.DEFAULT_WIDTH);
                }
                else
                {
                    Axe.gridHeader.SetRowHeight(n, Axe.Resizer.DEFAULT_HEIGHT);
                    this.gridContent.SetRowHeight(n, Axe.Resizer.DEFAULT_HEIGHT);
                }
            }
        }


        /// <summary>
        /// Applies stored sizes to the row axis first, then to the column axis.
        /// </summary>
        public void ApplySizesToGrid()
        {
            ApplySizesToGrid(this.PivotAxes[1]);
            ApplySizesToGrid(this.PivotAxes[0]);
        }

        /// <summary>
        /// With the Layout feature, sizes changed earlier are reset to defaults and forgotten, then
        /// the stored sizes are applied again and recorded as modified. Without the feature,
        /// headers and content are autosized first. Stored level and position sizes then overwrite
        /// the computed ones.
        /// </summary>
        public void ApplySizesToGrid(PivotAxe Axe)
        {
            #region changed size of cells in pivot table
            if (Features.Current.ContainsKey(FeaturesEnum.Layout))
            {
                ResetSizes(Axe);

                Axe.Resizer.ModifiedLevels.Clear();
                Axe.Resizer.ModifiedPositions.Clear();
            }
            else
            {
                Axe.gridHeader.AutoSizeAll(Axe.Resizer.DEFAULT_HEIGHT,
                    Axe.Resizer.DEFAULT_WIDTH);

                if (Axe.Direction == FillDirection.COLUMNS)
                {
                    this.gridContent.AutoSizeColumns(Axe.Resizer.DEFAULT_WIDTH);
                    // A column takes the wider of its header and its values in both grids, so they stay aligned.
                    for (int i = 0; i < this.gridContent.Cols && i < Axe.gridHeader.Cols; i++)
                    {
                        int w = Math.Max(this.gridContent.GetColWidth(i), Axe.gridHeader.GetColWidth(i));
                        Axe.gridHeader.SetColWidth(i, w);
                        this.gridContent.SetColWidth(i, w);
                    }
                }
                else
                    this.gridContent.AutoSizeRows(Axe.Resizer.DEFAULT_HEIGHT);                
            }
            #endregion

            // pos is the header level being sized. A drill-to-bottom selection takes one level,
            // keyed with its name, a tab and "0". Other selections take one level per generation,
            // keyed with generation indexes 0, 1 and up. Time with three generations followed by
            // drill-to-bottom Product gives levels 0-2 for Time and level 3 for Product.
            int pos = 0;
            foreach (DimensionSelection ds in Axe.DimensionSelections)
            {
                if (ds.DrillToBottom)
                {
                    if (Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + "0"] != null)
                    {
                        if (Axe.Direction == FillDirection.ROWS)
                            Axe.gridHeader.SetColWidth(pos, (int)Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + "0"]);
                        else
                            Axe.gridHeader.SetRowHeight(pos, (int)Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + "0"]);
                    }
                    pos++;
                }
                else
                {
                    for (int i = 0; i < ds.Root.GenerationCount; i++)
                    {
                        if (Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + i.ToString()] != null)
                        {
                            if (Axe.Direction == FillDirection.ROWS)
                                Axe.gridHeader.SetColWidth(pos, (int)Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + i.ToString()]);
                            else
                                Axe.gridHeader.SetRowHeight(pos, (int)Axe.Resizer.DimensionLevelSizes[ds.Dimension.Name + '\t' + i.ToString()]);

                            //Allow Reset of Sizes
                            if (Features.Current.ContainsKey(FeaturesEnum.Layout))
                                Axe.Resizer.ModifiedLevels.Add(pos);
                        }
                        pos++;
                    }
                }
            }
            // Position sizes are keyed by position index and applied to the header and content
            // grids together, so rows or columns stay aligned.
            foreach (DictionaryEntry de in Axe.Resizer.PositionSizes)
            {
                if (Axe.Direction == FillDirection.ROWS)
                {
                    Axe.gridHeader.SetRowHeight((int)de.Key, (int)de.Value);
                    this.gridContent.SetRowHeight((int)de.Key, (int)de.Value);
                }
                else
                {
                    Axe.gridHeader.SetColWidth((int)de.Key, (int)de.Value);
                    this.gridContent.SetColWidth((int)de.Key, (int)de.Value);
                }

                //Allow Reset of Sizes
                if (Features.Current.ContainsKey(FeaturesEnum.Layout))
                    Axe.Resizer.ModifiedPositions.Add(de.Key);
            }
        }

        /// <summary>
        /// Agrega una DimensionSelection a la fila de la plantilla
        /// </summary>
        /// <param name="Dimension"></param>
        public void AddDimensionToRows(DimensionSelection Dimension)
        {
            AddDimensionToRows(Dimension, true);
        }

        /// <summary>
        /// Moves a selection to the rows from whichever list held it. The column axis sort tuple is
        /// dropped because it is a row tuple and the row tuples are about to change.
        /// </summary>
        public void AddDimensionToRows(DimensionSelection Dimension, bool refresh)
        {
            bool isFilter = this.FilterDimensionSelections.Contains(Dimension);
            RemoveFromCollections(Dimension);
            this.RowDimensionSelections.Add(Dimension);
            this.Axes[A_COLUMNS].SortTuple = null;

            // Only a dimension coming from the filters has its selection reset to the root's
            // children; one moved over from the columns keeps its selection.
            if(isFilter) SelectFirstDimensionLevel(Dimension);

            // Navigation is reset after SelectFirstDimensionLevel, so the drill-down that call
            // records is not kept as an undo step.
            Navigation.Reset();
            RaiseNotify(NotifyEnum.PIVOT_DIMENSION_LAYOUT_CHANGED);
            // Without refresh the caller rebuilds later, as DefaultPivotInitialization does once
            // at the end.
            if (refresh)
            {
                this.Rebuild();
                this.PivotAxes[1].Resizer.DimensionsChanged = true;
                this.PivotAxes[1].Resizer.AdjustToNewPositions();
            }
        }

        /// <summary>
        /// Agrega una DimensionSelection a la Columna de la plantilla.
        /// </summary>
        /// <param name="Dimension"></param>
        public void AddDimensionToColumns(DimensionSelection Dimension)
        {
            AddDimensionToColumns(Dimension, true);
        }

        /// <summary>
        /// Counterpart of AddDimensionToRows for the columns. Here the row axis sort tuple is
        /// dropped because it is a column tuple.
        /// </summary>
        public void AddDimensionToColumns(DimensionSelection Dimension, bool refresh)
        {
            bool isFilter = this.FilterDimensionSelections.Contains(Dimension);
            RemoveFromCollections(Dimension);
            this.ColumnDimensionSelections.Add(Dimension);
            this.Axes[A_ROWS].SortTuple = null;

            if (isFilter) SelectFirstDimensionLevel(Dimension);

            Navigation.Reset();
            RaiseNotify(NotifyEnum.PIVOT_DIMENSION_LAYOUT_CHANGED);
            if (refresh)
            {
                Rebuild();
                this.PivotAxes[0].Resizer.DimensionsChanged = true;
                this.PivotAxes[0].Resizer.AdjustToNewPositions();
            }
        }

        /// <summary>
        /// Applies a user resize. A resize reported for COLUMNS is stored on the row axis Resizer,
        /// and one for the other direction on the column axis Resizer. A position (not a level)
        /// smaller than MinimumPositionSize is raised to it, so 6 becomes 10 with a minimum of 10,
        /// and is then copied to the header and content grids. Level resizes are only registered
        /// here.
        /// </summary>
        public void ResizeLevelPosition(Ixnetra.UI.Controls.Axe Direction, int LevelPosition, int OffSet, bool IsLevel)
        {
            // Si la medida se refiere al primer eje, el resizing se hace auto sobre el segundo eje
            int nResize = (Direction == Ixnetra.UI.Controls.Axe.COLUMNS) ? A_ROWS : A_COLUMNS;
            PivotAxes[nResize].Resizer.RegisterResizeLevelPosition(LevelPosition, OffSet, IsLevel);

            // No permitimos hacer más chica una posición que el mínimo
            if (!IsLevel
                && (int)PivotAxes[nResize].Resizer.PositionSizes[LevelPosition]
                    < PivotAxes[nResize].Resizer.MinimumPositionSize)
            {
                PivotAxes[nResize].Resizer.PositionSizes[LevelPosition] =
                    PivotAxes[nResize].Resizer.MinimumPositionSize;
            }

            if (Direction == Ixnetra.UI.Controls.Axe.COLUMNS)
            {
                if (!IsLevel)
                {
                    this.gridRowHeaders.SetRowHeight(LevelPosition, (int)PivotAxes[nResize].Resizer.PositionSizes[LevelPosition]);
                    this.gridContent.SetRowHeight(LevelPosition, (int)PivotAxes[nResize].Resizer.PositionSizes[LevelPosition]);
                }
            }
            else
            {
                if (!IsLevel)
                {
                    this.gridColumnHeaders.SetColWidth(LevelPosition, (int)PivotAxes[nResize].Resizer.PositionSizes[LevelPosition]);
                    this.gridContent.SetColWidth(LevelPosition, (int)PivotAxes[nResize].Resizer.PositionSizes[LevelPosition]);
                }
            }
        }

        /// <summary>
        /// Agrega una DimensionSelection a las Dimensiones sobre las que se hará el filtro.
        /// </summary>
        /// <param name="Dimension"></param>
        public void AddDimensionToFilters(DimensionSelection Dimension)
        {
            AddDimensionToFilters(Dimension, true);
        }

        /// <summary>
        /// Puts a selection on the filters with only its dimension's default member selected. It
        /// then rebuilds and lets both Resizers adjust, since either axis may have lost the
        /// dimension.
        /// </summary>
        public void AddDimensionToFilters(DimensionSelection Dimension, bool refresh)
        {
            RemoveFromCollections(Dimension);
            this.FilterDimensionSelections.Add(Dimension);

            Dimension.Clear();
            Dimension.SetSelected(Dimension.Dimension.DefaultMember, true);
            Navigation.Reset();
            RaiseNotify(NotifyEnum.PIVOT_DIMENSION_LAYOUT_CHANGED);
            if (refresh)
            {
                this.Rebuild();
                this.PivotAxes[0].Resizer.DimensionsChanged = true;
                this.PivotAxes[0].Resizer.AdjustToNewPositions();
                this.PivotAxes[1].Resizer.DimensionsChanged = true;
                this.PivotAxes[1].Resizer.AdjustToNewPositions();
            }
        }

        /// <summary>
        /// Removes the selection from the first list that holds it, checking rows, then filters,
        /// then columns. A selection is expected to live in one list only.
        /// </summary>
        private void RemoveFromCollections(DimensionSelection Dimension)
        {
            if (RowDimensionSelections.Contains(Dimension))
                RowDimensionSelections.Remove(Dimension);

            else if (FilterDimensionSelections.Contains(Dimension))
                FilterDimensionSelections.Remove(Dimension);

            else if (ColumnDimensionSelections.Contains(Dimension))
                ColumnDimensionSelections.Remove(Dimension);
        }

        /// <summary>
        /// Clears the selection, selects the dimension root and drills into it, which leaves the
        /// root's children selected and the root unselected. A root without children stays selected
        /// because DrillDown returns early. A dimension without a root ends with nothing selected.
        /// </summary>
        private void SelectFirstDimensionLevel(DimensionSelection ds)
        {
            ds.Clear();
            if (ds.Dimension.Root != null)
            {
                ds.SetSelected(ds.Dimension.Root, true);
                DrillDown(ds.GetFirstSelected());
            }
        }

       #endregion

        #region Table render methods ------------------------------------------------

		// Callback de paint de GridHeader
        /// <summary>
        /// Retorna un valor boleano del resultado de verificar si existe una cabecera
        /// para la posición recibida por parámetros en el grid Axe también recibido por
        /// parámetro.
        /// </summary>
        /// <param name="Axe"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        /// <returns></returns>
        private bool GetHeaderContentForRender(PivotAxe Axe, int row, int col)
        {
            int Realrow, Realcol;
            return GetHeaderContentForRender(Axe, row, col, out Realrow, out Realcol);
        }

        /// <summary>
        /// Makes sure the header cell at (row, col) exists, building it from the axis tuple on
        /// demand. It finds the selection that owns the level and resolves the member or total for
        /// the tuple. It follows negative spans to the covering cell, then stores a new cell with
        /// spans, text, tag, parent and format. Realrow and Realcol report where the cell was
        /// really found. Returns false when the tuple is not known yet or an error was shown.
        /// </summary>
        public bool GetHeaderContentForRender(PivotAxe Axe, int row, int col, out int Realrow, out int Realcol)
        {
            const bool POSICION_NORMAL = true;
            Realcol = col;
            Realrow = row;
            try
            {
                // A cell already stored here means nothing has to be built.
                if (	(row < Axe.gridHeader.Rows) && 
						(col < Axe.gridHeader.Cols) && 
						(Axe.gridHeader[row, col] != null)		) return true;

                // En qué posición X o Y estoy dibujando
                int posX = 0, posY = 0;
                // posX is the level (header depth) and posY the tuple position. On the row axis,
                // levels are grid columns; on the column axis, they are grid rows.
                if (Axe.Direction == FillDirection.ROWS)
                {
                    posX = col;
                    posY = row;
                }
                else
                {
                    posX = row;
                    posY = col;
                }

                // Obtengo la DimensionSelection que contiene el nivel de columna X o Y
                int CurrentLevelPointer = 0;
                DimensionSelection ds = null;
                int DimensionIndex = 0;
                // Finds the selection owning level posX by adding up levels per dimension: a
                // drill-to-bottom selection counts 1, others count their root's generation count.
                // With Time (3 generations) then drill-to-bottom Product, the pointer reaches 3
                // and then 4, so posX 3 belongs to Product with DimensionIndex 1.
                for (int i = 0; i < Axe.DimensionSelections.Count; i++)
                {
                    DimensionSelection currentDS = (DimensionSelection)Axe.DimensionSelections[i];
                    if (currentDS.DrillToBottom)
                    {
                        CurrentLevelPointer++;
                    }
                    else
                    {
                        CurrentLevelPointer += currentDS.Root.GenerationCount;
                    }
                    if (CurrentLevelPointer > posX)
                    {
                        ds = currentDS;
                        break;
                    }
                    DimensionIndex++;
                }

                // A partial manager may not have this tuple yet; the cell is then left to be built
                // later.
                string[] Tuple = Axe.TuplesManager.GetTuple(posY);
                if (Tuple == null) return false;

                string TupleElement = "";

                Member m = null;
                // Drill-to-bottom levels hold one id per dimension; a null id here or in the next
                // dimension marks a total position.
                if (ds.DrillToBottom)
                {
                    // Obtengo el Id de la posición
                    string columnId = Tuple[DimensionIndex];

                    // Si es null, quiere decir que es un total
                    if (columnId == null ||
                        (DimensionIndex + 1 < Tuple.Length && Tuple[DimensionIndex + 1] == null))
                    {
                        // With c nulls counted from DimensionIndex, the dimension whose member
                        // labels the total is DimensionIndex - c. For DimensionIndex 1 and c = 1
                        // that is index 0: its member m2 gives the text "TTL <name>", and the
                        // totals member comes from the selection after it. A negative index means
                        // every dimension is totalled, shown as "Grand TTL".
                        int Counter = CalculatedTuples.CountNullsFrom(Tuple, DimensionIndex);

                        int PrevIndex = DimensionIndex - Counter;

                        if (PrevIndex >= 0)
                        {
                            DimensionSelection CurrentDS = (DimensionSelection)Axe.DimensionSelections[PrevIndex + 1];
                            DimensionSelection PrevDS = (DimensionSelection)Axe.DimensionSelections[PrevIndex];
                            columnId = Tuple[PrevIndex];

                            Member m2 = PrevDS.GetMemberByID(columnId);

                            TupleElement = "TTL " + m2.Name;
                            CalculatedMember totalMember = CurrentDS.TotalsMember;
                            m = totalMember;
                        }
                        else
                        {
                            TupleElement = "Grand TTL";
                            m = new CalculatedMember(Ixnetra.News.Olap.Helper.TextEncoding.Encode("[Grand].[TTL]"));
                        }
                        ((CalculatedMember)m).IsTotal = true;
                    }
                    else
                    {
                        // Obtengo el miembro de la dimensión seleccionada
                        m = ds.GetMemberByID(columnId);
                    }
                }
                else
                {
                    // Other selections span several levels. genDeep is the level inside this
                    // dimension, and the loop climbs from the tuple member to its ancestor at that
                    // depth. For a member with 3 levels (genMax 2) at genDeep 0, the loop moves up
                    // twice, so the outermost level shows the top ancestor.
                    DimensionSelectionItem dsi = ds.GetSelectionMemberByID(Tuple[DimensionIndex]);
                    int genDeep = posX - (CurrentLevelPointer - ds.Root.GenerationCount);
                    int genMax = dsi.GetLevelsCount() - 1;
                    m = dsi.Member;
                    if (genDeep < genMax)
                    {
                        while (genDeep < genMax--)
                            m = m.Parent;
                    }
                }

                // Obtengo los spans
                int RowSpan, ColSpan;
                // The tuple manager reports spans in position and level terms.
                Axe.TuplesManager.GetPositionSpan(posY, posX, out RowSpan, out ColSpan);

                // Si son negativos quiere decir que es una celda contenida, reajusto el puntero
                // de la plantilla a la celda que la contiene y me llamo recursivamente
                if (RowSpan < 0 || ColSpan < 0)
                {
                    int rs = RowSpan < 0 ? (int)(posY + RowSpan) : posY;
                    int cs = ColSpan < 0 ? (int)(posX + ColSpan) : posX;

                    if (CellExists(Axe, cs, rs))
                    {
                        int pos;
                        if ((int)Axe.Direction == (int)FillDirection.COLUMNS)
                            pos = Axe.gridHeader[cs, rs].ColSpan;
                        else
                            pos = Axe.gridHeader[rs, cs].RowSpan;
                        if (pos < Math.Abs(RowSpan))
                        {
                            pos = Math.Abs(RowSpan);
                            if ((int)Axe.Direction == (int)FillDirection.COLUMNS)
                                Axe.gridHeader[cs, rs].ColSpan = pos + 1;
                            else
                                Axe.gridHeader[rs, cs].RowSpan = pos + 1;
                        }
                    }

                    // The column axis grid is indexed [level, position], so cs comes first; the
                    // row axis grid is [position, level].
                    if (Axe.Direction == FillDirection.COLUMNS)
                        return GetHeaderContentForRender(Axe, cs, rs, out Realrow, out Realcol);
                    return GetHeaderContentForRender(Axe, rs, cs, out Realrow, out Realcol);
                }

                Ixnetra.UI.Controls.Grid.Cell hcs = new Ixnetra.UI.Controls.Grid.Cell(Axe.gridHeader);

                // The manager's spans are in tuple terms, so they are swapped for the transposed
                // column grid.
                if ((int)Axe.Direction == (int)FillDirection.COLUMNS)
                {
                    hcs.RowSpan = ColSpan;
                    hcs.ColSpan = RowSpan;
                }
                else
                {
                    hcs.RowSpan = RowSpan;
                    hcs.ColSpan = ColSpan;
                }

                // Si el miembro es CalculatedMember se le asigna el texto pasado en el parámetro
                if (!((m is CalculatedMember) && ((CalculatedMember)m).IsTotal == true))
                {
                    hcs.ValueText = Ixnetra.News.Olap.Helper.TextEncoding.Decode(m.Name);
                }
                else
                {
                    hcs.ValueText = TupleElement;
                }

                if (!((m is CalculatedMember) && ((CalculatedMember)m).IsTotal == true))
                {
                    hcs.Tag = ds.SafeGetByMember(m);
                }
                else
                {
                    hcs.Tag = m;
                }

                hcs.ToolTipText = Ixnetra.News.Olap.Helper.TextEncoding.Decode(m.ID);

                // Stores the cell in the grid's orientation: [level, position] for columns,
                // [position, level] for rows.
                if ((int)Axe.Direction == (int)FillDirection.COLUMNS)
                    Axe.gridHeader[posX, posY] = hcs;
                else
                    Axe.gridHeader[posY, posX] = hcs;

                // Levels after the first get a parent, the cell one level out, built on demand.
                // Formatting walks this parent chain, so the parent is set before the format is
                // computed.
                if (posX > 0)
                {
                    hcs.Parent = GetParentCell(Axe, row, col);
                }

                hcs.VisualProperties = this.gridHeaders_CalculateCellVisualProperties(Axe, row, col);

                // Busco si la celda es el ordenador y en tal caso lo indico
                if (Axe.Direction == FillDirection.COLUMNS
                    && PivotAxes[1].SortTuple != null
                    && PivotAxes[1].TuplesManager.CompareTuples(PivotAxes[1].SortTuple, Tuple)
                    && PivotAxes[0].gridHeader.Rows - 1 == hcs.Row)
                {
                    SetSortInfoToCell(PivotAxes[1], hcs);
                }
                else if (Axe.Direction == FillDirection.ROWS
                    && PivotAxes[0].SortTuple != null
                    && PivotAxes[0].TuplesManager.CompareTuples(PivotAxes[0].SortTuple, Tuple)
                    && PivotAxes[1].gridHeader.Cols - 1 == hcs.Col)
                {
                    SetSortInfoToCell(PivotAxes[0], hcs);
                }

                return POSICION_NORMAL;
            }
            catch (Exception e)
            {
                // Errors are shown to the user and the cell is reported as not drawable.
                ErrorBox.Show(e);
                return false;
            }
        }

        /// <summary>
        /// Retorna un valor booleano dependiendo de si existe la celda de la posición indicada en 
        /// el parámetro en el grid recibido.
        /// </summary>
        /// <param name="Axe"></param>
        /// <param name="Level"></param>
        /// <param name="Position"></param>
        /// <returns></returns>
        private bool CellExists(PivotAxe Axe, int Level, int Position)
        {
            if (Axe.Direction == FillDirection.COLUMNS)
            {
                if (Axe.gridHeader[Level, Position] != null) return true;
            }
            else
            {
                if (Axe.gridHeader[Position, Level] != null) return true;
            }
            return false;
        }

        /// <summary>
        /// Marks the cell as the header of the sorted tuple and sets its direction from the axis
        /// SortOrder; without a sort tuple the mark is cleared.
        /// </summary>
        private void SetSortInfoToCell(PivotAxe Axe, Ixnetra.UI.Controls.Grid.Cell c)
        {
            // Ver si hay ordenamiento en ese eje
            if (Axe.SortTuple == null)
            {                
                c.IsHeaderOfSortedColumn = false;
                return;
            }

            // En caso de que haya ordenamiento en el eje, se le indica a la celda correspondiente
            c.IsHeaderOfSortedColumn = true;
            c.Ascending = Axe.SortOrder == System.Windows.Forms.SortOrder.Ascending;
        }


        // Obtiene la celda padre de la actual
        /// <summary>
        /// Devuelve la celda padre de la posición row, col recibida en el 
        /// Axe correspondiente. 
        /// </summary>
        /// <param name="Axe"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        /// <returns></returns>
        private Ixnetra.UI.Controls.Grid.Cell GetParentCell(PivotAxe Axe, int row, int col)
        {
            int Realrow, Realcol;
            if (Axe.Direction == FillDirection.COLUMNS)
            {
                if (GetHeaderContentForRender(Axe, row - 1, col, out Realrow, out Realcol))
                    return Axe.gridHeader[Realrow, Realcol];
            }
            else
            {
                if (GetHeaderContentForRender(Axe, row, col - 1, out Realrow, out Realcol))
                    return Axe.gridHeader[Realrow, Realcol];
            }
            return null;
        }

        #endregion

        /// <summary>
        /// Axis of a query node. Its numeric values differ from A_COLUMNS and A_ROWS and are only
        /// compared with each other.
        /// </summary>
        private enum AxisType
        {
            ROWS = 0
            , COLUMNS = 1
            , FILTERS = 2
        }
        // Este es el caso EASY MODE
        private bool AddDimensionSelectionCollectionToDrillThroughAxis(ReportNodeRoot[] drillThroughQuery, AxisType axis, ArrayList DimensionCollection, int MergeMask, int row, int col)
        {
            // Adds one dimension node per cube query for each selection of the axis. Filters use
            // their first selected member; rows and columns use the member that the clicked cell's
            // tuple holds for that dimension. Returns false, which aborts drill-through, when the
            // list is empty or a selection has no root. A cube query whose node comes out empty is
            // set to null and skipped for later dimensions.
            int DimensionCollectionCount = DimensionCollection.Count;
            if (DimensionCollectionCount == 0) return false;

            // iteramos cada DimensionSelection
            for (int n = 0; n < DimensionCollectionCount; n++)
            {
                DimensionSelection ds = (DimensionSelection)DimensionCollection[n];

                if (ds.Root == null) return false;

                // Si la dimensión es la de cubos saltamos a la siguiente. 
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                {
                    // Por cada Query dentro del arreglo de queries creamos un nodo de dimensión
                    ReportNodeDimension[] rnd = null;

                    // Creamos las nodedimension sólo para aquellas queries que tienen match de cubo
                    rnd = new ReportNodeDimension[drillThroughQuery.Length];

                    for (int i = 0; i < rnd.Length; i++)
                        if (drillThroughQuery[i] != null)
                        {
                            rnd[i] = new ReportNodeDimension();
                            rnd[i].Name = ds.Dimension.Name;
                            rnd[i].UniqueName = ds.Dimension.Name;
                        }

                    if (axis == AxisType.FILTERS)
                        AddMemberToRootNodeDimensionArrayWithMask(rnd, ds.GetFirstSelected().Member, MergeMask, false);
                    else if (gridContent.Selection != null)
                    {
                        // The tuple of the clicked column or row lists one member id per dimension
                        // in axis order, so index n picks this selection's member.
                        string[] tupleAxeX;
                        if (axis == AxisType.COLUMNS)
                            tupleAxeX = Axes[A_COLUMNS].TuplesManager.GetTuple(col);
                        else
                            tupleAxeX = Axes[A_ROWS].TuplesManager.GetTuple(row);

                        AddMemberToRootNodeDimensionArrayWithMask(
                            rnd, ds.GetMemberByID(tupleAxeX[n]), MergeMask, false);
                    }

                    // Añadimos cada nodo a su cubo correspondiente
                    for (int i = 0; i < rnd.Length; i++)
                        if (drillThroughQuery[i] != null)
                        {
                            // Si el nodo esta vacio le quitamos la referencia a la query:
                            if (rnd[i].Children.Count > 0)
                            {
                                if (axis == AxisType.COLUMNS)
                                    drillThroughQuery[i].ColumnsAxis.ChildrenArray.Add(rnd[i]);
                                else if (axis == AxisType.ROWS)
                                    drillThroughQuery[i].RowsAxis.ChildrenArray.Add(rnd[i]);
                                else if (axis == AxisType.FILTERS)
                                    drillThroughQuery[i].FilterAxis.ChildrenArray.Add(rnd[i]);
                            }
                            else
                                drillThroughQuery[i] = null;
                        }
                }
            }
            return true;
        }

		
        // Exime a todos los de tipo Total, incluso si están estos miembros seleccionados
        // en los DimensionSelections
        private int AddDimensionSelectionCollectionToAxis(ReportNodeRoot[] query, 
                                             AxisType axis, 
                                             ArrayList DimensionCollection, 
                                             int iFrom, int iTo, 
                                             int MergeMask, 
                                             out int iFromReal, 
                                             out int iToReal)
        {
            // Builds per-cube nodes for the members of the position range iFrom..iTo of an axis,
            // leaving out calculated and total members. A dimension's positions repeat for every
            // combination of the dimensions after it, so Multiplicadores holds that stride.
            // iFromReal and iToReal return the range actually covered. The return value counts the
            // members walked; 0 means some dimension contributed nothing.
            iFromReal = -1;
            iToReal = -1;
            int DimensionCollectionCount = DimensionCollection.Count;

            if (DimensionCollectionCount == 0) return 0;
            int nRet = 0;
            int[] Multiplicadores = new int[DimensionCollection.Count];
            Multiplicadores[DimensionCollectionCount - 1] = 1;
            // Strides are computed from the innermost dimension outwards: with selected counts 3,
            // 4 and 5 for three dimensions, the strides are 20, 5 and 1.
            for (int n = DimensionCollectionCount - 1; n > 0; n--)
            {
                DimensionSelection ds = (DimensionSelection)DimensionCollection[n];
                Multiplicadores[n - 1] = ds.Root.ChildrenAndSelfSelectedCount * Multiplicadores[n];
            }

            int CurrentPosition = 0;
			bool bFirstTime = true;

            // iteramos cada DimensionSelection
            for (int n = 0; n < DimensionCollectionCount; n++)
            {
                DimensionSelection ds = (DimensionSelection)DimensionCollection[n];

                if (ds.Root == null) return 0;

                ReportNodeDimension[] rnd = new ReportNodeDimension[query.Length];

                for (int i = 0; i < rnd.Length; i++)
                {
                    rnd[i] = new ReportNodeDimension();
                    rnd[i].Name = ds.Dimension.Name;
                    rnd[i].UniqueName = ds.Dimension.Name;
                }
                // Once an earlier dimension contributed several members the range has been
                // widened, so later dimensions start from 0. While none has, the position is
                // stepped back one stride of the previous dimension before this one is walked.
                if (!bFirstTime) CurrentPosition = 0;
                else 
                if (n > 0) 
                {
                    iFromReal = -1;
                    // Reteniendo el salto por el anterior mas grande
                    CurrentPosition -= Multiplicadores[n - 1];
                }

                int total = AddDimensionSelectionItemToAxis(ds.Root, rnd, 
                                                            ref CurrentPosition, 
                                                            iFrom, iTo, 
                                                            Multiplicadores[n], 
                                                            MergeMask, ref iFromReal);

                // The first dimension with several members widens the range for the rest, from 0
                // to the fixed upper bound, and fixes iToReal at the position reached.
                if (total > 1) //CUANDO HAY MASTER-DETAIL
                {
                    if (bFirstTime) // si es la primera vez pasa sólo cuando va hacia las líneas (ROWS)
                    {
                        iFrom = 0;
                        iTo = 8388607;
                        if (iToReal == -1) iToReal = CurrentPosition;
                        bFirstTime = false;
                    }
                }
                
                #region  Error (tiramos error de que no perdió en ningún cubo)
                
                if (total == 0) 
                    return 0;
                nRet += total;
 

                // Por cada Query dentro del arreglo de queries.
                // Si el nodo está vacío quiere decir que la dimensión no pertenece
                // al cubo el cual está iterando en ese momento y por lo tanto no
                // se añade a la ejecución actual de la query
                // En caso contrario es añadida al query 
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                {
                    // Row and column nodes are attached even when empty; filter nodes only when
                    // they hold a member.
                    for (int i = 0; i < rnd.Length; i++)
                    {
                        if (axis == AxisType.COLUMNS)
                            query[i].ColumnsAxis.ChildrenArray.Add(rnd[i]);
                        else if (axis == AxisType.ROWS)
                            query[i].RowsAxis.ChildrenArray.Add(rnd[i]);
                        else if (axis == AxisType.FILTERS)
                            if (((ReportNodeDimension)rnd[i]).Children.Count > 0)
                                query[i].FilterAxis.ChildrenArray.Add(rnd[i]);
                    }
                }
                #endregion

            }
            // If no dimension widened the range, the covered range ends where the last walk
            // stopped.
            if (iToReal == -1) iToReal = CurrentPosition;
            return nRet;
        }

        // Genera los nodos en base a los tuplemanagers. Es decir, no pondrá un miembro si en la 
        // tupla actual no se encuentra la dimensión en cuestion. 
        // Es utilizado cuando AgruparColTotales es falso, y de esa forma se pueden generar las 
        // columnas en forma distinta a las filas. 
        private int AddDimensionSelectionCollectionToAxisFromTupleManager(ReportNodeRoot[] query, 
                                             PivotAxe Axe, 
                                             ArrayList DimensionCollection, 
                                             int iFrom, int iTo, 
                                             int MergeMask, 
                                             out int iFromReal, 
                                             out int iToReal)
        {
            // Builds per-cube nodes from the actual tuples at positions iFrom..iTo, so only member
            // combinations that exist are sent. iToReal is capped at the last tuple: iFrom 10 and
            // iTo 29 with 25 tuples cover 10 to 24. Members are added once per cube (checkUnique),
            // calculated and total members are skipped, and only nodes that got members are
            // attached. Returns 1, or 0 when a selection has no root.
            iFromReal = iFrom;
            // DimensionSelectionsCount

            ReportNodeDimension[][] rnd = new ReportNodeDimension[DimensionCollection.Count][];

            for (int i=0;i<DimensionCollection.Count;i++)
            {
                DimensionSelection ds = (DimensionSelection)DimensionCollection[i];
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                {
                    rnd[i] = new ReportNodeDimension[query.Length];

                    for (int j = 0; j < rnd[i].Length; j++)
                    {
                        rnd[i][j] = new ReportNodeDimension();
                        rnd[i][j].Name = ds.Dimension.Name;
                        rnd[i][j].UniqueName = ds.Dimension.Name;
                    }
                }
            }

            iToReal = Math.Min(iTo, Axe.TuplesManager.GetTupleCount() - 1);

            for (int n = iFrom; n <= iToReal; n++)
            {
                string[] tuple = Axe.TuplesManager.GetTuple(n);

                // A null tuple is skipped.
                if (tuple != null)
                {

                    for (int dimIdx = 0; dimIdx < DimensionCollection.Count; dimIdx++)
                    {
                        DimensionSelection ds = (DimensionSelection)DimensionCollection[dimIdx];
                        if (ds.Root == null) return 0;

                        if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                        {
                            Member selected = ds.GetMemberByID(tuple[dimIdx]);
                            if (selected.MemberType == Ixnetra.News.Olap.Helper.MemberType.CalculatedMember
                                || selected.MemberType == Ixnetra.News.Olap.Helper.MemberType.TotalCalculated)
                                continue;
                            AddMemberToRootNodeDimensionArrayWithMask(rnd[dimIdx], selected, MergeMask, true);
                        }
                    }
                }
            }

            for (int i=0;i<DimensionCollection.Count;i++)
            {
                DimensionSelection ds = (DimensionSelection)DimensionCollection[i];

                if (ds.Dimension.DimensionType
                    != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                {
                    // Si el nodo está vacío quiere decir que la dimensión no pertenece
                    // al cubo el cual está iterando en ese momento y por lo tanto no
                    // se añade a la ejecución actual de la query

                    for (int j = 0; j < rnd[i].Length; j++)
                    {
                        // Si el nodo esta vacio le quitamos la referencia a la query:
                        if (((ReportNodeDimension)rnd[i][j]).Children.Count > 0)
                        {
                            if (Axe.Direction == FillDirection.COLUMNS)
                                query[j].ColumnsAxis.ChildrenArray.Add(rnd[i][j]);
                            else if (Axe.Direction == FillDirection.ROWS)
                                query[j].RowsAxis.ChildrenArray.Add(rnd[i][j]);
                        }
                    }
                }
            }
            return 1;
        }

        // Añade recursivamente los DimensionSelectionItem que se encuentran dentro de la
        // posiciones de la plantilla actual. Retorna los miembros añadidos
        private int AddDimensionSelectionItemToAxis(DimensionSelectionItem dsi, 
                                                    ReportNode[] node, 
                                                    ref int CurrentX, 
                                                    int iFrom, 
                                                    int iTo, 
                                                    int Multiplicador, 
                                                    int MergeMask,
                                                    ref int iFromReal)
        {
            // Walks the selection tree in pre-order, and each selected item advances CurrentX by
            // the stride. Items reached at or after iFrom are counted, and added unless calculated
            // or totals; the walk stops at iTo. With stride 5, iFrom 10, iTo 20 and four selected
            // items, CurrentX becomes 5, 10, 15, 20. The first item is skipped, the others are
            // counted, iFromReal becomes 5 and the walk ends at the fourth.
            int acumReferences = 0;
            if (dsi.Selected)
            {
                CurrentX += Multiplicador;

                if (CurrentX >= iFrom)
                {
                    Member member = dsi.Member;
                    
                    if (member.MemberType!=MemberType.CalculatedMember 
                        && member.MemberType!=MemberType.TotalCalculated)
                        AddMemberToRootNodeDimensionArrayWithMask(node, member, MergeMask, false);

                    acumReferences++;
                    if (iFromReal == -1) iFromReal = CurrentX - Multiplicador;
                }
                if (CurrentX >= iTo)
                    return acumReferences;

            }

			if (dsi.ChildCount > 0)
			{
				foreach(DimensionSelectionItem temp in (ArrayList)dsi.Children)
				{
					// Stops visiting siblings once an earlier subtree has reached the end of the
					// range.
					if(CurrentX >= iTo) break;

					acumReferences += AddDimensionSelectionItemToAxis( temp ,
																		node, 
																		ref CurrentX, 
																		iFrom, 
																		iTo, 
																		Multiplicador, 
																		MergeMask,
																		ref iFromReal);
				}
			}
            return acumReferences;
        }

        // Añade a los arrays los miembros correspondientes, teniendo en cuenta cual es el que
        // corresponde. Toma en cuenta el MergeMask. Por defecto escoge el primer cubo que se 
        // encuentre.
        private void AddMemberToRootNodeDimensionArrayWithMask(ReportNode[] nodeDimensionalArray, 
                                                               Member member, 
                                                               int MergeMask,
                                                               bool checkUnique)
        {
            // Bit i of the member's merge mask, restricted to the requested mask, selects the node
            // of cube i: a member with mask 5 (binary 101) and request mask 7 goes to nodes 0 and
            // 2. Null nodes, for cubes already dropped, are skipped. A member is not added when
            // the node's children already hold its unique name.
            int maskedMergeMask = member.MergeMask & MergeMask;
            if (maskedMergeMask > 0)
            {
                for (int i = 0; i < nodeDimensionalArray.Length; i++)
                {
                    // Si el miembro pertenece al cubo de este querydef en particular, se 
                    // añade al query correspondiente
                    if ((maskedMergeMask & 1) == 1 && nodeDimensionalArray[i] != null)
                    {
                        if (!checkUnique || !nodeDimensionalArray[i].Children.Contains(member.DereferencedID))
                        {
                            ReportNodeMember rnm = new ReportNodeMember();
                            rnm.Name = member.Name;
                            rnm.UniqueName = member.DereferencedID;
                            // Si el miembro no se añadió antes al cubo
                            if (nodeDimensionalArray[i].Children[rnm.UniqueName] == null)
                                nodeDimensionalArray[i].Children.Add(rnm);
                        }
                    }
                    maskedMergeMask >>= 1;
                }
            }
        }

        public override string GetTitle()
        {
            // Uses the control name when set. Otherwise it joins the cube names with " + " and
            // strips the leading separator, so cubes Sales and Stock give "Sales + Stock"; with no
            // cubes the title is "<->".
            if (this.Name != null)
                return this.Name;
            else
            {
                string r = "";
                foreach (OlapCube c in OlapCube)
                    r += " + " + c.CubeName;
                if (r.Length == 0) return "<->";
                return r.Substring(3);
            }
        }

        public override string GetTooltip()
        {
            string _result = "";
            for(int n=0;n<this.OlapCube.Count;n++)
            {
                _result+=((OlapCube)this.OlapCube[n]).Name;
            }
            if(_result.Length>0) _result=_result.Substring(1);
            return _result;
        }

        #region Get-set OlapCube references

        public int OlapCubeCount { get { return OlapCube.Count; } }

        #endregion

        /// <summary>
        /// Queues cube actions; they only reach the cube on the next Connect, which replays
        /// FullCubeActionsList.
        /// </summary>
        public void AddFullCubeActionsToQueue(ArrayList ActionsList)
        {
            FullCubeActionsList.AddRange(ActionsList);
        }

        #region propiedad Progress de la TablaDinamica 

        [DoNotSave]
        public float Progress
        {
            get
            {
                return this._progress;
            }
            set
            {
                // For example 0 and 0.3 both become 1. Reaching 100 or the value -1 also ends
                // IsGettingHeaders before listeners are notified.
                this._progress = value;
                // HACK: cuando el valor del progreso es menor que 1 pero mayor que 0, ponemos 1
                // para que se mueva la barrita, y le avise que estamos en proceso de regeneración
                if (_progress >= 0 && _progress < 1)
                    _progress = 1;
                if (_progress >= 100 || _progress == -1) IsGettingHeaders = false;
                this.OnProgressChanged();
            }
        }

        protected void OnProgressChanged()
        {
            if (this.ProgressChangedEvent != null)
                this.ProgressChangedEvent(this, null);
        }

        #endregion

        #region Métodos de exportación de datos (Excel-CSV)
        public override CellToExport[][] GetCellsToExport()
        {
            return GetCellsToExport(null);
        }

        /// <summary>
        /// Builds export rows in this order: a filter row of name and selected-member pairs plus a
        /// blank row; one row per column header level, padded with empty cells under the row
        /// headers; then one row per visible content row with its row headers and data. Columns are
        /// limited to 255 in total and rows to 65535. Cells covered by a span are exported
        /// invisible, with negative offsets to their covering cell.
        /// </summary>
        public CellToExport[][] GetCellsToExport(IProgressCallback progress)
        {
            ArrayList r = new ArrayList();
            // Seteamos los filtros en la primer fila:

            if (this.FilterDimensionSelections.Count > 0)
            {
                ArrayList al3 = new ArrayList();
                for (int i = 0; i < this.FilterDimensionSelections.Count; i++)
                {
                    CellToExport cell = new CellToExport();
                    cell.IsNumeric = false;
                    cell.Value = ((DimensionSelection)FilterDimensionSelections[i]).Dimension.Name + ":";
                    al3.Add(cell);
                    DimensionSelectionItem p = ((DimensionSelection)FilterDimensionSelections[i]).GetFirstSelected();
                    cell = new CellToExport();
                    cell.IsNumeric = false;
                    // A filter with nothing selected exports its value as null.
                    if (p != null) cell.Value = p.Member.Name;
                    al3.Add(cell);
                }
                r.Add(al3);

                // Creamos una fila en blanco:
                al3 = new ArrayList();
                al3.Add(null);
                r.Add(al3);
            }
            // Seteamos los field columns con los offsets adecuados:
            for (int i = 0; i < this.gridColumnHeaders.Rows; i++)
            {
                ArrayList al1 = new ArrayList();

                // Agregamos los datos de los Rows:
                for (int cH = 0; cH < this.gridRowHeaders.Cols; cH++)
                {
                    al1.Add(null);
                }

                int columnsCount = 0;
                for (int j = 0; j < this.gridColumnHeaders.Cols; j++)
                {   
                    // The same columns as the data rows below: visible ones, up to 255 in all.
                    if (this.gridRowHeaders.Cols + columnsCount >= 255) break;
                    // Hidden content columns are skipped in the header rows too, so header and
                    // data columns stay aligned.
                    if (!this.gridContent.GetColVisibility(j)) continue;
                    columnsCount++;
                    Ixnetra.UI.Controls.Grid.Cell tempCell = null;
                    if (GetHeaderContentForRender(this.PivotAxes[0], i, j))
                    {
                        CellToExport cell = new CellToExport();
                        tempCell = this.gridColumnHeaders[i, j];
                        if (tempCell != null)
                        {
                            cell.Value = tempCell.Value.ToString();
                            cell.IsDataCell = false;
                            cell.IsHeader = true;
                            if (tempCell.Row == i && tempCell.Col == j)
                            {
                                cell.ColSpan = tempCell.ColSpan;
                                cell.RowSpan = tempCell.RowSpan;
                            }
                            else
                            {
                                cell.IsVisible = false;
                                // Covered cell: the spans hold negative distances to the covering
                                // cell, so a cell at column 3 covered by one starting at column 1
                                // gives ColSpan -2 and RowSpan 0.
                                cell.ColSpan = tempCell.Col - j;
                                cell.RowSpan = tempCell.Row - i;
                            }
                        }
                        else
                        {
                            // When no cell could be built, an invisible spacer with -1 spans is
                            // exported.
                            cell.IsVisible = false;
                            cell.ColSpan = -1;
                            cell.RowSpan = -1;
                        }
                        al1.Add(cell);
                    }
                }
                r.Add(al1);
            }
            // Agregamos los rows y el field
            for (int i = 0; i < this.gridRowHeaders.Rows; i++)
            {
                //Exportamos solo las filas visibles
                if (!this.gridRowHeaders.GetRowVisibility(i)) continue;
                ArrayList al1 = new ArrayList();

                // Agregamos los datos de los Rows:
                for (int j = 0; j < this.gridRowHeaders.Cols; j++)
                {
                    Ixnetra.UI.Controls.Grid.Cell tempCell = null;
                    int Rrow, Rcol;
                    // Row headers are built on demand, as the column headers were above.
                    if (GetHeaderContentForRender(this.PivotAxes[1], i, j, out Rrow, out Rcol))
                    {
                        CellToExport cell = new CellToExport();
                        tempCell = this.gridRowHeaders[i, j];
                        cell.IsDataCell = false;
                        cell.IsHeader = true;
                        if (tempCell != null)
                        {
                            cell.Value = tempCell.Value.ToString();
                            if (tempCell.Row == i && tempCell.Col == j)
                            {
                                cell.ColSpan = tempCell.ColSpan;
                                cell.RowSpan = tempCell.RowSpan;
                            }
                            else
                            {
                                cell.IsVisible = false;
                                cell.ColSpan = tempCell.Col - j;
                                cell.RowSpan = tempCell.Row - i;
                            }
                        }
                        else
                        {
                            cell.IsVisible = false;
                            cell.ColSpan = -1;
                            cell.RowSpan = -1;
                        }
                        al1.Add(cell);
                    }

                }

                // agregamos los datos de la tabla
                // HACK: solo se pueden agregar 255 rows o columnas en cualquier Excel
                int columnsCount = 0;
                for (int j = 0; j < this.gridContent.Cols; j++)
                {
                    if(this.gridRowHeaders.Cols + columnsCount >= 255) break;
                    if(!this.gridContent.GetColVisibility(j)) continue;
                    columnsCount++;
                
                    Ixnetra.UI.Controls.Grid.Cell tempCell = null;
                    
                    // Makes sure the content cell exists and, if its data was not loaded, requests
                    // the page around it before the cell is read.
                    GetContentForRender(i, j);                    
                    tempCell = this.gridContent[i, j];
                    
                    CellToExport cell = new CellToExport();
                    // Empty or missing values export as invisible spacers; other values carry the
                    // cell's decimals and are formatted to them.
                    if (tempCell != null && tempCell.Value.ToString() != "")
                    {
                        cell.Decimals = (byte) tempCell.VisualProperties.Format.Decimals;

                        cell.Value = Ixnetra.UI.Controls.Format.FormatDecimalPositions(
                            tempCell.Value.ToString(), tempCell.VisualProperties.Format.Decimals);
                      
                        cell.IsHeader = false;
                        cell.IsDataCell = true;

                        if (tempCell.Row == i && tempCell.Col == j)
                        {
                            cell.IsVisible = true;
                        }
                        else
                        {
                            cell.IsVisible = false;
                        }
                    }
                    else
                    {
                        cell.IsVisible = false;
                        cell.ColSpan = -1;
                        cell.RowSpan = -1;
                    }
                    al1.Add(cell);
                    
                    //Liberamos las celdas de la tabla, para liberar memoria
                    this.gridContent.RemoveCell(i, j);
                }
                              
                r.Add(al1);

                // Reports one step per exported content row.
                if (progress != null) progress.Increment(1);

                // Forzamos el collector de basura cada vez:
                if (this.gridContent.Cols > 0 && ((double)(i + 1) % (Math.Ceiling((double)(200 /this.gridContent.Cols)))== 0) ) System.GC.Collect();

                // HACK: solo se pueden agregar 65535 filas en cualquier Excel
                if (r.Count >= 65535) break;

            }
            // RemoveCell removed the exported content cells, so the table is refreshed afterwards
            // to load them again.
            Refresh();

            // Each collected row becomes a CellToExport array; the blank separator row holds a
            // single null.
            Ixnetra.News.UI.CellToExport[][] ret = new Ixnetra.News.UI.CellToExport[r.Count][];
            for (int i = 0; i < r.Count; i++)
            {
                ret[i] = (Ixnetra.News.UI.CellToExport[])((ArrayList)r[i]).ToArray(typeof(Ixnetra.News.UI.CellToExport));
            }
            return ret;
        }


        #endregion

        #region Métodos de navegación en la estructura
        /// <summary>
        /// Restricts the selection to one member, resets navigation and notifies listeners. It does
        /// not rebuild the table itself.
        /// </summary>
        public void Filter(DimensionSelection ds, Member m)
        {
            ds.Clear();
            ds.SetSelected(m, true);
            Navigation.Reset();

            FiltersChanged();
        }

        internal void FiltersChanged()
        {
            RaiseNotify(NotifyEnum.PIVOT_DIMENSION_FILTERVALUE_CHANGED);
        }


        #endregion;


        /// <summary>
        /// Rejects a cube whose name and catalog match a cube already added, with a localized
        /// error. The title is updated after adding.
        /// </summary>
        public void AddOlapCube( OlapCube cube )
        {
            for( int i = 0 ; i < OlapCubeCount ; i++ )
                if( GetOlapCube( i ).CubeName == cube.CubeName && GetOlapCube( i ).Catalog == cube.Catalog )
                    throw new Exception( Tx.Get( "MSG_CUBE_REPEATED" ) );
            
            this.OlapCube.Add( cube );
            this.OnTitleChanged();
        }

        public OlapCube GetOlapCube( int n ) { return (OlapCube) OlapCube[n]; }

        public void ReplaceOlapCube( int n, OlapCube cube )
        {
            OlapCube[n] = cube;
        }

        public void RemoveOlapCube(int n)
        {
            OlapCube.RemoveAt(n);
            this.OnTitleChanged();
        }

        public void ReConnect()
        {
            Connect();
        }

        public override void Connect()
        {
            Connect(true);
        }

        /// <summary>
        /// Returns a FullCube for a cube definition. When the cache has it, the Clone() of the
        /// cached cube is returned, so the merge and actions in Connect work on that clone.
        /// Otherwise the cube is fetched remotely, packed or plain depending on the feature, and a
        /// clone goes into the cache. A CredentialException propagates when non-interactive;
        /// otherwise a dialog follows, where Retry loops, Cancel returns null and any other answer
        /// rethrows.
        /// </summary>
        FullCube getFullCube(OlapCube cube, bool CredentialInteractive)
        {
            Ixnetra.News.Olap.Helper.FullCube fcBis = null;
            // Primero intentamos obtener en el cache de los cubos
            fcBis = CubeCache.GetCube(cube, "");

            if (fcBis != null)
            {
                return fcBis.Clone();                
            }
            
            while (true)
            {
                try
                {
                    if (CredentialInteractive)
                        OnStartedWaiting();

                    // Packed transfer returns bytes that FullCubePersistance loads back into a
                    // FullCube.
                    if (Features.Current.Contains(FeaturesEnum.FullCubePackedTransfer))
                    {
                        byte[] bcube = (byte[])Rules.Call("OlapCubes.GetFullCubePacked", cube);
                        FullCubePersistance fcp = new FullCubePersistance();
                        MemoryStream ms = new MemoryStream(bcube);
                        fcBis = fcp.Load(ms, true);
                        ms.Close();
                    }
                    else
                        fcBis = (Ixnetra.News.Olap.Helper.FullCube)Rules.Call("OlapCubes.GetFullCube", cube);
                    break;

                }
                catch (CredentialException e) // Se produce cuando se requiere un usuario interactivo
                {

                    if (!CredentialInteractive)
                        throw e;

                    OnResetWaiting();
                    DialogResult dlgRes = ErrorBox.Show(e, true);

                    if (dlgRes == DialogResult.Retry)
                        continue;
                    else if (dlgRes == DialogResult.Cancel)
                        return null;
                    else
                        throw e;
                }
                finally
                {
                    // Runs on every exit from the try, including a Retry continue, so the waiting
                    // indicator is reset before the next attempt starts it again.
                    if (CredentialInteractive)
                        OnResetWaiting();
                }
            }
            if (fcBis != null)
                {
                    CubeCache.KeepCube(fcBis.Clone(), "");
                }
            return fcBis;
        }

        #region Format Properties and Operations

        /// <summary>
        /// Builds a Format holding only traffic-light settings: below and above thresholds, whether
        /// each threshold value itself is included, and text and back colors for the three bands.
        /// PutFormatToMember then stores it on the member.
        /// </summary>
        public void ApplyTraffic(Member m
                            , bool lowerOrEqual
                            , bool greaterOrEqual
                            , double belowValue
                            , double aboveValue
                            , System.Drawing.Color BelowTextColor
                            , System.Drawing.Color BelowBackColor
                            , System.Drawing.Color BetweenTextColor
                            , System.Drawing.Color BetweenBackColor
                            , System.Drawing.Color AboveTextColor
                            , System.Drawing.Color AboveBackColor )
        {
            Ixnetra.UI.Controls.Format f = new Ixnetra.UI.Controls.Format();
            f.Traffic.BelowSelection = lowerOrEqual ? TrafficSelectionOptions.IncludeValue
                : TrafficSelectionOptions.ExcludeValue;
            f.Traffic.AboveSelection = greaterOrEqual ? TrafficSelectionOptions.IncludeValue
                : TrafficSelectionOptions.ExcludeValue;
            f.Traffic.BelowValue = belowValue;
            f.Traffic.AboveValue = aboveValue;
            f.Traffic.BelowTextColor = BelowTextColor;
            f.Traffic.BelowBackColor = BelowBackColor;
            f.Traffic.BetweenTextColor = BetweenTextColor;
            f.Traffic.BetweenBackColor = BetweenBackColor;
            f.Traffic.AboveTextColor = AboveTextColor;
            f.Traffic.AboveBackColor = AboveBackColor;
            PutFormatToMember(m.ID, f);
        }
    
        /// <summary>
        /// Merges a format into the one stored for the member id. When the format has an above back
        /// color, a Traffic command is recorded: the decoded member id, the below and above values
        /// each prefixed by '=' when included, then the six colors. Including 10 and excluding 50
        /// gives "Traffic &lt;id&gt; =10 50" followed by the colors.
        /// </summary>
        private void PutFormatToMember(string memberID, Ixnetra.UI.Controls.Format f)
        {
            string command;
            if (!f.Traffic.AboveBackColorIsNull)
            {
                command = "Traffic " + Ixnetra.News.Olap.Helper.TextEncoding.Decode(memberID);
                command += " " + (f.Traffic.BelowSelection == TrafficSelectionOptions.IncludeValue ? "=" : "");
                command += f.Traffic.BelowValue.ToString();
                command += " " + (f.Traffic.AboveSelection == TrafficSelectionOptions.IncludeValue ? "=" : "");
                command += f.Traffic.AboveValue.ToString();
                command += " " + ColorName(f.Traffic.BelowTextColor);
                command += " " + ColorName(f.Traffic.BelowBackColor);
                command += " " + ColorName(f.Traffic.BetweenTextColor);
                command += " " + ColorName(f.Traffic.BetweenBackColor);
                command += " " + ColorName(f.Traffic.AboveTextColor);
                command += " " + ColorName(f.Traffic.AboveBackColor);

                Record(CommandsEnum.Traffic, command);
            }

            // The first format for a member is stored as is; later ones are merged with it, with
            // the new format last.
            if (!FormatsCollection.Contains(memberID))
                FormatsCollection[memberID] = f;
            else
            {
                ArrayList formatsArray = new ArrayList();
                formatsArray.Add(FormatsCollection[memberID]);
                formatsArray.Add(f);
                FormatsCollection[memberID] = Ixnetra.UI.Controls.Format.MergeFormats(formatsArray);
            }
        }

        /// <summary>
        /// Hex-style color names lose their first two characters, so an ARGB name such as
        /// "ff00ff00" is written as "00ff00". Named colors such as "Red" pass through.
        /// </summary>
        private string ColorName(Color c)
        {
            string s = c.Name;
            if (IsHexaColor(s))
                return s.Substring(2);
            return s;
        }

        /// <summary>
        /// True only for strings of 6 or 8 characters that are all hex digits, in either case.
        /// </summary>
        private bool IsHexaColor(string cad)
        {
            if (cad.Length != 6 && cad.Length != 8)
                return false;
            cad = cad.ToLower();
            for (int i = 0; i < cad.Length; i++)
            {
                if ("0123456789abcdef".IndexOf(cad[i]) == -1)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Looks up a selection by dimension name, case-insensitively, with or without surrounding
        /// brackets: "[Time]" and "time" both find Time. Columns are searched first, then rows,
        /// then filters; null when none match.
        /// </summary>
        public DimensionSelection GetDimensionSelectionByName(string name)
        {
            if (name.StartsWith("[") && name.EndsWith("]"))
                name = name.Substring(1, name.Length - 2);
            
            foreach (DimensionSelection ds in this.ColumnDimensionSelections)
                if (string.Compare(ds.Dimension.Name, name, true) == 0)
                    return ds;

            foreach (DimensionSelection ds in this.RowDimensionSelections)
                if (string.Compare(ds.Dimension.Name, name, true) == 0)
                    return ds;
            
            foreach (DimensionSelection ds in this.FilterDimensionSelections)
                if (string.Compare(ds.Dimension.Name, name, true) == 0)
                    return ds;
            
            return null;
        }

        /// <summary>
        /// Collects members of the selected content range for a direction. For rows it walks
        /// positions from the first to the third corner value of the selection; for columns, from
        /// the second to the fourth. Every non-empty tuple entry is resolved in the given
        /// selection, so a tuple with several dimensions contributes one member per dimension.
        /// </summary>
        public ArrayList GetHighlightedMembersByDimension(
                DimensionSelection d, 
                FillDirection direction)
        {
            int end, begin;
            ArrayList l = new ArrayList();

            int a, b, c, e;
            gridContent.Selection.GetSelectionCorner(out a, out b, out c, out e);

            if (direction == FillDirection.ROWS)
            {
                begin = a;
                end = c;
            }
            else
            {
                begin = b;
                end = e;
            }

            for (int n = begin; n <= end; ++n)
            {
                string[] tuple = this.PivotAxes[(int)direction].TuplesManager.GetTuple(n);
                for (int i = 0; i < tuple.Length; ++i)
                    if (tuple[i] != string.Empty)
                        l.Add(d.GetMemberByID(tuple[i]));
            }
            return l;
        }


        #region Methods to clean and regenerate formatting

        /// <summary>
        /// Recomputes the format of every built header cell. This also refreshes the axes'
        /// CellFormatByPosition slots, which content formatting reads, so it has to run before
        /// content formats are rebuilt.
        /// </summary>
        private void ClearHeaders(PivotAxe[] axes)
        {
            foreach (int n in new int[] { A_COLUMNS, A_ROWS })
            {
                if (axes[n].gridHeader.m_Cells != null)
                    foreach (Ixnetra.UI.Controls.Grid.Cell c in axes[n].gridHeader.m_Cells)
                        if (c != null)
                            c.VisualProperties = this.gridHeaders_CalculateCellVisualProperties(
                                    axes[n], c.Row, c.Col);
            }
        }

        /// <summary>
        /// Header formats are recomputed and content cells lose theirs; GetContentForRender
        /// recomputes a null format when a cell is next drawn.
        /// </summary>
        private void ClearFormatting()
        {
            ClearHeaders(this.PivotAxes);
            this.gridContent.Redraw = false;
            foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridContent.m_Cells)
                if (c != null && c.VisualProperties != null)
                    c.VisualProperties = null;
            this.gridContent.Redraw = true;
        }

        // forward de la property de las ReportView's.
        public bool CanBack
        {
            get { return Navigation.CanBack; }
        }

        public bool CanForward
        {
            get { return Navigation.CanForward; }
        }

        /// <summary>
        /// Clears only the traffic settings of the member's stored format; other formatting stays.
        /// Does nothing for a null member or one without a stored format.
        /// </summary>
        public void DeleteTrafficByMember(Member m)
        {
            if (m == null || !this.FormatsCollection.ContainsKey(m.ID)) return;
            ((Ixnetra.UI.Controls.Format)FormatsCollection[m.ID]).Traffic.Clear();
        }

        /// <summary>
        /// Clears traffic for the first matching target, checked in the order Members, Columns,
        /// Rows, Values, Whole; a combined flag such as Columns|Rows clears only the column
        /// headers. Each selected member header records a bare "Traffic &lt;id&gt;" command.
        /// Formatting is regenerated afterwards.
        /// </summary>
        public virtual void DeleteTraffic(Ixnetra.UI.Controls.FormattableItemsEnum fie)
        {
            if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Members) > 0)
            {
                foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridColumnHeaders.Selection)
                {
                    DimensionSelectionItem dsi = c.Tag as DimensionSelectionItem;
                    if (dsi == null) continue;
                    DeleteTrafficByMember(dsi.Member);
                    Record(CommandsEnum.Traffic, "Traffic " + Ixnetra.News.Olap.Helper.TextEncoding.Decode(dsi.Member.ID));
                }
                foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridRowHeaders.Selection)
                {
                    DimensionSelectionItem dsi = c.Tag as DimensionSelectionItem;
                    if (dsi == null) continue;
                    DeleteTrafficByMember(dsi.Member);
                    Record(CommandsEnum.Traffic, "Traffic " + Ixnetra.News.Olap.Helper.TextEncoding.Decode(dsi.Member.ID));
                }
            }
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Columns) > 0)
                this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format.Traffic.Clear();
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Rows) > 0)
                this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format.Traffic.Clear();
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Values) > 0)
                this.DefaultCellFormat.Format.Traffic.Clear();
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Whole) > 0)
            {
                this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format.Traffic.Clear();
                this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format.Traffic.Clear();
                this.DefaultCellFormat.Format.Traffic.Clear();
            }
            RegenerateFormatting();
        }

        /// <summary>
        /// Records a script command on the report of the page holding this control.
        /// </summary>
        private void Record(CommandsEnum commandType, string fullCommand)
        {
            this.Page.Report.Record(commandType, fullCommand);
        }

        /// <summary>
        /// Merges f into the first matching target, in the same order as DeleteTraffic: selected
        /// header members through PutFormatToMember, the column or row header default, the cell
        /// default, or all three for Whole. The new format is always placed after the current one
        /// in the merge list. Formatting is regenerated afterwards.
        /// </summary>
        public virtual void ApplyFormat(Ixnetra.UI.Controls.Format f, Ixnetra.UI.Controls.FormattableItemsEnum fie)
        {
            ArrayList al = new ArrayList();
            if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Members) > 0)
            {
                foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridColumnHeaders.Selection)
                    if (c.Tag is DimensionSelectionItem)
                    {
                        DimensionSelectionItem dsi = (DimensionSelectionItem)c.Tag;
                        if (dsi.Member != null) PutFormatToMember(dsi.Member.ID, f);
                    }
                foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridRowHeaders.Selection)
                    if (c.Tag is DimensionSelectionItem)
                    {
                        DimensionSelectionItem dsi = (DimensionSelectionItem)c.Tag;
                        if (dsi.Member != null) PutFormatToMember(dsi.Member.ID, f);
                    }
            }
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Columns) > 0)
            {
                al.Add(this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format);
                al.Add(f);
                this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
            }
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Rows) > 0)
            {
                al.Add(this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format);
                al.Add(f);
                this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
            }
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Values) > 0)
            {
                al.Add(DefaultCellFormat.Format);
                al.Add(f);
                DefaultCellFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
            }
            else if ((fie & Ixnetra.UI.Controls.FormattableItemsEnum.Whole) > 0)
            {
                al.Add(this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format);
                al.Add(f);
                this.PivotAxes[A_COLUMNS].DefaultHeaderFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
                al.Clear();
                al.Add(this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format);
                al.Add(f);
                this.PivotAxes[A_ROWS].DefaultHeaderFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
                al.Clear();
                al.Add(DefaultCellFormat.Format);
                al.Add(f);
                DefaultCellFormat.Format = Ixnetra.UI.Controls.Format.MergeFormats(al);
            }
            RegenerateFormatting();
        }

        /// <summary>
        /// Headers come first, then content, because content formats depend on the header position
        /// formats.
        /// </summary>
        private void RegenerateFormatting()
        {
            this.ClearFormatting();
            this.CalculateFormatForContent();
        }

        /// <summary>
        /// Recomputes the formats of every built content cell with painting suspended.
        /// </summary>
        private void CalculateFormatForContent()
        {
            this.gridContent.Redraw = false;
            foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridContent.m_Cells)
                if (c != null)
                    c.VisualProperties = this.gridContent_CalculateCellVisualProperties(c.Row, c.Col);
            this.gridContent.Redraw = true;
        }

        /// <summary>
        /// Returns as f the merge of the formats of the selected header cells. The result flags
        /// list the targets that can be formatted: Columns, Rows, Values and Whole always, plus
        /// Members when any header cell is selected.
        /// </summary>
        public virtual Ixnetra.UI.Controls.FormattableItemsEnum WhatToFormat(out Ixnetra.UI.Controls.Format f)
        {
            f = new Ixnetra.UI.Controls.Format();

            ArrayList formatsArray = new ArrayList();

            foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridColumnHeaders.Selection)
                if (c.VisualProperties != null)
                    formatsArray.Add(c.VisualProperties.Format);

            foreach (Ixnetra.UI.Controls.Grid.Cell c in this.gridRowHeaders.Selection)
                if (c.VisualProperties != null)
                    formatsArray.Add(c.VisualProperties.Format);

            f = Ixnetra.UI.Controls.Format.MergeFormats(formatsArray);
            
            
            Ixnetra.UI.Controls.FormattableItemsEnum fie =
                (Ixnetra.UI.Controls.FormattableItemsEnum)0;

            fie =
                Ixnetra.UI.Controls.FormattableItemsEnum.Columns |
                Ixnetra.UI.Controls.FormattableItemsEnum.Rows |
                Ixnetra.UI.Controls.FormattableItemsEnum.Values |
                Ixnetra.UI.Controls.FormattableItemsEnum.Whole;

            if (this.gridRowHeaders.Selection.Count > 0 
                || this.gridColumnHeaders.Selection.Count > 0)
                fie |= Ixnetra.UI.Controls.FormattableItemsEnum.Members;

            return fie;
        }
        #endregion

        #endregion
        #region INavigatable Members

        /// <summary>
        /// Finds a member by encoded name or id. With an explicit selection, only that selection is
        /// searched, and it is returned as the match even when nothing is found. Otherwise columns,
        /// rows and filters are searched in that order and the first hit wins, with MatchDimension
        /// left null on failure.
        /// </summary>
        public Member SearchForMember(string MemberNameEncoded, out DimensionSelection MatchDimension, DimensionSelection DimensionToSearch)
        {
            Member result = null;
            MatchDimension = null;

            if (DimensionToSearch != null)
            {
                DimensionSelection ds = DimensionToSearch;
                result = ActualSearch(ds, MemberNameEncoded);
                MatchDimension = ds;
                return result;
            }


            foreach (ArrayList DimensionSelections in new ArrayList[] { this.ColumnDimensionSelections, this.RowDimensionSelections, this.FilterDimensionSelections })
            {
                foreach (DimensionSelection ds in DimensionSelections)
                {
                    result = ActualSearch(ds, MemberNameEncoded);
                    if (result != null)
                    {
                        MatchDimension = ds;
                        break;
                    }
                }
                if (result != null) break;
            }
            return result;

        }

        public Member SearchForMember(string MemberName, out DimensionSelection MatchDimension)
        {
            return SearchForMember(MemberName, out MatchDimension, (DimensionSelection)null);
        }

        #region ICalculatedMemberCapable

        /// <summary>
        /// Creates a calculated member under the dimension root. Without a suggested id, one is
        /// generated from "[&lt;dimension&gt;].[&lt;name&gt;]". The NewCalculated action is applied
        /// to the current cube now, the new member is selected, and the action is kept in
        /// FullCubeActionsList so the next Connect recreates it. The table is then rebuilt.
        /// </summary>
        public Member AddCalculatedMember(DimensionSelection dimensionInWhichToAdd, Function fn, string Name, string suggestedMemberId)
        {
            string suggMemberId;
            Dimension d = dimensionInWhichToAdd.Dimension;
            Member parent = d.Root;
            NewCalculated newCM;

            if (suggestedMemberId == null)
                suggMemberId = d.GenerateNewId("[" + dimensionInWhichToAdd.Dimension.Name + "].[" + Name + "]");
            else
                suggMemberId = suggestedMemberId;

            newCM = new NewCalculated(parent, d, suggMemberId, Name, fn);
            newCM.Go(this.Cube);
            dimensionInWhichToAdd.SetSelected(newCM.CreatedMember, true);
            this.FullCubeActionsList.Add(newCM);
            this.Rebuild();
            return newCM.CreatedMember;
        }

        public ArrayList SavedCalculatedMembers
        {
            get { return _savedCalculatedMembers; }
            set { _savedCalculatedMembers = value; }
        }

        /// <summary>
        /// Applies an UpdateCalculated action to the cube now, records it for replay on the next
        /// Connect, and rebuilds.
        /// </summary>
        public void UpdateCalculatedMember(DimensionSelection dimensionInWhichToUpdate, Function fn, Member m, string NewName)
        {
            Dimension d = dimensionInWhichToUpdate.Dimension;
            UpdateCalculated uc = new UpdateCalculated(m, d, NewName, fn);
            uc.Go(this.Cube);
            this.FullCubeActionsList.Add(uc);
            this.Rebuild();
        }

        /// <summary>
        /// Updates the first member found with that name in the dimension.
        /// </summary>
        public void UpdateCalculatedMember(DimensionSelection dimensionInWhichToUpdate, Function fn, string Name, string NewName)
        {
            Dimension d = dimensionInWhichToUpdate.Dimension;
            ArrayList members = d.GetMembersByName(Name);
            this.UpdateCalculatedMember(dimensionInWhichToUpdate, fn, (Member)members[0], NewName);
        }

        /// <summary>
        /// Deselects the member, removes it from the dimension root's children and rebuilds.
        /// </summary>
        public void DeleteCalculatedMember(DimensionSelection dimensionInWhichToDelete, Member calculatedMember)
        {
            dimensionInWhichToDelete.SetSelected(calculatedMember, false);
            dimensionInWhichToDelete.Dimension.Root.Children.Remove(calculatedMember);
            this.Rebuild();
        }
        #endregion

        public Member SelectedMember
        {
            get { return this._selectedMember; }
            set { this._selectedMember = value; }
        }

        private Member _selectedMember;

        #region Private Methods para Navegación
        /// <summary>
        /// Splits a member name into segments. A bracketed name loses its outer brackets, has "].["
        /// turned into tabs, and is split on tab, so "[Time].[2020].[Q1]" gives Time, 2020 and Q1.
        /// Any other name is split on '.', so "Time.2020" gives Time and 2020.
        /// </summary>
        private string[] GetSplittedName(string MemberName)
        {
            char c = '.';
            if (MemberName.StartsWith("[") && MemberName.EndsWith("]"))
            {
                MemberName = MemberName.Remove(0, 1);
                MemberName = MemberName.Remove(MemberName.Length - 1, 1);
                MemberName = MemberName.Replace("].[", ((char)9).ToString());
                c = (char)9;
            }

            return MemberName.Split(c);

        }

        /// <summary>
        /// Resolves a member name within a selection; only selected items count unless the
        /// selection is drill-to-bottom. An item whose id equals the name wins outright. Otherwise
        /// items named like the first segment are followed down the remaining segments, collecting
        /// each distinct member reached. A single result is returned. Failing that, for
        /// multi-segment names, the dimension's members named like the last segment are kept only
        /// if their split id starts with all the segments. Null means no match or an ambiguous one.
        /// </summary>
        private Member ActualSearch(DimensionSelection ds, string MemberName)
        {
            string[] members;

            string MemberNameAlreadyDecoded = MemberName.Clone().ToString();
            members = GetSplittedName(MemberName);
            ArrayList result = new ArrayList();

            foreach (DimensionSelectionItem dsi in ds)
            {
                if (ds.DrillToBottom || dsi.Selected)
                {
                    if (dsi.Member.ID == MemberNameAlreadyDecoded)
                    {
                        result.Clear();
                        result.Add(dsi.Member);
                        break;
                    }
                    else if (dsi.Member.Name == members[0])
                    {
                        DimensionSelectionItem DimensionChild = dsi;
                        // For a one-segment name the inner loop does nothing, so the item is added
                        // and the next pass finds it already collected and stops. With more
                        // segments, each pass walks the segments again from the member reached,
                        // ending when that walk fails or repeats a member.
                        while (DimensionChild != null && (DimensionChild.Selected || ds.DrillToBottom))
                        {
                            for (int i = 1; i < members.Length; i++) DimensionChild = GetChild(DimensionChild, members[i]);
                            if (DimensionChild != null && (DimensionChild.Selected || ds.DrillToBottom))
                            {
                                if (result.Contains(DimensionChild.Member))
                                    break;
                                result.Add(DimensionChild.Member);
                            }

                        }
                    }
                }
            }
            if (result.Count == 1) return (Member)result[0];

            if (members.Length > 1)
            {
                result = ds.Dimension.GetMembersByName(members[members.Length - 1]);
                ArrayList aux = (ArrayList)result.Clone();
                foreach (Member currentMember in result)
                {
                    string[] currentMemberMembers;
                    currentMemberMembers = GetSplittedName(currentMember.ID);

                    for (int i = 0; i < members.Length; i++)
                    {
                        if (i >= currentMemberMembers.Length || members[i] != currentMemberMembers[i])
                            aux.Remove(currentMember);
                    }
                }
                result = aux;
                if (result.Count == 1) return (Member)result[0];
            }

            // hay ambiguedad
            return null;
        }

        /// <summary>
        /// Returns the first child item whose member name matches, or null for a null item or when
        /// no child matches.
        /// </summary>
        private DimensionSelectionItem GetChild(DimensionSelectionItem dsi, string name)
        {
            if (dsi == null) return null;

            if (dsi.ChildCount > 0)
            {
                foreach (DimensionSelectionItem child in (ArrayList)dsi.Children)
                    if (child.Member.Name == name) return child;
            }

            return null;
        }
        #endregion
        #endregion

        #region IDrillThroughElement Members

        /// <summary>
        /// Reads a drill-through cell; a missing cell or an index outside the grid returns null
        /// through the catch.
        /// </summary>
        internal object GetDrillThroughCellValue(int x, int y)
        {
            try
            {
                return this.gridDrillThrough.m_Cells[x, y].Value;
            }
            catch (Exception) { return null; }
        }

        /// <summary>
        /// Returns a content cell's value rounded to its format's decimals, after making sure the
        /// cell exists, which may request its page. x is the row and y the column. Non-numeric
        /// values, including the "..." placeholder and "#ERR", fail the double cast and give null;
        /// 3.14159 with 2 decimals gives 3.14.
        /// </summary>
        internal object GetCellValue(int x, int y)
        {
            GetContentForRender(x, y);
            object result;
            try
            {
                result = this.gridContent.m_Cells[x, y].Value;
                double d = (Double)result;
                int decimals = this.gridContent.m_Cells[x, y].VisualProperties.Format.Decimals;
                d = Math.Round(d, decimals);
                result = d;
            }
            catch (Exception) { result = null; }
            return result;
        }
        #endregion

        /// <summary>
        /// Row 0 gets the header format; other rows get the numeric or string format. All cells
        /// share these three instances, so changing one restyles every drill-through cell of that
        /// kind.
        /// </summary>
        private Ixnetra.UI.Controls.Grid.CellVisualProperties gridDrillThrough_CalculateVisualProperties(int row, int col, bool isnumeric)
        {
            Ixnetra.UI.Controls.Grid.CellVisualProperties p;
            if (row == 0)
            {
                p = DrillHeaderFormat;
            }
            else
            {
                if (isnumeric)
                {
                    p = DrillNumericFormat;
                }
                else
                {
                    p = DrillStringFormat;
                }
            }
            return p;
        }

        #region Métodos para retornar el contenido cuando la cantidad de filas excede ciertos valores. 
        /// <summary>
        /// Retorna el contenido cuando la cantidad de filas excede el valor máximo soportado
        /// por la aplicación.
        /// </summary>
        /// <returns></returns>
        /// 
        public override CellToExport[][] GetCellsToExportAdditional()
        {
            return GetCellsToExportAdditional(null);
        }

        /// <summary>
        /// Exports the drill-through grid when drill-through is enabled and returns null otherwise.
        /// Row 0 is marked as headers; other rows carry their numeric flag. Missing cells are
        /// skipped, so a row can be shorter than the grid, and at most 65535 rows are returned.
        /// </summary>
        public CellToExport[][] GetCellsToExportAdditional(IProgressCallback progress)
        {
            if (!this.DrillThroughEnabled) return null;

            ArrayList r = new ArrayList();

            for (int i = 0; i < this.gridDrillThrough.Rows; i++)
            {
                ArrayList al1 = new ArrayList();
                // agregamos los datos de la tabla
                for (int j = 0; j < this.gridDrillThrough.Cols; j++)
                {
                    Ixnetra.UI.Controls.Grid.Cell tempCell = null;
                    tempCell = this.gridDrillThrough[i, j];
                    if (tempCell != null)
                    {
                        CellToExport cell = new CellToExport();
                        cell.Value = tempCell.Value.ToString();
                        if (i == 0) { cell.IsHeader = true; }
                        else
                        {
                            cell.IsHeader = false;
                            cell.IsNumeric = tempCell.isNumeric;
                        }
                        al1.Add(cell);
                    }

                }

                r.Add(al1);

                if (progress != null) progress.Increment(1);

                // HACK: solo se pueden agregar 65535 filas en cualquier Excel
                if (r.Count >= 65535) break;

            }

            Ixnetra.News.UI.CellToExport[][] ret = new Ixnetra.News.UI.CellToExport[r.Count][];
            for (int i = 0; i < r.Count; i++)
            {
                ret[i] = (Ixnetra.News.UI.CellToExport[])((ArrayList)r[i]).ToArray(typeof(Ixnetra.News.UI.CellToExport));
            }
            return ret;
        }

        #endregion


        /// <summary>
        /// Any Resizer size change re-applies all sizes of both axes.
        /// </summary>
        private void Resizer_SizesChanged(object sender, System.EventArgs e)
        {
            ApplySizesToGrid();
        }

        /// <summary>
        /// Es el evento asociado a los tuple managers, indica la cantidad de tuplas a mostrar;
        /// Llama al applysizes entonce; A diferencia del formaldatamanager, con cantidad real de columnas.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TuplesManager_TuplesReceived(object sender, TuplesReceivedEventArgs e)
        {

            // Handles a batch of tuples from a partial manager. Header grid sizes follow the
            // manager's tuple count (levels are set once), the formatting slots are resized, and
            // the content grid is updated through the Invoker. The first batch after a refresh or
            // rebuild triggers a full RefreshTable and stops there. Later batches add the new
            // columns or rows at their sorted positions and clear the loaded ranges so content is
            // requested again.
            TuplesManagerBase tm = (TuplesManagerBase)sender;
            
            // FullQueryTuplesManager, cuyas columnas no se ven a fin de la operacion
            if (tm != PivotAxes[0].TuplesManager && tm != PivotAxes[1].TuplesManager)
                return;

            if (tm.Axe.Direction == FillDirection.COLUMNS)
            {
                // La cantidad de columnas la determina el Eje de Columnas, y la cantidad de filas el eje de arriba
                this.gridColumnHeaders.Cols = tm.GetTupleCount();
                // Levels are only set while the grid has none, so a later batch does not change
                // the header depth.
                if (this.gridColumnHeaders.Rows == 0)
                    this.gridColumnHeaders.Rows = tm.GetTupleLevels();
            }
            else
            {
                // La cantidad de filas la determina el Eje de Filas y la cantidad de columnas el eje de izquierda
                this.gridRowHeaders.Rows = tm.GetTupleCount();
                if (this.gridRowHeaders.Cols == 0)
                    this.gridRowHeaders.Cols = tm.GetTupleLevels();
            }
            tm.Axe.CellFormatByPosition.Redim(tm.GetTupleCount());

            if (Features.Current.ContainsKey(FeaturesEnum.AsyncPivot))
            {
                Application.DoEvents();
            }
            if (!this._refreshed)
            {
                this.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(this.Invoker.RefreshTable));
                _refreshed = true;
                return;
            }
            else
            {
                if (tm.Axe.Direction == FillDirection.COLUMNS)
                {
                    // Content rows are synced to the row headers before columns are added, so the
                    // grids keep the same size; rows below do the same with columns.
                    if (this.gridContent.Rows != this.gridRowHeaders.Rows) 
                        this.gridContent.Rows = this.gridRowHeaders.Rows;
                    this.Invoker.DoInvoke(new IntArrayDelegate(this.Invoker.AddColsToContent), new object[] { e.SortedPositions });
                }
                else
                {
                    if (this.gridContent.Cols != this.gridColumnHeaders.Cols) this.gridContent.Cols = this.gridColumnHeaders.Cols;
                    this.Invoker.DoInvoke(new IntArrayDelegate(this.Invoker.AddRowsToContent), new object[] { e.SortedPositions });
                }
            }
            ClearRectangles();
            }

        /// <summary>
        /// False until the first tuples batch after internalRefresh or an asynchronous Rebuild has
        /// triggered a full table refresh.
        /// </summary>
        private bool _refreshed = false;

		/// <summary>
		/// The control load notification rebuilds the table; other notifications are ignored here.
		/// </summary>
		private void PivotTable_Notify(NotifyEnum Notification)
		{
			switch (Notification)
			{
				case NotifyEnum.CONTROL_LOAD:
					Rebuild();
					break;
			}
		}


		#region Methods and properties for multithread asynchronous pivot painting -----------------

        /// <summary>
        /// Set by the content selection handler when drill-through fails; the ShowDrill setter
        /// consumes it.
        /// </summary>
        private bool _cancelForError = false;

        /// <summary>
        /// Traído de las Views. Cancela la operación corriente y desactiva el valor 
        /// de _cancelForError. 
        /// </summary>
        public virtual bool ShowDrill 
        {
            get
            {
                return _showDrill;
            }
            // Setting the same value does nothing. Turning the view on refreshes drill-through for
            // the current selection. If that fails, the selection handler sets _cancelForError,
            // and this setter turns the view back off and clears the flag without raising
            // ViewChanged.
            set
            {
                if (_showDrill == value) return;
                _showDrill = value;
                if (_showDrill)
                    UpdateDrillThrough();
                if (!_cancelForError)
                    OnViewChanged();
                else
                {
                    _cancelForError = false;
                    _showDrill = false;
                }
            }
        }

        [DoNotSave]
        public bool DrillThroughEnabled { 
            get { return _drillThroughEnabled; }
            // Raises ViewChanged on every assignment, even of the same value.
            set 
            {
                _drillThroughEnabled = value;
                OnViewChanged();
            }
        }

        /// <summary>
        /// Prepara la celda de contenido para su dibujado y, si sus datos no fueron pedidos
        /// todavía, lanza la consulta del rango que la rodea.
        /// </summary>
        internal bool GetContentForRender(int row, int col)
        {
            // Makes the cell drawable and requests its data if needed. A missing cell is created
            // as a "..." waiting cell with its format, and a cell whose format was cleared gets it
            // recomputed. Returns true when a loaded range covers the cell, and false when a
            // failed range covers it or a new request was just sent.
            if (row >= gridContent.Rows || col >= gridContent.Cols || gridContent[row, col] == null)
            {
                Ixnetra.UI.Controls.Grid.Cell c = new Ixnetra.UI.Controls.Grid.Cell(gridContent, "...");
                c.bWaiting = true;
                gridContent[row, col] = c;
                c.VisualProperties = gridContent_CalculateCellVisualProperties(row, col);
            }
            else if (gridContent[row, col].VisualProperties == null)
            {
                gridContent[row, col].VisualProperties = gridContent_CalculateCellVisualProperties(row, col);
            }

            // Si la celda ya fue traída (o dio error) no se vuelve a pedir
            foreach (Rectangle r in DataRectangles)
                if (r.Contains(col, row)) return true;
            foreach (Rectangle r in ErrorRectangles)
                if (r.Contains(col, row)) return false;

            // The grid is tagged with the current id before it is incremented; the new query gets
            // the incremented value.
            gridContent.GenerationId = ConsultaId;
            // The request is a page of PIVOT_TABLE_COLUMNS_PER_PAGE by PIVOT_TABLE_ROWS_PER_PAGE
            // centered on the cell, shifted to start at 0 where it would go negative. With pages
            // of 20 columns and 40 rows, a request for row 5, column 3 would start at column -7,
            // row -15 and is moved to 0, 0.
            Rectangle rRange = new Rectangle(col - Constants.PIVOT_TABLE_COLUMNS_PER_PAGE / 2,
                                             row - Constants.PIVOT_TABLE_ROWS_PER_PAGE / 2,
                                             Constants.PIVOT_TABLE_COLUMNS_PER_PAGE,
                                             Constants.PIVOT_TABLE_ROWS_PER_PAGE);
            if (rRange.Left < 0) rRange.Offset(Math.Abs(rRange.Left), 0);
            if (rRange.Top < 0) rRange.Offset(0, Math.Abs(rRange.Top));

            // Desplazamos el rango para no volver a pedir zonas ya cargadas
            foreach (Rectangle r in DataRectangles)
            {
                // A loaded range that spans the request's full width and contains its left-top or
                // left-bottom corner pushes the request vertically off it. With a loaded range at
                // rows 50-89 and a request at rows 30-69, the bottom corner is inside and the
                // request lies above, so it moves to start at 50 - 40 = 10 and covers rows 10-49.
                if (r.Left <= rRange.Left && r.Right >= rRange.Right)
                {
                    if (r.Contains(rRange.Left, rRange.Top) || r.Contains(rRange.Left, rRange.Bottom))
                    {
                        if (rRange.Top < r.Top)
                            rRange.Location = new Point(rRange.Left, r.Top - rRange.Height);
                        else
                            rRange.Location = new Point(rRange.Left, r.Bottom + 1);
                    }
                }
                else if (r.Top <= rRange.Top && r.Bottom >= rRange.Bottom)
                {
                    // The same applies to a loaded range spanning the full height, with the
                    // request moved to its left or right. If moving left would cross 0, the
                    // request starts at 0 and is narrowed: a loaded range starting at column 5 and
                    // a request 20 wide give start 0 and width 5.
                    if (r.Contains(rRange.Left, rRange.Top) || r.Contains(rRange.Right, rRange.Top))
                    {
                        if (rRange.Left < r.Left)
                        {
                            int newLeft = r.Left - rRange.Width;
                            if (newLeft < 0)
                            {
                                rRange.Location = new Point(0, rRange.Top);
                                rRange.Width += newLeft;
                            }
                            else
                                rRange.Location = new Point(newLeft, rRange.Top);
                        }
                        else
                            rRange.Location = new Point(r.Right + 1, rRange.Top);
                    }
                }
            }

            // Each request gets a new ConsultaId. It tags the cells the request loads, so
            // InsertaCelda can add up values that several cubes return for the same cell.
            ConsultaId++;
            // The query carries RefreshId, so results arriving after a refresh are dropped.
            PivotTableRunningQuery query = new PivotTableRunningQuery(this, rRange, ConsultaId, RefreshId);
            query.FillTableContent();
            return false;
        }

        /// <summary>
        /// Forgets loaded and failed ranges so cells are requested again.
        /// </summary>
        internal void ClearRectangles()
        {
            DataRectangles.Clear();
            ErrorRectangles.Clear();
        }

        /// <summary>
        /// Records a loaded range, newest first. A range starting at the origin bumps RefreshId,
        /// which makes content queries started before it drop their results. A range ending within
        /// the first 100 rows and columns also refreshes the chart.
        /// </summary>
        internal void DataRectanglesAdd(Rectangle realRect)
        {
            DataRectangles.Insert(0, realRect);
            if (realRect.Left == 0 && realRect.Top == 0)
                RefreshId++;
            if (realRect.Right <= 100 && realRect.Bottom <= 100)
                RefreshDataInChart();
        }

        public virtual void RefreshDataInChart()
        {
        }

        public virtual void ForceChartCreation()
        {
        }

        // Máscara de cubos comunes a todas las dimensiones de filas y columnas
        private int GetCurrentMask()
        {
            // ANDs the merge masks of the row and column dimensions, leaving out the cubes
            // dimension, to get the cubes that every one of them belongs to; masks 3 and 5 give 1,
            // the first cube only. With no such dimension every bit stays set.
            int mask = int.MaxValue;
            foreach (DimensionSelection ds in RowDimensionSelections)
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                    mask &= ds.Dimension.MergeMask;
            foreach (DimensionSelection ds in ColumnDimensionSelections)
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                    mask &= ds.Dimension.MergeMask;
            return mask;
        }

        private void QueryToHeaders(object[] results)
        {
            // One result per cube, in the cubes' order; the last slot holds the calculated members' headers, of no cube.
            for (int n = 0; n < results.Length; n++)
            {
                if (results[n] != null)
                {
                    QueryResults qr = (QueryResults)results[n];
                    ArrayList rowHeaders, colHeaders, rowSortValues, colSortValues;
                    qr.GetHeaders(out rowHeaders, out colHeaders, out rowSortValues, out colSortValues);
                    LoadHeadersArrays(rowHeaders, colHeaders, rowSortValues, colSortValues, n < OlapCubeCount ? (OlapCube)OlapCube[n] : null);
                }
            }
        }

        /// <summary>
        /// Runs the header query remotely with the partial flags, both sort tuples and per-axis
        /// hide options: slot 0 holds "ZEROS" and slot 1 "MISSING" when the axis hides them, null
        /// otherwise. On cancellation it bumps RebuildId, so other header fills of this rebuild end
        /// with ThreadCancelException once their query returns. It then raises completion and
        /// rethrows.
        /// </summary>
        private object[] ExecuteQueryHeaders(Query query)
        {
            object[] results = null;
            bool rowsPartial = this.PivotAxes[1].TuplesManager is PartialTuples;
            bool colsPartial = this.PivotAxes[0].TuplesManager is PartialTuples;
            string[] rowsHide = new string[2];
            string[] colsHide = new string[2];

            if (this.PivotAxes[1].HideZero) rowsHide[0] = "ZEROS";
            if (this.PivotAxes[0].HideZero) colsHide[0] = "ZEROS";
            if (this.PivotAxes[1].HideMissing) rowsHide[1] = "MISSING";
            if (this.PivotAxes[0].HideMissing) colsHide[1] = "MISSING";

            try
            {
                results = (object[])Rules.Call("OlapCubes.MultipleExecuteHeaders", new object[] {
                    query.MultipleExecuteParams,
                    query.Calculus,
                    rowsPartial,
                    colsPartial,
                    this.PivotAxes[1].SortTuple,
                    this.PivotAxes[0].SortTuple,
                    rowsHide,
                    colsHide });
            }
            catch (CancelException e)
            {
                RebuildId++;
                OnRebuildCompleted();
                throw e;
            }
            return results;
        }

        /// <summary>
        /// Runs the content query remotely; cancellation is handled as for the header query.
        /// </summary>
        private object[] ExecuteQueryContent(Query query)
        {
            object[] results = null;
            try
            {
                results = (object[])Rules.Call("OlapCubes.MultipleExecute", new object[] {
                    query.MultipleExecuteParams,
                    query.Calculus });
            }
            catch (CancelException e)
            {
                RebuildId++;
                OnRebuildCompleted();
                throw e;
            }
            return results;
        }

        /// <summary>
        /// Turns the per-cube results into cell sets and loads each with the cube at its index;
        /// only slots holding QueryResults are loaded. If a refresh happened during the conversion,
        /// everything is dropped before any cell is written. The slot at index OlapCubeCount holds
        /// the results of calculated members, loaded separately.
        /// </summary>
        private void QueryToContent(object[] results, int QueryRefreshId, int iConsultaId)
        {
            Ixnetra.News.Olap.LightCellSet[] cellSets = new Ixnetra.News.Olap.LightCellSet[results.Length + 1];
            for (int n = 0; n < results.Length; n++)
            {
                if (results[n] != null && results[n] is QueryResults)
                {
                    cellSets[n] = ((QueryResults)results[n]).GetCellSet();
                    // Si se refrescó mientras tanto, los datos ya no sirven
                    if (RefreshId != QueryRefreshId) return;
                }
            }

            for (int n = 0; n < cellSets.Length; n++)
            {
                if (cellSets[n] != null)
                    LoadCS(cellSets[n], iConsultaId, (OlapCube)OlapCube[n]);
            }

            // Resultados de los miembros calculados
            if (results[OlapCubeCount] != null)
            {
                ArrayList calculated = (ArrayList)results[OlapCubeCount];
                LoadResultsArray(calculated, iConsultaId);
            }
        }

        /// <summary>
        /// Finishes a loaded range. Cells still missing get an empty cell with its format, waiting
        /// "..." cells are emptied, and each cell takes its size from the headers. While drilling
        /// through, the previously drilled cell is reselected by its tuples, or the first visible
        /// cell when those tuples are gone.
        /// </summary>
        private void ClearDots(Rectangle rReal)
        {
            if (gridContent.m_Cells == null) return;
            if (rReal.Width > 0 && rReal.Height > 0)
                for (int col = rReal.Left; col < rReal.Right; col++)
                    for (int row = rReal.Top; row < rReal.Bottom; row++)
                    {
                        Ixnetra.UI.Controls.Grid.Cell c = null;
                        if (row < gridContent.Rows && col < gridContent.Cols)
                            c = gridContent.m_Cells[row, col];
                        if (c == null)
                        {
                            c = new Ixnetra.UI.Controls.Grid.Cell(gridContent, "");
                            gridContent[row, col] =  c ;
                            c.VisualProperties = gridContent_CalculateCellVisualProperties(row, col);
                        }
                        else if (c.bWaiting)
                        {
                            c.bWaiting = false;
                            c.ValueText = "";
                        }
                        this.CheckContentSize(row, col);
                    }
            if (IsDoingDrillThrough && CellForDrillThroughTupleX != null && CellForDrillThroughTupleY != null)
            {
                int x = PivotAxes[A_COLUMNS].TuplesManager.GetTuplePosition(CellForDrillThroughTupleX);
                int y = PivotAxes[A_ROWS].TuplesManager.GetTuplePosition(CellForDrillThroughTupleY);
                if (x != -1 && y != -1)
                {
				    // If adding to the selection runs internalDrillThrough, this flag makes it
				    // invert DrillThroughSortDirection instead of resetting it. The sort then
				    // inverts it once more, so the grid keeps the order the user last chose.
				    _internalOrdering = true;
                    gridContent.Selection.Add(gridContent[y, x]);
				    _internalOrdering = false;
			    }
                else
                {
                    Ixnetra.UI.Controls.Grid.Cell c=gridContent.GetFirstVisibleCell();
                    if(c!=null)
                        gridContent.Selection.Add(c);
                }
            }
        }

        /// <summary>
		/// Rellena el contenido de la tabla dinámica con la información especificada 
		/// en el rectángulo pasado por parámetro.
		/// </summary>
		/// <param name="rRange">Rectángulo que determina el rango de celdas a pedir</param>
        /// <param name="iConsultaId">Id. de consulta para tildar luego los datos traídos</param>
		internal Rectangle FillTableContent(Rectangle rRange, int QueryRefreshId, int iConsultaId)
		{
            // Builds the content query for the requested range, which also yields the range really
            // covered; a null query means there is nothing to fetch. ClearDots runs in finally, so
            // the cells of the range stop showing "..." even when the query fails. Returns the
            // covered range.
            Rectangle rReal;
			Query query = BuildQuery(rRange, false, out rReal);
            if (query == null) return rReal; 

			try
			{
				object[] results = ExecuteQueryContent(query);
				QueryToContent(results, QueryRefreshId, iConsultaId);
            }
            catch (Exception e)
			{
                throw e;
			}
            finally
            {
                ClearDots(rReal);
            }
			return rReal;
		}

		/// <summary>
		/// Rellena el Header de la tabla dinámica con la información especificada 
		/// en el rectángulo pasado por parámetro.
		/// </summary>
		/// <param name="rRange">Rectángulo que determina el rango de celdas a pedir</param>
		/// <returns>Retorna el rectángulo con el rango de celdas válidas de header</returns>
		internal Rectangle FillTableHeaders(Rectangle rRange, int RebuildId)
		{
            // Builds and loads header data for a range. The lock covers building the query and
            // loading the results but not the remote call. The RebuildId checks before and after
            // throw ThreadCancelException when a newer Rebuild started in the meantime, so stale
            // headers are not loaded.
            Rectangle rReal;
            Query query;
			lock(this)
			{
				if (RebuildId != this.RebuildId) throw new ThreadCancelException();

				query = BuildQuery(rRange, true, out rReal);
				if (query == null) return  rReal;
			}

			object[] results = ExecuteQueryHeaders(query);

			lock(this)
			{
				if (RebuildId != this.RebuildId) throw new ThreadCancelException();

				QueryToHeaders(results);
			}

			return rReal;
		}

		private void RemoveQueriesWithDimensionsWithNoMembers(ReportDef[] reports)
		{
			// Sets to null any report whose column or row axis has a dimension node without
			// members.
			for (int n = 0; n < reports.Length; n++)
			{
				ArrayList l = new ArrayList(reports[n].QueryDef.ColumnsAxis.ChildrenArray);
				if(reports[n].QueryDef.RowsAxis != null && reports[n].QueryDef.RowsAxis.ChildrenArray != null)
				{
					l.AddRange(reports[n].QueryDef.RowsAxis.ChildrenArray);
				}
				foreach(ReportNodeDimension v in l) 
				{
					if (v.Children.Count == 0 )
					{
						reports[n] = null;
						break;
					}
				}
			}
		}

        internal void FillDrillThroughTableContent(int row, int col)
        {
            // Builds and runs the drill-through query for the content cell at row, col. Only cubes
            // whose "TH" property is true get a query. Each axis adds its dimensions, and a
            // failure there returns without touching the grid. A cube is sent when its bit is in
            // the common mask, its column and row nodes are non-empty and, with several cubes, the
            // cubes dimension allows it. DrillRowsLimit goes with the call, and the result refills
            // the drill-through grid.
            try
            {
                int mask = GetCurrentMask();

                if (!IsDoingDrillThrough) return;

                ReportNodeRoot[] drillThroughQuery = new ReportNodeRoot[OlapCubeCount];

                for (int i = 0; i < drillThroughQuery.Length; i++)
                {
                    if ((((OlapCube)this.OlapCube[i]).Properties != null)
                        && ((bool)((OlapCube)this.OlapCube[i]).Properties["TH"] == true))
                    {
                        drillThroughQuery[i] = new ReportDef().QueryDef;
                        drillThroughQuery[i].UniqueName = ((OlapCube)this.OlapCube[i]).CubeName;
                    }
                }

                if (!AddDimensionSelectionCollectionToDrillThroughAxis(drillThroughQuery,
                    AxisType.COLUMNS, this.ColumnDimensionSelections, mask, row, col))
                    return;

                if (!AddDimensionSelectionCollectionToDrillThroughAxis(drillThroughQuery,
                    AxisType.ROWS, this.RowDimensionSelections, mask, row, col))
                    return;

                if (FilterDimensionSelections.Count > 0 && !AddDimensionSelectionCollectionToDrillThroughAxis(drillThroughQuery,
                    AxisType.FILTERS, this.FilterDimensionSelections, mask, row, col))
                    return;

                int tempMask = mask;
                object[] o = new object[drillThroughQuery.Length];
                string[] enabledCubesIDsForNoCubeMembers = new string[drillThroughQuery.Length];

                for (int i = 0; i < drillThroughQuery.Length; i++)
                {
                    if ((tempMask & 1) == 1)
                    {
                        // With several cubes, each cubes-dimension selection decides whether cube
                        // i is used: it is allowed when the selection's root is selected on the
                        // filters or the selection contains the cube's id member. The last such
                        // selection checked has the final say.
                        bool onlyGenericNoCubes = true;
                        if (OlapCubeCount > 1)
                        {
                            foreach (ArrayList al in new ArrayList[] { this.FilterDimensionSelections, this.RowDimensionSelections, this.ColumnDimensionSelections })
                            {
                                foreach (DimensionSelection ds in al)
                                {
                                    if (ds.Dimension.DimensionType == Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                                    {
                                        onlyGenericNoCubes = false;
                                        if (ds.GetSelected(ds.Dimension.Root) && al == this.FilterDimensionSelections)
                                        {
                                            onlyGenericNoCubes = true;
                                        }

                                        else if (ds.GetMemberByID(FullCubeMerger.GetCubeId(((OlapCube)this.OlapCube[i]))) != null)
                                            onlyGenericNoCubes = true;
                                    }
                                }
                            }
                        }

                        // Si tiene tamaño 0, no hay miembros enganchados al cubo:
                        if (drillThroughQuery[i].ColumnsAxis.ChildrenArray.Count != 0
                            && drillThroughQuery[i].RowsAxis.ChildrenArray.Count != 0)
                        {
                            if (onlyGenericNoCubes)
                                o[i] = new object[] { OlapCube[i], drillThroughQuery[i] };
                        }
                    }
                    tempMask >>= 1;
                }
                object[] o2 = new object[] { o, 0, DrillRowsLimit, enabledCubesIDsForNoCubeMembers };
                DataTable[] dt = (DataTable[])Rules.Call("OlapCubes.MultipleDrillThrough", o2);
                this.gridDrillThroughFill(dt);
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        #region metodos para crear calculatedmembers para datamanager

        private CalculusStruct CreateCalculusStruct()
        {
            // Collects, per dimension name, copies of the calculated members of each selection on
            // columns and rows. Filters contribute only their first selected member when it is
            // calculated, or an empty list otherwise. The cubes dimension is left out.
            CalculusStruct cs = new CalculusStruct();

            for (int i = 0; i < this.ColumnDimensionSelections.Count; i++)
            {
                DimensionSelection ds = (DimensionSelection)ColumnDimensionSelections[i];
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)

                    cs.ColumnsCalculatedMembersByDimension.Add(ds.Dimension.Name, CloneMemberArray(ds.CalculatedPlainGetAll(), ds ));
            }
            for (int i = 0; i < this.RowDimensionSelections.Count; i++)
            {
                DimensionSelection ds = (DimensionSelection)RowDimensionSelections[i];
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                    cs.RowsCalculatedMembersByDimension.Add(ds.Dimension.Name, CloneMemberArray(ds.CalculatedPlainGetAll(), ds));
            }
            for (int i = 0; i < this.FilterDimensionSelections.Count; i++)
            {
                DimensionSelection ds = (DimensionSelection)FilterDimensionSelections[i];
                if (ds.Dimension.DimensionType != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                {
                    // HACK: en el caso de los filters, solo se añadirán los calculados que estén
                    // seleccionados
                    DimensionSelectionItem dsi = ds.GetFirstSelected();
                    if (dsi != null && dsi.Member.MemberType == MemberType.CalculatedMember)
                    {
                        cs.FiltersCalculatedMembersByDimension.Add(ds.Dimension.Name, CloneMemberArray(new Member[] { dsi.Member }, ds));
                    }
                    else
                        cs.FiltersCalculatedMembersByDimension.Add(ds.Dimension.Name, new ArrayList());

                }
            }
            return cs;
        }

        /// <summary>
        /// Genera un clon de todos los miembros calculados 
        /// </summary>
        /// <param name="array"></param>
        /// <returns></returns>
        private ArrayList CloneMemberArray(Member[] array, DimensionSelection ds)
        {
            // Copies members so the query works on separate objects. A ShadowMember is replaced by
            // the member it shadows, each copy keeps the id, type and merge mask, and a calculated
            // copy points to the same RootFunction object as the member it copies.
            ArrayList al= new ArrayList( array.Length );

            
            // Clonamos los calculados (los únicos que no pueden estar ded inmutables)
            // de forma de no tocar el arbol de las funciones originales de los miembros de la dimension
            for (int i=0;i<array.Length;i++)
            {
                Member m = array[i];
                Member m2;

                if (m is ShadowMember) {
                    
                    m = ds.GetMemberByID(((ShadowMember)m).ShadowedMemberId);
                }

                if (m is CalculatedMember)
                {
                    m2 = new CalculatedMember(m.ID);

                    ((CalculatedMember)m2).RootFunction = ((CalculatedMember)m).RootFunction;
                }
                else
                {
                    m2 = new Member(m.ID);
                }
                m2.MemberType = m.MemberType;
                m2.MergeMask = m.MergeMask;
                al.Add(m2);
            }
            return al;
        }
        #endregion


        /// <summary>
        /// Crea las queries que resuelven los calculados a partir de las queries originales.
        /// </summary>
        /// <param name="reportCalculated">Queries de los calculados, se crean a partir de las originales</param>
        /// <param name="report">Queries originales</param>
        /// <param name="MergeMask">Máscara de cubos a considerar</param>
        private void AddCalculatedQueries
            (ReportDef[] reportCalculated, ReportDef[] report, int MergeMask, out int CalculatedMembersFound )
        {
            // ReportNodeRoot: ColumnsAxis - RowsAxis - FilterAxis

            CalculatedMembersFound = 0;
            // For each selected calculated member, the members its function references are added
            // to a per-cube copy of the report, on the axis where the calculated member's
            // dimension sits, so the data they need is fetched. A copy is made by a
            // serialize-deserialize round trip the first time a cube needs one. Total members and
            // the cubes dimension are skipped, and filter nodes are finally moved into the
            // columns. CalculatedMembersFound counts all calculated members, selected or not.
            Serializator serializator = new Serializator();
            string[] lastDimension = new string[reportCalculated.Length];
            ReportNodeDimension[] lastRnd = new ReportNodeDimension[reportCalculated.Length];

            foreach (ArrayList al in new ArrayList[]{this.ColumnDimensionSelections, this.RowDimensionSelections, this.FilterDimensionSelections})
            {
                foreach (DimensionSelection ds  in al )
                {
                    for (int i = 0;
                         i < ds.CalculatedPlainCount;
                         i++)
                    {
                        Member m = ds.CalculatedPlainGet(i);
                        if (ds.GetSelected(m))
                        {
                            CalculatedMember cm = (CalculatedMember)m;
                            // el MemberRef incluye al dimension dentro de su constructor:
                            MemberRef[] refs = cm.RootFunction.GetAllReferencedMembers();
                            {
                                foreach (MemberRef mr in refs)
                                {
                                    Member m2 = mr.Member;
                                    DimensionSelection referencedDS = GetDimensionSelectionByName(mr.Dimension);
                                    if (m2.MemberType != MemberType.TotalCalculated
                                        && referencedDS.Dimension.DimensionType
                                                != Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                                    {
                                        // Same bit routing as
                                        // AddMemberToRootNodeDimensionArrayWithMask: bit i of the
                                        // referenced member's mask selects report i.
                                        int maskedMergeMask = m2.MergeMask & MergeMask;
                                        if (maskedMergeMask > 0)
                                        {
                                            for (int i2 = 0; i2 < reportCalculated.Length; i2++)
                                            {
                                                // Si el miembro pertenece al cubo de este querydef en particular, se
                                                // añade al query correspondiente
                                                if ((maskedMergeMask & 1) == 1)
                                                {
                                                    if (reportCalculated[i2] == null)
                                                    {
                                                        MemoryStream ms = new MemoryStream();
                                                        serializator.Serialize(ms, report[i2]);
                                                        ms.Seek(0, SeekOrigin.Begin);
                                                        reportCalculated[i2]
                                                            = (ReportDef)serializator.Deserialize(ms);
                                                        ms.Close();
                                                    }
                                                    // The node of the dimension last looked up is cached
                                                    // per report, so consecutive references to one
                                                    // dimension skip the lookup.
                                                    if (lastDimension[i2]
                                                            != referencedDS.Dimension.Name)
                                                    {
                                                        lastRnd[i2]
                                                            = reportCalculated[i2].QueryDef
                                                                    .GetDimensionByName(referencedDS.Dimension.Name);
                                                        lastDimension[i2]
                                                            = referencedDS.Dimension.Name;
                                                    }

                                                    bool bFound = false;
                                                    if (lastRnd[i2] != null
                                                        && lastRnd[i2].Children[m2.DereferencedID] != null)
                                                        bFound = true;

                                                    if (!bFound)
                                                    {
                                                        ReportNodeMember rnm
                                                            = new ReportNodeMember();
                                                        rnm.Name = m2.Name;
                                                        rnm.UniqueName
                                                            = m2.DereferencedID;

                                                        // HACK
                                                        if (lastRnd[i2] == null)
                                                        {
                                                            // No node yet: one is created on the axis where the
                                                            // calculated member's own selection sits and is
                                                            // remembered.
                                                            ReportNodeDimension rnd
                                                                = new ReportNodeDimension();
                                                            rnd = new ReportNodeDimension();
                                                            rnd.Name = referencedDS.Dimension.Name;
                                                            rnd.UniqueName
                                                                = referencedDS.Dimension.Name;
                                                            if (al == this.ColumnDimensionSelections)
                                                                reportCalculated[i2].QueryDef.ColumnsAxis.ChildrenArray.Add(rnd);
                                                            else if (al == this.RowDimensionSelections)
                                                                reportCalculated[i2].QueryDef.RowsAxis.ChildrenArray.Add(rnd);
                                                            else if (al == this.FilterDimensionSelections)
                                                                reportCalculated[i2].QueryDef.FilterAxis.ChildrenArray.Add(rnd);
                                                            lastRnd[i2] = rnd;
                                                        }

                                                        lastRnd[i2].Children.Add(rnm);
                                                    }
                                                }
                                                maskedMergeMask >>= 1;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    CalculatedMembersFound += ds.CalculatedPlainCount;
                }
            }

            for (int i2 = 0; i2 < reportCalculated.Length; i2++)
            {
                if (reportCalculated[i2] != null)
                {
                    ReportNodeRoot qd = (ReportNodeRoot)reportCalculated[i2].QueryDef;

                    // Muevo todo el Filter al Eje de Columnas:
                    qd.ColumnsAxis.ChildrenArray.AddRange(qd.FilterAxis.ChildrenArray);
                    qd.FilterAxis.ChildrenArray.Clear();
                }
            }
        }


        private void LoadHeadersArrays(
            ArrayList QueryRowHeaders
            , ArrayList QueryColHeaders
            , ArrayList QueryRowSortValues
            , ArrayList QueryColSortValues
            , OlapCube loadedCube)
        {
            // Turns the header tuples of one result into positions for partial managers; index 0
            // is columns and 1 rows. The dimension order is read from the first tuple, and the
            // cubes dimension element is inserted when the axis holds it. GetTuplesUsingShadow
            // expands each tuple into one or more pivot tuples, each repeating the tuple's sort
            // value or null. Complete managers do not receive the data. With several cubes, a
            // result without a cube throws.
            ArrayList[] QueryHeaders = { QueryColHeaders, QueryRowHeaders };
            ArrayList[] TupleMembers = { null, null };
            ArrayList[] TupleSortValues = { null, null };
            
            ArrayList[] QuerySortValues = { QueryColSortValues, QueryRowSortValues };

            foreach (int n in new int[] { A_COLUMNS, A_ROWS })
            {
                TupleMembers[n] = new ArrayList();
                TupleSortValues[n] = new ArrayList();

                if (QueryHeaders[n] != null)
                {

                    int CubesDimensionPosition = Axes[n].GetCubesDimensionPosition();

                    int[] DimensionsOrder;

                    if (QueryHeaders[n].Count > 0)
                    {
                        string[] singleTupleVar = (string[])QueryHeaders[n][0];
                        DimensionsOrder = Axes[n].GetDimensionsOrderAsInTuple(singleTupleVar, CubesDimensionPosition);
                    }
                    else
                        DimensionsOrder = new int[] { };



                    if (this.OlapCubeCount > 1 && loadedCube == null)
                        throw new Exception("Cubes Dimension is not supported in columns while hidding or sorting rows and using calculated cells");

                    for (int posX = 0; posX < QueryHeaders[n].Count; posX++)
                    {
                        string[] tuple = (string[])QueryHeaders[n][posX];

                        if (CubesDimensionPosition != -1)
                        {
                            tuple = InsertCubeDimensionElement(tuple, n, loadedCube,
                                DimensionsOrder);
                        }

                        ArrayList newTuples = Axes[n].TuplesManager.GetTuplesUsingShadow(tuple);

                        TupleMembers[n].AddRange(newTuples);

                        if (QuerySortValues[n] != null)
                        {
                            for (int i = 0; i < newTuples.Count; i++)
                            {
                                if (QuerySortValues[n].Count > 0)
                                {
                                    TupleSortValues[n].Add(QuerySortValues[n][posX]);
                                }
                                else
                                {
                                    TupleSortValues[n].Add(null);
                                }
                            }
                        }
                    }
                }

                if (this.PivotAxes[n].TuplesManager is PartialTuples)
                {
                    PartialTuples pts = (PartialTuples)this.PivotAxes[n].TuplesManager;
                    if (TupleMembers[n] != null)
                    {
                        pts.PositionsReceive(TupleMembers[n], TupleSortValues[n]);
                    }
                }

            }


        }

        /// <summary>
        /// Inserta un cube Dimension Element en las headers retornadas de la query. Esto es necesario
        /// ya que se ha pedido el ordenamiento de los headers, y ésto significa que en los headers
        /// no se pone este miembro específico del cubo.
        /// </summary>
        /// <param name="Tuple"></param>
        /// <returns></returns>
        private string[] InsertCubeDimensionElement(string[] Tuple, int AxeOfTuple, OlapCube loadedCube, int[] DimensionOrder)
        {
            // Rebuilds a tuple in the axis dimension order. Each entry of DimensionOrder supplies
            // the element for the next slot, except that the cubes-dimension slot receives the
            // loaded cube's id. The array has one slot more than the axis has dimensions, and
            // slots past DimensionOrder stay null.
            string[] res = new string[PivotAxes[AxeOfTuple].DimensionSelections.Count + 1];

            int k = 0;
            for (int i = 0; i < DimensionOrder.Length; ++i)
            {
                if ((((DimensionSelection)PivotAxes[AxeOfTuple].DimensionSelections[i]).
                    Dimension.DimensionType) == Ixnetra.News.Olap.Helper.DimensionTypeEnum.NoCubeMembers)
                    res[k++] = FullCubeMerger.GetCubeId(loadedCube);
                else
                    res[k++] = Tuple[DimensionOrder[i]];
            }
            return res;
        }

		/// <summary>
		/// Genera el conjunto de tuplas para los header en base a la información 
		/// retornada por la query
		/// </summary>
		/// <param name="results">Array con los resultados de la query</param>
		private void LoadResultsArrayHeaders(ArrayList results, ArrayList RowHeaders, ArrayList ColHeaders )
		{
            // Splits each result's column and row tuple on tabs and appends them to the header
            // lists.
            foreach (Ixnetra.News.Olap.Helper.Functions.Result header in results)
            {
                ColHeaders.Add(header.ColumnTuple.Split('\t'));
                RowHeaders.Add(header.RowTuple.Split('\t'));
            }
		}


        private void CheckContentSize(int row, int col)
        {
            // Copies the header column width and row height to the content cell so both grids stay
            // aligned.
            int w = gridColumnHeaders.GetColWidth(col);
            int wContent = gridContent.GetColWidth(col);
            int h = gridRowHeaders.GetRowHeight(row);
            int hContent = gridContent.GetRowHeight(row);
            if (w != wContent)
                gridContent.SetColWidth(col, w);
            if (h != hContent)
                gridContent.SetRowHeight(row, h);
        }
        /// <summary>
        /// El pasaje de los valores hacia el pivot se hace acá
        /// </summary>
        /// <param name="cs">Conjunto de celdas retornado por la query</param>
        /// <param name="consultaId">Id. de la consulta realizada</param>
        private void LoadCS(Ixnetra.News.Olap.LightCellSet cs, int consultaId, OlapCube loadedCube)
        {
			// Cache de tuplas para no hacer comparaciones
			string[][] TuplesHeadersXCells = new string[cs.Axes[A_COLUMNS].PositionsCount][];
			// Loads one cube's cell set. Each position's members are rearranged into the pivot's
			// tuple order, with the cube id filling the cubes-dimension slot (-1 in the order).
			// They are then matched to each pivot position showing that tuple, and the value is
			// inserted at each matching column and row pair. Unmatched tuples throw only when
			// neither axis uses PartialTuples.
			string[][] TuplesHeadersYCells = new string[cs.Axes[A_ROWS].PositionsCount][];

            int[] Axecs0_DimensionsOrder;
            int[] Axecs1_DimensionsOrder;

            //X
            if (cs.Axes[A_COLUMNS].PositionsCount > 0)
            {
                System.Collections.IList singleTupleVar = cs.Axes[A_COLUMNS].Positions(0);
                string[] temp = GetTupleFromPosition(singleTupleVar);
                int CubesDimensionPosition = Axes[A_COLUMNS].GetCubesDimensionPosition();
                Axecs0_DimensionsOrder = Axes[A_COLUMNS].GetDimensionsOrderAsInTuple(temp, CubesDimensionPosition);               
            }
            else
                Axecs0_DimensionsOrder = new int[] { };

            //Y
            if (cs.Axes[A_ROWS].PositionsCount > 0)
            {
                System.Collections.IList singleTupleVar = cs.Axes[A_ROWS].Positions(0);
                string[] temp = GetTupleFromPosition(singleTupleVar);
                int CubesDimensionPosition = Axes[A_ROWS].GetCubesDimensionPosition();
                Axecs1_DimensionsOrder = Axes[A_ROWS].GetDimensionsOrderAsInTuple(temp,CubesDimensionPosition);
            }
            else
                Axecs1_DimensionsOrder = new int[] { };


            // Columnas
			for (int posX = 0; posX < cs.Axes[A_COLUMNS].PositionsCount; posX++)
			{
				System.Collections.IList positionMembers = cs.Axes[A_COLUMNS].Positions(posX);
				
				TuplesHeadersXCells[posX] = new string[Axecs0_DimensionsOrder.Length];
				
                // preparo los ordenes de acuerdo a mi query q viene 
                for (int j = 0; j < Axecs0_DimensionsOrder.Length; j++)
					if (Axecs0_DimensionsOrder[j] != -1)
						TuplesHeadersXCells[posX][j] = positionMembers[Axecs0_DimensionsOrder[j]].ToString();
                    else
                        TuplesHeadersXCells[posX][j] = FullCubeMerger.GetCubeId(loadedCube);
            }

            // Filas
			for (int posY = 0; posY < cs.Axes[A_ROWS].PositionsCount; posY++)
            {
				System.Collections.IList positionMembers = cs.Axes[A_ROWS].Positions(posY);
				
				TuplesHeadersYCells[posY] =new string[Axecs1_DimensionsOrder.Length];
				
				for (int j = 0; j < Axecs1_DimensionsOrder.Length; j++)
					if (Axecs1_DimensionsOrder[j] != -1)
						TuplesHeadersYCells[posY][j] = positionMembers[Axecs1_DimensionsOrder[j]].ToString();
                    else
                        TuplesHeadersYCells[posY][j] = FullCubeMerger.GetCubeId(loadedCube);

            }
			for (int posX = 0; posX < cs.Axes[A_COLUMNS].PositionsCount; posX++)
            {
                int[] TuplaDimPosX = this.Axes[A_COLUMNS].TuplesManager.GetTuplePositions(TuplesHeadersXCells[posX]);

                foreach (int posX2 in TuplaDimPosX)
                {
					for (int posY = 0; posY < cs.Axes[A_ROWS].PositionsCount; posY++)
                    {
                        int[] TuplaDimPosY = this.Axes[A_ROWS].TuplesManager.GetTuplePositions(TuplesHeadersYCells[posY]);
                        foreach (int currentPosY in TuplaDimPosY)
                        {
                            if (currentPosY != -1 && posX2 != -1)
                            {
                                this.InsertaCelda(posX2, currentPosY, cs[posX, posY], consultaId);
                            }
                            else
                                if (!(Axes[A_COLUMNS].TuplesManager is PartialTuples) && !(Axes[A_ROWS].TuplesManager is PartialTuples))
                                    throw new Exception("Value not found in headers");
                        }
                    }
                }
            }
    	}

		/// <summary>
		/// Converts a position's members to their strings.
		/// </summary>
		private string[] GetTupleFromPosition(System.Collections.IList p)
		{
			string[] result = new string[p.Count];
			for (int i = 0; i < p.Count; i++)
				result[i] = p[i].ToString();
			return result;
		}
	
		/// <summary>
		/// Rellena la grilla de la tabla dinámica con la información solicitada a la query.
		/// </summary>
		/// <param name="results">Arreglo con la información que retorna la query</param>
		/// <param name="consultaId">ID utilizado para tildar el dato con el rango de datos de la query</param>
		private void LoadResultsArray(ArrayList results, int consultaId)
		{
			// Loads calculated member results, each placed by its tab-separated column and row
			// tuples. A null value becomes an empty cell and an error becomes "#ERR". Results
			// whose tuple is not shown on both axes are skipped.
			int x, y;

			// Obtengo las últimas columnas y filas
			foreach (Ixnetra.News.Olap.Helper.Functions.Result r in results)
			{
                x = Axes[0].TuplesManager.GetTuplePosition(r.ColumnTuple.Split('\t'));
                y = Axes[1].TuplesManager.GetTuplePosition(r.RowTuple.Split('\t'));
 
				Object cellValue;
                if (r.Value == null)
                {
                    cellValue = null;
                }
                else if (!r.Value.Error)
                {
                    cellValue = r.Value.Value;
                }
                else
                {
                    cellValue = "#ERR";
                }
                
                if (x >= 0 && y >= 0)
					InsertaCelda(x, y, cellValue, consultaId);
			}
		}

        private void InsertaCelda(int x, int y, Object cellValue, 
                                  int consultaId)
        {
            // Creates the cell for a value and merges it into the grid at column x, row y. Null
            // and non-numeric values become text cells; numbers become double cells, with strings
            // parsed after '.' and ',' are mapped to the culture separator, so "12.5" reads as
            // 12.5 under either culture. A numeric cell already present with the same ConsultaId
            // is added to instead of replaced, so cubes returning 10 and 5 for one cell show 15.
            // The grid grows to fit: with 10 rows, y = 12 makes it 13.
            Ixnetra.UI.Controls.Grid.Cell cell;

            if (cellValue == null || !IsNumeric(cellValue.ToString()))
            {
                if (cellValue == null) cellValue = "";
                cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, cellValue);
                cell.GenerationId = consultaId;
            }
            else
            {
                if (cellValue is System.Int32)
                    cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, (double)(int)cellValue);
                else if (cellValue is System.String)
                {
                    string s = (string)cellValue;
                    if (s != null)
                        s = s.Replace('.', separator).Replace(',', separator);
                    cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, double.Parse(s));
                }
                else if (cellValue is System.Double)
                    cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, (double)cellValue);
                else if (cellValue is System.Decimal)
                    cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, Convert.ToDouble(cellValue));
                else
                    cell = new Ixnetra.UI.Controls.Grid.Cell(this.gridContent, cellValue);

                cell.GenerationId = consultaId;
                double h = cell.ValueNumeric;
            }
            cell.VisualProperties = gridContent_CalculateCellVisualProperties(y, x);

            // A waiting "..." cell fails this test and is replaced in the else branch, where the
            // size checks change nothing because the position is inside the grid.
            if (y < this.gridContent.Rows && x < this.gridContent.Cols && this.gridContent[y, x] != null
                && this.gridContent[y, x].bWaiting == false)
            {
                if (this.gridContent[y, x].GenerationId == consultaId && this.gridContent[y, x].isNumeric)
                {
                    // Realizamos la suma de datos:
                    if (cell.isNumeric)
                    {
                        this.gridContent[y, x].ValueNumeric = this.gridContent[y, x].ValueNumeric + cell.ValueNumeric;
                    }

                    this.gridContent[y, x].bWaiting = false;
                }
                else
                    this.gridContent[y, x] = cell;
            }
            else
            {
                if (y >= gridContent.Rows)
                    gridContent.Rows = (gridContent.Rows + 1 + (y - gridContent.Rows));
                if (x >= gridContent.Cols)
                    gridContent.Cols = (gridContent.Cols + 1 + (x - gridContent.Cols));
                gridContent[y, x] = cell;
            }
        }

        #region Métodos de dibujado

        /// <summary>
        /// Computes a header cell's format. Walking from the cell through its parents, the formats
        /// stored for their members are collected innermost first. They are applied over the Clone
        /// of the axis default from the outermost in, so the cell's own member comes last. The
        /// member formats alone, applied the same way, become the position format of the tuple for
        /// the content grid, or that slot is cleared when there are none. With year 2020 red and Q1
        /// bold, Q1's header gets default, red, bold.
        /// </summary>
        private Ixnetra.UI.Controls.Grid.CellVisualProperties gridHeaders_CalculateCellVisualProperties(
            PivotAxe Axe,
            int row,
            int col)
        {
            // Creamos el headerformat a aplicar en base al defaultheaderformat.
            Ixnetra.UI.Controls.Grid.CellVisualProperties p1;

            

            Ixnetra.UI.Controls.Grid.GridContent gc = Axe.gridHeader;

            int j = 0;

            int posX, posY;
            if (Axe.Direction == FillDirection.ROWS)
            {
                posX = col;
                posY = row;
            }
            else
            {
                posX = row;
                posY = col;
            }

            Ixnetra.UI.Controls.Grid.Cell current_c = gc[row, col];

            Ixnetra.UI.Controls.Format[] formatsToPaint = new Format[posX + 1];
            while (current_c!=null)
            {
                // Guardamos el formatting asociado a esta celda que corresponda con algún miembro
                if (current_c.Tag is Ixnetra.News.Olap.Helper.DimensionSelectionItem)
                {
                    Ixnetra.News.Olap.Helper.DimensionSelectionItem dsi
                        = (Ixnetra.News.Olap.Helper.DimensionSelectionItem)current_c.Tag;

                    // Toma prioridad el último
                    if(dsi!=null && dsi.Member!=null)
                    {
                        Ixnetra.UI.Controls.Format temp;
                        temp = (Ixnetra.UI.Controls.Format) this.FormatsCollection[dsi.Member.ID];
                        if (temp != null)
                        {
                            formatsToPaint[j++] = temp;
                        }
                    }
                }

                current_c = current_c.Parent;
            }

            if (formatsToPaint.Length == 0)
                p1 = Axe.DefaultHeaderFormat;
            else
                p1 = (Ixnetra.UI.Controls.Grid.CellVisualProperties)Axe.DefaultHeaderFormat.Clone();

            // ahora vamos aplicando al nuevo formato
            for (int i = formatsToPaint.Length - 1; i >= 0; i--)
                if (formatsToPaint[i] != null)
                    FormatApply.Apply(p1, formatsToPaint[i]);

            // Calculamos el formatting independiente del formatting seleccionado que le corresponda
            // a la posición de la celda
            if (j > 0)
            {
                // Creamos un nuevo formatting
                Ixnetra.UI.Controls.Grid.CellVisualProperties p2 
                    = new Ixnetra.UI.Controls.Grid.CellVisualProperties();

                // Aplicamos los formatos en el orden invertido
                for (int i = j - 1; i >= 0; i--) FormatApply.Apply(p2, formatsToPaint[i]);

                Axe.CellFormatByPosition[posY] = p2;
            }
            else
            {
                if(posY<Axe.CellFormatByPosition.Length)
                    Axe.CellFormatByPosition[posY] = null;
            }

            return p1;
        }

        // Da formato a la matriz de contenido
		private Ixnetra.UI.Controls.Grid.CellVisualProperties gridContent_CalculateCellVisualProperties(int row, int col)
        {
            // Computes a content cell's format by merging the default cell format with the
            // position formats of its row and column. Slots are read in reverse order of
            // DirectionToCheck, so with FormatPriority COLUMNS the merge list is default, row
            // format, column format. A position format that is missing because its header was
            // never built triggers building the last-level header first. If that header still
            // cannot be found, the default cell format itself is returned; errors are shown and
            // give null.
            try
            {
                Ixnetra.UI.Controls.Grid.CellVisualProperties p1 = new Ixnetra.UI.Controls.Grid.CellVisualProperties();

				// Recorro los dos ejes (el último recorrido toma prioridad):
				FillDirection[] DirectionToCheck;
				if (this.FormatPriority == FillDirection.COLUMNS)
					DirectionToCheck = new FillDirection[]{
                                                         FillDirection.COLUMNS
														,FillDirection.ROWS
												  };
				else
					DirectionToCheck = new FillDirection[]{
                                                         FillDirection.ROWS
														,FillDirection.COLUMNS
                                                      };

				Ixnetra.UI.Controls.Grid.CellVisualProperties p2 = null;
                ArrayList CellFormatsCollection = new ArrayList();
                CellFormatsCollection.Add(this.DefaultCellFormat.Format);
				for(int i = DirectionToCheck.Length-1; i >= 0; i--)
                {
                    PivotAxe Axe = this.PivotAxes[(int)DirectionToCheck[i]];
                    int pp;
                    if (DirectionToCheck[i] == FillDirection.COLUMNS)
                        pp = col;
                    else
                        pp = row;
                    if (pp < Axe.CellFormatByPosition.Length)
                        p2 = Axe.CellFormatByPosition[pp];

                    // Si no hay formato por posición, nos aseguramos de que el header esté generado
                    if (p2 == null)
                    {
                        int pp2;
                        Ixnetra.UI.Controls.Grid.Cell header = null;
                        if (Axe.Direction == FillDirection.ROWS)
                        {
                            pp2 = Axe.gridHeader.Cols - 1;
                            if (pp < Axe.gridHeader.Rows && pp2 < Axe.gridHeader.Cols)
                                header = Axe.gridHeader.m_Cells[pp, pp2];
                        }
                        else
                        {
                            pp2 = Axe.gridHeader.Rows - 1;
                            if (pp2 < Axe.gridHeader.Rows && pp < Axe.gridHeader.Cols)
                                header = Axe.gridHeader.m_Cells[pp2, pp];
                        }
                        if (header == null)
                        {
                            // No se encontró el header, lo generamos
                            int realRow, realCol;
                            if (Axe.Direction == FillDirection.ROWS)
                                GetHeaderContentForRender(Axe, pp, pp2, out realRow, out realCol);
                            else
                                GetHeaderContentForRender(Axe, pp2, pp, out realRow, out realCol);
                            header = Axe.gridHeader.m_Cells[realRow, realCol];
                            if (header == null)
                                return this.DefaultCellFormat;
                        }
                        if (pp < Axe.CellFormatByPosition.Length)
                            p2 = Axe.CellFormatByPosition[pp];
                    }

				    if (p2 != null)
					    CellFormatsCollection.Add(p2.Format);
				}
                p1.Format = Ixnetra.UI.Controls.Format.MergeFormats(CellFormatsCollection);
                return p1;
            }
            catch (Exception e)
            {
                ErrorBox.Show(e);
                return null;
            }
        }

        #endregion

		#region Eventos de selección de columnas o filas de los headers ---------------

		// Para que sea exclusiva la selección de headers y contenido
		private void gridRowHeaders_SelectionChange(object sender, System.EventArgs e)
		{
			// A row header selection clears the column header and content selections, touching
			// only selections that are not already empty.
			if (gridRowHeaders.Selection.Count > 0)
			{
				if (gridColumnHeaders.Selection.Count > 0)
					gridColumnHeaders.Selection.Clear();
				if (gridContent.Selection.Count > 0)
					gridContent.Selection.Clear();
			}
		}

		// Para que sea exclusiva la selección de headers y contenido
		private void gridColumnHeaders_SelectionChange(object sender, System.EventArgs e)
		{
			// The same exclusivity for the column headers.
			if (gridColumnHeaders.Selection.Count > 0)
			{
				if (gridContent.Selection.Count > 0)
					gridContent.Selection.Clear();
				if (gridRowHeaders.Selection.Count > 0)
					gridRowHeaders.Selection.Clear();
			}

		}
		#endregion



        #endregion

        #region Métodos públicos referentes al drilling

        private void internalDrillThrough(int row, int col)
        {
            // Remembers the drilled cell's tuples for reselection, refills the drill-through grid
            // when enabled, and sorts it. A user selection sets the sort direction to true and an
            // internal reselection inverts it; the sort then inverts it once more.
            CellForDrillThroughTupleX = PivotAxes[A_COLUMNS].TuplesManager.GetTuple(col);
            CellForDrillThroughTupleY = PivotAxes[A_ROWS].TuplesManager.GetTuple(row);
            if (DrillThroughEnabled)
                FillDrillThroughTableContent(row, col);

			if(_internalOrdering == false)
				DrillThroughSortDirection = true;
			else
				DrillThroughSortDirection = !DrillThroughSortDirection;

			SortDrillThroughGrid();
        }

        /// <summary>
        /// Drill-through runs only while the drill view is shown and the content grid has a
        /// selection object.
        /// </summary>
        private bool IsDoingDrillThrough { get { return ShowDrill && gridContent.Selection != null; } }
		
		private bool _internalOrdering = false;

        /// <summary>
        /// A content selection clears the header selections and, while drilling through, drills
        /// into the first selected cell; an empty first cell just clears the drill-through grid.
        /// Any error resets the waiting indicator, is shown, and sets _cancelForError so the
        /// ShowDrill setter can close the view.
        /// </summary>
        private void gridContent_SelectionChange(object sender, System.EventArgs e)
        {
            try
            {
                if (gridColumnHeaders.Selection.Count > 0) gridColumnHeaders.Selection.Clear();
                if (gridRowHeaders.Selection.Count > 0) gridRowHeaders.Selection.Clear();

                if (IsDoingDrillThrough && gridContent.Selection.Count > 0)
                {
                    if (gridContent.Selection[0].Value.ToString() != string.Empty)
                    {  //por si el c0 está vacío
                        OnStartedWaiting();
                        internalDrillThrough(gridContent.Selection[0].Row, gridContent.Selection[0].Col);
                        OnEndedWaiting();
                    }
                    else
                        gridDrillThrough.Clear();
                }
            }
            catch (Exception x)
            {
                this.OnResetWaiting();
                ErrorBox.Show(x);
                _cancelForError = true;
            }
        }

        /// <summary>
        /// Selects the given content cell and opens the drill view if it is closed; opening it runs
        /// UpdateDrillThrough.
        /// </summary>
        public void DrillThrough(int row, int col)
        {
            gridContent.Selection.Update(gridContent[row, col]);
            if (!ShowDrill)
                ShowDrill = true;
        }

        /// <summary>
        /// With no selection, the first visible content cell is selected. Otherwise the selection
        /// handler runs again to refresh drill-through for the current cell.
        /// </summary>
        public void UpdateDrillThrough()
        {
            if (gridContent.Selection == null || gridContent.Selection.Count == 0)
            {
                Ixnetra.UI.Controls.Grid.Cell c = null;
                c = gridContent.GetFirstVisibleCell();
                if (c != null)
                    gridContent.Selection.Add(c);
            }
            else
            {
                gridContent_SelectionChange(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Ordena el DrillThrough por la última columna ordenada
        /// </summary>
        public void SortDrillThroughGrid()
        {
            // Sorts by the last sorted column, or by column 0 the first time.
            if (DrillThroughLastSortedCol == Int32.MaxValue)
                DrillThroughLastSortedCol = 0;

            SortDrillThroughGrid(DrillThroughLastSortedCol);

        }

        /// <summary>
        /// Ordena el DrillThrough por la columna pasada por parámetro
        /// </summary>
        /// <param name="Col"></param>
        public void SortDrillThroughGrid(int Col)
        {
            if (gridDrillThrough.Rows == 1 || _gridDrillIsEmpty)  // no necesita ordenar si está vacía o solo están los titulos
                return;

            // Switching to another column starts again with direction true; repeating a column
            // alternates, so column 2 sorted twice uses true and then false.
            if (DrillThroughLastSortedCol != Col)
                DrillThroughSortDirection = true;         


            // Only rows 1 to the last are sorted, so the caption row stays on top.
            gridDrillThrough.SortRangeRows(1, 0, gridDrillThrough.Rows - 1, gridDrillThrough.Cols - 1, Col, DrillThroughSortDirection, null);

            DrillThroughSortDirection = !DrillThroughSortDirection;

            DrillThroughLastSortedCol = Col;

        }

		#region Multiple Drill Up / Drill Down
				
		/// <summary>
		/// Drills into each item as part of a group, so no item records its own undo step or
		/// replaces its selection, and one DrillDownMultiple step is saved for all of them.
		/// </summary>
		public void DrillDown(DimensionSelectionItem [] dsi)
		{
            ArrayList dsis = new ArrayList();

			for(int n=0;n<dsi.Length;++n) 
            {                
                DrillDown(dsi[n], true);
                dsis.Add(dsi[n]);
            }
		
			this.Navigation.SaveUndoAction(NavigationActionType.DrillDownMultiple, dsis);
		}

		public void DrillDown(DimensionSelectionItem dsi)
		{
			DrillDown(dsi, false);
		}

		/// <summary>
		/// Replaces a member by its children in the selection. Leaves, and already-expanded items
		/// of ordinary dimensions, are ignored. A single drill on a drill-to-bottom dimension swaps
		/// in a new selection holding only the children, recorded as DrillDownClean so undo can
		/// restore the previous selection. Otherwise the children are added, the member deselected,
		/// and a DrillDown step recorded unless the call is part of a group.
		/// </summary>
		public void DrillDown(DimensionSelectionItem dsi, bool PartOfMultipleDrillDown)
		{
			bool drillToBottom = dsi.Dimension.DrillToBottom 
			                         && PartOfMultipleDrillDown == false;
			
			if ( dsi.Member.Children == null || dsi.Member.Children.Count ==0) return;
			if ((dsi.Children != null && ((ArrayList)dsi.Children).Count>0) && (!dsi.Dimension.DrillToBottom)) return;

			DimensionSelection ds = dsi.Dimension;

			if (drillToBottom)
			{
				ds = new DimensionSelection();
				ds.SetDimension(dsi.Dimension.Dimension);
				ds.DrillToBottom = dsi.Dimension.DrillToBottom;
				ReplaceDimension(dsi, ds);
			}

			foreach(Member currentChild in dsi.Member.Children)
				ds.SetSelected(currentChild, true);
	
			ds.SetSelected(dsi.Member, false);

			if (drillToBottom)
				this.Navigation.SaveUndoAction(NavigationActionType.DrillDownClean, dsi);
			else if(PartOfMultipleDrillDown==false)
				this.Navigation.SaveUndoAction(NavigationActionType.DrillDown, dsi);
		}

		/// <summary>
		/// All items share one new working selection, so a group drill-up on a drill-to-bottom
		/// dimension gathers every item's widened level into it; a single DrillUpMultiple step is
		/// saved.
		/// </summary>
		public void DrillUp(DimensionSelectionItem [] dsi)
		{
            ArrayList dsis = new ArrayList();

			DimensionSelection ds = new DimensionSelection();

			for(int n=0;n<dsi.Length;++n)
            {
				DrillUp(dsi[n], ds);
                dsis.Add(dsi[n]);
            }

			Navigation.SaveUndoAction(NavigationActionType.DrillUpMultiple, dsis);
		}

		public void DrillUp(DimensionSelectionItem dsi)
		{
            DrillUp(dsi, null);
		}

		/// <summary>
		/// Moves a member up one level. On drill-to-bottom dimensions the selection is replaced by
		/// one holding all children of the grandparent, which are the parent and its siblings, or
		/// just the parent when there is no grandparent; a root member is left alone. On other
		/// dimensions a DrillUp step is recorded, the item is removed, its member selected again,
		/// and the item put back at its old index among its siblings.
		/// </summary>
		public void DrillUp(DimensionSelectionItem dsi, DimensionSelection WorkingDSForMultipleDrillUp)
		{
			DimensionSelection ds = null;
			bool drillToBottom = dsi.Dimension.DrillToBottom;

			if(drillToBottom)
			{
				// don't move outside of root
				if(dsi.Member.Parent != null)
				{
					if(WorkingDSForMultipleDrillUp==null)
					{
						// Multiple Drill Up - create new working dimension selection.
						ds = new DimensionSelection();

						// one action per multiple drill up
						Navigation.SaveUndoAction(NavigationActionType.DrillUpClean, dsi);
					}
					else
						ds = WorkingDSForMultipleDrillUp;

					ds.SetDimension(dsi.Dimension.Dimension);
					ds.DrillToBottom = drillToBottom;
					ReplaceDimension(dsi, ds);

					// select all the siblings
					if (dsi.Member.Parent.Parent != null)
					{
						foreach(Member currentChild in dsi.Member.Parent.Parent.Children)
							ds.SetSelected(currentChild, true);
					}
					else
						ds.SetSelected(dsi.Member.Parent, true);
				}
			}
			else
			{
				Navigation.SaveUndoAction(NavigationActionType.DrillUp, dsi);

				int index = -1;
				// bookmark our old index for later
				if(dsi.Parent != null)
					index = ((ArrayList)dsi.Parent.Children).IndexOf(dsi);

				// dsi will get its parent kicked off, when it gets removed as a selection.

				dsi.Dimension.RemoveItem(dsi);

				// parent is now added and selected.
				dsi.Dimension.SetSelected(dsi.Member, true);

				// Get the parent memeber of this newly added item
				if(index > -1)
				{
					DimensionSelectionItem parentDsi = dsi.Dimension.SafeGetByMember(dsi.Member);
					parentDsi.MoveTo(index);
				}
			}
		}

		/// <summary>
		/// Saves the redo step, then reverses a drill-down. A clean drill-down puts back the
		/// selection object that the saved item still references. Otherwise each saved member is
		/// selected again and its children deselected.
		/// </summary>
		internal void UndoDrillDown(NavigationAction action)
		{
			Navigation.SaveRedoAction(action.NavigationActionType, action.dsiUndo);		
			if(action.NavigationActionType == NavigationActionType.DrillDownClean)
			{
				// different action, undo drill down to bottom.
				ReplaceDimension(action.GetDsi(0), action.GetDsi(0).Dimension);
				return;
			}

			// dont keep around members we no longer are viewing
			for(int n=0;n<action.dsiUndo.Count;n++)
			{
				action.GetDsi(n).Dimension.SetSelected(action.GetDsi(n).Member, true);
				if(action.GetDsi(n).Member.Children != null)
				{
					foreach(Member c in action.GetDsi(n).Member.Children)
					{
						action.GetDsi(n).Dimension.SetSelected(c, false);
					}
				}
			}
		}

		/// <summary>
		/// Saves the redo step. Clean and grouped drill-ups restore the selection object the saved
		/// item references; single ones put each saved item back through ReplaceMember.
		/// </summary>
		internal void UndoDrillUp(NavigationAction action)
		{
			Navigation.SaveRedoAction(action.NavigationActionType, action.dsiUndo);		
			
			if(action.NavigationActionType == NavigationActionType.DrillUpClean
                || action.NavigationActionType == NavigationActionType.DrillUpMultiple)		
			{
				// different action, undo drill down to bottom.
				ReplaceDimension(action.GetDsi(0), action.GetDsi(0).Dimension);
				return;
			}

			for(int n=0;n<action.dsiUndo.Count;n++)
			{
				DimensionSelectionItem dsi = action.GetDsi(n);
				dsi.Dimension.ReplaceMember(dsi);
			}		
		}


		/// <summary>
		/// Puts newDS at the index of the selection with the same dimension, searching columns then
		/// rows. The list is changed in place, so the PivotAxe sharing it sees the change. A
		/// dimension on the filters is not replaced.
		/// </summary>
		private void ReplaceDimension(DimensionSelectionItem dsi, DimensionSelection newDS)
		{
			DimensionSelection oldDs = dsi.Dimension;

			for(int n=0;n<this.ColumnDimensionSelections.Count;n++)
			{
				if(((DimensionSelection)this.ColumnDimensionSelections[n]).Dimension == oldDs.Dimension)
				{
					this.ColumnDimensionSelections[n] = newDS;
					return;
				}
			}

			for(int n=0;n<this.RowDimensionSelections.Count;n++)
			{
				if(((DimensionSelection)this.RowDimensionSelections[n]).Dimension == oldDs.Dimension)
				{
					this.RowDimensionSelections[n] = newDS;
					return;
				}
			}
		}

		#endregion

		#endregion

		#region Sorting and Limiting - Public Interfaces

		public void RemoveDimension(DimensionSelection ds)
		{
			// Removing a dimension means moving it to the filters, which rebuilds.
			AddDimensionToFilters(ds);
		}

		internal void GetActiveCellLocation(out PivotAxe Axe, out int Pos)
		{
			int Level;
			GetActiveCellLocation(out Axe, out Pos, out Level);
		}

		/// <summary>
		/// Returns the axis opposite to the grid holding the active cell. A cell in the row headers
		/// gives the column axis, with Pos its row and Level its column; a cell in the column
		/// headers gives the row axis, with Pos its column and Level its row.
		/// </summary>
		internal void GetActiveCellLocation(out PivotAxe Axe, out int Pos, out int Level)
		{
			if (this._activeCell.Grid.Equals(this.gridRowHeaders))
			{
				Axe = this.PivotAxes[A_COLUMNS];
				Pos = this._activeCell.Row;
				Level = this._activeCell.Col;
			}
			else
			{
				Axe = this.PivotAxes[A_ROWS];
				Pos = this._activeCell.Col;
				Level = this._activeCell.Row;
			}
		}

		/// <summary>
		/// True unless the active cell is on the outermost level: column 0 of the row headers or
		/// row 0 of the column headers.
		/// </summary>
		private bool CheckCellPosition(Ixnetra.UI.Controls.Grid.Cell c)
		{
			if (this._activeCell.Grid.Equals(this.gridRowHeaders))
				return (this._activeCell.Col != 0);
			else
				return (this._activeCell.Row != 0);
		}
		/// <summary>
        /// Efectúa el refresco necesario luego de eliminar un miembro. Ya sea la plantilla, 
        ///     la tabla de contenido o el chart.
        /// </summary>
        /// <param name="dsi"></param>
        /// <param name="NoRecargar"></param>
		public void RemoverMiembro(DimensionSelectionItem dsi, out bool NoRecargar)
		{
			NoRecargar = false;
			int ActiveGridPosition = 0;
			PivotAxe ActiveAxe = null, OtherAxe = null;

			if (this._activeCell != null)
			{
				int Level = 0;
				this.GetActiveCellLocation(out ActiveAxe, out ActiveGridPosition, out Level);
				OtherAxe = (ActiveAxe.Direction == FillDirection.COLUMNS) ?
					this.PivotAxes[A_ROWS] : this.PivotAxes[A_COLUMNS];
			}

            dsi.Dimension.SetSelected(dsi.Member, false, !dsi.Dimension.DrillToBottom);
            if (dsi.Dimension.SelectedQuantity() <= 0)
            {
                this.AddDimensionToFilters(dsi.Dimension);
                NoRecargar = true;
                return;
            }
            dsi.Dimension.RebuildPositions();

            // El caso en que la celda del Axe mostrado sea el mínimo de posiciones
            
            if (this._activeCell != null && !ActiveAxe.HideZero && !ActiveAxe.HideMissing 
                && !ActiveAxe.IsRanked && !CheckCellPosition(this._activeCell))
            {
                // Si el miembro es calculado, entonces no hay que eliminar nada porque 
                // en realidad no se eliminó
                if(dsi.Member is CalculatedMember) return;

                if (OtherAxe.Direction == FillDirection.ROWS)
                {
                    for (int i = this._activeCell.RowSpan - 1; i >= 0; i--)
                    {
                        OtherAxe.gridHeader.RemoveRow(ActiveGridPosition + i);
                        this.gridContent.RemoveRow(ActiveGridPosition + i);
                    }
                }
                else
                {
                    for (int i = this._activeCell.ColSpan - 1; i >= 0; i--)
                    {
                        OtherAxe.gridHeader.RemoveColumn(ActiveGridPosition + i);
                        this.gridContent.RemoveColumn(ActiveGridPosition + i);
                    }
                }

                // Los resultados de una operación Rank están en la ActiveAxe, y no hay que tocarla
                // por ende. 
                if (OtherAxe.TuplesManager is PartialTuples)
                    return;
                OtherAxe.TuplesManager.Recalculate();
                
                // Recalculamos el Resizer
                OtherAxe.Resizer.MembersChanged = true;
                OtherAxe.Resizer.AdjustToNewPositions();

                IsHidingHeaders = true;

                if (this is PivotChart)
                    if (((PivotChart)this).ShowMethod == ControlType.Both
                        || ((PivotChart)this).ShowMethod == ControlType.Chart)
                        ((PivotChart)this).ForceChartCreation();
            }
        }

        /// <summary>
        /// Efectua todo lo necesario para que quede configurado el ordenamiento y limitado 
        /// de fila y columna.
        /// </summary>
        /// <param name="Axe"></param>
        /// <param name="so"></param>
        /// <param name="sortTuple"></param>
		internal void SetSortOrder(PivotAxe Axe, System.Windows.Forms.SortOrder so, string[] sortTuple)
		{
			
			this.SetAxeArrangement(Axe, so, sortTuple);
			this.Rebuild();
		}

		internal void SetTopN(PivotAxe Axe, string[] sortTuple, int RowCount)
		{
			this.SetAxeArrangement(Axe, System.Windows.Forms.SortOrder.Descending, sortTuple, RowCount);
			this.Rebuild();
		}

		internal void SetBottomN(PivotAxe Axe, string[] sortTuple, int RowCount)
		{
			this.SetAxeArrangement(Axe, System.Windows.Forms.SortOrder.Ascending, sortTuple, RowCount);
			this.Rebuild();
		}

		/// <summary>
		/// Configura ordenamiento y rankings para una forma determinada.
		/// </summary>
		/// <param name="Axe"></param>
		/// <param name="so">Habilita / Deshabilita el ordenamiento</param>
		/// <param name="sortTuple"></param>
		/// <param name="RowCount">Ranking a mostrar</param>
		private void SetAxeArrangement(PivotAxe Axe, 
			System.Windows.Forms.SortOrder so, string[] sortTuple, int RowCount)
		{
			if (Axe == null) return;

			Axe.Ranking=RowCount;
			Axe.SortTuple = sortTuple;
			Axe.SortOrder = so;
			if (Axe.SortOrder == System.Windows.Forms.SortOrder.None)
				Axe.SortTuple = null;


			// Sincronizamos a los persistent attributes
			SortTuple[(int) Axe.Direction] = Axe.SortTuple;
			SortOrder[(int) Axe.Direction] = Axe.SortOrder;
			Ranking[(int) Axe.Direction] = RowCount;

		}

		private void SetAxeArrangement(PivotAxe Axe, 
			System.Windows.Forms.SortOrder so, string[] sortTuple)
		{
			this.SetAxeArrangement(Axe, so, sortTuple, -1);
		}

		#endregion

        #region Member retrieval

		public DimensionSelectionItem GetDimensionSelectionMemberById(string memberId)
		{
		    foreach (ArrayList l in new ArrayList[]{this.RowDimensionSelections, 
													  this.ColumnDimensionSelections,  
													  this.FilterDimensionSelections })
			{
				foreach(DimensionSelection d in l)
				{
					if (d.Exists(memberId))
					{
						return d.GetSelectionMemberByID(memberId);
					}
				}
			}
			return null;
		}

        public Member GetMemberById(out DimensionSelection dsOut, string memberId)
        {
		    foreach (ArrayList l in new ArrayList[]{this.RowDimensionSelections, 
													  this.ColumnDimensionSelections,  
													  this.FilterDimensionSelections })
			{
				foreach(DimensionSelection d in l)
				{
					if (d.Exists(memberId))
					{
						dsOut = d;
						return d.GetSelectionMemberByID(memberId).Member;
						
					}
				}
			}

			// Si no está seleccionado, lo buscamos en las dimensiones completas
			Member alternativeMember = null;
		    foreach (ArrayList l in new ArrayList[]{this.RowDimensionSelections, 
                                                   this.ColumnDimensionSelections,  
                                                   this.FilterDimensionSelections })
			{
				foreach(DimensionSelection d in l)
				{					
					alternativeMember=d.Dimension.GetMemberByID(memberId);
					if(alternativeMember!=null)
					{
						dsOut = d;
						return alternativeMember;
					}
				}
			}
				
			dsOut = null;
			return null;		
        }

        public Member GetMemberByIdAllowRand(out DimensionSelection dsOut, string memberId)
        {
            if (memberId.ToLower().StartsWith("rand(") || memberId.ToLower().StartsWith("rand ("))
            {

                string dName = memberId.Substring(4).Trim();
                dName = dName.Substring(1);
                if (dName.EndsWith(")"))
                    dName = dName.Substring(0, dName.Length - 1);
                
                DimensionSelection ds = this.GetDimensionSelectionByName(dName);
                if (ds == null)
                    throw new Exception(Tx.Get("ERR_DIMENSION_NOT_FOUND", dName));

                int totalCount = ds.Dimension.TotalMembers;
                int targetCount = new Random().Next(totalCount-1);
                int currentCount = 0;

                Member target = GoRecursiveForMember(ds.Dimension.Root, ref currentCount, targetCount);
                dsOut = ds;

                return target;

            }
            return GetMemberById(out dsOut, memberId);
        }

        private Member GoRecursiveForMember(Member currentMember, ref int cPos, int targetPos)
        {
            if (cPos == targetPos) return currentMember;
            cPos++;
            if (currentMember.Children != null)
                foreach (Member m in currentMember.Children)
                {
                    Member temp = GoRecursiveForMember(m, ref cPos, targetPos);
                    if (temp != null) return temp;
                }
            return null;
        }

        #endregion

        public override void Delete()
        {
            base.Delete();
            _threadPool.Clear();
        }
        public void SetPageSizeHeaders(int rows, int cols)
        {
            Constants.PIVOT_TABLE_ROWS_PER_PAGE_HEADERS = rows;
            Constants.PIVOT_TABLE_COLUMNS_PER_PAGE_HEADERS = cols;
        }

        public void SetPageSizeContent(int rows, int cols)
        {
            Constants.PIVOT_TABLE_ROWS_PER_PAGE = rows;
            Constants.PIVOT_TABLE_COLUMNS_PER_PAGE = cols;
        }
        [DoNotSave]
        private Ixnetra.News.UI.Controls.ThreadPool _threadPool = new Ixnetra.News.UI.Controls.ThreadPool();
		~PivotTable()
		{
            _threadPool.Clear();
        }
	}
}
