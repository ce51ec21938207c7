Imports Ixnetra.UI.Controls.Grid
Imports Xunit

Public Class GridMouseTests

    ''' <summary>
    ''' A pivot rebuild clears its header grid while the mouse rests on one of its cells; the mouse
    ''' then leaves a cell that is no longer in any grid.
    ''' </summary>
    <Fact()> _
    Public Sub TheMouseLeavesACellThatAClearTookOutOfTheGrid()
        Dim gc As New GridContent()
        gc.Redim(2, 2)
        gc(1, 1) = New Cell(gc, "2005")
        Using gv As New GridView()
            gv.Content = gc
            gv.ChangeCellUnderMouse(gc(1, 1))
            gc.Clear()

            gv.ChangeCellUnderMouse(Nothing)

            Assert.Null(gv.m_CellUnderMouse)
        End Using
    End Sub
End Class
