/*
 * Menu commands that add content to the active report view. InsertPage resets the active
 * viewport's actions and then opens the new-page dialog modally, bound to the application.
 * InsertInstantChart turns the one selected pivot control into a new pivot chart: it gives the
 * chart the table's OLAP cubes, connects it, and sizes it in viewport units. It then copies the
 * table's filter, column and row selections across by dimension name and adds the chart to the
 * report's first page.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Scripting;
using Ixnetra.News.Entities;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Resources;
using Ixnetra.News.PageLayout;
using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.Editor.Commands
{
    /// <remarks>
    /// Group of commands for Insert Menu
    /// </remarks>
    public class cmdInsert : MenuCommandGroup
    {
        public cmdInsert(ApplicationEditor app) : base(app){}

        /// <summary>
        /// Command for inserting a page
        /// </summary>
        public void InsertPage()
        {
            this.Application.ActiveViewPort.ResetActions();

            frmNewPage frm = new frmNewPage();
            frm.MainPage   = this.Application;
            frm.ShowDialog();
        }

        /// <summary>
        /// Command for inserting a chart built from the selected pivot table
        /// </summary>
        public void InsertInstantChart()
        {
            // Each guard below returns silently, with no message, when there is no viewport, no
            // page, or no fitting selection.
            if (this.Application.ActiveViewPort == null) return;

            if (this.Application.ActiveViewPort.Content.Pages.Count <= 0) return;

            // Exactly one selected control is required, so a multi-selection or an empty selection
            // does nothing.
            if (this.Application.ActiveViewPort.Content.ActiveSelection.Controls.Count != 1) return;

            if (!(this.Application.ActiveViewPort.Content.ActiveSelection.Controls[0] is PivotTable) && !(this.Application.ActiveViewPort.Content.ActiveSelection.Controls[0] is PivotChart))
                return;

            // A PivotChart can be assigned to PivotTable elsewhere in these commands, so both
            // accepted types pass this cast.
            PivotTable table = (PivotTable)this.Application.ActiveViewPort.Content.ActiveSelection.Controls[0];
            
            PivotChart chart = new PivotChart();

            // clone the olap cubes driven by the table into the chart
            for (int i = 0; i < table.OlapCubeCount; i++) 
            {
                chart.AddOlapCube((OlapCube)table.OlapCube[i]);
            }

            // initializes the chart
            chart.Connect();

            // The 10-pixel offset and the 100 by 100 pixel size are converted through the
            // viewport's converter, so the chart's size on screen does not depend on the report
            // unit scale.
            chart.Left   = this.Application.ActiveViewPort.Converter.PixelToUnitX(10);
            chart.Top    = this.Application.ActiveViewPort.Converter.PixelToUnitY(10);
            chart.Height = this.Application.ActiveViewPort.Converter.PixelToUnitY(100);
            chart.Width  = this.Application.ActiveViewPort.Converter.PixelToUnitX(100);
            
            // copy the dimensions selections, filter side and rows
            foreach (DimensionSelection ds in table.FilterDimensionSelections)
            {
                // Only the first selected member of each filter dimension is carried over; a
                // dimension is skipped when the chart has none of that name or nothing is
                // selected.
                DimensionSelection destDimSel = chart.GetDimensionSelectionByName((ds.Dimension.Name));
                DimensionSelectionItem item   = ds.GetFirstSelected();
                if (item != null && destDimSel != null)
                    destDimSel.SetSelected(item.Member, true);
            }

            // copy the dimensions selections, columns side
            foreach (DimensionSelection ds in table.ColumnDimensionSelections)
            {
                // The columns side copies every highlighted member, not just the first one, before
                // the dimension is put on the chart's columns.
                ArrayList unfoldedMembers = table.GetHighlightedMembersByDimension(ds, FillDirection.COLUMNS);

                // The chart is expected to expose a dimension of the same name, since the cubes it
                // was given come from the table.
                DimensionSelection destDimSel = chart.GetDimensionSelectionByName(ds.Dimension.Name);
                foreach(Member m in unfoldedMembers)
                {
                    destDimSel.SetSelected(m, true);
                }

                chart.AddDimensionToColumns(destDimSel);
            }

            // copy the dimensions selections, rows side
            foreach (DimensionSelection ds in table.RowDimensionSelections)
            {
                // The rows side repeats the column logic with FillDirection.ROWS, then places the
                // dimension on the chart's rows.
                ArrayList unfoldedMembers = table.GetHighlightedMembersByDimension(ds, FillDirection.ROWS);

                DimensionSelection destDimSel = chart.GetDimensionSelectionByName(ds.Dimension.Name);
                foreach(Member m in unfoldedMembers)
                {
                    destDimSel.SetSelected(m, true);
                }

                chart.AddDimensionToRows(destDimSel);
            }
           
            // add the chart to the report
            this.Application.ActiveViewPort.Content.Pages[0].Controls.Add(chart);
        }
    }
}
