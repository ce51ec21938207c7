/*
 * Runs queries and schema lookups against OLAP cube servers and turns the answers into grids,
 * drill-through tables, header lists and a full in-memory member tree of a cube. Every server call
 * follows one pattern: the provider name is mapped, a connection string and credential are built
 * by the shared OlapProviders instance, the connection is opened through ConnectionPool, the
 * catalog is switched if needed, the command or schema rowset runs, and the connection is closed
 * in finally. Multi-query execution first runs the data queries, then, when a CalculusStruct is
 * given, loads the data and all-measures cell sets into a DimensionContext. It then walks the row
 * and column calculated members recursively to produce one Result per calculated cell. GetFullCube
 * builds each dimension's member tree from the members rowset sorted by parent and keeps it in
 * CubeCache, and the timing fields are instance state written by ExecuteOneRow and reset by
 * MultipleExecuteTimer.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Xml;

using Ixnetra.News.Entities;
using Ixnetra.News.Olap;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

using Ixnetra.News.Resources;

namespace Ixnetra.News.Server
{
    /// <summary>
    /// Instances keep no per-query state apart from the three timing fields; provider lookup goes
    /// through the static OlapProviders field, and connections and cached cubes through the static
    /// ConnectionPool and CubeCache classes, so whatever those hold is shared by every instance.
    /// </summary>
    public class OlapCubes
    {
        /// <summary>
        /// ROWS and COLUMNS index LightCellSet.Axes in CreateDimensionContext and select the branch
        /// in FillHeaders that decides which index of the cell set indexer is the position on the
        /// axis being filled.
        /// </summary>
        private const int ROWS = 0;
        private const int COLUMNS = 1;
        /// <summary>
        /// Compared against the MEMBER_TYPE column of the members rowset in FillChildren: 90 marks
        /// a shared copy of a member that gets a generated ID and no subtree, and 1 is assumed for
        /// every row when the rowset has no MEMBER_TYPE column.
        /// </summary>
        private const int MD_MEMBER_TYPE_SHARED = 90;
        private const int MD_MEMBER_TYPE_REGULAR = 1;

        public OlapCubes()
        {
        }

        /// <summary>
        /// Drops the cubes GetFullCube stored with CubeCache.KeepCube, so the next GetFullCube for
        /// any cube rebuilds its member tree from the server's schema rowsets.
        /// </summary>
        public void ClearCubeCache()
        {
            CubeCache.Clear();
        }

        /// <summary>
        /// Empties the shared ConnectionPool that every query and schema method opens and closes
        /// connections through.
        /// </summary>
        public void ClearConnectionsPool()
        {
            ConnectionPool.Clear();
        }

        private bool IsQueryFilteredByCalculated(MembersByDimensionCollection reportDimensions)
        {
            ArrayList members;
            // A dimension counts only when its list exists, is non-empty and its first entry is
            // non-null, so a list led by a null placeholder means that dimension has no calculated
            // filter. One such dimension is enough to return true, which makes
            // internalMultipleExecute skip all the plain data queries.
            foreach (string dimensionName in reportDimensions.Keys)
            {
                members = reportDimensions[dimensionName];
                if ((members != null) && (members.Count > 0) && (members[0] != null))
                    return true;
            }
            return false;
        }

        public System.Data.DataTable[] MultipleDrillThrough(object[] Queries, int StartRow, int MaxRows, string[] ScriptParam)
        {
            // Each Queries element must be an object[] holding an OlapCube at index 0 and a
            // ReportNodeRoot at index 1; the returned array is parallel to Queries, so table i
            // belongs to query i.
            System.Data.DataTable[] tables = new System.Data.DataTable[Queries.Length];

            // With no script parameters each query receives null; a non-null ScriptParam must have
            // at least as many entries as Queries, since it is indexed with the same i.
            if (ScriptParam == null)
                ScriptParam = new string[Queries.Length];

            for (int i = 0; i < Queries.Length; i++)
            {
                object[] Query = (object[])Queries[i];

                // A null query entry leaves its table slot null, and the other queries still run;
                // any exception from DrillThrough stops the whole batch.
                if (Query != null)
                    tables[i] = DrillThrough((OlapCube)Query[0], (ReportNodeRoot)Query[1], StartRow, MaxRows, ScriptParam[i]);
            }

            return tables;
        }

        private string GetDrillThroughFixedMembers(OlapCube cube)
        {
            // Each configured entry is a pattern and a member list separated by a tab; a null
            // configuration means no cube has fixed members.
            string[] fixs = Environment.DrillThroughFixedMembers;
            if (fixs == null)
                return null;

            for (int i = 0; i < fixs.Length; i++)
            {
                string fix = fixs[i];
                string[] fixparts = fix.Split('\t');
                // The cube name is lowercased but the pattern is used as stored, and the first
                // entry whose pattern occurs anywhere in the name wins. An entry without a tab has
                // no second part, so it raises IndexOutOfRangeException once its pattern matches.
                if (cube.CubeName.ToLower().IndexOf(fixparts[0]) != -1)
                {
                    // The member list is stored on one line, so each literal backslash followed by
                    // n is turned into a real newline; SetFixedMembers later splits on those
                    // newlines into one dimension=member pair per line.
                    return fixparts[1].Replace("\\n", "\n");
                }
            }
            return null;
        }

        public System.Data.DataTable DrillThrough(OlapCube cube, ReportNodeRoot query, int StartRow, int MaxRows, string ScriptParam)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                // The fixed members must be stored on the cube before SetFixedMembers runs,
                // because that method reads them from cube.DrillThroughFixedMembers rather than
                // taking them as a parameter.
                cube.DrillThroughFixedMembers = GetDrillThroughFixedMembers(cube);

                SetFixedMembers(query, cube);

                // Servers recorded with the ADOMDAUTH provider are looked up as MS Analysis
                // Services; every server call in this class applies the same mapping before asking
                // for the provider.
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                IQueryGen qgen = OlapProviders.GetQueryGen(provider.QueryGenType);
                // The query text is generated only after SetFixedMembers has replaced the children
                // of the fixed dimensions, so the drill-through always runs on those single
                // members whatever the report selected.
                string SQLQuery = qgen.GetQueryString(query);

                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                // OpenConnection takes the connection by reference, so the pool may hand back a
                // different object; everything below uses whichever connection it leaves in the
                // variable.
                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                // The catalog is switched only when the open connection points elsewhere, which
                // matters when the pool returns a connection last used for another catalog.
                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                IDbCommand Command = Connection.CreateCommand();
                Command.Connection = Connection;
                Command.CommandText = SQLQuery;

                // The server record is read again by ID to obtain its stored user name and
                // password, which are passed to the drill-through call itself in addition to the
                // credential used for opening the connection.
                OlapServer server = new OlapServers().GetServerInternal(cube.Server.id);
                System.Data.DataTable res = Command.DrillThrough(StartRow, MaxRows, ScriptParam, server.Username, server.Password);

                return res;
            }
            catch (System.Reflection.TargetInvocationException targetex)
            {
                // Errors raised through reflection arrive wrapped; the inner exception is
                // rethrown, and credential failures are re-wrapped with the cube so callers can
                // tell which cube's login failed.
                if (targetex.InnerException is Ixnetra.News.Entities.CredentialException)
                    throw new Ixnetra.News.Entities.CredentialException(targetex.InnerException, cube);
                else throw targetex.InnerException;
            }
            catch (Ixnetra.News.Entities.CredentialException ex)
            {
                throw new Ixnetra.News.Entities.CredentialException(ex, cube);
            }
            catch (System.Exception ex)
            {
                // The provider-error text is matched case-insensitively but the access-denied text
                // case-sensitively; either becomes a localized no-access message, and a message
                // containing timeout in any case becomes the localized timeout message, with the
                // original kept as the inner exception.
                if (ex.Message.ToLower().IndexOf("data source provider error.") != -1
                    || ex.Message.IndexOf("data source could not be accessed") != -1)
                {
                    Exception ex2 = new Exception(Tx.Get("ERR_NO_ACCESS_DRILL_SOURCE"), ex);
                    throw ex2;
                }
                if (ex.Message.ToLower().IndexOf("timeout") != -1)
                {
                    Exception ex2 = new Exception(Tx.Get("ERR_DRILLTHROUGH_TIMEOUT"), ex);
                    throw ex2;
                }
                throw ex;
            }
            finally
            {
                // Runs on success and failure alike; when the failure came before the connection
                // string was built, Connection and ConnectionString are still null at this point
                // and are passed as they are.
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        private void SetFixedMembers(ReportNodeRoot query, OlapCube cube)
        {
            // No configured fixed members, or only whitespace, leaves the query untouched.
            if (cube.DrillThroughFixedMembers == null || cube.DrillThroughFixedMembers.Trim() == "") return;

            // Carriage returns are removed first so that lines ending in \r\n split into the same
            // pairs as lines ending in \n; blank lines are skipped below.
            string fixedMembers = cube.DrillThroughFixedMembers.Replace("\r", "");
            string[] fixs = fixedMembers.Split('\n');
            foreach (string fix in fixs)
            {
                if (fix.Trim().Length > 0)
                {
                    // Each line must contain exactly one equals sign: for example, a line of the
                    // form Dim=Member splits into two parts, while a line with no equals sign or
                    // with a second one inside the member name gives another count and raises the
                    // localized fixed-member error.
                    string[] members = fix.Split('=');
                    if (members.Length != 2)
                        throw new Exception(Tx.Get("ERR_FIXED_MEMBER", cube.CubeName, fix));
                    // A dimension named by a fixed member has to be present somewhere in the
                    // query, otherwise the drill-through fails with the localized fixed-dimension
                    // error instead of ignoring the line.
                    ReportNodeDimension dimension = GetDimensionByName(query, members[0]);
                    if (dimension == null)
                        throw new Exception(Tx.Get("ERR_FIXED_DIMENSION", cube.CubeName, members[0]));
                    // Whatever members the report had selected on that dimension are discarded,
                    // and the fixed member becomes the only child, used both as name and as unique
                    // name.
                    dimension.Children.Clear();
                    ReportNodeMember node = new ReportNodeMember();
                    node.Name = members[1];
                    node.UniqueName = members[1];
                    dimension.Children.Add(node);
                }
            }
        }

        private ReportNodeDimension GetDimensionByName(ReportNodeRoot query, string dimension)
        {
            // Names are compared with ordinal, case-sensitive equality, searching the filter axis
            // first, then rows, then columns, so a dimension present on more than one axis is
            // found on the first of those.
            foreach (ReportNodeDimension node in query.FilterAxis.ChildrenArray)
                if (node.Name == dimension)
                    return node;
            foreach (ReportNodeDimension node in query.RowsAxis.ChildrenArray)
                if (node.Name == dimension)
                    return node;
            foreach (ReportNodeDimension node in query.ColumnsAxis.ChildrenArray)
                if (node.Name == dimension)
                    return node;
            return null;
        }

        public void PingMultipleExecute(object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus)
        {
        }

        /// <summary>
        /// Accumulators in milliseconds; ExecuteOneRow adds to Milliseconds_MDX and
        /// Milliseconds_XML, and MultipleExecuteTimer zeroes all three before a run and reports
        /// them after it.
        /// </summary>
        double Milliseconds_MDX = 0;
        double Milliseconds_Ejecucion = 0;
        double Milliseconds_XML = 0;

        public object[] MultipleExecuteTimer(object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus)
        {
            // Reset first because ExecuteOneRow only adds to these fields, so without it the
            // totals of earlier calls on the same instance would be included.
            Milliseconds_MDX = 0;
            Milliseconds_Ejecucion = 0;
            Milliseconds_XML = 0;

            MultipleExecute(Queries, calculus);

            // The result is three boxed doubles in fixed order: Milliseconds_MDX at 0,
            // Milliseconds_Ejecucion at 1 and Milliseconds_XML at 2.
            object[] Results = new object[3];

            Results[0] = Milliseconds_MDX;
            Results[1] = Milliseconds_Ejecucion;
            Results[2] = Milliseconds_XML;

            return Results;
        }

        /// <summary>
        /// Executes a query in a OLAP server and returns the 
        /// calculus results and the headers values of the query specified.
        /// Note: The calculus require that the query contains measures, 
        /// otherwise the results will be wrong.
        /// </summary>
        /// <param name="Queries">Array of numerics, strings, and QueryResult objects (one per query specified).
        /// If the element is numeric or string then the query is resolved successfully.
        /// If the element is an QueryResult object, contains the header values, without measures expanded, 
        /// and the calculated cells values for this query.
        /// </param>
        /// <param name="calculus">CalculusStruct</param>
        /// <returns></returns>
        public object[] MultipleExecuteHeaders(object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus, bool bPidioFilas, bool bPidioColumnas, string[] SortTupleRow, string[] SortTupleCol, string[] HidingRow, string[] HidingCol)
        {
            // Header mode lets the data queries be replaced by ExecuteOneRow when nothing forces a
            // full grid, and turns every result slot into a QueryResults holding header tuples and
            // sort values only.
            return internalMultipleExecute(Queries, calculus, true, bPidioFilas, bPidioColumnas, SortTupleRow, SortTupleCol, HidingRow, HidingCol);
        }

        /// <summary>
        /// Executes a query in a OLAP server and returns the 
        /// calculus results and values.
        /// </summary>
        /// <param name="Queries">Array of OlapCube,ReportNodeRoot.</param>
        /// <param name="calculus">CalculusStruct</param>
        /// <returns>Array of numerics, strings, and QueryResult objects (one per query specified).
        /// If the element is numeric or string then the query is resolved successfully.
        /// If the element is an QueryResult object then the query encounter a recoverable error.
        /// The QueryResult object contains the exception occurred, the mdx used, the resultsets (list of cells) 
        /// of the query, and the calculated cells values for this query.
        ///  </returns>
        public object[] MultipleExecute(object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus)
        {
            // Full mode always runs the complete grid for each data query and returns the raw
            // QueryResults objects plus the list of calculated Result cells in the trailing slot.
            return internalMultipleExecute(Queries, calculus, false, false, false, null, null, null, null);
        }

        private object[] internalMultipleExecute(object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus, bool HeadersOnly, bool bPidioFilas, bool bPidioColumnas, string[] SortTupleRow, string[] SortTupleCol, string[] HidingRow, string[] HidingCol)
        {
            // One slot per query plus a trailing slot that receives the ArrayList of calculated
            // Result cells when a calculus is given; each Queries entry is an object[] holding the
            // cube at 0, the data query at 1 and the optional all-measures calculus query at 2.
            object[] Results = new object[Queries.Length + 1];
            object[] Query;

            // True only when a sort tuple names a calculated member; in header mode that forces
            // the full grid, since those sort values are not in a single-row result.
            bool IsSortedByCalculated = this.IsSortedByCalculated(calculus, SortTupleRow, SortTupleCol);

            bool[] HidingColumn = new bool[] { GetHidingAttribute("ZEROS", HidingRow), GetHidingAttribute("MISSING", HidingRow) };
            bool[] HidingRows = new bool[] { GetHidingAttribute("ZEROS", HidingCol), GetHidingAttribute("MISSING", HidingCol) };

            // True when ZEROS appears in either hiding list; in header mode it also forces the
            // full grid, because zero rows and columns can only be judged on complete data.
            bool bExcludeZeroRows = HidingRows[0] || HidingColumn[0];

            // When a calculated member sits in the filters the plain data queries are skipped
            // entirely, since their numbers would not be filtered by that member; their slots stay
            // null.
            if (calculus == null || !IsQueryFilteredByCalculated(calculus.FiltersCalculatedMembersByDimension))
            {
                for (int i = 0; i < Queries.Length; i++)
                {
                    Query = (object[])Queries[i];
                    // A data query runs only when it exists and has at least one dimension on both
                    // its column and row axes; otherwise its slot stays null and no headers are
                    // produced for it.
                    if ((Query != null) && (Query[1] != null) && (((ReportNodeRoot)Query[1]).ColumnsAxis.ChildrenArray.Count > 0) && (((ReportNodeRoot)Query[1]).RowsAxis.ChildrenArray.Count > 0))
                        if (!HeadersOnly || IsSortedByCalculated || bExcludeZeroRows)
                            Results[i] = Execute((OlapCube)Query[0], (ReportNodeRoot)Query[1], HidingColumn, HidingRows);
                        else
                        {
                            //Solo pido los headers, no la grilla de valores.
                            Results[i] = ExecuteOneRow((OlapCube)Query[0], (ReportNodeRoot)Query[1], SortTupleRow, SortTupleCol);
                        }
                }
            }

            bool hasCalculatedInFilters = false;
            LightCellSet[] cellSetArray = null;
            ArrayList CalcResults = null;

            //Computa la Grilla de Calculos.
            if (calculus != null)
            {
                // The all-measures queries at index 2 run with the same hiding flags as the data
                // queries; their results feed only the dimension context, not the returned slots.
                QueryResults[] AllMeasuresCalculusResults = new QueryResults[Queries.Length];
                for (int i = 0; i < Queries.Length; i++)
                {
                    Query = (object[])Queries[i];
                    if ((Query != null) && (Query[2] != null))
                        AllMeasuresCalculusResults[i] = Execute((OlapCube)Query[0], (ReportNodeRoot)Query[2], HidingColumn, HidingRows);
                }

                // The first half of reportQueries matches the data cell sets and the second half
                // the calculus cell sets, so index i and i + Queries.Length refer to the same
                // Queries entry.
                ReportNodeRoot[] reportQueries = new ReportNodeRoot[Queries.Length * 2];//Un Array donde las 2 mitades son datos y calculo

                cellSetArray = new LightCellSet[Queries.Length * 2];
                // At this point the trailing calculus slot of Results is still null, so
                // LoadCellSets only fills the first half of cellSetArray from the data results.
                LoadCellSets(cellSetArray, Results);
                for (int i = 0; i < Queries.Length; i++)
                {
                    if (Results[i] != null)
                        reportQueries[i] = (ReportNodeRoot)((object[])Queries[i])[1];
                    if (AllMeasuresCalculusResults[i] != null)
                    {
                        cellSetArray[i + Queries.Length] = AllMeasuresCalculusResults[i].GetCellSet();
                        reportQueries[i + Queries.Length] = (ReportNodeRoot)((object[])Queries[i])[2];
                    }
                }

                // The context receives every cell of both halves; CreateDimensionContext maps
                // calculus cell set i + Queries.Length onto the same result slot as data cell set
                // i.
                DimensionContext DC = CreateDimensionContext(cellSetArray, reportQueries, Queries.Length, calculus);

                //Cargo el valor del filtro agregado (tipicamente un nodo calculado TOTAL) en el contexto dimensional.                
                foreach (string dimensionName in calculus.FiltersCalculatedMembersByDimension.Keys)
                {
                    // Only the first member of each filter dimension is used; it overrides
                    // whatever member the cell sets' filter axes put into the context for that
                    // dimension, and its presence switches on hasCalculatedInFilters.
                    ArrayList members = calculus.FiltersCalculatedMembersByDimension[dimensionName];
                    if ((members != null) && (members.Count > 0))
                    {
                        MemberRef m = new MemberRef((Member)members[0], dimensionName);
                        DC[dimensionName] = m;
                        hasCalculatedInFilters = true;
                    }
                }


                //Inicialmente Calculos del tipo [% de 'Dimension'] solo trabajaban bien, cuando estos 
                //estaban en filas o columnas segun su dimension omitiendo el calculo de los nodos TOTALES 
                //de todas las dimensiones ([% de Producto]).
                //Despues se me ocurrio para forzar que aparezcan en columnas o filas segun su dimension,
                //hacer que al contexto dimensional le falte la dimension que no aparece en el query y
                //se calcule normalmente para el eje que corresponda. Resulta que eso no anda en el caso
                //de un calculo [% de 'Dimension'] donde 'Dimension' se invoca desde filas, y se mostr?
                //realacionado con que la dimensiones no siguen el mismo orden.
                //
                //Desp?s me di cuenta que el expediente m?s prolijo era forzar que cuando existan nodos
                //calculados en filas y nodos calculados en columnas, se creen estos nodos standard totales de 
                //esta manera forzando al motor a que computen los nodos en el contexto dimensional apropiado.
                AddStandardMembersToCalculusDimensions(hasCalculatedInFilters, Queries, calculus);

                //Empieza a recorrer el r. nivel del ?rbol de calculo dimensional.
                int Axe = 0;
                // The walk starts at axis 0, the row calculated members; each complete row
                // combination then walks the column calculated members, and every finished
                // row-and-column pair may append one Result to CalcResults.
                CalcResults = new ArrayList();
                //Obtengo los resultados de los calculos en cada celda.
                //Similar a la Tabla de Funciones, cada iteracion es una linea.
                ProcessAxe(calculus, Axe, DC, CalcResults, hasCalculatedInFilters);
                // The calculated cells go into the trailing slot, so in full mode a caller finds
                // the data result of query i at i and the calculus list at Queries.Length.
                Results[Queries.Length] = CalcResults;
            }

            // Data results are dropped when a calculated member filters the report, because cells
            // computed without that filter would disagree with the calculated cells in the
            // trailing slot.
            if (hasCalculatedInFilters)
            {
                //Como hay calculados en filtros entonces el recordset de datos normal no sirve ya, se debe
                //reconsultar.
                for (int i = 0; i < Queries.Length; i++)
                    Results[i] = null;
            }

            // Si lo que pidieron es s?lo titulos de filas y columnas, no queremos que tengan los valores demasiado
            if (HeadersOnly)
            {
                // cellSetArray is still null only when no calculus was given, so it is built here
                // with one entry per query and no second half.
                if (cellSetArray == null)
                {
                    //Aqui viene cuando ninguna celda tiene un valor calculado 
                    cellSetArray = new LightCellSet[Queries.Length];
                    LoadCellSets(cellSetArray, Results);
                }

                ArrayList rowHeaders = null;
                ArrayList colHeaders = null;
                ArrayList SortValuesRow = null;
                ArrayList SortValuesCol = null;

                // From here on the returned array holds only QueryResults built from headers; the
                // raw grids are not passed back in header mode.
                Results = new QueryResults[Queries.Length + 1];

                //Recorro por cada query que me pidieron
                for (int i = 0; i < Queries.Length; i++)
                {
                    // Each query gets fresh lists, and a list stays null when that axis or sort
                    // tuple was not asked for; a query without a cell set leaves its slot null.
                    if (cellSetArray[i] != null)
                    {
                        if (bPidioFilas)
                            rowHeaders = new ArrayList();
                        if (SortTupleRow != null)
                            SortValuesRow = new ArrayList();
                        if (bPidioColumnas)
                            colHeaders = new ArrayList();
                        if (SortTupleCol != null)
                            SortValuesCol = new ArrayList();

                        FillHeaders(cellSetArray[i], rowHeaders, colHeaders, SortTupleRow, SortTupleCol, SortValuesRow, SortValuesCol, bPidioFilas, bPidioColumnas);

                        Results[i] = new QueryResults(rowHeaders, colHeaders, SortValuesRow, SortValuesCol);
                    }
                }

                // The calculated cells contribute a further header set in the trailing slot, built
                // from the tab-joined tuple strings of each Result instead of from a cell set.
                if (CalcResults != null)
                {
                    //Recorro los resultados del calculos
                    if (bPidioFilas)
                        rowHeaders = new ArrayList();
                    if (SortTupleRow != null)
                        SortValuesRow = new ArrayList();
                    if (bPidioColumnas)
                        colHeaders = new ArrayList();
                    if (SortTupleCol != null)
                        SortValuesCol = new ArrayList();
                    FillHeadersCalculus(rowHeaders, colHeaders, SortTupleRow, SortTupleCol, SortValuesRow, SortValuesCol,
                        CalcResults, bPidioFilas, bPidioColumnas, HidingColumn[0], HidingRows[0]);
                    // The trailing slot holds the header lists and sort values of the calculated
                    // cells, mirroring what the per-query slots hold for the data grids.
                    Results[Queries.Length] = new QueryResults(rowHeaders, colHeaders, SortValuesRow, SortValuesCol);
                }
            }
            return Results;
        }

        /// <summary>
        /// True when the attribute appears in the row list or, failing that, in the column list.
        /// </summary>
        bool GetHidingAttribute(string Attribute, string[] RowAttributes, string[] ColAttributes)
        {
            bool Result = false;
            Result = GetHidingAttribute(Attribute, RowAttributes);
            if (!Result)
                Result = GetHidingAttribute(Attribute, ColAttributes);
            return Result;
        }
        /// <summary>
        /// Exact, case-sensitive comparison against each entry; a null list means no hiding
        /// attribute is set, for example HidingRow {"ZEROS"} gives true for ZEROS and false for
        /// MISSING.
        /// </summary>
        bool GetHidingAttribute(string Attribute, string[] Attributes)
        {
            if (Attributes == null)
                return false;

            foreach (string s in Attributes)
                if (s == Attribute)
                    return true;

            return false;
        }

        bool IsSortedByCalculated(Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus, string[] SortTupleRow, string[] SortTupleCol)
        {
            // Without a calculus, or with neither sort tuple given, nothing can be sorted by a
            // calculated member.
            if (calculus == null || (SortTupleRow == null && SortTupleCol == null))
                return false;

            // Row calculated members are checked against SortTupleCol and column calculated
            // members against SortTupleRow. The n-th dimension key of the collection is compared
            // with the n-th element of the sort tuple, so the tuple needs at least as many
            // elements as the collection has dimensions.
            MembersByDimensionCollection[] list = new MembersByDimensionCollection[2];
            list[0] = calculus.RowsCalculatedMembersByDimension;
            list[1] = calculus.ColumnsCalculatedMembersByDimension;

            string[][] SortTuple = new string[2][];
            SortTuple[0] = SortTupleCol;
            SortTuple[1] = SortTupleRow;

            for (int iAxe = 0; iAxe < 2; iAxe++)
            {
                if (SortTuple[iAxe] == null)
                    continue;

                for (int iDimension = 0; iDimension < list[iAxe].Keys.Count; iDimension++)
                {
                    String dimensionKey = list[iAxe].Keys[iDimension];
                    ArrayList al = list[iAxe][dimensionKey];
                    // One matching member ID in any dimension is enough; for example, a sort tuple
                    // whose first element equals the ID of a calculated member in the first
                    // dimension returns true at once.
                    if (IsContained(al, SortTuple[iAxe][iDimension]))
                        return true;
                }
            }
            return false;
        }

        bool IsContained(ArrayList memberArray, string key)
        {
            // Every entry is cast to CalculatedMember by the foreach, and the comparison is an
            // exact string match between the member ID and the tuple element.
            foreach (CalculatedMember m in memberArray)
                if (m.ID == key)
                    return true;
            return false;
        }

        private void LoadCellSets(LightCellSet[] cs, object[] ret)
        {
            // Null result slots are skipped, so the matching cell set entries stay null; cs must
            // be at least as long as the part of ret that holds results.
            for (int i = 0; i < ret.Length; i++)
                if (ret[i] != null)
                    cs[i] = ((QueryResults)ret[i]).GetCellSet();
        }

        private void FillHeadersCalculus(ArrayList RowHeaders, ArrayList ColHeaders, string[] SortTupleRow, string[] SortTupleCol, ArrayList SortValuesRow, ArrayList SortValuesCol, ArrayList CalculusResults, bool bPidioFilas, bool bPidioColumnas, bool bOcultaCerosFilas, bool bOcultaCerosColumnas)
        {
            // Both tables map a tab-joined tuple string to the sort value collected for it; a
            // tuple that never meets the sort tuple keeps null as its value.
            Hashtable colTuplasOrder = new Hashtable();
            Hashtable rowTuplasOrder = new Hashtable();

            // The sort tuple is tab-joined in the same way as the result tuples. For example,
            // {"[A]"} becomes "[A]" and {"[A]","[B]"} becomes "[A]\t[B]".
            string sortColTuple = TupleToString(SortTupleCol);
            string sortRowTuple = TupleToString(SortTupleRow);

            // Nothing is added when there are no calculated results, so the caller's header lists
            // stay as it created them.
            if (CalculusResults == null)
                return;

            // A zero table is created only for an axis whose zeros are hidden; each tuple starts
            // as all-zero on first sight and is cleared by the first non-zero value, for example
            // values 0, 0, 5 keep the tuple while 0, 0 hide it.
            Hashtable ccols = null;
            Hashtable crows = null;
            if (bOcultaCerosFilas)
                crows = new Hashtable();
            if (bOcultaCerosColumnas)
                ccols = new Hashtable();

            foreach (Result result in CalculusResults)
            {
                if (bPidioColumnas)
                {
                    // Tuples are recorded with a null value only the first time they appear, so a
                    // sort value assigned by an earlier result is not wiped by a later result for
                    // the same tuple.
                    if (!colTuplasOrder.Contains(result.ColumnTuple))
                        colTuplasOrder[result.ColumnTuple] = null;

                    if (bOcultaCerosColumnas)
                    {
                        if (!ccols.Contains(result.ColumnTuple))
                            ccols[result.ColumnTuple] = true;

                        if ((bool)ccols[result.ColumnTuple] && result.Value.Value != 0)
                            ccols[result.ColumnTuple] = false;
                    }
                }

                if (bPidioFilas)
                {
                    if (!rowTuplasOrder.Contains(result.RowTuple))
                        rowTuplasOrder[result.RowTuple] = null;

                    if (bOcultaCerosFilas)
                    {
                        if (!crows.Contains(result.RowTuple))
                            crows[result.RowTuple] = true;

                        if ((bool)crows[result.RowTuple] && result.Value.Value != 0)
                            crows[result.RowTuple] = false;
                    }

                }

                // The sort value of a column tuple is the cell where the row tuple equals the
                // column sort tuple, and the sort value of a row tuple is the cell where the
                // column tuple equals the row sort tuple.
                if (SortTupleCol != null && result.RowTuple == sortColTuple)
                    colTuplasOrder[result.ColumnTuple] = result.Value;
                if (SortTupleRow != null && result.ColumnTuple == sortRowTuple)
                    rowTuplasOrder[result.RowTuple] = result.Value;
            }

            if (bPidioFilas)
            {
                foreach (DictionaryEntry de in rowTuplasOrder)
                {
                    // Tuples still marked all-zero are left out of the headers and, along with
                    // them, their sort value, so headers and sort values stay parallel.
                    if (bOcultaCerosFilas && crows.ContainsKey(de.Key.ToString()) && (bool)crows[de.Key.ToString()])
                        continue;

                    // The stored key is split back on tabs into one string per dimension, the same
                    // shape FillHeaders produces from a cell set position.
                    RowHeaders.Add(de.Key.ToString().Split('\t'));
                    if (SortTupleRow != null)
                        SortValuesRow.Add(ParseValue(de.Value));
                }
            }

            if (bPidioColumnas)
            {
                foreach (DictionaryEntry de in colTuplasOrder)
                {
                    if (bOcultaCerosColumnas && ccols.ContainsKey(de.Key.ToString()) && (bool)ccols[de.Key.ToString()])
                        continue;
                    ColHeaders.Add(de.Key.ToString().Split('\t'));
                    if (SortTupleCol != null)
                        SortValuesCol.Add(ParseValue(de.Value));
                }
            }
        }

        private string TupleToString(string[] Tuple)
        {
            if (Tuple == null)
                return null;
            // An empty array yields an empty string, which only matches a result tuple that is
            // itself empty.
            string Result = "";
            for (int i = 0; i < Tuple.Length; i++)
            {
                Result += Tuple[i];
                if (i != Tuple.Length - 1)
                    Result += "\t";
            }
            return Result;
        }

        private object ParseValue(object value)
        {
            if (value is string)
            {
                double d;
                // Only a plain decimal number converts, read with the invariant culture: "12.5"
                // becomes the double 12.5, while "-3", "1,000" or "1e3" fail this style and are
                // returned as the original string; non-string values are returned unchanged.
                if (double.TryParse((string)value, NumberStyles.AllowDecimalPoint, NumberFormatInfo.InvariantInfo, out d))
                    return d;
                else return value;
            }
            else return value;
        }

        private void FillHeaders(LightCellSet cs, ArrayList RowHeaders, ArrayList ColHeaders, string[] SortTupleRow, string[] SortTupleCol, ArrayList SortValuesRow, ArrayList SortValuesCol, bool bPidioFilas, bool bPidioColumnas)
        {
            string[] dummy;
            // Index 0 of each array belongs to the column side and index 1 to the row side, lining
            // up with iAxe over cs.Axes; a cell set with more than two axes would index past these
            // arrays.
            bool[] fillAxis = new bool[] { bPidioColumnas, bPidioFilas };
            ArrayList[] headerList = new ArrayList[] { ColHeaders, RowHeaders };
            ArrayList[] valueList = new ArrayList[] { SortValuesCol, SortValuesRow };
            string[][] SortTuple = new string[][] { SortTupleCol, SortTupleRow };

            for (int iAxe = 0; iAxe < cs.Axes.Length; iAxe++)
            {
                if (cs.Axes[iAxe].PositionsCount > 0 && fillAxis[iAxe])
                {
                    // Obtengo la tupla por la que quieren ordenar, de ser solo por 1 tupla
                    // la que no es de este eje, sera la tupla en donde ordenar
                    int tuplePosition = GetTuplePosition(SortTuple[iAxe], cs.Axes[Math.Abs(iAxe - 1)]);

                    for (int iPosition = 0; iPosition < cs.Axes[iAxe].PositionsCount; iPosition++)
                    {
                        System.Collections.IList currTuple = cs.Axes[iAxe].Positions(iPosition);
                        // Each position becomes a string array with one entry per dimension
                        // member, and one array is added per position, in the order the axis
                        // returns them.
                        dummy = new string[currTuple.Count];
                        for (int d = 0; d < currTuple.Count; d++)
                            dummy[d] = currTuple[d].ToString();
                        headerList[iAxe].Add(dummy);
                        // When the sort tuple was not found on the other axis no sort values are
                        // collected, so the value list of that axis stays empty while its headers
                        // are filled.
                        if (tuplePosition != -1)
                            if (iAxe == ROWS) // Filas guardo el valor para cada fila
                                valueList[iAxe].Add(ParseValue(cs[iPosition, tuplePosition]));
                            else // Guardo el valor para cada columna
                                valueList[iAxe].Add(ParseValue(cs[tuplePosition, iPosition]));
                    }
                }
            }
        }

        private int GetTuplePosition(string[] Tuple, LightAxis Axe)
        {
            if (Tuple == null)
                return -1;
            // A position matches when each of its members equals the tuple element at the same
            // index; the first position where the count of equal members reaches the tuple length
            // is returned, and -1 means none or a null tuple.
            int Values = 0;
            for (int i = 0; i < Axe.PositionsCount; i++)
            {
                Values = 0;
                System.Collections.IList t = Axe.Positions(i);
                for (int j = 0; j < t.Count; j++)
                    if (Tuple[j] == t[j].ToString())
                        Values++;
                // For example, tuple {"[A]","[B]"} against position {"[A]","[C]"} counts 1 and
                // moves on, while position {"[A]","[B]"} counts 2 and its index is returned.
                if (Values == Tuple.Length)
                    return i;
            }
            return -1;
        }

        private void AddStandardMembersToCalculusDimensions(bool bHasCalculatedInFilters, object[] Queries, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus)
        {
            bool bRowsHasMembers, bColsHasMembers;
            // Only dimensions whose member list has a non-null first entry are counted, so an
            // empty list or a null placeholder does not make an axis count as having calculated
            // members.
            int nRowDimensions = GetPopulatedDimensionsCount(calculus.RowsCalculatedMembersByDimension);
            int nColDimensions = GetPopulatedDimensionsCount(calculus.ColumnsCalculatedMembersByDimension);
            // A calculated filter member makes both axes count as having members, so every
            // dimension on both axes is expanded with its standard members below.
            if (!bHasCalculatedInFilters)
            {
                bRowsHasMembers = nRowDimensions > 0;
                bColsHasMembers = nColDimensions > 0;
            }
            else
            {
                bRowsHasMembers = true;
                bColsHasMembers = true;
            }

            bool bMoreThanOneRowDimension = nRowDimensions > 1;
            bool bMoreThanOneColDimension = nColDimensions > 1;

            Hashtable ht = new Hashtable();


            MembersByDimensionCollection[] list = new MembersByDimensionCollection[2];
            list[0] = calculus.RowsCalculatedMembersByDimension;
            list[1] = calculus.ColumnsCalculatedMembersByDimension;

            // The pairing crosses axes: row dimensions are expanded when the column side has
            // calculated members, and column dimensions when the row side has them, while the
            // more-than-one-dimension test stays on the same axis.
            bool[] hasMembers = new bool[] { bColsHasMembers, bRowsHasMembers };
            bool[] hasMoreThanOneDimension = new bool[] { bMoreThanOneRowDimension, bMoreThanOneColDimension };

            for (int iAxe = 0; iAxe < 2; iAxe++)
            {
                foreach (string dimension in list[iAxe].Keys)
                {
                    ArrayList members = list[iAxe][dimension];

                    // For example, calculated members in one row dimension and none in columns
                    // give 1 and 0: column dimensions are expanded because rows have members,
                    // while the row dimension is expanded only if its own list is empty.
                    if (hasMembers[iAxe] || hasMoreThanOneDimension[iAxe] || (members.Count == 0))
                    {
                        for (int iQuery = 0; iQuery < Queries.Length; iQuery++)
                        {
                            object[] query = (object[])Queries[iQuery];
                            // Standard members come only from the all-measures calculus queries at
                            // index 2, from the axis matching iAxe; queries without that part
                            // contribute nothing.
                            if (query != null && (query[2] != null))
                            {
                                ReportNodeDimension reportDimension;
                                if (iAxe == 0)
                                    reportDimension = ((ReportNodeRoot)query[2]).RowsAxis.GetDimensionByName(dimension);
                                else
                                    reportDimension = ((ReportNodeRoot)query[2]).ColumnsAxis.GetDimensionByName(dimension);
                                if (reportDimension != null)
                                {
                                    foreach (ReportNode reportNode in reportDimension.Children)
                                    {
                                        // Each unique name is appended once after the existing
                                        // entries, even when several queries list it, so
                                        // calculated members keep their places ahead of the
                                        // standard ones.
                                        if (!ht.Contains(reportNode.UniqueName))
                                        {
                                            Member m = new Member(reportNode.UniqueName);
                                            members.Add(m);
                                            ht.Add(reportNode.UniqueName, null);
                                        }
                                    }
                                }
                            }
                        }
                        // The seen set is cleared per dimension, so the same unique name can still
                        // be added to another dimension.
                        ht.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// Es la funcion que empieza a procesar el arbol de dimensiones de un eje,
        /// desde la dimension en el puesto 0.
        /// </summary>
        private void ProcessAxe(Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus, int AxeToProcess, DimensionContext dc, ArrayList calcResults, bool hasCalculatedInFilters)
        {
            MembersByDimensionCollection membersByDimension;
            if (AxeToProcess == 0)
                membersByDimension = calculus.RowsCalculatedMembersByDimension;
            else
                membersByDimension = calculus.ColumnsCalculatedMembersByDimension;

            //Punto interesante, aqui empieza a resolverse progresivamente los miembros calculados.
            //Y digo progresivamente porque arranca la resolucion dimensional por la dimension en el puesto
            //0 del eje actual.
            ProcessDimensionRecursive(calculus, AxeToProcess, 0, dc, calcResults, hasCalculatedInFilters);
        }

        /// <summary>
        /// Es la funcion que atraviesa y procesa una dimension del arbol de dimensiones.
        /// Una vez atravesadas todas las dimensiones la funcion se llama recursivamente para
        /// recorrer el arbol dimensional para las columnas.
        /// </summary>
        private void ProcessDimensionRecursive(Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus, int AxeToProcess, int iDimension, DimensionContext dc, ArrayList calcResults, bool hasCalculatedInFilters)
        {
            MembersByDimensionCollection membersByDimension;
            if (AxeToProcess == 0)
                membersByDimension = calculus.RowsCalculatedMembersByDimension;
            else
                membersByDimension = calculus.ColumnsCalculatedMembersByDimension;

            // Keys[iDimension] is read directly, so the axis must have a dimension at this index;
            // each call handles one dimension and recursion supplies the next, like one nested
            // loop per dimension.
            string dimensionKey = membersByDimension.Keys[iDimension];
            foreach (Member member in membersByDimension[dimensionKey])
            {
                // A null member leaves the context entry as it was for this iteration, which keeps
                // either the null set by CreateDimensionContext or the member of an earlier pass.
                if (member != null)
                    dc[dimensionKey] = new MemberRef(member, dimensionKey);

                //Si es la ultima dimension a procesar o es 
                //TOTAL(tambien llamado AllMember) de cualquiera
                if (iDimension == membersByDimension.Count - 1 || (member is CalculatedMember && ((CalculatedMember)member).IsTotal))
                {
                    //Si el eje es 0 debe hacer la recursion de las columnas.
                    //Si es 1 debe agregar a la lista de resultados del calculo actual.
                    if (AxeToProcess == 0)
                    {   //Ahora le toca procesar las dimensiones de los calculados de columnas.
                        // A complete row combination starts the whole column walk, so two row
                        // dimensions with 2 and 3 members run the column walk 6 times, and a total
                        // member ends the row walk early.
                        ProcessAxe(calculus, 1, dc, calcResults, hasCalculatedInFilters);
                    }
                    else
                    {
                        Result result = new Result();
                        // The context positions run filters, then rows, then columns: with 1
                        // filter, 2 row and 1 column dimensions the row tuple covers positions 1
                        // to 2 and the column tuple position 3.
                        result.RowTuple = dc.ResolveTupla(calculus.FiltersCalculatedMembersByDimension.Count, calculus.FiltersCalculatedMembersByDimension.Count + calculus.RowsCalculatedMembersByDimension.Count);
                        result.ColumnTuple = dc.ResolveTupla(calculus.FiltersCalculatedMembersByDimension.Count + calculus.RowsCalculatedMembersByDimension.Count, calculus.FiltersCalculatedMembersByDimension.Count + calculus.RowsCalculatedMembersByDimension.Count + calculus.ColumnsCalculatedMembersByDimension.Count);

                        // A cell built only from standard members is already in the data grid, so
                        // it is recorded only when the filter or either tuple involves a
                        // calculated member.
                        bool rowIsCalculated = this.IsCalculatedMember(calculus.RowsCalculatedMembersByDimension, result.RowTuple);
                        bool colIsCalculated = this.IsCalculatedMember(calculus.ColumnsCalculatedMembersByDimension, result.ColumnTuple);

                        if (hasCalculatedInFilters || rowIsCalculated || colIsCalculated)
                        {
                            // The value is resolved from the context as it stands now, so it
                            // depends on every member set on the path through both recursions.
                            result.Value = dc.ResolveContextValue();
                            calcResults.Add(result);
                        }

                    }
                }
                else
                {
                    // The next dimension of the same axis is visited for each member of this one,
                    // and the context entry set above stays in place while the deeper levels run.
                    ProcessDimensionRecursive(calculus, AxeToProcess, iDimension + 1, dc, calcResults, hasCalculatedInFilters);
                }
            }
        }

        private bool IsCalculatedMember(MembersByDimensionCollection collection, String FullTuple)
        {
            int iTuplaMIEMBRO = 0;
            // Tuple element k is compared with the members of the k-th dimension key, so the tuple
            // must have at least as many tab-separated parts as the collection has dimensions; a
            // match counts only when that member is a CalculatedMember.
            String[] st = FullTuple.Split('\t');
            foreach (string key in collection.Keys)
            {
                ArrayList array = collection[key];
                foreach (Member m in array)
                {
                    if (m.ID == st[iTuplaMIEMBRO] && m is CalculatedMember)
                        return true;
                }
                iTuplaMIEMBRO++;
            }
            return false;
        }

        private bool HasMembers(MembersByDimensionCollection list)
        {
            // Same test as GetPopulatedDimensionsCount, stopping at the first dimension whose list
            // has a non-null first entry.
            foreach (string key in list.Keys)
            {
                ArrayList membersForDimension = list[key];
                if ((membersForDimension != null) && (membersForDimension.Count > 0) && (membersForDimension[0] != null))
                    return true;
            }
            return false;
        }

        private int GetPopulatedDimensionsCount(MembersByDimensionCollection list)
        {
            // For example, Time holding one calculated member, Product an empty list and Store a
            // list starting with null gives a count of 1.
            int count = 0;
            foreach (string key in list.Keys)
            {
                ArrayList membersForDimension = list[key];
                if ((membersForDimension != null) && (membersForDimension.Count > 0) && (membersForDimension[0] != null))
                    count++;
            }
            return count;
        }

        //Los cellsets que recibe son resultultados obtenidos del MDS.
        private DimensionContext CreateDimensionContext(LightCellSet[] csArray, ReportNodeRoot[] queries, int dataCellSetsCount, Ixnetra.News.Olap.Helper.Functions.CalculusStruct calculus)
        {
            // Every dimension key of the three collections is entered as null first, so the
            // context knows each dimension even if no cell set sets it.
            DimensionContext DC = new DimensionContext(dataCellSetsCount);

            foreach (MembersByDimensionCollection memberByDim in new MembersByDimensionCollection[] { calculus.FiltersCalculatedMembersByDimension, calculus.RowsCalculatedMembersByDimension, calculus.ColumnsCalculatedMembersByDimension })
            {
                for (int i = 0; i < memberByDim.Count; i++)
                    DC[memberByDim.Keys[i]] = null;
            }

            // The first pass loads the filter axes of the data cell sets only, so every filter
            // member is in place before any value is added.
            for (int cs = 0; cs < dataCellSetsCount; cs++)
            {
                if (csArray[cs] != null)
                {
                    if (csArray[cs].FilterAxis.PositionsCount > 0)
                    {
                        // Dimension names are taken from position 0 only, assuming every position
                        // of the axis lists its members in the same dimension order.
                        string[] dimensionalNames = GetAxisDimensionNames(csArray[cs].FilterAxis.Positions(0), queries[cs]);
                        for (int i = 0; i < csArray[cs].FilterAxis.Positions(0).Count; i++)
                        {
                            //Los miembros del eje filtro solo hay uno por dimension. Es equivalente al additional slicer 
                            //de jarquia y miembro del RS. Funciona como ellos, tiene que ser uno solo por dimensi?n sino MDX no lo acepta.
                            string id = csArray[cs].FilterAxis.Positions(0)[i].ToString();
                            Member m = new Member(id);
                            DC[dimensionalNames[i]] = new MemberRef(m, dimensionalNames[i]);
                        }
                    }
                }
            }

            // The second pass covers both halves of csArray, so each cell of the data and calculus
            // cell sets is added together with its column and row members.
            for (int cs = 0; cs < csArray.Length; cs++)
            {
                LightCellSet currCS = csArray[cs];
                if (currCS != null)
                {
                    if (currCS.FilterAxis.PositionsCount > 0)
                    {
                        string[] dimensionalNames = GetAxisDimensionNames(currCS.FilterAxis.Positions(0), queries[cs]);
                        for (int i = 0; i < currCS.FilterAxis.Positions(0).Count; i++)
                        {
                            //Los miembros del eje filtro solo hay uno por dimensi?n. Es equivalente al additional slicer 
                            //de jarquia y miembro del RS. Funciona como ellos, tiene que ser uno solo por dimensi?n sino MDX no lo acepta.
                            string id = currCS.FilterAxis.Positions(0)[i].ToString();
                            Member m = new Member(id);
                            DC[dimensionalNames[i]] = new MemberRef(m, dimensionalNames[i]);
                        }
                    }

                    // Cells are read only when both axes have positions; a cell set with an empty
                    // row or column axis adds filter members but no values.
                    if (currCS.Axes[COLUMNS].PositionsCount > 0 && currCS.Axes[ROWS].PositionsCount > 0)
                    {
                        string[] colDimensionalNames = GetAxisDimensionNames(currCS.Axes[COLUMNS].Positions(0), queries[cs]);
                        string[] rowDimensionalNames = GetAxisDimensionNames(currCS.Axes[ROWS].Positions(0), queries[cs]);
                        // For each column the column members are set first, then each row's
                        // members, so the context holds the full coordinate of the cell when its
                        // value is added.
                        for (int iCol = 0; iCol < currCS.Axes[COLUMNS].PositionsCount; iCol++)
                        {
                            System.Collections.IList currColTuple = currCS.Axes[COLUMNS].Positions(iCol);
                            for (int i = 0; i < currColTuple.Count; i++)
                            {
                                Member m = new Member(currColTuple[i].ToString());
                                DC[colDimensionalNames[i]] = new MemberRef(m, colDimensionalNames[i]);
                            }

                            for (int iRow = 0; iRow < currCS.Axes[ROWS].PositionsCount; iRow++)
                            {
                                System.Collections.IList currRowTuple = currCS.Axes[ROWS].Positions(iRow);
                                for (int i = 0; i < currRowTuple.Count; i++)
                                {
                                    Member m = new Member(currRowTuple[i].ToString());
                                    DC[rowDimensionalNames[i]] = new MemberRef(m, rowDimensionalNames[i]);
                                }

                                object data = currCS[iRow, iCol];
                                if (data != null)
                                {
                                    // Values are filed under cs % dataCellSetsCount, so with 2
                                    // queries calculus cell set 3 lands in slot 1 beside data cell
                                    // set 1; null cells are skipped, doubles and ints become
                                    // decimal, and other non-string types are unboxed as decimal,
                                    // so only a boxed decimal passes that cast.
                                    if (data is double)
                                        DC.AddResult(cs % dataCellSetsCount, (decimal)(double)((double)data));
                                    else if (data is int)
                                        DC.AddResult(cs % dataCellSetsCount, (decimal)(int)data);
                                    else if (data is string)
                                    {
                                        // Text that does not parse as a number is added as 0;
                                        // numeric text is parsed as a decimal with any number
                                        // style and the invariant culture, and a value beyond the
                                        // decimal range raises OverflowException.
                                        if (!IsNumeric(data.ToString()))
                                            DC.AddResult(cs % dataCellSetsCount, 0);
                                        else if (IsNumeric(data.ToString()))
                                            DC.AddResult(cs % dataCellSetsCount, decimal.Parse(data.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo));
                                    }
                                    else if (!(data is string))
                                        DC.AddResult(cs % dataCellSetsCount, (decimal)data);
                                    else
                                    {
                                        System.Type t = csArray[cs][iRow, iCol].GetType();
                                        throw new Exception("Data type not supported by the DimensionContext (OlapCubes.CreateDimensionContext): " + t.ToString() + ".");
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return DC;
        }

        private bool IsNumeric(string s)
        {
            double d;
            // Accepts signs, thousands separators, exponents and currency symbols in the invariant
            // culture; the parsed double itself is discarded.
            if (double.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out d))
                return true;
            else
                return false;
        }

        private string[] GetAxisDimensionNames(System.Collections.IList p, ReportNodeRoot query)
        {
            // Each member of the tuple is searched among the dimensions of the columns, rows and
            // filter axes, in that order, by membership of its string in the dimension's children;
            // a member found in none leaves a null name.
            string[] dimensionalNames = new string[p.Count];
            for (int i = 0; i < p.Count; i++)
                foreach (IChildrenArray childrentArray in new IChildrenArray[] { query.ColumnsAxis, query.RowsAxis, query.FilterAxis })
                {
                    bool found = false;
                    foreach (ReportNodeDimension d in childrentArray.ChildrenArray)
                        if (d.Children.ContainsKey(p[i].ToString()))
                        {
                            found = true;
                            dimensionalNames[i] = d.Name;
                            break;
                        }
                    if (found) break;
                }
            return dimensionalNames;
        }

        public QueryResults Execute(OlapCube cube, ReportNodeRoot query)
        {
            // Runs without hiding flags, so empty rows and columns are kept by the query generator
            // and no zero trimming is applied.
            return Execute(cube, query, null, null);
        }

        public QueryResults Execute(OlapCube cube, ReportNodeRoot query, bool[] ExcludeValuesRows, bool[] ExcludeValuesColumns)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;

            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                IQueryGen qgen = OlapProviders.GetQueryGen(provider.QueryGenType);

                // Each flag array holds the ZEROS flag at 0 and the MISSING flag at 1, as built by
                // internalMultipleExecute.
                bool bExcludeZeroRows = false;
                bool bExcludeZeroColumns = false;
                if (ExcludeValuesRows != null)
                {
                    // MISSING is handled by the query generator, which leaves out empty rows or
                    // columns, while ZEROS is handled after execution by TrimZero.
                    qgen.IncludeEmptyRows = !ExcludeValuesRows[1];
                    bExcludeZeroRows = ExcludeValuesRows[0];
                }
                if (ExcludeValuesColumns != null)
                {
                    qgen.IncludeEmptyColumns = !ExcludeValuesColumns[1];
                    bExcludeZeroColumns = ExcludeValuesColumns[0];
                }

                // The query generator must be configured before the string is generated, since
                // IncludeEmptyRows and IncludeEmptyColumns change the generated query text.
                string SQLQuery = qgen.GetQueryString(query);

                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                IDbCommand Command = Connection.CreateCommand();
                Command.Connection = Connection;
                Command.CommandText = SQLQuery;

                QueryResults Result = null;

                // Commands that can return plain text are read into a string array, any other
                // command must also implement IDbCommandEx so that it can return XML.
                if (Command is IDbCommandPlain)
                {
                    string[] plain = ((IDbCommandPlain)Command).ExecutePlain();
                    Result = new QueryResults(plain);
                }
                else
                {
                    XmlReader reader = ((IDbCommandEx)Command).ExecuteXml();
                    Result = new QueryResults(reader);
                }

                // Zero rows and columns are removed only from plain results; an XML result is
                // returned as read even when ZEROS was requested.
                if (bExcludeZeroRows || bExcludeZeroColumns)
                    if (Command is IDbCommandPlain)
                        Result = TrimZero(Result, bExcludeZeroRows, bExcludeZeroColumns);

                return Result;
            }
            catch (System.Reflection.TargetInvocationException targetex)
            {
                if (targetex.InnerException is Ixnetra.News.Entities.CredentialException)
                    throw new Ixnetra.News.Entities.CredentialException(targetex.InnerException, cube);
                else throw targetex.InnerException;
            }
            catch (Ixnetra.News.Entities.CredentialException ex)
            {
                throw new Ixnetra.News.Entities.CredentialException(ex, cube);
            }
            catch (System.Exception ex)
            {
                // A missing-member error from the provider becomes the localized
                // cannot-find-member message, and other errors are rethrown unchanged.
                if (ex.Message.IndexOf("Formula error - cannot find dimension member") != -1)
                    throw new Exception(Tx.Get("ERR_CANNOT_FIND_MEMBER"), ex);
                throw ex;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        private XmlReader RemoveZeros(XmlReader original, bool Rows, bool Colums)
        {
            return original;
        }

        /// <summary>
        /// Ejecuta un cubo con una query sobre el mismo y devuelve solo una fila de resultados.
        /// </summary>
        /// <param name="cube">Objeto del Cubo</param>
        /// <param name="query">Query a ejecutar</param>
        /// <param name="SortTupleRow">Tupla de orden de filas</param>
        /// <param name="SortTupleCol">Tupla de orden de columnas</param>
        /// <returns>QueryResults</returns>
        public QueryResults ExecuteOneRow(OlapCube cube, ReportNodeRoot query, string[] SortTupleRow, string[] SortTupleCol)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));

                // Milliseconds_MDX covers only obtaining the query generator; Milliseconds_XML
                // covers from generating the query text through connecting, executing, parsing and
                // TrimResults.
                DateTime dt = DateTime.Now;
                IQueryGen qgen = OlapProviders.GetQueryGen(provider.QueryGenType);
                Milliseconds_MDX += (DateTime.Now - dt).TotalMilliseconds;

                dt = DateTime.Now;
                string SQLQuery = qgen.GetQueryString(query);

                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                IDbCommand Command = Connection.CreateCommand();
                Command.Connection = Connection;
                Command.CommandText = SQLQuery;

                QueryResults Result = null;

                if (Command is IDbCommandPlain)
                {
                    string[] plain = ((IDbCommandPlain)Command).ExecutePlain();
                    Result = new QueryResults(plain);
                }
                else
                {
                    XmlReader reader = ((IDbCommandEx)Command).ExecuteXml();
                    // A null XML reader leaves Result null, and that null is passed to TrimResults
                    // and returned.
                    if ((reader != null))
                        Result = new QueryResults(reader);
                }

                Result = TrimResults(Result, SortTupleRow, SortTupleCol);

                Milliseconds_XML += (DateTime.Now - dt).TotalMilliseconds;

                return Result;
            }
            catch (System.Reflection.TargetInvocationException targetex)
            {
                if (targetex.InnerException is Ixnetra.News.Entities.CredentialException)
                    throw new Ixnetra.News.Entities.CredentialException(targetex.InnerException, cube);
                else throw targetex.InnerException;
            }
            catch (Ixnetra.News.Entities.CredentialException ex)
            {
                throw new Ixnetra.News.Entities.CredentialException(ex, cube);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        private QueryResults TrimResults(QueryResults result, string[] SortTupleRow, string[] SortTupleCol)
        {
            return result;
        }

        /// <summary>
        /// Rebuilds the result in plain form with all-zero rows and columns removed, as the flags
        /// request. Cell
        /// indexes are renumbered from 0 in the order they are kept.
        /// </summary>
        private QueryResults TrimZero(QueryResults result, bool ExcludeZeroRows, bool ExcludeZeroColumns)
        {
            QueryResults Result = null;
            LightCellSet cs = result.GetCellSet() as LightCellSet;

            bool[] ZeroRowsInfo = null;
            bool[] ZeroColsInfo = null;

            GetZeroInfo(cs, out ZeroRowsInfo, out ZeroColsInfo);
            // A flag array for an axis not being trimmed is replaced by a fresh all-false array of
            // the same length, so every position on that axis is kept.
            if (!ExcludeZeroRows)
                ZeroRowsInfo = new bool[ZeroRowsInfo.Length];
            if (!ExcludeZeroColumns)
                ZeroColsInfo = new bool[ZeroColsInfo.Length];

            string[] newPlain = BuildNewPlain(cs, ZeroRowsInfo, ZeroColsInfo);
            Result = new QueryResults(newPlain);
            return Result;
        }

        private string[] BuildNewPlain(LightCellSet c, bool[] ZeroRowsInfo, bool[] ZeroColsInfo)
        {
            // The four strings are rows, columns, filter axis and cells, the same four-part shape
            // that ExecutePlain output is given to the QueryResults constructor in; rows come from
            // Axes[1] and columns from Axes[0].
            string[] Result = new string[4];
            Result[0] = GetPlainAxis(c.Axes[1], ZeroRowsInfo);
            Result[1] = GetPlainAxis(c.Axes[0], ZeroColsInfo);
            Result[2] = c.FilterAxis.ToPlain();
            Result[3] = GetPlainData(c, ZeroRowsInfo, ZeroColsInfo);

            return Result;
        }

        private string GetPlainData(LightCellSet c, bool[] RowsInfo, bool[] ColsInfo)
        {
            // Cells are written row by row and, within a row, column by column, each as
            // "index\tvalue" separated by carriage returns, numbering only the kept cells; with
            // row 1 of a 2-by-2 grid dropped the result is "0\t" + c[0,0] + "\r1\t" + c[1,0].
            string Result = ""; int iDato = 0;
            //Primero las filas
            for (int iRow = 0; iRow < RowsInfo.Length; iRow++)
            {
                if (RowsInfo[iRow] == false)
                {
                    for (int iCol = 0; iCol < ColsInfo.Length; iCol++)
                    {
                        if (ColsInfo[iCol] == false)
                        {
                            Result += iDato.ToString() + "\t" + c[iCol, iRow];
                            iDato++;
                            Result += "\r";
                        }
                    }
                }
            }
            // The separator added after the last cell is removed, and an empty grid stays an empty
            // string.
            if (Result.Length > 0)
                if (Result[Result.Length - 1] == '\r')
                    Result = Result.Substring(0, Result.Length - 1);
            return Result;
        }

        private string GetPlainAxis(LightAxis Axis, bool[] Info)
        {
            string Result = "";

            // Every kept position becomes one line of its members joined by tabs, for example
            // {"[A]","[B]"} gives "[A]\t[B]", and lines are separated by carriage returns with the
            // last one trimmed below.
            for (int j = 0; j < Info.Length; j++)
            {
                if (Info[j] == false)
                {
                    string[] tuplas = Axis.Tuplas[j];
                    for (int i = 0; i < tuplas.Length; i++)
                    {
                        Result += tuplas[i];
                        if (i != tuplas.Length - 1)
                            Result += "\t";
                    }
                    Result += "\r";
                }
            }
            if (Result.Length > 0)
                if (Result[Result.Length - 1] == '\r')
                    Result = Result.Substring(0, Result.Length - 1);

            return Result;
        }

        private void GetZeroInfo(LightCellSet CellSet, out bool[] ZeroRowsInfo, out bool[] ZeroColsInfo)
        {
            // Rows come from Axes[1] and columns from Axes[0]; every flag starts true and is
            // cleared by any cell in that row or column whose value is not zero.
            int totalRows = CellSet.Axes[1].PositionsCount;
            int totalCols = CellSet.Axes[0].PositionsCount;

            ZeroRowsInfo = GetTrueBoolArray(totalRows);
            ZeroColsInfo = GetTrueBoolArray(totalCols);
            //Iterates over columns and rows.
            for (int Row = 0; Row < totalRows; Row++)
            {
                for (int Column = 0; Column < totalCols; Column++)
                {
                    object s = CellSet[Column, Row];
                    // An empty cell keeps val at -1, which counts as non-zero, so a row of "0" and
                    // "" is kept and only rows or columns made of zeros alone are marked.
                    double val = -1;
                    if (s.ToString() != "")
                        val = Convert.ToDouble(CellSet[Column, Row]);
                    if (val != 0)
                    {
                        ZeroColsInfo[Column] = false;
                        ZeroRowsInfo[Row] = false;
                    }
                }
            }
        }

        private bool[] GetTrueBoolArray(int len)
        {
            // Every position starts as all-zero, so GetZeroInfo only needs to clear flags when it
            // sees a non-zero cell.
            bool[] Result = new bool[len];
            for (int i = 0; i < Result.Length; i++)
                Result[i] = true;
            return Result;
        }

        public System.Data.DataTable GetCubeProperties(OlapCube cube)
        {
            // Returns the member-properties rowset for the whole cube, restricted by catalog and
            // cube name only.
            return GetMemberProperties(cube, null, null, null);
        }

        public System.Data.DataTable GetCubeDimensions(OlapCube cube)
        {
            // A null dimension leaves that restriction empty, so the rowset lists every dimension
            // of the cube.
            return GetCubeDimensions(cube, null);
        }

        public System.Data.DataTable GetCubeDimension(OlapCube cube, string dimension)
        {
            return GetCubeDimensions(cube, dimension);
        }

        private System.Data.DataTable GetCubeDimensions(OlapCube cube, string dimension)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));

                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                // Restrictions are positional: catalog, schema left null, cube name, then
                // dimension.
                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName, dimension };

                return Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.Dimensions, restrictions);
            }
            catch (System.Reflection.TargetInvocationException targetex)
            {
                if (targetex.InnerException is Ixnetra.News.Entities.CredentialException)
                    throw new Ixnetra.News.Entities.CredentialException(targetex.InnerException, cube);
                else throw targetex.InnerException;
            }
            catch (Ixnetra.News.Entities.CredentialException ex)
            {
                throw new Ixnetra.News.Entities.CredentialException(ex, cube);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        public System.Data.DataTable GetDimensionHierarchies(OlapCube cube, string dimension)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName, dimension };

                // Unlike the methods with catch blocks, any exception here propagates as thrown,
                // with no credential re-wrapping.
                System.Data.DataTable Data = Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.Hierarchies, restrictions);
                return Data;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        public System.Data.DataTable GetDimensionLevels(OlapCube cube, string dimension, string hierarchy)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                // An empty hierarchy name is turned into null so it places no restriction, instead
                // of asking for a hierarchy with an empty name.
                if (hierarchy != null && hierarchy == string.Empty)
                    hierarchy = null;
                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName, dimension, hierarchy };

                System.Data.DataTable Data = Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.Levels, restrictions);
                return Data;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        public string GetDimensionDefaultHierarchy(OlapCube cube, string dimension)
        {
            string defaultHierarchy = null;
            System.Data.DataTable dimensions = GetCubeDimensions(cube, dimension);
            if (dimensions.Rows.Count > 0)
            {
                // The default hierarchy comes from the first dimension row; when it merely repeats
                // the dimension's unique name or name, null is returned so the caller treats the
                // dimension as having no separate default hierarchy.
                defaultHierarchy = dimensions.Rows[0]["DEFAULT_HIERARCHY"] as string;
                if (defaultHierarchy == dimensions.Rows[0]["DIMENSION_UNIQUE_NAME"] as string || defaultHierarchy == dimensions.Rows[0]["DIMENSION_NAME"] as string)
                    defaultHierarchy = null;
            }
            return defaultHierarchy;
        }

        public ReportNodeMember GetDimensionDefaultMember(OlapCube cube, string dimension)
        {
            ReportNodeMember defaultMember = null;
            System.Data.DataTable hierarchies = GetDimensionHierarchies(cube, dimension);
            if (hierarchies.Rows.Count > 0)
            {
                defaultMember = new ReportNodeMember();
                // The unique name comes from the first hierarchy row, then a self lookup of that
                // member supplies its name and caption from the first member row; with no
                // hierarchy rows the result is null.
                defaultMember.UniqueName = hierarchies.Rows[0]["DEFAULT_MEMBER"] as string;
                System.Data.DataTable members = GetMembers(cube, null, null, null, null, defaultMember.UniqueName, TreeOp.self);
                defaultMember.Name = members.Rows[0]["MEMBER_NAME"] as string;
                defaultMember.Caption = members.Rows[0]["MEMBER_CAPTION"] as string;
            }
            return defaultMember;
        }

        public ReportNodeMember GetDimensionAllMember(OlapCube cube, string dimension)
        {
            ReportNodeMember mem = null;
            System.Data.DataTable hierarchies = GetDimensionHierarchies(cube, dimension);
            if (hierarchies.Rows.Count > 0)
            {
                mem = new ReportNodeMember();
                mem.Name = "Total";
                // Name starts as "Total" and is replaced by the server's name when the member is
                // found; when the encoded ALL_MEMBER value is null the dimension is treated as
                // having no All member.
                mem.UniqueName = TextEncoding.Encode(hierarchies.Rows[0]["ALL_MEMBER"] as string);
                if (mem.UniqueName == null)
                    return null;

                // The stored unique name is in encoded form, so it is decoded again for the
                // lookup; no member row means null is returned, otherwise name and caption are
                // encoded like the unique name.
                System.Data.DataTable members = GetMembers(cube, null, null, null, null, TextEncoding.Decode(mem.UniqueName), TreeOp.self);
                if (members.Rows.Count > 0)
                {
                    mem.Name = TextEncoding.Encode(members.Rows[0]["MEMBER_NAME"] as string);
                    mem.Caption = TextEncoding.Encode(members.Rows[0]["MEMBER_CAPTION"] as string);
                }
                else
                    return null;
            }
            return mem;
        }

        public ReportNodeMember GetDimensionDefaultMemberIdOnly(OlapCube cube, string dimension)
        {
            ReportNodeMember defaultMember = null;
            System.Data.DataTable hierarchies = GetDimensionHierarchies(cube, dimension);
            if (hierarchies.Rows.Count > 0)
            {
                defaultMember = new ReportNodeMember();
                // Only the encoded unique name of the default member is filled in, avoiding the
                // extra members query GetDimensionDefaultMember makes.
                defaultMember.UniqueName = TextEncoding.Encode(hierarchies.Rows[0]["DEFAULT_MEMBER"] as string);
            }
            return defaultMember;
        }

        public ReportNodeMember GetDimensionAllMemberIdOnly(OlapCube cube, string dimension)
        {
            ReportNodeMember mem = null;
            System.Data.DataTable hierarchies = GetDimensionHierarchies(cube, dimension);
            if (hierarchies.Rows.Count > 0)
            {
                mem = new ReportNodeMember();
                mem.Name = "Total";
                // The All member's unique name is kept as the server returns it, without encoding,
                // and null is returned when there is none.
                mem.UniqueName = hierarchies.Rows[0]["ALL_MEMBER"] as string;
                if (mem.UniqueName == null)
                    return null;
            }
            return mem;
        }

        public System.Data.DataTable GetCubeMeasures(OlapCube cube)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName };

                // Restrictions are catalog, schema left null and cube name, so every measure of
                // the cube is listed.
                System.Data.DataTable Data = Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.Measures, restrictions);

                return Data;
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        [DoNotCompress]
        public byte[] GetFullCubePacked(Ixnetra.News.Entities.OlapCube cube)
        {

            // The cube comes from GetFullCube, so a cached member tree is serialized without
            // another members query.
            FullCube fullCube = GetFullCube(cube);

            Ixnetra.News.Olap.Helper.FullCubePersistance persistance = new Ixnetra.News.Olap.Helper.FullCubePersistance();
            MemoryStream memStream = new MemoryStream();
            // The Environment.UseUnicode setting is passed to the serializer, and the bytes of the
            // memory stream are returned as written.
            persistance.Save(memStream, fullCube, Environment.UseUnicode);

            byte[] baBufferComprimido = memStream.ToArray();
            memStream.Close();

            return baBufferComprimido;

        }

        public FullCube GetFullCube(Ixnetra.News.Entities.OlapCube cube)
        {
            Ixnetra.News.Entities.OlapCube olapCube = cube;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Ixnetra.News.Entities.Credential credential;
                string connectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);

                FullCube fullCube = null;
                // Cached cubes are keyed by the cube together with its connection string, so the
                // same cube reached with different connection settings is built separately.
                fullCube = Ixnetra.News.Server.CubeCache.GetCube(cube, connectionString);
                if (fullCube != null)
                {
                    GetCubeDimensions(cube);		//Just to get the credentist working as we do in MSAS
                    return fullCube;
                }

                // Compression depends on the provider name as stored, before any mapping, so only
                // these two exact names turn it on for FillChildren.
                bool UseCompression = cube.Server.Provider == "MS Analysis Services" || cube.Server.Provider == "OLEDB MS Analysis Services";

                fullCube = new FullCube();
                fullCube.OlapCube = cube;

                System.Data.DataTable dimensions = this.GetCubeDimensions(cube);
                Dimension d;
                foreach (System.Data.DataRow dimensionRow in dimensions.Rows)
                {
                    d = new Dimension(fullCube);
                    d.Name = dimensionRow["DIMENSION_NAME"].ToString();
                    // DIMENSION_TYPE codes 0 to 3 each map to one DimensionTypeEnum value; any
                    // other code aborts the whole cube load with an exception.
                    switch (short.Parse(dimensionRow["DIMENSION_TYPE"].ToString()))
                    {
                        case 3:
                            d.DimensionType = DimensionTypeEnum.TimeDimension;
                            break;
                        case 2:
                            d.DimensionType = DimensionTypeEnum.StandardDimension;
                            break;
                        case 1:
                            d.DimensionType = DimensionTypeEnum.GeographicDimension;
                            break;
                        case 0:
                            d.DimensionType = DimensionTypeEnum.MeasureDimension;
                            break;
                        default:
                            throw new Exception("Unsupported Dimension type");
                    }
                    fullCube.Dimensions.Add(d);
                }

                string tempFechaHora = DateTime.Now.ToString();
                ArrayList dimensionsToDelete = new ArrayList();
                foreach (Dimension dim in fullCube.Dimensions)
                {
                    // All members of the dimension are fetched in one rowset and the tree is built
                    // from it in memory.
                    System.Data.DataTable members = this.GetMembers(fullCube.OlapCube, dim.Name, null, null, null, null, null);
                    // With HideOneMemberDimension set, a dimension with one member or none is
                    // queued for removal and skipped; it is removed after the loop so the
                    // collection is not changed while it is being enumerated.
                    if (Environment.HideOneMemberDimension && members.Rows.Count <= 1)
                    {
                        dimensionsToDelete.Add(dim);
                        continue;
                    }

                    // Sorting the view by parent unique name lets FillChildren use
                    // DefaultView.Find to locate the rows of one parent, since Find searches on
                    // the sort column.
                    members.DefaultView.Sort = "PARENT_UNIQUE_NAME";

                    //Obtengo el ALL por dimension
                    ReportNodeMember rndAll = this.GetDimensionDefaultMemberIdOnly(fullCube.OlapCube, dim.Name);
                    // rndAll holds the hierarchy's default member and becomes dim.DefaultMember
                    // below, while rndDefaultMemberId holds the All member and becomes the root of
                    // the tree.
                    ReportNodeMember rndDefaultMemberId = this.GetDimensionAllMember(fullCube.OlapCube, dim.Name);
                    //Defino el miembro Default
                    if (rndAll != null)
                    {
                        // This default member is a placeholder with only name and ID; CheckDefault
                        // later swaps in the tree node whose ID matches.
                        Member DefaultMember = new Member();
                        DefaultMember.Name = rndAll.Name;
                        DefaultMember.ID = rndAll.UniqueName;
                        dim.DefaultMember = DefaultMember;
                    }

                    //Obtengo el miembro que debe ser el primero
                    Ixnetra.News.Olap.Helper.Member memberAll;
                    bool useAll;
                    if (rndDefaultMemberId == null)
                    {
                        // Without an All member a generic root is made, named after the dimension
                        // with ID "[" + name + "]", both encoded; its children are looked up as
                        // rows with no parent.
                        memberAll = new Member();
                        memberAll.MemberType = MemberType.GenericMember;
                        memberAll.Name = Ixnetra.News.Olap.Helper.TextEncoding.Encode(dim.Name);
                        memberAll.ID = Ixnetra.News.Olap.Helper.TextEncoding.Encode("[" + dim.Name + "]");
                        useAll = true;
                    }
                    else
                    {
                        memberAll = new Member();
                        memberAll.Name = rndDefaultMemberId.Caption;
                        memberAll.ID = rndDefaultMemberId.UniqueName;
                        // useAll becomes false when the All member itself is the default, so
                        // FillChildren stops checking for the default member.
                        useAll = CheckDefault(memberAll, rndDefaultMemberId.UniqueName, dim);
                    }

                    dim.Root = memberAll;
                    // The count includes the root, and FillChildren adds one for each member
                    // placed under it.
                    dim.TotalMembers++;

                    uint nPosition = 0;//MSAS en la listar ordena los miembros secuencialmente incluyendo children,
                    //no necesariamente todos los hijos seguidos solo los hijos de uno
                    FillChildren(memberAll, memberAll.MemberType == MemberType.GenericMember ? "" : memberAll.ID,
                        dim, fullCube.OlapCube, members, ref useAll, UseCompression, ref nPosition);
                }
                // Dimensions dropped for having one member or none are removed only after all
                // others are built.
                foreach (Dimension dim in dimensionsToDelete)
                    fullCube.Dimensions.Remove(dim);

                tempFechaHora += " END: " + DateTime.Now.ToString();
                //Guardo el cubo recien creado en la cache
                CubeCache.KeepCube(fullCube, connectionString);

                tempFechaHora += " INDEX: " + DateTime.Now.ToString();

                //Armo el indice de miembros
                Hashtable parentMembers = new Hashtable();
                // Every member of every dimension is added by ID to a local table; Hashtable.Add
                // throws on a duplicate ID, and this happens after the cube has already been
                // handed to CubeCache.
                MakeDict(fullCube, parentMembers);

                tempFechaHora += " END INDEX: " + DateTime.Now.ToString();
                return fullCube;
            }
            catch (System.Reflection.TargetInvocationException targetex)
            {
                if (targetex.InnerException is Ixnetra.News.Entities.CredentialException)
                    throw new Ixnetra.News.Entities.CredentialException(targetex.InnerException, olapCube);
                else throw targetex.InnerException;
            }
            catch (Ixnetra.News.Entities.CredentialException ex)
            {
                throw new Ixnetra.News.Entities.CredentialException(ex, olapCube);
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }

        private void MakeDict(FullCube cube, Hashtable t)
        {
            foreach (Dimension d in cube.Dimensions)
                addToDict(d.Root, t);
        }

        private void addToDict(Member m, Hashtable t)
        {
            // The walk is depth-first from each root; members with null or empty Children end the
            // recursion.
            t.Add(m.ID, m);
            if (m.Children != null && m.Children.Count > 0)
            {
                foreach (Member m2 in m.Children)
                    addToDict(m2, t);
            }
        }

        private void FillChildren(Member Parent, string memberUniqueName, Dimension d, Ixnetra.News.Entities.OlapCube cube, System.Data.DataTable members, ref bool checkDefault, bool UseCompression, ref uint Position)
        {
            //Armo los miembros con su posicion
            Parent.PositionInDimension = Position++;
            // The root was given the current position before this point, and the counter is shared
            // by reference, so positions are handed out in pre-order: a root gets 0, its first
            // child 1, that child's first child 2.
            string parentId = Ixnetra.News.Olap.Helper.TextEncoding.Decode(memberUniqueName);
            int i;
            // An empty parent ID means the top of a dimension without an All member, whose
            // children are the rows with a null parent.
            if (parentId.Length > 0)
                i = members.DefaultView.Find(parentId);
            else
                i = members.DefaultView.Find(System.DBNull.Value);

            // A member with no child rows keeps Children as null instead of an empty list.
            if (i == -1)
                return;

            // Find may land on any row of the parent's block, so the scan first walks back while
            // the previous row still belongs to it. On the root call, when Position is 1 just
            // after the root took 0, rows with a null parent other than the root's own row also
            // belong to it.
            Parent.Children = new ArrayList();

            // Primero retrocedo lo necesario en caso de casos de recursividad anteriores
            for (; i > 0 && (((parentId.Length == 0 || (Position == 1 && members.DefaultView[i - 1]["MEMBER_UNIQUE_NAME"] as string != parentId)) && members.DefaultView[i - 1]["PARENT_UNIQUE_NAME"] == System.DBNull.Value)
                || members.DefaultView[i - 1]["PARENT_UNIQUE_NAME"] as string == parentId); i--)
            {
            }
            // The forward scan uses the same test as the walk back, so it stops at the first row
            // that belongs to another parent.
            bool bHasTypeField = members.Columns.Contains("MEMBER_TYPE");
            for (; i < members.Rows.Count && (((parentId.Length == 0 || (Position == 1 && members.DefaultView[i]["MEMBER_UNIQUE_NAME"] as string != parentId)) && members.DefaultView[i]["PARENT_UNIQUE_NAME"] == System.DBNull.Value)
                || members.DefaultView[i]["PARENT_UNIQUE_NAME"] as string == parentId);
                i++)
            {
                // IDs are encoded from MEMBER_UNIQUE_NAME, while lookups in the view use the
                // decoded parent ID.
                string memberId = Ixnetra.News.Olap.Helper.TextEncoding.Encode(members.DefaultView[i]["MEMBER_UNIQUE_NAME"].ToString());

                //DETERMINO SI ES UN MIEMBRO COPIA
                int MemberType = 0;
                // The column value is unboxed as int, so the rowset must deliver MEMBER_TYPE as an
                // integer; without the column every member counts as regular.
                if (bHasTypeField)
                    MemberType = (int)members.DefaultView[i].Row["MEMBER_TYPE"];
                else
                    MemberType = MD_MEMBER_TYPE_REGULAR;

                Ixnetra.News.Olap.Helper.Member node;
                // A shared copy gets a new ID generated by the dimension and wraps a member
                // carrying the original ID; it gets no children of its own, since the subtree is
                // built under the original.
                if (MemberType == MD_MEMBER_TYPE_SHARED)
                {
                    string shadowMemberOriginalID = memberId;
                    //Si CLON (replicado) ==> Crea un nuevo id para este miembro copia
                    memberId = d.GenerateNewId(shadowMemberOriginalID);

                    //PONGO EL NODO EN UN NODO SOMBRA
                    node = new ShadowMember(new Member(shadowMemberOriginalID), memberId);
                }
                else
                {
                    //SE PUEDE HACER COMPRESION (EL MIEMBRO PADRE DEBE SER DMIA_MBR EN OTRO MIEMBRO)
                    node = new Member();
                    // With compression and a real parent the ID is stored through
                    // SetIDWithParentID; children of the generic root, whose parent ID is empty,
                    // always get a plain ID.
                    if (UseCompression && parentId.Length > 0)
                        //SETEO EL ID SOLO SI ESTA COMPRIMIDO (BAIXAS MB DE MEMORIA)
                        node.SetIDWithParentID(memberUniqueName, memberId);
                    else
                        node.ID = memberId;
                }

                //SETEO LOS ATRIBUTOS DEL NODO CREADO
                node.Name = Ixnetra.News.Olap.Helper.TextEncoding.Encode(members.DefaultView[i]["MEMBER_CAPTION"].ToString());

                Parent.Children.Add(node);

                // Once CheckDefault has found the default member the flag stays false for the rest
                // of the dimension, because it is shared by reference through the whole recursion.
                if (checkDefault)
                    checkDefault = this.CheckDefault(node, memberId, d);

                node.Parent = Parent;
                // Each placed member counts once, and only regular members recurse into their own
                // children.
                d.TotalMembers++;

                //recursive
                if (MemberType != MD_MEMBER_TYPE_SHARED)
                    this.FillChildren(node, memberId, d, cube, members, ref checkDefault, UseCompression, ref Position);
            }
        }

        private bool CheckDefault(Member m, string MemberId, Dimension d)
        {
            // On a match the placeholder default member is replaced by the tree node itself, and
            // false tells the caller to stop comparing further members.
            if (d.DefaultMember.ID == MemberId)
            {
                d.DefaultMember = m;
                return false;
            }
            return true;
        }

        public System.Data.DataTable GetMembers(OlapCube cube, string dimension, string hierarchy, string level, string member, string uniquename, object treeOp)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                // Whitespace-only member and hierarchy names are treated as absent, so they place
                // no restriction.
                if (member != null && member.Trim() == string.Empty)
                    member = null;

                if (hierarchy != null && hierarchy.Trim() == string.Empty)
                    hierarchy = null;

                // TreeOp is passed to the server as a plain int, and a null treeOp leaves the
                // tree-operation restriction empty.
                if (treeOp != null)
                    treeOp = ((int)treeOp);

                // Positions follow the members rowset restrictions: catalog, schema, cube,
                // dimension, hierarchy, level, level number, member name, unique name, caption,
                // member type and tree operation; only the ones given are non-null.
                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName, dimension, hierarchy, level, null, member, uniquename, null, null, treeOp };

                return Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.Members, restrictions);
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        public System.Data.DataTable GetDimensionLevelMembers(OlapCube cube, string dimension, string hierarchy, string level)
        {
            // All members of one level, with no member, unique name or tree restriction.
            return this.GetMembers(cube, dimension, hierarchy, level, null, null, null);
        }

        public System.Data.DataTable GetChildren(OlapCube cube, string dimension, string hierarchy, string member)
        {
            // Children of the named member, found by member name within the given dimension and
            // hierarchy.
            return GetMembers(cube, dimension, hierarchy, null, member, null, TreeOp.children);
        }

        public System.Data.DataTable GetChildren(OlapCube cube, string uniquename)
        {
            // Children of the member with this unique name, with no dimension or hierarchy
            // restriction.
            return GetMembers(cube, null, null, null, null, uniquename, TreeOp.children);
        }

        public System.Data.DataTable GetMemberProperties(OlapCube cube, string dimension, string hierarchy, string level)
        {
            string ConnectionString = null;
            IDbConnection Connection = null;
            try
            {
                OlapProvider provider = OlapProviders.GetProvider(cube.Server.Provider.Replace("ADOMDAUTH", "MS Analysis Services"));
                Connection = OlapProviders.GetConnection(provider.Type);
                Credential credential;
                ConnectionString = OlapProviders.BuildConnectionString(provider, cube, out credential);
                Connection.ConnectionString = ConnectionString;

                ConnectionPool.OpenConnection(ref Connection, credential, cube);

                if (Connection.Database != cube.Catalog)
                    Connection.ChangeDatabase(cube.Catalog);

                // Only catalog and cube name are passed, so the dimension, hierarchy and level
                // arguments do not narrow the rowset.
                object[] restrictions = new Object[] { cube.Catalog, null, cube.CubeName };

                return Connection.GetOleDbSchemaTable(Ixnetra.News.Server.SchemaGuid.MemberProperties, restrictions);
            }
            finally
            {
                ConnectionPool.CloseConnection(Connection, ConnectionString);
            }
        }

        /// <summary>
        /// One static instance is shared by every OlapCubes object for provider lookup, query
        /// generator lookup, connection creation and connection string building.
        /// </summary>
        private static OlapProviders OlapProviders = new OlapProviders();
    }
}
