Imports System.Drawing
Imports System.Windows.Forms
Imports Ixnetra.UI.Controls
Imports Ixnetra.UI.Controls.Grid
Imports Xunit

Public Class GridTests

    ''' <summary>
    ''' A grid of rows 20 high and columns 80 wide with one fixed row and column, the way a pivot
    ''' lays out its headers.
    ''' </summary>
    Private Shared Function NewContent(ByVal rows As Integer, ByVal cols As Integer) As GridContent
        ' Each cell holds r * 100 + c, so a value names the slot the cell started in; for example,
        ' 103 is row 1, column 3.
        Dim gc As New GridContent()
        gc.Redim(rows, cols)
        gc.FixedRows = 1
        gc.FixedCols = 1
        For r As Integer = 0 To rows - 1
            For c As Integer = 0 To cols - 1
                gc(r, c) = New Cell(gc, r * 100 + c)
            Next
        Next
        Return gc
    End Function

    <Fact()> _
    Public Sub SpanningCellCoversItsSlotsAndFollowsSizeAndColumnChanges()
        Dim gc As GridContent = NewContent(3, 4)
        Dim title As New Cell(gc, "Title")
        title.ColSpan = 3
        gc(1, 0) = title

        ' A span of 3 from column 0 makes slots (1,1) and (1,2) return the same cell.
        Assert.Same(title, gc(1, 2))
        ' Three columns of 80 give a width of 240, and row 1 starts at y 20.
        Assert.Equal(New Rectangle(0, 20, 240, 20), title.AbsoluteRectangle)

        gc.SetColWidth(1, 50)
        ' With column 1 at 50, the span is 80 + 50 + 80 = 210, and column 1 covers x 80 to 129, so
        ' x 130 already falls in column 2.
        Assert.Equal(New Rectangle(0, 20, 210, 20), title.AbsoluteRectangle)
        Assert.Equal(1, gc.m_ColsInfo.GetColAtPoint(100))
        Assert.Equal(2, gc.m_ColsInfo.GetColAtPoint(130))

        ' Removing a column inside the span shortens it to 2, and the cells to the right move left
        ' with their Col updated.
        gc.RemoveColumn(1)
        Assert.Equal(2, title.ColSpan)
        Assert.Same(title, gc(1, 1))
        ' 103 is the cell that was in column 3 before the removal.
        Assert.Equal(103, gc(1, 2).ValueNumeric)
        Assert.Equal(2, gc(0, 2).Col)
    End Sub

    <Fact()> _
    Public Sub ScrollingStaysInsideTheContentAndLeavesFixedRowsInPlace()
        Dim gc As GridContent = NewContent(30, 12)
        Using gv As New GridView()
            gv.Content = gc
            gv.Size = New Size(300, 200)
            gv.ShowScrollbars = False
            ' The scroll area is the whole content: 12 * 80 by 30 * 20.
            Assert.Equal(New Size(960, 600), gv.CustomScrollArea)

            gv.CustomScrollPosition = New Point(-5000, 100)
            Dim visible As Rectangle = gv.CustomClientRectangle
            ' The position is clamped between visible size minus area and 0, so X stops at
            ' visible.Width - 960 and Y at 0.
            Assert.Equal(New Point(visible.Width - 960, 0), gv.CustomScrollPosition)

            gv.CustomScrollPosition = New Point(0, -60)
            ' Fixed row 0 stays at y 0 under a scroll of -60, while row 5 moves from 100 to 40.
            Assert.Equal(New Rectangle(80, 0, 80, 20), gv.GetCellDisplayRectangle(gc(0, 1)))
            Assert.Equal(New Rectangle(80, 40, 80, 20), gv.GetCellDisplayRectangle(gc(5, 1)))

            Dim farCell As Cell = gc(25, 3)
            Assert.False(gv.ShowCell(farCell))
            Assert.True(gv.IsCellVisible(farCell))
            ' Row 25 ends at 26 * 20 = 520, so this Y brings its bottom to the bottom edge of the
            ' view.
            Assert.Equal(visible.Height - 520, gv.CustomScrollPosition.Y)
        End Using
    End Sub

End Class
