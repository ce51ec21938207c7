' Draws one flat pie per series, laid out in cells, with every pie using the first series' colors.
' Each drawChart call first runs InternalInit, which caches the series list and the point colors
' of the first series. drawChart then paints the plot area left of the legend white and gets one
' rectangle per series from CalculateAllRectangles. For each series it builds a single-series
' PieChart that copies this chart's formatting and draws into that series' rectangle.
Option Strict On
Imports System.Drawing

Namespace News.Charting
Public Class MultiplePieChart
    Inherits PieChart

    Private _allSeries As New ArrayList()
    Private _dataColors As New ArrayList()

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        MyBase.New(width, height)
    End Sub

    ''' <summary>
    ''' Left empty so that the setup step does nothing here; the preparation happens in InternalInit
    ''' at draw time.
    ''' </summary>
    Protected Overrides Sub init()
        ' No se implementa
    End Sub

    Private Sub InternalInit()
        _allSeries = CType(DataSource.SeriesCollection, ArrayList)

        ' Only the first series supplies the palette, one color per point in order.
        For Each point As DataPoint In CType(_allSeries(0), Series).DataPoints
            _dataColors.Add(point.Color)
        Next

    End Sub
    Protected Overrides Sub drawChart(ByVal g As Graphics, ByVal bound As Rectangle)

        InternalInit()

        Dim SeriesCount As Integer = _allSeries.Count
        Dim updatedBounds As Rectangle = New Rectangle(bound.X, bound.Y, bound.Width - LegendWidth, bound.Height)

        'Vamos a pintar un rectangulo en blanco
        Using whiteBrush As New SolidBrush(Color.White)
            g.FillRectangle(whiteBrush, updatedBounds)
        End Using
        Dim rc() As Rectangle = CalculateAllRectangles(SeriesCount, updatedBounds)

        ' With no rectangles there is nothing to lay out, and the chart stays as a blank white
        ' area.
        If rc Is Nothing Then
            Return
        End If
        Dim index As Integer = 0
        Dim colorIndex As Integer
        For serie As Integer = 0 To _allSeries.Count - 1
            Dim s As Series = CType(_allSeries(serie), Series)
            Dim tempDataSource As New DefaultDataSource(Me.DataSource.Name, s)
            colorIndex = 0
            If s IsNot _allSeries(0) Then
                For Each point As DataPoint In s.DataPoints
                    ' Colors are taken by position, so a later series must have no more points
                    ' than the first, or _dataColors is indexed past its end.
                    point.Color = CType(_dataColors(colorIndex), System.Drawing.Color)
                    colorIndex += 1
                Next
            End If
            Dim c As New PieChart(rc(index).Width, rc(index).Height)
            'Definimos las propiedades del Chart, transfiriendolas
            c.DataSource = tempDataSource
            c.Format = Me.Format
            c.ContentFormat = Me.ContentFormat
            c.AxisFormat = Me.AxisFormat
            c.ReferenceFormat = Me.ReferenceFormat
            c.fie = Me.fie
            c.EnableLegend = Me.EnableLegend
            c.FrontStyle = Me.FrontStyle
            c.TopStyle = Me.TopStyle
            c.ColorLine = Me.ColorLine
            ' Every sub-pie is drawn flat whatever this chart's 3D setting is.
            c.Enable3D = False
            c.DepthValue = Me.DepthValue
            c.draw(g, rc(index))
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Vx is how many columns of width AnchoSugerido, a fraction of the width, fit across the
    ''' bound. Vy is how many rows of height W*AnchoSugerido/1.2 fit down it. For example, 0.25 in a
    ''' 400x300 bound gives Vx = 4 and Vy = trunc(300/83.3) = 3.
    ''' </summary>
    Private Sub CalculateVxVy(ByVal AnchoSugerido As Double, ByVal bound As Rectangle, ByRef Vx As Integer, ByRef Vy As Integer)
        Dim W As Integer = bound.Width
        Dim H As Integer = bound.Height
        Vx = CInt(Math.Truncate(1 / AnchoSugerido))
        Vy = CInt(Math.Truncate(H / (W * AnchoSugerido / 1.2F)))

    End Sub

End Class
End Namespace
