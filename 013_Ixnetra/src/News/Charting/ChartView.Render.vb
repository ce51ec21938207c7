Namespace News.Charting
    Partial Public Class ChartView

        ''' <summary>
        ''' Paints the chart of the content's type from a buffer, drawn again after a refresh, a
        ''' resize or a new zoom. The chart is drawn in unzoomed units and scaled by Zoom; a table whose values
        ''' are all zero shows no chart.
        ''' </summary>
        Private _bufferZoom As Single

        Private Sub Render(ByVal g As Graphics)
            ' The chart is rebuilt only when there is no buffer, the zoom has changed or the
            ' client size no longer matches; any other paint copies the existing image.
            ' Math.Max(1, …) keeps a zero-sized client area (for example a minimized window) at a
            ' 1 by 1 bitmap, because a Bitmap needs a positive size.
            If _buffer Is Nothing OrElse _bufferZoom <> _zoom OrElse _buffer.Width <> Math.Max(1, ClientSize.Width) OrElse _buffer.Height <> Math.Max(1, ClientSize.Height) Then
                _buffer = New Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
                _bufferZoom = _zoom
                Using bg As Graphics = Graphics.FromImage(_buffer)
                    bg.Clear(Color.White)
                    bg.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                    bg.ScaleTransform(_zoom, _zoom)
                    ' The bound is the client size divided by the zoom, minus 1 so the right and
                    ' bottom edges stay inside the bitmap once scaled. For example, 400 pixels at
                    ' zoom 2 gives a width of 199.
                    Dim bound As New Rectangle(0, 0, CInt(Fix(ClientSize.Width / _zoom)) - 1, CInt(Fix(ClientSize.Height / _zoom)) - 1)
                    SaveChanges()
                    If Not CheckData() Then
                        ' The chart takes its four formats from the content and works out its own
                        ' ranges in draw.
                        Dim chart As AbstractChart = CreateChart()
                        chart.Format = _content.Format
                        chart.ContentFormat = _content.ContentFormat
                        chart.AxisFormat = _content.AxisFormat
                        chart.ReferenceFormat = _content.ReferenceFormat
                        chart.fie = _content.fie
                        chart.draw(bg, bound)
                    End If
                End Using
            End If
            g.DrawImage(_buffer, 0, 0)
        End Sub

        ''' <summary>
        ''' Picks the chart class and its orientation and stacking from the content's chart type.
        ''' </summary>
        Private Function CreateChart() As AbstractChart
            Select Case _content.Type
                Case Ixnetra.UI.Controls.ChartType.HorizontalWithDodge
                    Return GetBarChart(Orientation.Horizontal, False)
                Case Ixnetra.UI.Controls.ChartType.HorizontalWithStack
                    Return GetBarChart(Orientation.Horizontal, True)
                Case Ixnetra.UI.Controls.ChartType.VerticalWithStack
                    Return GetBarChart(Orientation.Vertical, True)
                Case Ixnetra.UI.Controls.ChartType.LineWithoutCap
                    Return GetLineChart()
                Case Ixnetra.UI.Controls.ChartType.Pie
                    Return GetPieChart()
                ' Any type not listed above becomes a vertical bar chart that stacks according to
                ' the content's StackStyle.
                Case Else
                    Return GetBarChart(Orientation.Vertical, _content.StackStyle)
            End Select
        End Function

    End Class
End Namespace
