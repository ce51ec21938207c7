Imports System.Drawing.Drawing2D
Imports UIFormat = Ixnetra.UI.Controls.Format

Namespace News.Charting

    ''' <summary>
    ''' Base of every chart: its data source, its four formats (the chart's own, the content or
    ''' title format, the axis format and the reference format used by legends and value labels)
    ''' and the legend. draw works out the chart's ranges (init), paints it (drawChart) and then
    ''' the legend in the strip of LegendWidth on the right of the bound.
    ''' </summary>
    Public MustInherit Class AbstractChart
        Private Const LEGEND_SWATCH_WIDTH As Integer = 22
        Private Const LEGEND_SWATCH_HEIGHT As Integer = 10

        Private m_Size As Size
        Private m_DataSource As IChartDataSource
        Private m_Format As UIFormat = New UIFormat
        Private m_ContentFormat As UIFormat = New UIFormat
        Private m_AxisFormat As UIFormat = New UIFormat
        Private m_ReferenceFormat As UIFormat = New UIFormat
        Private m_LegendWidth As Integer = 0

        Public fie As Ixnetra.UI.Controls.FormattableItemsEnum = Ixnetra.UI.Controls.FormattableItemsEnum.None
        Public EnableLegend As Boolean = True
        Public Enable3D As Boolean = False
        Public DepthValue As Integer = 10
        Public ColorLine As ColorLine = Charting.ColorLine.DarkLine

        Public Sub New(ByVal size As Size)
            m_Size = size
        End Sub

#Region "Properties"
        Public ReadOnly Property Size() As Size
            Get
                Return m_Size
            End Get
        End Property

        Public Property DataSource() As IChartDataSource
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As IChartDataSource)
                m_DataSource = value
            End Set
        End Property

        Public Property Format() As UIFormat
            Get
                Return m_Format
            End Get
            Set(ByVal value As UIFormat)
                m_Format = value
            End Set
        End Property

        Public Property ContentFormat() As UIFormat
            Get
                Return m_ContentFormat
            End Get
            Set(ByVal value As UIFormat)
                m_ContentFormat = value
            End Set
        End Property

        Public Property AxisFormat() As UIFormat
            Get
                Return m_AxisFormat
            End Get
            Set(ByVal value As UIFormat)
                m_AxisFormat = value
            End Set
        End Property

        Public Property ReferenceFormat() As UIFormat
            Get
                Return m_ReferenceFormat
            End Get
            Set(ByVal value As UIFormat)
                m_ReferenceFormat = value
            End Set
        End Property

        ''' <summary>
        ''' The width kept for the legend on the right of the bound being drawn; 0 without legend.
        ''' </summary>
        Protected ReadOnly Property LegendWidth() As Integer
            Get
                Return m_LegendWidth
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Works out the ranges and data the chart draws from its data source.
        ''' </summary>
        Protected MustOverride Sub init()

        Protected MustOverride Sub drawChart(ByVal g As Graphics, ByVal bound As Rectangle)

        Public Sub draw(ByVal g As Graphics, ByVal bound As Rectangle)
            init()
            m_LegendWidth = If(EnableLegend, LegendSpace(g, bound), 0)
            drawChart(g, bound)
            If m_LegendWidth > 0 Then
                drawLegend(g, New Rectangle(bound.Right - m_LegendWidth, bound.Y, m_LegendWidth, bound.Height))
            End If
        End Sub

#Region "Legend"
        Protected Overridable Function LegendSpace(ByVal g As Graphics, ByVal bound As Rectangle) As Integer
            Return ComputeLegendSpace(g, bound)
        End Function

        ''' <summary>
        ''' The widest entry with its swatch and margins, at most a third of the bound.
        ''' </summary>
        Protected Function ComputeLegendSpace(ByVal g As Graphics, ByVal bound As Rectangle) As Integer
            Dim entries As ArrayList = LegendEntries()
            If entries.Count = 0 Then Return 0
            Dim widest As Integer = 0
            For Each entry As DictionaryEntry In entries
                widest = Math.Max(widest, CreateLegendLabel(CStr(entry.Key)).getWidth(g))
            Next
            Return Math.Min(widest + LEGEND_SWATCH_WIDTH + 24, bound.Width \ 3)
        End Function

        ''' <summary>
        ''' Name and colour of each legend entry: the points of a single series, or else one entry
        ''' per series. A colour in Format.BarColors under the entry's name wins.
        ''' </summary>
        Protected Function LegendEntries() As ArrayList
            Dim entries As New ArrayList
            If m_DataSource Is Nothing Then Return entries
            If m_DataSource.SeriesCollection.Count = 1 Then
                For Each dp As DataPoint In CType(m_DataSource.SeriesCollection(0), Series).DataPoints
                    entries.Add(New DictionaryEntry(If(dp.Name, String.Empty), EntryColor(dp.Name, dp.Color)))
                Next
            Else
                For Each s As Series In m_DataSource.SeriesCollection
                    entries.Add(New DictionaryEntry(If(s.Name, String.Empty), EntryColor(s.Name, s.Color)))
                Next
            End If
            Return entries
        End Function

        Protected Function EntryColor(ByVal key As String, ByVal fallback As Color) As Color
            If Not key Is Nothing AndAlso Not m_Format Is Nothing AndAlso m_Format.BarColors.Contains(key) Then
                Return CType(m_Format.BarColors(key), Color)
            End If
            Return fallback
        End Function

        Private Function CreateLegendLabel(ByVal text As String) As Label
            Dim l As New Label(text, m_ReferenceFormat, True)
            l.CancelAdditionalFormatting = True
            Return l
        End Function

        ''' <summary>
        ''' One line per entry: a 22 by 10 swatch and the name, top to bottom while they fit.
        ''' </summary>
        Protected Overridable Sub drawLegend(ByVal g As Graphics, ByVal r As Rectangle)
            Using b As New SolidBrush(Color.FromArgb(246, 246, 246))
                g.FillRectangle(b, r)
            End Using
            Using p As New Pen(Color.FromArgb(197, 197, 197))
                g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
            End Using
            Dim y As Integer = r.Y + 10
            For Each entry As DictionaryEntry In LegendEntries()
                Dim l As Label = CreateLegendLabel(CStr(entry.Key))
                Dim h As Integer = Math.Max(l.getHeight(g), LEGEND_SWATCH_HEIGHT)
                If y + h > r.Bottom - 4 Then Exit For
                Dim swatch As New Rectangle(r.X + 6, y + (h - LEGEND_SWATCH_HEIGHT) \ 2, LEGEND_SWATCH_WIDTH, LEGEND_SWATCH_HEIGHT)
                Using b As New SolidBrush(CType(entry.Value, Color))
                    g.FillRectangle(b, swatch)
                End Using
                g.DrawRectangle(Pens.Black, swatch)
                l.Position = New PointF(swatch.Right + 6, y)
                Dim drawn As Integer
                l.draw(g, r.Right - 2, drawn)
                y += Math.Max(drawn, h) + 6
            Next
        End Sub
#End Region

#Region "Painting helpers"
        ''' <summary>
        ''' Draws the data source's name centred at the top of area in the content format; gives
        ''' the height used (0 for no name).
        ''' </summary>
        Protected Function DrawTitle(ByVal g As Graphics, ByVal area As Rectangle) As Integer
            If m_DataSource Is Nothing OrElse String.IsNullOrEmpty(m_DataSource.Name) Then Return 0
            Dim l As New Label(m_DataSource.Name, m_ContentFormat, True)
            l.CancelAdditionalFormatting = True
            l.HorizontalAlign = HorizontalAlign.Center
            l.Position = New PointF(area.X, area.Y + 4)
            Dim h As Integer
            l.draw(g, area.Right, h)
            Return h + 4
        End Function

        ''' <summary>
        ''' The brush for a face of colour c filling r in the given style.
        ''' </summary>
        Protected Shared Function StyleBrush(ByVal style As ColorStyle, ByVal c As Color, ByVal r As RectangleF) As Brush
            If r.Width < 1 OrElse r.Height < 1 Then Return New SolidBrush(c)
            Select Case style
                Case ColorStyle.AscGradient
                    Return New LinearGradientBrush(r, ControlPaint.Light(c), c, LinearGradientMode.Vertical)
                Case ColorStyle.LightDarkColor
                    Return New LinearGradientBrush(r, ControlPaint.Light(c), ControlPaint.Dark(c), LinearGradientMode.ForwardDiagonal)
                Case Else
                    Return New SolidBrush(ControlPaint.Dark(c))
            End Select
        End Function

        Protected Function LinePen(ByVal c As Color) As Pen
            Return New Pen(ControlPaint.Dark(c))
        End Function
#End Region
    End Class

    ''' <summary>
    ''' A chart on two axes. init sets the data ranges (XMin to XMax, YMin to YMax) and, for an
    ''' axis of categories, the labels of its positions (XDataList or YDataList, one per whole
    ''' number of the range). A value axis is widened to round steps (1, 2 or 5 times a power of
    ''' ten, about five of them) and, for bars, to zero. ScaleX and ScaleY map values to the plot
    ''' area of the last draw. The data are drawn as lines through the points.
    ''' </summary>
    Public MustInherit Class CartesianChart
        Inherits AbstractChart

        Private m_XMin As Single
        Private m_XMax As Single
        Private m_YMin As Single
        Private m_YMax As Single
        Private m_XDataList() As String
        Private m_YDataList() As String
        Private m_EnableStackChart As Boolean = False
        Private m_EnableHorizontalGrid As Boolean = True
        Private m_EnableVerticalGrid As Boolean = True
        Private m_IsShowLabel As Boolean = False
        ''' <summary>
        ''' Whether the value axis always shows zero.
        ''' </summary>
        Protected m_ZeroBased As Boolean = False

        Private m_PlotArea As Rectangle
        Private m_AxisXMin As Single = 0
        Private m_AxisXMax As Single = 1
        Private m_AxisYMin As Single = 0
        Private m_AxisYMax As Single = 1

        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(New Size(width, height))
        End Sub

#Region "Properties"
        Public Property XMin() As Single
            Get
                Return m_XMin
            End Get
            Set(ByVal value As Single)
                m_XMin = value
            End Set
        End Property

        Public Property XMax() As Single
            Get
                Return m_XMax
            End Get
            Set(ByVal value As Single)
                m_XMax = value
            End Set
        End Property

        Public Property YMin() As Single
            Get
                Return m_YMin
            End Get
            Set(ByVal value As Single)
                m_YMin = value
            End Set
        End Property

        Public Property YMax() As Single
            Get
                Return m_YMax
            End Get
            Set(ByVal value As Single)
                m_YMax = value
            End Set
        End Property

        Public Property XDataList() As String()
            Get
                Return m_XDataList
            End Get
            Set(ByVal value As String())
                m_XDataList = value
            End Set
        End Property

        Public Property YDataList() As String()
            Get
                Return m_YDataList
            End Get
            Set(ByVal value As String())
                m_YDataList = value
            End Set
        End Property

        Public Property EnableStackChart() As Boolean
            Get
                Return m_EnableStackChart
            End Get
            Set(ByVal value As Boolean)
                m_EnableStackChart = value
            End Set
        End Property

        Public Property EnableHorizontalGrid() As Boolean
            Get
                Return m_EnableHorizontalGrid
            End Get
            Set(ByVal value As Boolean)
                m_EnableHorizontalGrid = value
            End Set
        End Property

        Public Property EnableVerticalGrid() As Boolean
            Get
                Return m_EnableVerticalGrid
            End Get
            Set(ByVal value As Boolean)
                m_EnableVerticalGrid = value
            End Set
        End Property

        ''' <summary>
        ''' Whether each value is written at its bar or point, in the reference format.
        ''' </summary>
        Public Property IsShowLabel() As Boolean
            Get
                Return m_IsShowLabel
            End Get
            Set(ByVal value As Boolean)
                m_IsShowLabel = value
            End Set
        End Property

        ''' <summary>
        ''' Where the last draw put the data, inside the axes.
        ''' </summary>
        Public ReadOnly Property PlotArea() As Rectangle
            Get
                Return m_PlotArea
            End Get
        End Property
#End Region

#Region "Scaling"
        ''' <summary>
        ''' The horizontal pixel of a value of the X axis: the axis minimum at the left edge of the
        ''' plot area, its maximum at the right edge.
        ''' </summary>
        Public Function ScaleX(ByVal value As Single) As Single
            Return m_PlotArea.Left + (value - m_AxisXMin) / (m_AxisXMax - m_AxisXMin) * m_PlotArea.Width
        End Function

        ''' <summary>
        ''' The vertical pixel of a value of the Y axis: the axis minimum at the bottom of the plot
        ''' area, its maximum at the top.
        ''' </summary>
        Public Function ScaleY(ByVal value As Single) As Single
            Return m_PlotArea.Bottom - (value - m_AxisYMin) / (m_AxisYMax - m_AxisYMin) * m_PlotArea.Height
        End Function

        ''' <summary>
        ''' The range an axis shows for values from min to max: about five steps of 1, 2 or 5 times
        ''' a power of ten, from a multiple of the step at or below min to one at or above max. For
        ''' example 3 to 47 gives 0 to 50 by 10; with includeZero, 20 to 95 gives 0 to 100 by 20.
        ''' An empty range (min above max, as when there is no data) is taken as 0 to 1.
        ''' </summary>
        Public Shared Sub NiceRange(ByVal min As Single, ByVal max As Single, ByVal includeZero As Boolean, _
                                    ByRef lo As Single, ByRef hi As Single, ByRef stepValue As Single)
            If min > max Then
                min = 0
                max = 1
            End If
            If includeZero Then
                min = Math.Min(min, 0)
                max = Math.Max(max, 0)
            End If
            If max = min Then
                If max = 0 Then
                    max = 1
                Else
                    min = min - Math.Abs(min) / 2
                    max = max + Math.Abs(max) / 2
                End If
            End If
            Dim raw As Double = (CDbl(max) - min) / 5
            Dim magnitude As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            Dim normal As Double = raw / magnitude
            Dim factor As Double
            If normal <= 1 Then
                factor = 1
            ElseIf normal <= 2 Then
                factor = 2
            ElseIf normal <= 5 Then
                factor = 5
            Else
                factor = 10
            End If
            Dim s As Double = factor * magnitude
            stepValue = CSng(s)
            lo = CSng(Math.Floor(min / s) * s)
            hi = CSng(Math.Ceiling(max / s) * s)
        End Sub
#End Region

#Region "Drawing"
        Protected Overrides Sub drawChart(ByVal g As Graphics, ByVal bound As Rectangle)
            Dim area As New Rectangle(bound.X, bound.Y, bound.Width - LegendWidth, bound.Height)
            g.FillRectangle(Brushes.White, area)
            Dim titleHeight As Integer = DrawTitle(g, area)

            Dim xStep, yStep As Single
            If Not m_XDataList Is Nothing Then
                m_AxisXMin = m_XMin
                m_AxisXMax = Math.Max(m_XMax, m_XMin + 1)
                xStep = 1
            Else
                NiceRange(m_XMin, m_XMax, m_ZeroBased, m_AxisXMin, m_AxisXMax, xStep)
            End If
            If Not m_YDataList Is Nothing Then
                m_AxisYMin = m_YMin
                m_AxisYMax = Math.Max(m_YMax, m_YMin + 1)
                yStep = 1
            Else
                NiceRange(m_YMin, m_YMax, m_ZeroBased, m_AxisYMin, m_AxisYMax, yStep)
            End If

            Dim yLabels As ArrayList = AxisLabels(m_AxisYMin, m_AxisYMax, yStep, m_YDataList)
            Dim xLabels As ArrayList = AxisLabels(m_AxisXMin, m_AxisXMax, xStep, m_XDataList)
            Dim labelWidth As Integer = 0
            For Each entry As DictionaryEntry In yLabels
                labelWidth = Math.Max(labelWidth, CType(entry.Value, Label).getWidth(g))
            Next
            Dim labelHeight As Integer = 0
            For Each entry As DictionaryEntry In xLabels
                labelHeight = Math.Max(labelHeight, CType(entry.Value, Label).getHeight(g))
            Next

            m_PlotArea = Rectangle.FromLTRB(area.Left + labelWidth + 10, area.Top + titleHeight + 10, _
                                            area.Right - 15, area.Bottom - labelHeight - 10)
            If m_PlotArea.Width < 10 OrElse m_PlotArea.Height < 10 Then Return

            Using gridPen As New Pen(Color.FromArgb(220, 220, 220))
                For Each entry As DictionaryEntry In yLabels
                    Dim y As Single = ScaleY(CSng(entry.Key))
                    If m_EnableHorizontalGrid Then g.DrawLine(gridPen, m_PlotArea.Left, y, m_PlotArea.Right, y)
                    Dim l As Label = CType(entry.Value, Label)
                    l.Position = New PointF(m_PlotArea.Left - 6 - l.getWidth(g), y - l.getHeight(g) / 2.0F)
                    Dim h As Integer
                    l.draw(g, m_PlotArea.Left - 5, h)
                Next
                For Each entry As DictionaryEntry In xLabels
                    Dim x As Single = ScaleX(CSng(entry.Key))
                    If m_EnableVerticalGrid Then g.DrawLine(gridPen, x, m_PlotArea.Top, x, m_PlotArea.Bottom)
                    Dim l As Label = CType(entry.Value, Label)
                    Dim w As Integer = l.getWidth(g)
                    l.Position = New PointF(x - w / 2.0F, m_PlotArea.Bottom + 4)
                    Dim h As Integer
                    l.draw(g, CInt(x + w / 2.0F) + 1, h)
                Next
            End Using

            g.DrawLine(Pens.Black, m_PlotArea.Left, m_PlotArea.Top, m_PlotArea.Left, m_PlotArea.Bottom)
            g.DrawLine(Pens.Black, m_PlotArea.Left, m_PlotArea.Bottom, m_PlotArea.Right, m_PlotArea.Bottom)
            ' A value axis that crosses zero gets a zero line.
            If m_YDataList Is Nothing AndAlso m_AxisYMin < 0 AndAlso m_AxisYMax > 0 Then
                g.DrawLine(Pens.Gray, m_PlotArea.Left, ScaleY(0), m_PlotArea.Right, ScaleY(0))
            End If
            If m_XDataList Is Nothing AndAlso m_AxisXMin < 0 AndAlso m_AxisXMax > 0 Then
                g.DrawLine(Pens.Gray, ScaleX(0), m_PlotArea.Top, ScaleX(0), m_PlotArea.Bottom)
            End If

            Dim state As GraphicsState = g.Save()
            drawData(g, m_PlotArea)
            g.Restore(state)
        End Sub

        ''' <summary>
        ''' The labels of an axis keyed by their value: the names of a category axis at each whole
        ''' position (empty names left out), or the steps of a value axis in the axis format.
        ''' </summary>
        Private Function AxisLabels(ByVal lo As Single, ByVal hi As Single, ByVal stepValue As Single, ByVal names() As String) As ArrayList
            Dim list As New ArrayList
            Dim count As Integer = CInt(Math.Round((hi - lo) / stepValue))
            For i As Integer = 0 To count
                Dim v As Single = lo + i * stepValue
                Dim l As Label
                If Not names Is Nothing Then
                    Dim index As Integer = CInt(Math.Round(v))
                    If index < 0 OrElse index >= names.Length OrElse String.IsNullOrEmpty(names(index)) Then Continue For
                    l = New Label(names(index), AxisFormat, True)
                    l.CancelAdditionalFormatting = True
                Else
                    l = New Label(CDbl(CDec(v)).ToString(), AxisFormat, True)
                End If
                list.Add(New DictionaryEntry(v, l))
            Next
            Return list
        End Function

        Protected Function SeriesColor(ByVal s As Series) As Color
            If DataSource.SeriesCollection.Count > 1 Then Return EntryColor(s.Name, s.Color)
            Return s.Color
        End Function

        ''' <summary>
        ''' Draws each series as a line through its points: an XYDataPoint at its X and Y, any
        ''' other point N (from 0) at X = N + 1 and its value.
        ''' </summary>
        Protected Overridable Sub drawData(ByVal g As Graphics, ByVal plot As Rectangle)
            g.SetClip(Rectangle.Inflate(plot, 4, 4))
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each s As Series In DataSource.SeriesCollection
                Dim c As Color = SeriesColor(s)
                Dim pts(s.DataPoints.Count - 1) As PointF
                For i As Integer = 0 To s.DataPoints.Count - 1
                    Dim dp As DataPoint = CType(s.DataPoints(i), DataPoint)
                    If TypeOf dp Is XYDataPoint Then
                        pts(i) = New PointF(ScaleX(CType(dp, XYDataPoint).X), ScaleY(CType(dp, XYDataPoint).Y))
                    Else
                        pts(i) = New PointF(ScaleX(i + 1), ScaleY(dp.Value))
                    End If
                Next
                Using p As New Pen(c, 2)
                    If pts.Length > 1 Then g.DrawLines(p, pts)
                End Using
                Using b As New SolidBrush(c)
                    For i As Integer = 0 To pts.Length - 1
                        g.FillEllipse(b, pts(i).X - 3, pts(i).Y - 3, 6, 6)
                        If m_IsShowLabel Then
                            Dim l As New Label(CType(s.DataPoints(i), DataPoint).Value.ToString(), ReferenceFormat, True)
                            l.Position = New PointF(pts(i).X - l.getWidth(g) / 2.0F, pts(i).Y - l.getHeight(g) - 4)
                            Dim h As Integer
                            l.draw(g, CInt(pts(i).X + l.getWidth(g)) + 1, h)
                        End If
                    Next
                End Using
            Next
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' A chart of bars from zero, with the colour styles of the front, top and right faces (the
    ''' last two seen only in 3D).
    ''' </summary>
    Public MustInherit Class BarChartStyle
        Inherits CartesianChart

        Private m_FrontStyle As ColorStyle = ColorStyle.AscGradient
        Private m_TopStyle As ColorStyle = ColorStyle.LightDarkColor
        Private m_RightStyle As ColorStyle = ColorStyle.DarkColor

        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(width, height)
            m_ZeroBased = True
        End Sub

        Public Property FrontStyle() As ColorStyle
            Get
                Return m_FrontStyle
            End Get
            Set(ByVal value As ColorStyle)
                m_FrontStyle = value
            End Set
        End Property

        Public Property TopStyle() As ColorStyle
            Get
                Return m_TopStyle
            End Get
            Set(ByVal value As ColorStyle)
                m_TopStyle = value
            End Set
        End Property

        Public Property RightStyle() As ColorStyle
            Get
                Return m_RightStyle
            End Get
            Set(ByVal value As ColorStyle)
                m_RightStyle = value
            End Set
        End Property

        ''' <summary>
        ''' One bar: its front face and, in 3D, a top and a right face DepthValue deep.
        ''' </summary>
        Protected Sub DrawBar(ByVal g As Graphics, ByVal r As RectangleF, ByVal c As Color)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Using p As Pen = LinePen(c)
                If Enable3D AndAlso DepthValue > 0 Then
                    Dim d As Single = DepthValue
                    Dim top() As PointF = {New PointF(r.Left, r.Top), New PointF(r.Left + d, r.Top - d), New PointF(r.Right + d, r.Top - d), New PointF(r.Right, r.Top)}
                    Dim right() As PointF = {New PointF(r.Right, r.Top), New PointF(r.Right + d, r.Top - d), New PointF(r.Right + d, r.Bottom - d), New PointF(r.Right, r.Bottom)}
                    Using b As Brush = StyleBrush(m_TopStyle, c, New RectangleF(r.Left, r.Top - d, r.Width + d, d))
                        g.FillPolygon(b, top)
                    End Using
                    Using b As Brush = StyleBrush(m_RightStyle, c, New RectangleF(r.Right, r.Top - d, d, r.Height + d))
                        g.FillPolygon(b, right)
                    End Using
                    g.DrawPolygon(p, top)
                    g.DrawPolygon(p, right)
                End If
                Using b As Brush = StyleBrush(m_FrontStyle, c, r)
                    g.FillRectangle(b, r)
                End Using
                g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' One pie of the first series of its data source: a slice per point, sized by the point's
    ''' share of the total of the absolute values, from twelve o'clock clockwise. In 3D the pie is
    ''' tilted and DepthValue thick. With EnableLegend each slice shows its percentage and the
    ''' series name is written under the pie; the legend of colours is left to the chart that
    ''' holds the pies.
    ''' </summary>
    Public Class PieChart
        Inherits PieStyle

        Private m_Total As Single

        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(width, height)
        End Sub

        Protected Overrides Sub init()
            m_Total = 0
            If DataSource Is Nothing OrElse DataSource.SeriesCollection.Count = 0 Then Return
            For Each dp As DataPoint In CType(DataSource.SeriesCollection(0), Series).DataPoints
                m_Total += Math.Abs(dp.Value)
            Next
        End Sub

        Protected Overrides Function LegendSpace(ByVal g As Graphics, ByVal bound As Rectangle) As Integer
            Return 0
        End Function

        Protected Overrides Sub drawChart(ByVal g As Graphics, ByVal bound As Rectangle)
            If DataSource Is Nothing OrElse DataSource.SeriesCollection.Count = 0 OrElse m_Total = 0 Then Return
            Dim s As Series = CType(DataSource.SeriesCollection(0), Series)

            Dim caption As Label = Nothing
            Dim captionHeight As Integer = 0
            If EnableLegend AndAlso Not String.IsNullOrEmpty(s.Name) Then
                caption = New Label(s.Name, ContentFormat, True)
                caption.CancelAdditionalFormatting = True
                caption.HorizontalAlign = HorizontalAlign.Center
                captionHeight = caption.getHeight(g) + 4
            End If

            Dim depth As Integer = If(Enable3D, DepthValue, 0)
            Dim tilt As Single = If(Enable3D, 0.6F, 1.0F)
            Dim avail As Rectangle = Rectangle.FromLTRB(bound.Left + 8, bound.Top + 8, bound.Right - 8, bound.Bottom - 8 - captionHeight)
            Dim w As Integer = CInt(Math.Min(avail.Width, (avail.Height - depth) / tilt))
            If w < 10 Then Return
            Dim h As Integer = CInt(w * tilt)
            Dim pie As New Rectangle(avail.X + (avail.Width - w) \ 2, avail.Y + (avail.Height - h - depth) \ 2, w, h)

            Dim oldMode As SmoothingMode = g.SmoothingMode
            g.SmoothingMode = SmoothingMode.AntiAlias
            For layer As Integer = depth To 0 Step -1
                Dim start As Single = -90
                For Each dp As DataPoint In s.DataPoints
                    Dim sweep As Single = Math.Abs(dp.Value) / m_Total * 360
                    Dim c As Color = EntryColor(dp.Name, dp.Color)
                    Dim r As Rectangle = SliceRectangle(pie, dp, start, sweep)
                    r.Offset(0, layer)
                    If layer > 0 Then
                        Using b As New SolidBrush(ControlPaint.Dark(c))
                            g.FillPie(b, r, start, sweep)
                        End Using
                    Else
                        Using b As Brush = StyleBrush(If(Enable3D, TopStyle, FrontStyle), c, r)
                            g.FillPie(b, r, start, sweep)
                        End Using
                        Using p As Pen = LinePen(c)
                            g.DrawPie(p, r, start, sweep)
                        End Using
                    End If
                    start += sweep
                Next
            Next

            If EnableLegend Then
                Dim start As Single = -90
                For Each dp As DataPoint In s.DataPoints
                    Dim sweep As Single = Math.Abs(dp.Value) / m_Total * 360
                    If sweep >= 12 Then
                        Dim l As New Label(CInt(Math.Round(100 * Math.Abs(dp.Value) / m_Total)).ToString() & "%", ReferenceFormat, True)
                        l.CancelAdditionalFormatting = True
                        Dim mid As Double = (start + sweep / 2) * Math.PI / 180
                        Dim cx As Single = CSng(pie.X + pie.Width / 2 + Math.Cos(mid) * pie.Width * 0.33)
                        Dim cy As Single = CSng(pie.Y + pie.Height / 2 + Math.Sin(mid) * pie.Height * 0.33)
                        l.Position = New PointF(cx - l.getWidth(g) / 2.0F, cy - l.getHeight(g) / 2.0F)
                        Dim lh As Integer
                        l.draw(g, CInt(l.Position.X) + l.getWidth(g) + 1, lh)
                    End If
                    start += sweep
                Next
            End If
            g.SmoothingMode = oldMode

            If Not caption Is Nothing Then
                caption.Position = New PointF(bound.X, pie.Bottom + depth + 4)
                Dim ch As Integer
                caption.draw(g, bound.Right, ch)
            End If
        End Sub

        ''' <summary>
        ''' The pie's rectangle, moved out along the middle of the slice for an exploded point.
        ''' </summary>
        Private Shared Function SliceRectangle(ByVal pie As Rectangle, ByVal dp As DataPoint, ByVal start As Single, ByVal sweep As Single) As Rectangle
            If Not TypeOf dp Is PieDataPoint OrElse Not CType(dp, PieDataPoint).IsExplode Then Return pie
            Dim mid As Double = (start + sweep / 2) * Math.PI / 180
            Dim r As Rectangle = pie
            r.Offset(CInt(Math.Cos(mid) * pie.Width * 0.06), CInt(Math.Sin(mid) * pie.Height * 0.06))
            Return r
        End Function
    End Class

End Namespace
