/*
 * Script and menu commands that act on the active pivot table of the current viewport. Most of
 * them resolve the pivot through GetActivePivotTable, look up a tuple, member or dimension by id
 * or name, and throw a localized exception when the lookup fails. They then call the pivot, and
 * the drill, traffic, filter and member-removal commands follow up with Rebuild. The show and hide
 * commands switch the application among chart, table and both views according to the chart's
 * ShowMethod. InsertView resolves a "server/catalog/cube" reference and connects a pivot. It then
 * either merges the cube into the active pivot or places a new pivot on the last page, and it
 * records the command.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Scripting;
using Ixnetra.News.Entities;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Client;
using Ixnetra.News.Resources;
using Ixnetra.News.PageLayout;

namespace Ixnetra.News.Editor.Commands
{
    /// <remarks>
    /// Pivot Commands
    /// </remarks>
    public class cmdPivot : MenuCommandGroup
    {
        public cmdPivot(ApplicationEditor app) : base(app){}

        /// <summary>
        /// Every command in this class that touches the pivot starts here, and ActiveViewPort is
        /// used without a null check, so these commands need an active viewport.
        /// </summary>
        private PivotTable GetActivePivotTable()
        {
            return this.Application.ActiveViewPort.Content.ActivePivotTable;
        }

        /// <summary>
        /// The tuple locates the axis opposite the one that holds it, and the sort is applied along
        /// that opposite axis; the error message shows the tuple as formatted by
        /// Parser.TupleToString.
        /// </summary>
        public void Sort(System.Windows.Forms.SortOrder sortOrder, string[] Tuple)
        {
            PivotTable pivot        = this.GetActivePivotTable();
            PivotAxe   oppositeAxe  = pivot.GetOppositeAxeByTuple(Tuple);
           
            if (oppositeAxe == null)
                throw new Exception(Tx.Get("ERR_TUPLE_NOT_FOUND", Parser.TupleToString(Tuple)));

            pivot.SetSortOrder(oppositeAxe, sortOrder, Tuple);
        }

        /// <summary>
        /// Uses the same opposite-axis lookup as Sort and keeps the top records count; like Sort,
        /// it does not call Rebuild itself.
        /// </summary>
        public void Top(int records, string[] Tuple)
        {
            PivotTable pivot = this.GetActivePivotTable();
            PivotAxe oppositeAxe = pivot.GetOppositeAxeByTuple(Tuple);

            if (oppositeAxe == null)
                throw new Exception(Tx.Get("ERR_TUPLE_NOT_FOUND", Parser.TupleToString(Tuple)));

            pivot.SetTopN(oppositeAxe, Tuple, records);
        }

        /// <summary>
        /// Mirrors Top but keeps the bottom records count.
        /// </summary>
        public void Bottom(int records, string[] Tuple)
        {
            PivotTable pivot = this.GetActivePivotTable();
            PivotAxe oppositeAxe = pivot.GetOppositeAxeByTuple(Tuple);

            if (oppositeAxe == null)
                throw new Exception(Tx.Get("ERR_TUPLE_NOT_FOUND", Parser.TupleToString(Tuple)));

            pivot.SetBottomN(oppositeAxe, Tuple, records);
        }

        /// <summary>
		/// Metodo que cambia la vista del viewport a una vista del grafico solamente.
		/// </summary>
        public void HideTable()
        {
            PivotTable t = this.GetActivePivotTable();

            // Acts only when the pivot is a PivotChart that is currently showing both views; from
            // chart-only or table-only it does nothing.
            if (t is PivotChart && ((PivotChart)t).ShowMethod == ControlType.Both)
                this.Application.cmdViewChart();
		}

		/// <summary>
		/// Metodo que cambia la vista del viewport a una vista del control solamente.
		/// </summary>
        public void HideChart()
        {
            PivotTable t = this.GetActivePivotTable();

            // Same guard as HideTable, but it switches to the table view instead.
            if (t is PivotChart && ((PivotChart)t).ShowMethod == ControlType.Both)
                this.Application.cmdViewTable();
		}

		/// <summary>
		/// Metodo que restaura la vista del viewport a doble vista (control y grafico).
		/// </summary>
        public void ShowTable()
        {
           PivotTable t =  this.GetActivePivotTable();

           // Returns to the dual view only from chart-only; from table-only or both, nothing
           // changes.
           if (t is PivotChart && ((PivotChart)t).ShowMethod == ControlType.Chart)
                this.Application.cmdViewBoth();
		}

		/// <summary>
		/// Metodo que restaura la vista del viewport a doble vista (grafico y control).
		/// </summary>
        public void ShowChart()
        {
            PivotTable t = this.GetActivePivotTable();

            // Returns to the dual view only from table-only.
            if (t is PivotChart && ((PivotChart)t).ShowMethod == ControlType.Table)
                this.Application.cmdViewBoth();
		}

        public void DrillThrough(int row, int col)
        {
            PivotTable t = this.GetActivePivotTable();

            // Scripted drill-through follows the same gate as the menu, and it is ignored unless
            // the drill view item is both visible and enabled.
            if (this.Application.vwViewDrill.Visible && this.Application.vwViewDrill.Enabled)
                t.DrillThrough(row, col);
        }

        public void DrillUp(string MemberId)
        {
            PivotTable table  = this.GetActivePivotTable();
            // Drill commands resolve the member as a DimensionSelectionItem, not a Member, and
            // rebuild the table after changing it.
            DimensionSelectionItem item = table.GetDimensionSelectionMemberById(MemberId);

            if (item == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberId));

            table.DrillUp(item);
            table.Rebuild();
		}

        public void DrillDown(string MemberId)
        {
            PivotTable table = this.GetActivePivotTable();
            DimensionSelectionItem item = table.GetDimensionSelectionMemberById(MemberId);

            if (item == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberId));

            table.DrillDown(item);
            table.Rebuild();
		}

        public void RemoveTraffic(string MemberId)
        {
            PivotTable table            = this.GetActivePivotTable();
            DimensionSelection selected = null; 
            // GetMemberById also returns the owning dimension selection through out, which this
            // command does not use.
            Member member               = table.GetMemberById(out selected, MemberId);

            if (member == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberId));

            table.DeleteTrafficByMember(member);
			table.Rebuild();
		}

        public void Traffic( string MemberId, bool lowerOrEqual, bool greaterOrEqual, double belowValue, double aboveValue, Color BelowTextColor, Color BelowBackColor, Color BetweenTextColor, Color BetweenBackColor, Color AboveTextColor, Color AboveBackColor ) 
        {
            PivotTable table = this.GetActivePivotTable();
            DimensionSelection selected = null;
            Member member = table.GetMemberById(out selected, MemberId);

            if (member == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberId));

            // Both threshold values and the two boolean flags go through to ApplyTraffic
            // unchanged, along with the text and back colors for the below, between and above
            // bands.
            table.ApplyTraffic(member, lowerOrEqual,greaterOrEqual, belowValue, aboveValue, BelowTextColor,BelowBackColor,BetweenTextColor,BetweenBackColor,AboveTextColor,AboveBackColor);
			table.Rebuild();

		}

        public void Calculated( string MemberId, string Name, string Formula )
        {
            // Unlike the other commands, errors here are shown in an ErrorBox and not thrown to
            // the caller.
            try
            {
                PivotTable table            = this.GetActivePivotTable();
                DimensionSelection selected = null;
                Member oldCalculatedMember  = table.GetMemberById(out selected, MemberId);
                string oldName = "";

                // An existing member with this id may only be replaced if it is a
                // CalculatedMember; if no member is found, oldName stays empty and
                // oldCalculatedMember stays null.
                if (oldCalculatedMember != null)
                {
                    if (!(oldCalculatedMember is CalculatedMember))
                        throw new Exception(Tx.Get("ERR_NAME_EXISTS_AS_NONC_CALC"));

                    oldName = oldCalculatedMember.Name;
                }

                // The formula reaches CalculusManager through a FormulaTextBox, because the
                // manager is built from a text box and not from a string.
                FormulaTextBox txt = new FormulaTextBox();
                txt.Text = Formula;

                CalculusManager manager = new CalculusManager(txt, this.Application);
                // The name and member arguments are passed by ref, so the manager can change them.
                manager.ApplyCalculated(ref oldName, ref oldCalculatedMember, ref Name, MemberId);
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }

        public void FilterRand(string DimensionId)
        {
            // Builds a pseudo-member id, for example DimensionId "Time" gives "rand(Time)", which
            // Filter resolves through the AllowRand lookup.
            Filter("rand(" + DimensionId + ")");
        }

        public void Filter(string MemberId)
        {
            PivotTable table            = this.GetActivePivotTable();
            DimensionSelection selected = null;
            Member member               = table.GetMemberByIdAllowRand(out selected, MemberId);

            if (member == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberId));

            // The dimension selection that the lookup returns through out is the one the filter is
            // applied to.
            table.Filter(selected, member);
            table.Rebuild();
		}

        public void WaitQuery()
        {
            PivotTable pivotTable = this.GetActivePivotTable();

            // Polls every 50 ms and pumps window messages so the UI stays responsive, and it
            // blocks the caller with no timeout until the pivot stops fetching headers.
            while (pivotTable.IsGettingHeaders)
            {
                Thread.Sleep(50);
               System.Windows.Forms.Application.DoEvents();
            }
        }

        public void Add(string DimensionName, Ixnetra.News.UI.Controls.FillDirection Axe)
        {
            PivotTable table            = this.GetActivePivotTable();
            DimensionSelection selected = table.GetDimensionSelectionByName(DimensionName);

            if (selected == null)
                throw new Exception(Tx.Get("ERR_DIMENSION_NOT_FOUND", DimensionName));

            // Any Axe value other than ROWS or COLUMNS does nothing, and neither branch calls
            // Rebuild.
            if (Axe == Ixnetra.News.UI.Controls.FillDirection.ROWS)
                table.AddDimensionToRows(selected);
            else if (Axe == Ixnetra.News.UI.Controls.FillDirection.COLUMNS)
                 table.AddDimensionToColumns(selected);
		}

		/// <summary>
		/// Deletes a dimension from the table
		/// </summary>
        public void RemoveDimension(string DimensionName)
        {
            PivotTable table            = this.GetActivePivotTable();
            DimensionSelection selected = table.GetDimensionSelectionByName(DimensionName);

            if (selected == null)
                throw new Exception(Tx.Get("ERR_DIMENSION_NOT_FOUND", DimensionName));

            // No Rebuild follows, unlike RemoveMember.
            table.RemoveDimension(selected);
		}

		/// <summary>
		/// Deletes a member from the table and rebuilds the table
		/// </summary>
        public void RemoveMember(string MemberName)
        {
            PivotTable table                = this.GetActivePivotTable();
            DimensionSelectionItem selected = table.GetDimensionSelectionMemberById(MemberName);

            if (selected == null)
                throw new Exception(Tx.Get("ERR_MEMBER_NOT_FOUND", MemberName));

            bool HasBeenAnotherRebuild;
            // RemoverMiembro reports whether it already rebuilt the table, and Rebuild runs below
            // only when it did not, so the table is not rebuilt twice.
            table.RemoverMiembro(selected, out HasBeenAnotherRebuild);
            
            if(!HasBeenAnotherRebuild)
                table.Rebuild();  
				
		}

        public void ValidateOlapCubeReference(string FullCubeReference, out OlapCube outOlapCube)
        {
            // The reference has the form server/catalog/cube; for example, " srv / Sales / Orders"
            // yields "srv", "Sales" and "Orders" after Trim, any segments past the third are
            // ignored, and fewer than three throw.
            string[] r = FullCubeReference.Split('/');
            //By default the cube is assumed to be on server sections, the name of the catalog and the name of the cube
            if (r.Length < 3)
                throw new Exception(Tx.Get("MSG_INVALID_CUBE_SYNTAX"));

            // The name of where is the server, the catalog and the cube respectibly
            string server  = r[0].Trim();
            string catalog = r[1].Trim();
            string cube    = r[2].Trim();
            // Find the necessary cube
            OlapCube olapCube = Application.panExploring.FindCube(server, catalog, cube);
            // The cube is looked up in the exploring panel's cube list, and an unknown cube throws
            // instead of returning null.
            if (olapCube == null)
                throw new Exception(Tx.Get("ERR_CUBE_NOT_FOUND"));

            outOlapCube = olapCube;
        }

        public void InsertView(string FullCubeReference, bool Merge)
        {
            OlapCube olapCube; 
            this.ValidateOlapCubeReference(FullCubeReference, out olapCube);
            this.InsertView(olapCube, Merge);
        }

		/// <summary>
		/// Command for showing Form for inserting a pivot table or merging a pivot in the active pivot table
		/// </summary>
        public void InsertView(OlapCube cube,bool Merge )
        {
            try
            {
                // StartWait is paired with EndWait in the finally block, so the early returns
                // below still end the wait state.
                this.Application.StartWait();

                // Enables the toolbar when the save command is still disabled.
                if (!this.Application.cmdGuardar.Enabled)
                    this.Application.EnableToolbar(true);

                // Returns silently when there is no viewport or the report has no page.
                if (this.Application.ActiveViewPort == null || this.Application.ActiveViewPort.Content.Pages.Count == 0)
                    return;

                bool create = true;
                PivotTable newPivot = null;

                // Merging takes the active pivot as a PivotChart, but only when the SingleChart
                // feature is absent.
                if (Merge && !Features.Current.ContainsKey(FeaturesEnum.SingleChart))
                {
                    newPivot = (PivotChart)this.GetActivePivotTable();
                    create = false;

                    // If the active pivot already holds a cube with the same name on the same
                    // server, create becomes true, and a new pivot is built instead of merging the
                    // cube a second time.
                    for (int i = 0; i < newPivot.OlapCubeCount; i++)
                    {
                        if (cube.Name == ((OlapCube)newPivot.OlapCube[i]).Name && cube.Server.Server == ((OlapCube)newPivot.OlapCube[i]).Server.Server)
                        { create = true; break; }
                    }
                }
                
                // The active pivot is reused only when merging; otherwise a new pivot is built and
                // placed on a page.
                if (newPivot == null || create)
                    newPivot = new PivotChart();

                // The cube goes either into the reused active pivot or into the fresh one.
                newPivot.AddOlapCube(cube);

                // View changes on the pivot are routed to the application's handler.
                newPivot.ViewChanged += new ReportView.VoidDelegate(this.Application.Control_ViewChanged);

                GC.Collect(); // attempting to prevent a error whe to olap client is disconnected from the server
                
              
                try
                {
                    // A failed connection leaves the command before any placement. If Connect
                    // throws, the error is shown and the command ends.
                    if (!newPivot.Connect(true)) return;
                }
                catch (Exception ex)
                {
                    this.Application.ResetWait();
                    ErrorBox.Show(ex);
                    return;
                }

                // Only a newly created pivot is initialized and placed, and a merged pivot keeps
                // its page and position.
                if (create)
                {
                    newPivot.DefaultPivotInitialization();

                    // A new pivot is always placed on the last page of the report.
                    Ixnetra.News.UI.Controls.Page page = this.Application.ActiveViewPort.Content.Pages[this.Application.ActiveViewPort.Content.Pages.Count - 1];

                    // The layout's numeric value serves as the page's control capacity outside
                    // Custom layout; for example, with a layout value of 2 and 3 controls already
                    // on the page, a new page is created first.
                    if (page.Controls.Count > Convert.ToInt32(this.Application.ActiveViewPort.Content.Layout) && this.Application.ActiveViewPort.Content.Layout != Ixnetra.News.UI.Controls.Layout.Custom)
                    {
                        this.Application.ActiveViewPort.Content.CreatePage();
                        page = this.Application.ActiveViewPort.Content.Pages[this.Application.ActiveViewPort.Content.Pages.Count - 1];
                    }

                    page.Controls.Add(newPivot);
                    // Making the new pivot active means that the following commands, which all go
                    // through GetActivePivotTable, act on it.
                    this.Application.ActiveViewPort.Content.SetActive(newPivot);

                    if (this.Application.ActiveViewPort.Content.Layout == Ixnetra.News.UI.Controls.Layout.Custom)
                    {
                        newPivot.Left = new UnitX(0);
                        // In Custom layout the pivot sits at the top-left, takes half the
                        // printable height and the full printable width; for example, a paper
                        // height of 30 with margins 2 and 3 gives a height of 12.5.
                        UnitY availableSpace = (page.Report.PaperSize.Height - page.Report.Margins.Top - page.Report.Margins.Bottom) / 2;
                        newPivot.Height = availableSpace;
                        newPivot.Width  = page.Report.PaperSize.Width - page.Report.Margins.Left - page.Report.Margins.Right;
                        newPivot.Top  = new UnitY(0);
                    }
                    else
                    {
                        // Page.Number is converted to a zero-based index for RearrangeControls.
                        this.Application.ActiveViewPort.Content.RearrangeControls(page.Number - 1);
                    }                        
                }

                // Leaves the home panel for the working panels once something has been inserted.
                if (this.Application.panHome.Visible)
                {
                    this.Application.cmdView.HideHome();
                    this.Application.cmdView.ShowPanels();
                }

                this.Application.MustSaveChanges = true;

                // The history label follows the Merge flag, even when a new pivot was created
                // because the cube was already present.
                if (Merge)
                    this.Application.Record(CommandsEnum.InsertMergeOlapCube, "Merge '" + cube.Server.Name + "/" + cube.Catalog + "/" + cube.CubeName + "'");
                else
                    this.Application.Record(CommandsEnum.InsertExploreOlapCube, "Explore '" + cube.Server.Name + "/" + cube.Catalog + "/" + cube.CubeName + "'");
            }
            catch (System.Exception ex)
            {
               // We are here if the server is unreachable
                this.Application.ResetWait();
                    // Clears the wait state before showing the error under the LBL_DATA_FAILED
                    // label with the exception message.
                    ErrorBox.Show("LBL_DATA_FAILED", ex.Message);
            }
            finally
            {
                // A second garbage collection runs after every path, including early returns and
                // errors.
                this.Application.EndWait();
                GC.Collect(); // attempting to prevent a error when the olap client is disconnected from the server
            }
        }

		/// <summary>
		/// Sets the page size for the headers(rows and columns) of the table
		/// </summary>
        public void SetPageSizeHeaders(int rows, int cols)
        {
            PivotTable p = this.GetActivePivotTable();
            // Header and content page sizes are set separately, and both pass straight through to
            // the pivot.
            p.SetPageSizeHeaders(rows,cols);
		}

		/// <summary>
		/// Sets the page size for the content (the body or values) of the table
		/// </summary>
        public void SetPageSizeContent(int rows, int cols)
        {
            PivotTable p = this.GetActivePivotTable();
            p.SetPageSizeContent(rows,cols);
        }
    }
}
