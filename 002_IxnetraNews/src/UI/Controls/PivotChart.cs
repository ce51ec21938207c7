/*
 * Turns the cells of a pivot table into a DataTable that feeds a chart, and keeps the chart's
 * formats apart from the table's formats. A refresh or a format change calls ForceChartCreation,
 * which runs SafeCheck over the visible cells. It then builds either a series table (a label
 * column plus one float column per visible tuple of one axis) or a two-column table from the first
 * grid column, both capped at 100 rows and 100 value columns. Clashing row or column labels are
 * renamed to their members' full names before the table is handed to chartContent and its refresh
 * is signalled. ActiveControl decides whether formatting calls go to the base pivot table or to
 * the four formats held in chartContent.
 */
using System;
using System.Collections;
using System.Data;
using Ixnetra.UI.Controls;
using Ixnetra.News.Charting;
using Ixnetra.News.PageLayout;
using Ixnetra.News.Resources;
using System.Runtime.CompilerServices;
using Ixnetra.News.Olap.Helper;


namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// PivotChart : a composite control using a PivotTable and a Charting control
	/// </summary>
    [Serializable]
    [ControlView(typeof(PivotChartView))]
	public class PivotChart : PivotTable, ISplittable {

        /// <summary>
        /// Delegates for control events
        /// </summary>
        public delegate void ControlTypeChangedDelegate(ControlType ct);
        /// <summary>
        /// Raised by ViewTypeChanged with the new control type.
        /// </summary>
        public event ControlTypeChangedDelegate ControlTypeChanged;

        public delegate void DrillStateChangedDelegate(bool state);
        /// <summary>
        /// Raised by ShowDrillChanged, which the ShowDrill setter calls only when the value
        /// actually changes.
        /// </summary>
        public event DrillStateChangedDelegate DrillStateChanged;

        /// <summary>
        /// PivotTable dimensions
        /// </summary>
        public UnitX TableWidth;
        public UnitY TableHeight;

        /// <summary>
        /// Graph dimensions
        /// </summary>
        public UnitX GraphWidth;
        public UnitY GraphHeight;

        /// <summary>
        /// Drill dimensions
        /// </summary>
        public UnitX DrillWidth;
        public UnitY DrillHeight;

        /// <summary>
        /// Active control
        /// </summary>
        private ControlType _active = ControlType.Table;
        /// <summary>
        /// Routes DeleteTraffic, ApplyFormat and WhatToFormat: only when it is Table do they go to
        /// the base pivot table, and any other value sends formatting to chartContent.
        /// </summary>
        public ControlType ActiveControl {
            get { return _active; }
            set { _active = value; }
        }

        /// <summary>
        /// Contains chart info : type and data in bars
        /// </summary>
        public Ixnetra.News.Charting.ChartContent chartContent;

        /// <summary>
        /// Each instance gets its own events object; ForceChartCreation calls its OnRefresh after
        /// storing a new chart table.
        /// </summary>
        [DoNotSave]
		public Ixnetra.News.Charting.ChartContentEvents chartContentEvents = new ChartContentEvents();
        /// <summary>
        /// One table is reused by every build: GenerateDataTable clears its columns and rows and
        /// returns this same instance, so chartContent.DataTable refers to it and is emptied by the
        /// next build.
        /// </summary>
        private DataTable InputDataTable = new DataTable();

        /// <summary>
        /// Show based on ControlType
        /// </summary>
        private ControlType _showMethod = ControlType.Table;
        /// <summary>
        /// Chart data is rebuilt by RefreshDataInChart only while this is not Table; setting it
        /// also calls OnViewChanged.
        /// </summary>
        public ControlType ShowMethod {
            get {
                return _showMethod;
            }
            set {
                _showMethod = value;
                OnViewChanged();
            }
        }


        #region Show Drill methods

        public override bool ShowDrill {
            get {
                return base.ShowDrill;
            }

            set {
                // Returning early on an unchanged value keeps DrillStateChanged from firing when
                // nothing changed.
                if (base.ShowDrill == value) {
                    return;
                }
                base.ShowDrill = value;

                ShowDrillChanged(base.ShowDrill);
            }
        }
        #endregion

		public PivotChart() {
		}

        /// <summary>
        /// Fills in defaults after the base structures. Table width and height become their maximum
        /// when Empty, and a missing chartContent gets four separate clones of the graph default
        /// format, with its axis format showing whole numbers without thousand separators. Formats
        /// that exist but are not initialized are replaced by plain default clones, so an axis
        /// format replaced here does not get the zero-decimal, no-separator settings.
        /// </summary>
        protected override void InitializeStructs () {
            base.InitializeStructs();

            if (TableHeight == UnitY.Empty) {
                TableHeight = UnitY.MaxValue;
            }

            if (TableWidth == UnitX.Empty) {
                TableWidth = UnitX.MaxValue;
            }

            if (chartContent == null) {
                chartContent = new ChartContent();
                chartContent.Format = FormatDefaults.GenerateGraphDefault().Clone();
                chartContent.ContentFormat = FormatDefaults.GenerateGraphDefault().Clone();
                chartContent.AxisFormat = FormatDefaults.GenerateGraphDefault().Clone();
                chartContent.ReferenceFormat = FormatDefaults.GenerateGraphDefault().Clone();
                chartContent.AxisFormat.Decimals = 0;
                chartContent.AxisFormat.ThousandSeparator = false;
            }

            if (!chartContent.Format.IsInitialized) {
                chartContent.Format = FormatDefaults.GenerateGraphDefault().Clone();
            }

            if (!chartContent.ContentFormat.IsInitialized) {
                chartContent.ContentFormat = FormatDefaults.GenerateGraphDefault().Clone();
            }

            if (!chartContent.AxisFormat.IsInitialized) {
                chartContent.AxisFormat = FormatDefaults.GenerateGraphDefault().Clone();
            }

            if (!chartContent.ReferenceFormat.IsInitialized) {
                chartContent.ReferenceFormat = FormatDefaults.GenerateGraphDefault().Clone();
            }
        }

        /// <summary>
        /// RefreshId of the last chart build; Int32.MinValue means no build is recorded, so the
        /// next refresh rebuilds.
        /// </summary>
        int lastRefreshID = Int32.MinValue;
        public override void RefreshDataInChart() {
            base.RefreshDataInChart();
            // Skipped when only the table is shown, when there is no chartContent, or when either
            // axis has no tuples, because a chart needs at least one row and one column.
            if (_showMethod != ControlType.Table && chartContent != null && PivotAxes[(int)Axe.X].TuplesManager.GetTupleCount() != 0 && PivotAxes[(int)Axe.Y].TuplesManager.GetTupleCount() != 0) {
                // Rebuilds only when RefreshId differs from the last build or the chart has no
                // table yet, so repeated refreshes of the same data keep the current chart.
                if (lastRefreshID != this.RefreshId || chartContent.DataTable == null) {
                    lastRefreshID = this.RefreshId;
                    ForceChartCreation();
                }
            }
        }

        public override void ForceChartCreation() {
            // The series axis defaults to Y when the format leaves it unset. More than one X tuple
            // selects the series layout; a single X tuple gives the two-column layout.
            Axe seriesInDirection = chartContent.Format.SeriesInIsNull ? Axe.Y : chartContent.Format.SeriesIn;
            DataTable dt = GenerateDataTable(PivotAxes[(int)Axe.X].TuplesManager.GetTupleCount() > 1, seriesInDirection);
            if (dt != null) {
                chartContent.DataTable = dt;
                chartContent.Name = this.GetTitle();
                this.chartContentEvents.OnRefresh();
            }
            else {
                // Building failed, either in SafeCheck or for lack of dimension selections, so the
                // stored id is reset and the next RefreshDataInChart tries again even with an
                // unchanged RefreshId.
                this.lastRefreshID = Int32.MinValue;
            }
        }

        /// <summary>
        /// Asks GetContentForRender for each visible cell in the same 100 by 100 window the chart
        /// builders read, and returns false as soon as one cell fails. A row counts toward the
        /// 100-row limit only if at least one of its columns is visible, and the column counter
        /// restarts for each row.
        /// </summary>
        private bool SafeCheck() {
            int countRow = PivotAxes[(int)Axe.Y].TuplesManager.GetTupleCount();
            int countColumn = PivotAxes[(int)Axe.X].TuplesManager.GetTupleCount();

            int realLineCount = 0;
            int realColumnCount = 0;

            bool isCurrentLineVisible = false;

            // test 100
            bool isValueVisible;
            bool isDataVisible;

            for (int l = 0; l < countRow; l++) {
                isDataVisible = PivotAxes[(int)Axe.Y].gridHeader.GetRowVisibility(l);

                if (isDataVisible) {
                    for (int c = 0; c < countColumn; c++) {
                        isValueVisible = PivotAxes[(int)Axe.X].gridHeader.GetColVisibility(c);

                        if (isValueVisible) {
                            if (!GetContentForRender(l, c)) {
                                return false;
                            }
                            isCurrentLineVisible = true;
                            realColumnCount++;
                        }

                        // Checked for every column index, visible or not, so a row stops after its
                        // hundredth visible cell.
                        if (realColumnCount >= 100) {
                            break;
                        }
                    }
                }

                // test 100
                if (isCurrentLineVisible) {
                    realLineCount++;
                    isCurrentLineVisible = false;
                }
                

                if (realLineCount >= 100) {
                    break;
                }

                realColumnCount = 0;
            }

            return true;
        }

        public DataTable GenerateDataTable(bool Series, Axe SeriesDirection)
		{
            // A failing cell aborts the build before the shared table is cleared, so the previous
            // chart data stays as it was.
            if (!SafeCheck()) {
                return null;
            }

			InputDataTable.Columns.Clear();
			InputDataTable.Rows.Clear();

			// With SeriesDirection Y, each Y tuple becomes a data row and each X tuple a series
			// column; with X the roles are swapped.
			if (Series) 
			{
				if(SeriesDirection == Axe.Y) 
				{
					return GenerateDataTableWithSeries(
						PivotAxes[(int)Axe.Y].TuplesManager,
						PivotAxes[(int)Axe.X].TuplesManager, 
						SeriesDirection);
				}
				else
					return GenerateDataTableWithSeries(
						PivotAxes[(int)Axe.X].TuplesManager,
						PivotAxes[(int)Axe.Y].TuplesManager, 
						SeriesDirection);
			}

			// Non-series path, which builds the table from the first grid column only.
			return GenerateDataTable();
		}

        /// <summary>
        /// Builds the series table. Column "LabelY" holds each row tuple's label, and each visible
        /// column tuple gets a float column named by its tuple index, for example "3", with its
        /// joined member names as caption. When direction is X the axes are swapped, so visibility
        /// is read from the other header and cells are read as gridContent[j, i]. Cells with no
        /// content stay DBNull, and duplicate captions and labels are resolved after each pass.
        /// </summary>
        private DataTable GenerateDataTableWithSeries(TuplesManagerBase rows, TuplesManagerBase columns, Ixnetra.UI.Controls.Axe direction)
        {
            ArrayList rowDimensionSelections, columnDimensionSelections;
            PivotAxe rowsAxe, columnsAxe;
            // True when rows come from Y and columns from X, which matches the grid's own layout.
            bool TestColumns = direction == Axe.Y;

            if (TestColumns)
            {
                columnDimensionSelections = ColumnDimensionSelections;
                rowDimensionSelections = RowDimensionSelections;
                rowsAxe = Axes[(int)Axe.Y];
                columnsAxe = Axes[(int)Axe.X];
            }
            else
            {
                columnDimensionSelections = RowDimensionSelections;
                rowDimensionSelections = ColumnDimensionSelections;
                rowsAxe = Axes[(int)Axe.X];
                columnsAxe = Axes[(int)Axe.Y];
            }

            DataColumn column = new DataColumn("LabelY");
            column.DataType = Type.GetType("System.String");
            InputDataTable.Columns.Add(column);

            int rowcount = rows.GetTupleCount();
            int columncount = columns.GetTupleCount();
            int countColumns = 0;

            Hashtable TupleNames = new Hashtable();
            for (int k = 0; k < columncount; k++)
            {
                // The columns axis is X when TestColumns is true, so its column visibility
                // applies; otherwise it is the Y axis and its row visibility applies.
                if ((TestColumns && columnsAxe.gridHeader.GetColVisibility(k)) || (!TestColumns && columnsAxe.gridHeader.GetRowVisibility(k)))
                {
                    column = new DataColumn(k.ToString());
                    string[] tupleMemberIDS = columns.GetTuple(k);
                    column.Caption = GetTuplesNames(tupleMemberIDS, columnDimensionSelections);
                    // Keyed by position among the value columns, as the duplicate checks look
                    // names up by position.
                    TupleNames.Add(countColumns, tupleMemberIDS);
                    column.DataType = typeof(float);
                    InputDataTable.Columns.Add(column);
                    countColumns++;
                }

                // Caps the chart at 100 series; later tuples are dropped.
                if (countColumns >= 100)
                    break;
            }


            // check duplicate series
            this.CheckDuplicateNames(InputDataTable.Columns, TupleNames, columnDimensionSelections);
            // Cleared so the same hashtable can hold the row tuples, keyed by visible-row
            // position.
            TupleNames.Clear();

            DataRow row;

            int validLineCount = 0;
            int validColumnCount = 0;

            for (int i = 0; i < rowcount; i++) {
                if ((TestColumns && rowsAxe.gridHeader.GetRowVisibility(i)) || (!TestColumns && rowsAxe.gridHeader.GetColVisibility(i))) {
                    row = InputDataTable.NewRow();
                    string[] idMemberRows = rows.GetTuple(i);
                    row["LabelY"] = GetTuplesNames(idMemberRows, rowDimensionSelections);
                    TupleNames.Add(validLineCount, idMemberRows);
                    for (int j = 0; j < columncount; j++) {
                        // Uses the same visibility test as the column loop, so each value lands in
                        // a column created above, and the per-row cap of 100 matches the at most
                        // 100 columns created.
                        if ((TestColumns && columnsAxe.gridHeader.GetColVisibility(j)) || (!TestColumns && columnsAxe.gridHeader.GetRowVisibility(j))) {
                            // Cell indices swap with direction: gridContent takes the Y tuple
                            // index first, so with rows on X the row index i goes second.
                            if (direction == Axe.X) {
                                if (gridContent[j, i] != null) {
                                    row[j.ToString()] = gridContent[j, i].ValueNumeric;
                                }
                            }
                            else {
                                if (gridContent[i, j] != null) {
                                    row[j.ToString()] = gridContent[i, j].ValueNumeric;
                                }
                            }

                            validColumnCount++;
                            if (validColumnCount >= 100)
                                break;
                        }
                    }
                    InputDataTable.Rows.Add(row);
                    validLineCount++;

                    if (validLineCount >= 100) {
                        break;
                    }

                    validColumnCount = 0;
                }
            }

            //check duplicate points
            CheckDuplicateNames(InputDataTable.Rows, TupleNames, rowDimensionSelections);
            return InputDataTable;
        }

        /// <summary>
        /// Renames clashing series captions. Entry i in the map is the caption of column i + 1,
        /// which skips the label column at 0 and lines up with the tuple keys stored while the
        /// columns were created. Captions are written back only when a rename happened.
        /// </summary>
        bool CheckDuplicateNames(DataColumnCollection Columns, Hashtable Tuples, ArrayList DimensionSelections) {
            Hashtable ColumnsName = new Hashtable();
            for (int i = 0; i < Columns.Count - 1; i++) {
                ColumnsName.Add(i, Columns[i + 1].Caption);
            }

            if (CheckDuplicateNames(ColumnsName, Tuples, DimensionSelections)) {
                for (int i = 1; i < Columns.Count; i++) {
                    Columns[i].Caption = ColumnsName[i - 1].ToString();
                }
            }

            return true;
        }

        /// <summary>
        /// Works like the column version but uses the label in each row's first cell; entry i
        /// matches the tuple key stored for the i-th added row.
        /// </summary>
        bool CheckDuplicateNames(DataRowCollection Rows, Hashtable Tuples, ArrayList DimensionSelections) {
            Hashtable RowNames = new Hashtable();

            for (int i = 0; i <= Rows.Count - 1; i++) {
                RowNames.Add(i, Rows[i][0]);
            }

            if (CheckDuplicateNames(RowNames, Tuples, DimensionSelections)) {
                for (int i = 0; i <= Rows.Count - 1; i++) {
                    Rows[i][0] = RowNames[i].ToString();
                }
            }

            return true;
        }

        // check if all names in "Values" if not pass to "full name" and return if this operations was performed or not
        bool CheckDuplicateNames(Hashtable Values, Hashtable Tuples, ArrayList DimensionSelections) {
            bool haveReplace = false; //general state
            bool isCurrentReplace = false;

            for (int i = 0; i < Values.Count; i++) {
                for (int j = i + 1; j < Values.Count; j++) {
                    if (Values[i].ToString() == Values[j].ToString()) { // found duplicate
                        Values[j] = GetTuplesNames((string[])Tuples[j], DimensionSelections, true);
                        haveReplace = true;
                        isCurrentReplace = true;
                    }
                }
                // The first entry of a clash is renamed only after the inner loop, so it still
                // matches every later duplicate while those are compared.
                if (isCurrentReplace) {
                    Values[i] = GetTuplesNames((string[])Tuples[i], DimensionSelections, true);
                }

                isCurrentReplace = false;
            }

            return haveReplace;
        }

        /// <summary>
        /// Builds a two-column table. The first column is named after the first row dimension and
        /// holds each Y tuple's label as a string. The second is named after the first column
        /// dimension and holds the value from grid column 0, or 0 when that cell is empty. Returns
        /// null when either axis has no dimension selection, and reads at most the first 100 Y
        /// tuples without checking header visibility.
        /// </summary>
        private DataTable GenerateDataTable()
        {
            if (RowDimensionSelections.Count == 0 || ColumnDimensionSelections.Count == 0)
                return null;

            DataColumn column = new DataColumn(((DimensionSelection)RowDimensionSelections[0]).Dimension.Name);
            column.DataType = Type.GetType("System.String");
            InputDataTable.Columns.Add(column);

            column = new DataColumn(((DimensionSelection)ColumnDimensionSelections[0]).Dimension.Name);
            column.DataType = Type.GetType("System.Single");
            InputDataTable.Columns.Add(column);

            bool testZero = false;

            // Any of the Y axis hide settings (missing, no access, zero) turns on the filter
            // below, which drops every row whose value is 0, including rows whose cell was empty.
            if (Axes[(int)Axe.Y].HideMissing == true || Axes[(int)Axe.Y].HideNoAccess == true || Axes[(int)Axe.Y].HideZero == true) // pour pouvoir traiter le HideZero
            {
                testZero = true;
            }

            DataRow row;
            int count = Math.Min(100, PivotAxes[(int)Axe.Y].TuplesManager.GetTupleCount());

            Hashtable TupleNames = new Hashtable();
            for (int i = 0; i < count; i++)
            {
                row = InputDataTable.NewRow();
                string[] idMemberRow = PivotAxes[(int)Axe.Y].TuplesManager.GetTuple(i);
                TupleNames[InputDataTable.Rows.Count] = idMemberRow;
                row[0] = GetTuplesNames(idMemberRow, RowDimensionSelections);
                row[1] = gridContent[i, 0] != null ? gridContent[i, 0].ValueNumeric : 0;
                // TupleNames is keyed by the row's position in the table, so the tuple of a row
                // left out here is overwritten by the next one.
                if (!testZero || Convert.ToSingle(row[1]) != 0) // row with 0 not added to the table
                    InputDataTable.Rows.Add(row);
            }

            CheckDuplicateNames(InputDataTable.Rows, TupleNames, RowDimensionSelections);
            return InputDataTable;
        }

        /// <summary>
        /// Short-name form used for captions and labels; the full-name form is used only when
        /// resolving duplicates.
        /// </summary>
        private string GetTuplesNames(string[] memberIDs, ArrayList DimensionSelections)
        {
            return GetTuplesNames(memberIDs, DimensionSelections, false);
        }

        /// <summary>
        /// Joins the decoded member names of a tuple with " - ", looking up member i in
        /// DimensionSelections[i], so the selections must be in the same order as the tuple's
        /// members. Empty member IDs add no member name. Example: two member IDs whose names are
        /// "France" and "Total" give "France - Total". With UseFullName and a single-member tuple,
        /// the decoded full name is used instead.
        /// </summary>
        private string GetTuplesNames(string[] memberIDs, ArrayList DimensionSelections, bool UseFullName) {
            string Name = string.Empty;
            for (int i = 0; i < memberIDs.Length; i++) {
                if (Name != string.Empty) {
                    Name += " - ";
                }

                if (memberIDs[i] != string.Empty) {

                    DimensionSelection ds = (DimensionSelection)DimensionSelections[i];
                    if (UseFullName && memberIDs.Length == 1) {
                        Name = TextEncoding.Decode(ds.GetMemberByID(memberIDs[i]).FullName);
                    }
                    else {
                        Name += TextEncoding.Decode(ds.GetMemberByID(memberIDs[i]).Name);
                    }
                }
            }
            return Name;
        }

        /// <summary>
        /// An additional export page exists only while the drill view is shown; GetTitleAdditional
        /// builds its title.
        /// </summary>
        public override bool HasAdditionalPageToExport {
            get {
                return (ShowDrill);
            }
        }

        public override string GetTitleAdditional() {
            return this.GetTitle() + " " + Tx.Get("LBL_DRILL_XLS");
        }

        /// <summary>
        /// Removes traffic formatting only in table mode; in chart mode the call does nothing.
        /// </summary>
        public override void DeleteTraffic(FormattableItemsEnum fie) {
            if (_active == ControlType.Table)
                base.DeleteTraffic(fie);
        }

        /// <summary>
        /// In table mode formatting goes to the base pivot table. In chart mode the requested items
        /// are recorded in chartContent.fie, and f is merged into the matching chart formats with
        /// the existing format listed first. The chart is then rebuilt.
        /// </summary>
        public override void ApplyFormat(Format f, FormattableItemsEnum fie) {
            if (_active == ControlType.Table)
                base.ApplyFormat(f,fie);
            else {
                ArrayList formats = new ArrayList();
                chartContent.fie = fie;

                // All merges f into each of the four chart formats.
                if ((fie & FormattableItemsEnum.All) > 0) { // ALL
                    formats.Add(chartContent.Format);
                    formats.Add(f);
                    chartContent.Format = Format.MergeFormats(formats);

                    formats.Clear();
                    formats.Add(chartContent.ReferenceFormat);
                    formats.Add(f);
                    chartContent.ReferenceFormat = Format.MergeFormats(formats);

                    formats.Clear();
                    formats.Add(chartContent.AxisFormat);
                    formats.Add(f);
                    chartContent.AxisFormat = Format.MergeFormats(formats);

                    formats.Clear();
                    formats.Add(chartContent.ContentFormat);
                    formats.Add(f);
                    chartContent.ContentFormat = Format.MergeFormats(formats);
                }
                else {
                    // TitleSeries, SeriesIn and NumberMethod replace the whole flag set with
                    // Title, so any ValueInBars or Scale bits sent with them are dropped and f
                    // goes to ContentFormat.
                    if ((fie & FormattableItemsEnum.TitleSeries) > 0 || (fie & FormattableItemsEnum.SeriesIn) > 0 || (fie & FormattableItemsEnum.NumberMethod) > 0) {
                        fie = FormattableItemsEnum.Title;
                    }

                    // A chart type change is merged as a new Format with only its chart type set,
                    // so other settings in f do not reach the main format through this step.
                    if (chartContent.Format.ChartType != f.ChartType || chartContent.Format.ShowNumbersOnBars != f.ShowNumbersOnBars || chartContent.Format.ShowNumbersOnBarsIsNull != chartContent.Format.ShowNumbersOnBarsIsNull) {
                        formats.Add(chartContent.Format);
                        Format ftt = new Format();
                        ftt.ChartType = f.ChartType;
                        formats.Add(ftt);
                        chartContent.Format = Format.MergeFormats(formats);
                        formats.Clear();
                    }

                    // At most one of the three targets is updated, checked in this order:
                    // ValueInBars to ReferenceFormat, Scale to AxisFormat, Title to ContentFormat.
                    if ((fie & FormattableItemsEnum.ValueInBars) > 0) {
                        formats.Add(chartContent.ReferenceFormat);
                        formats.Add(f);
                        chartContent.ReferenceFormat = Format.MergeFormats(formats);
                    }
                    else if ((fie & FormattableItemsEnum.Scale) > 0) {
                        formats.Add(chartContent.AxisFormat);
                        formats.Add(f);
                        chartContent.AxisFormat = Format.MergeFormats(formats);
                    }
                    else if ((fie & FormattableItemsEnum.Title) > 0) {
                        formats.Add(chartContent.ContentFormat);
                        formats.Add(f);
                        chartContent.ContentFormat = Format.MergeFormats(formats);
                    }
                }

                // Rebuilds the chart table so the merged formats, such as a changed series axis,
                // take effect.
                ForceChartCreation();
            }
        }

        /// <summary>
        /// In chart mode, returns the combined chart format as f, together with the set of items
        /// that may be edited.
        /// </summary>
        public override FormattableItemsEnum WhatToFormat(out Format f) {

            if (_active == ControlType.Table)
                return base.WhatToFormat(out f);

            // Merge order is graph default first, then axis, reference, content and main format;
            // each FormatFull is first converted and stored back into chartContent.
            ArrayList formats = new ArrayList();
            Format gdf = FormatDefaults.GenerateGraphDefault();
            formats.Add(gdf);

            if (chartContent.AxisFormat is FormatFull) {
                chartContent.AxisFormat = ((FormatFull)chartContent.AxisFormat).ToFormat(); // lost FormatFull
            }

            formats.Add(chartContent.AxisFormat);

            if (chartContent.ReferenceFormat is FormatFull) {
                chartContent.ReferenceFormat = ((FormatFull)chartContent.ReferenceFormat).ToFormat(); // lost FormatFull
            }
            formats.Add(chartContent.ReferenceFormat);

            if (chartContent.ContentFormat is FormatFull) {
                chartContent.ContentFormat = ((FormatFull)chartContent.ContentFormat).ToFormat(); // lost FormatFull
            }

            formats.Add(chartContent.ContentFormat);

            if (chartContent.Format is FormatFull) {
                chartContent.Format = ((FormatFull)chartContent.Format).ToFormat();
            }
            formats.Add(chartContent.Format);

            f = Format.MergeFormats(formats);

            FormattableItemsEnum fie = FormattableItemsEnum.Nothing;
            // Every chart type offers ValueInBars, Scale and All. The switch adds one item for the
            // listed types, and any other type gets nothing more.
            fie = FormattableItemsEnum.ValueInBars | FormattableItemsEnum.Scale | FormattableItemsEnum.All;

            switch (chartContent.Type) {
                case ChartType.Columns3d:
                case ChartType.Columns:
                case ChartType.Lines:
                case ChartType.Bars:
                case ChartType.HorizontalWithStack:
                case ChartType.VerticalWithStack:
                    fie = fie | FormattableItemsEnum.TitleSeries;
                    break;
                case ChartType.Radar:
                    fie = fie | FormattableItemsEnum.SeriesIn;
                    break;
                case ChartType.Camembert:
                    fie = fie | FormattableItemsEnum.NumberMethod;
                    break;
            }
            return fie; 
        }

        public void ViewTypeChanged(ControlType ct) {
            OnControlTypeChanged(ct);
        }

        private void OnControlTypeChanged(ControlType ct)
        {
          if (ControlTypeChanged != null)
          {
            ControlTypeChanged(ct);
          }
        }

        public void ShowDrillChanged(bool state) {
            if (DrillStateChanged != null) {
                DrillStateChanged(state);
            }
        }
	}
}
