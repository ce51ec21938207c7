Option Strict On
Namespace News.Charting
Partial Public Class MultiplePieChart

    ''' <summary>
    ''' Unlike the pies it holds, this chart shows the legend of colours on its right.
    ''' </summary>
    Protected Overrides Function LegendSpace(ByVal g As Graphics, ByVal bound As Rectangle) As Integer
        Return ComputeLegendSpace(g, bound)
    End Function

    ''' <summary>
    ''' Lays count pies out in a grid over bound: the suggested width of a pie is tried as a
    ''' whole, a half, a third... of the bound until the columns (Vx) times the rows that fit
    ''' (Vy) hold them all; the columns and rows then shrink to the ones needed. Returns one
    ''' rectangle per pie, row by row, or Nothing when there is nothing to lay out.
    ''' </summary>
    Private Function CalculateAllRectangles(ByVal count As Integer, ByVal bound As Rectangle) As Rectangle()
        If count <= 0 OrElse bound.Width <= 0 OrElse bound.Height <= 0 Then Return Nothing
        Dim Vx As Integer = 0
        Dim Vy As Integer = 0
        Dim n As Integer = 1
        Do
            CalculateVxVy(1.0 / n, bound, Vx, Vy)
            If Vx * Vy >= count Then Exit Do
            n += 1
        Loop
        Vx = Math.Min(Vx, count)
        Vy = CInt(Math.Ceiling(count / Vx))
        Dim w As Integer = bound.Width \ Vx
        Dim h As Integer = bound.Height \ Vy
        Dim result(count - 1) As Rectangle
        For i As Integer = 0 To count - 1
            result(i) = New Rectangle(bound.X + (i Mod Vx) * w, bound.Y + (i \ Vx) * h, w, h)
        Next
        Return result
    End Function

End Class
End Namespace
