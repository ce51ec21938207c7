' Sets the axis ranges for an XY chart from its data. It finds the bounding box of all points.
Option Strict On
Namespace News.Charting
Public Class XYChart
    Inherits CartesianChart

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        MyBase.New(width, height)
    End Sub

    Protected Overrides Sub init()

        ' Mins start at the largest Single and maxes at the smallest, so the first point sets
        ' both. With no points at all, XMin stays above XMax.
        Dim min As New PointF(Single.MaxValue, Single.MaxValue)
        Dim max As New PointF(Single.MinValue, Single.MinValue)

        Dim numSeries As Integer = DataSource.SeriesCollection.Count
        For Each currentSeries As Series In DataSource.SeriesCollection
            ' Every point must be an XYDataPoint, or the loop's cast fails.
            For Each dp As XYDataPoint In currentSeries.DataPoints
                If dp.X < min.X Then min.X = dp.X
                If dp.Y < min.Y Then min.Y = dp.Y
                If max.X < dp.X Then max.X = dp.X
                If max.Y < dp.Y Then max.Y = dp.Y
            Next
        Next

        XMin = min.X
        XMax = max.X
        YMin = min.Y
        YMax = max.Y
    End Sub

End Class
End Namespace
