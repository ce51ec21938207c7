Imports System.Drawing
Imports Ixnetra.News.Charting
Imports Xunit

Public Class ChartTests

    <Fact()> _
    Public Sub ValueAxesGoToRoundStepsAroundTheData()
        Dim lo, hi, stepValue As Single
        ' Range 3..47 widens to 0..50 in steps of 10, so both ends land on multiples of the step.
        CartesianChart.NiceRange(3, 47, False, lo, hi, stepValue)
        Assert.Equal(New Single() {0, 50, 10}, New Single() {lo, hi, stepValue})
        ' With the flag set, 20..95 widens to 0..100 in steps of 20.
        CartesianChart.NiceRange(20, 95, True, lo, hi, stepValue)
        Assert.Equal(New Single() {0, 100, 20}, New Single() {lo, hi, stepValue})
        ' A negative low end rounds down and the high end rounds up: -130..420 becomes -200..600
        ' with a step of 200.
        CartesianChart.NiceRange(-130, 420, False, lo, hi, stepValue)
        Assert.Equal(New Single() {-200, 600, 200}, New Single() {lo, hi, stepValue})
    End Sub

    <Fact()> _
    Public Sub StackedBarsScaleTheirSumsToTheValueAxis()
        Dim table As New DataTable()
        table.Columns.Add("Region", GetType(String))
        table.Columns.Add("A", GetType(Single))
        table.Columns.Add("B", GetType(Single))
        table.Rows.Add("North", 10.0F, 15.0F)
        table.Rows.Add("South", 30.0F, 10.0F)
        Dim source As New DefaultDataSource(table, "")
        source.BindDataTable(True, 1)

        Dim chart As New Barchart(400, 300)
        chart.DataSource = source
        chart.EnableStackChart = True
        chart.EnableLegend = False
        ' The bitmap is the chart's own 400x300 size, and PlotArea and the scales are read only
        ' after draw has run on it.
        Using bmp As New Bitmap(400, 300), g As Graphics = Graphics.FromImage(bmp)
            chart.draw(g, New Rectangle(0, 0, 400, 300))
            Dim plot As Rectangle = chart.PlotArea
            ' ScaleY puts 0 at the plot's bottom edge and 40, the largest stack sum, at its top,
            ' so values grow upward.
            Assert.Equal(CSng(plot.Bottom), chart.ScaleY(0))
            Assert.Equal(CSng(plot.Top), chart.ScaleY(40))

            ' The largest stack (30 + 10) sets the axis to 0..40; North's stack (10 + 15) ends at 25.
            Dim x As Integer = CInt(chart.ScaleX(1)) + 4
            Dim top As Integer = CInt(chart.ScaleY(25))
            ' Four pixels right of North's category position, the pixel 3 below the stack top is
            ' painted and the pixel 3 above is still white.
            Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(x, top + 3).ToArgb())
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(x, top - 3).ToArgb())
        End Using
    End Sub

End Class
