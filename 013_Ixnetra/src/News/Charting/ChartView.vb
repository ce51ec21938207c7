' Holds a chart's settings and data in ChartContent and draws them in a Windows Forms control.
' ChartContent keeps Format.BarColors in step with the data table, rebuilding the color map
' whenever the table changes or the chart switches into or out of pie mode. ChartView builds a
' fresh bar, line or multi-pie chart object from the content on each request, binding a new
' DefaultDataSource with the scale from ContentFormat. A ChartContentEvents.Refresh or a resize
' invalidates the control and discards the cached bitmap.
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports Ixnetra.UI.Controls

Namespace News.Charting
#Region "Structure"
    <Serializable()> Public Class ChartContent
        Private _dataTable As DataTable
        Delegate Sub RefreshDelegate()
        ''' <summary>
        ''' Raised after type, table or format changes; assigning DataTable raises it only for a
        ''' non-null table.
        ''' </summary>
        Public Event Refresh As RefreshDelegate
        Private _type As ChartType = ChartType.VerticalBarChart
        Public Name As String = String.Empty
        Public Orientation As Orientation = Orientation.Vertical
        Public StackStyle As Boolean = False

        Public EnableLegend As Boolean = True
        Public FrontStyle As ColorStyle = ColorStyle.AscGradient
        Public TopStyle As ColorStyle = ColorStyle.LightDarkColor
        Public RightStyle As ColorStyle = ColorStyle.DarkColor

        Public ColorLine As ColorLine = Charting.ColorLine.DarkLine

        Public EnableHorizontalGrid As Boolean = True
        Public EnableVerticalGrid As Boolean = True
        Public Enable3D As Boolean = True
        Public DepthValue As Integer = 10
        ''' <summary>
        ''' Selects which of the three format copies SaveChanges overwrites from Format; None leaves
        ''' them all unchanged.
        ''' </summary>
        Public fie As FormattableItemsEnum = FormattableItemsEnum.None
        Private _format As New Ixnetra.UI.Controls.Format()


        Public AxisFormat As New Ixnetra.UI.Controls.Format()
        Public ReferenceFormat As New Ixnetra.UI.Controls.Format()
        Public ContentFormat As New Ixnetra.UI.Controls.Format()

        Public Property Type() As ChartType
            Get
                Return _type
            End Get
            Set(ByVal value As ChartType)
                Dim oldValue As ChartType = _type
                _type = value
                ' Colors are rebuilt only when switching into or out of a pie chart. That switch
                ' changes whether BarColors is keyed by series name or by data point name when
                ' there are several series. The Refresh below fires even if the value did not
                ' change.
                If oldValue <> _type Then
                    If oldValue = ChartType.PieChart OrElse _type = ChartType.PieChart Then
                        PreCalculateColors()
                    End If
                End If

                RaiseEvent Refresh()
            End Set
        End Property

        Public Property DataTable() As DataTable
            Get
                Return _dataTable
            End Get
            Set(ByVal value As DataTable)
                _dataTable = value
                ' Recalculated before Refresh so listeners see colors that match the new table.
                ' With Nothing, the recalculation returns at once and no event is raised.
                PreCalculateColors()

                If _dataTable IsNot Nothing Then
                    RaiseEvent Refresh()
                End If
            End Set
        End Property

        Public Property Format() As Ixnetra.UI.Controls.Format
            Get
                ' Created lazily so callers never get Nothing back from this getter.
                If _format Is Nothing Then
                    _format = New Ixnetra.UI.Controls.Format()
                End If
                Return _format
            End Get
            Set(ByVal value As Ixnetra.UI.Controls.Format)
                _format = value
                ' When the format carries a chart type, assigning Type raises Refresh and may
                ' rebuild colors. Otherwise Refresh is raised here, so one event fires either way.
                If Not _format.ChartTypeIsNull Then
                    Type = _format.ChartType
                Else
                    RaiseEvent Refresh()
                End If
            End Set
        End Property

        ''' <summary>
        ''' PreCalculateColors
        ''' </summary>

        Public Sub PreCalculateColors()
            ' Without a table there are no names to key colors by, so BarColors is left as it is.
            If _dataTable Is Nothing Then
                Return
            End If
            Dim DataSource As New DefaultDataSource(_dataTable, Name)

            ' Scale 1 is used regardless of ContentFormat, since only names and colors are read
            ' below.
            DataSource.BindDataTable(True, 1)
            Dim SeriesCount As Integer = DataSource.SeriesCollection.Count '有多少个Series
            ' Keeps the user's existing colors, drops keys no longer present, then the loop adds
            ' default colors for keys still missing. Example: a bar chart with series S1 and S2
            ' and BarColors holding S1=Red and S3=Blue yields S1=Red and S2 with its own series
            ' color, in that order.
            Dim result As ListDictionary = CheckBarColors(DataSource, Format.BarColors)

            For Each series As Series In DataSource.SeriesCollection '遍历每一个series
                '对于每一个dataPoint，判断它是所在的series是否有多个，以及是否是一个饼图。如果它的series
                '有多个，则按照series本身的颜色；如果它的series只有一个，则按照dataPoint的颜色。
                For Each dp As DataPoint In series.DataPoints
                    ' Several series in a non-pie chart are colored per series; a single series or
                    ' a pie chart is colored per data point. Barchart.init reads BarColors with
                    ' the same series-count rule.
                    If SeriesCount > 1 AndAlso _type <> Ixnetra.UI.Controls.ChartType.PieChart Then
                        If Not result.Contains(series.Name) Then
                            result.Add(series.Name, series.Color)
                        End If
                    Else
                        If Not result.Contains(dp.Name) Then
                            result.Add(dp.Name, dp.Color)
                        End If
                    End If
                Next
            Next
            ' Assigning through the Format property stores the rebuilt map on the current format
            ' object.
            Format.BarColors = result
        End Sub

        Private Function CheckBarColors(ByVal DataSource As IChartDataSource, ByVal original As ListDictionary) As ListDictionary
            ' An empty map is returned as the same instance, so PreCalculateColors then fills and
            ' reassigns that very object.
            If original.Count = 0 Then
                Return original
            End If
            Dim result As ListDictionary = New ListDictionary()


            Dim SeriesCount As Integer = DataSource.SeriesCollection.Count '有多少个Series

            For Each series As Series In DataSource.SeriesCollection '遍历每一个series
                '对于每一个dataPoint，判断它是所在的series是否有多个，以及是否是一个饼图。如果它的series
                '有多个，则按照series本身的颜色；如果它的series只有一个，则按照dataPoint的颜色。
                For Each dp As DataPoint In series.DataPoints
                    ' The key choice must match the one in PreCalculateColors, or kept colors
                    ' would be filed under the wrong names.
                    If DataSource.SeriesCollection.Count > 1 AndAlso _type <> Ixnetra.UI.Controls.ChartType.PieChart Then
                        If original.Contains(series.Name) AndAlso Not result.Contains(series.Name) Then
                            result.Add(series.Name, original(series.Name))
                        End If
                    Else
                        If original.Contains(dp.Name) AndAlso Not result.Contains(dp.Name) Then
                            result.Add(dp.Name, original(dp.Name))
                        End If
                    End If
                Next
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Separate event source for views. Calling OnRefresh makes each subscribed ChartView
    ''' invalidate and drop its buffer.
    ''' </summary>
    Public Class ChartContentEvents
        Delegate Sub RefreshDelegate()
        Public Event Refresh As RefreshDelegate
        Public Sub OnRefresh()
            RaiseEvent Refresh()
        End Sub
    End Class
#End Region
    Partial Public Class ChartView
        Inherits System.Windows.Forms.UserControl

        Private _content As ChartContent
        Private _contentEvents As ChartContentEvents
        Private LastRectangles As Rectangle()
        Private LastBound As Rectangle
        Private LastQuantity As Integer

        Public Property Content() As ChartContent
            Get
                Return _content
            End Get
            Set(ByVal value As ChartContent)
                _content = value
            End Set
        End Property

        Public Property ContentEvents() As ChartContentEvents
            Get
                Return _contentEvents
            End Get
            Set(ByVal value As ChartContentEvents)
                _contentEvents = value
                If value IsNot Nothing Then
                    ' Only the new instance is subscribed. Assigning Nothing just clears the
                    ' field.
                    AddHandler _contentEvents.Refresh, AddressOf _content_Refresh
                End If
            End Set
        End Property

        Private _zoom As Single = 1.0F

        ''' <summary>
        ''' buffer 
        ''' </summary>       
        Private _buffer As Bitmap = Nothing

        Public Property Zoom() As Single
            Get
                Return _zoom
            End Get
            Set(ByVal Value As Single)
                ' Changing the zoom only invalidates; the cached bitmap is kept.
                _zoom = Value
                Invalidate()
            End Set
        End Property

        Public Sub New()
            ' This call is required by the Windows.Forms Form Designer.
            InitializeComponent()
        End Sub

        Public Sub New(ByVal Content As ChartContent)
            ' This call is required by the Windows.Forms Form Designer.
            InitializeComponent()
            _content = Content
            ' Only this constructor turns on double buffering, painting in WM_PAINT and user
            ' painting. The parameterless one keeps the default styles and starts with no content.
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.UserPaint, True)


        End Sub

        Private Function GetBarChart(ByVal o As Orientation, ByVal Stack As Boolean) As AbstractChart
            ' A new chart and data source are built on every call, sized to the current control
            ' and bound with the ContentFormat scale.
            Dim barChart As New Barchart(Width, Height)
            Dim DataSource As New DefaultDataSource(_content.DataTable, _content.Name)
            DataSource.BindDataTable(True, GetScale())
            barChart.DataSource = DataSource
            barChart.Orientation = o
            barChart.EnableStackChart = Stack
            ' The legend is suppressed for exactly one series and follows EnableLegend otherwise,
            ' including when there are no series.
            If barChart.DataSource.SeriesCollection.Count <> 1 Then
                barChart.EnableLegend = _content.EnableLegend
            Else
                barChart.EnableLegend = False
            End If

            barChart.FrontStyle = _content.FrontStyle
            barChart.TopStyle = _content.TopStyle
            barChart.RightStyle = _content.RightStyle
            barChart.ColorLine = _content.ColorLine
            barChart.EnableHorizontalGrid = _content.EnableHorizontalGrid
            barChart.EnableVerticalGrid = _content.EnableVerticalGrid
            ' 3D is forced off for bars whatever Content.Enable3D says, while DepthValue is still
            ' copied.
            barChart.Enable3D = False
            barChart.DepthValue = _content.DepthValue
            barChart.IsShowLabel = _content.Format.ShowNumbersOnBars

            Return barChart
        End Function


        Private Function GetLineChart() As AbstractChart

            Dim lineChart As New LineChart(Width, Height)

            Dim DataSource As New DefaultDataSource(_content.DataTable, _content.Name)
            DataSource.BindDataTable(True, GetScale())
            lineChart.DataSource = DataSource
            ' Unlike the bar chart, stacking comes from StackStyle rather than a parameter, and
            ' the legend follows EnableLegend even for a single series.
            lineChart.EnableStackChart = _content.StackStyle
            lineChart.EnableLegend = _content.EnableLegend
            lineChart.EnableHorizontalGrid = _content.EnableHorizontalGrid
            lineChart.EnableVerticalGrid = _content.EnableVerticalGrid
            lineChart.Enable3D = False
            lineChart.DepthValue = _content.DepthValue
            lineChart.IsShowLabel = _content.Format.ShowNumbersOnBars
            Return lineChart
        End Function

        Private Function GetPieChart() As AbstractChart
            Dim DataSource As New DefaultDataSource(_content.DataTable, _content.Name)
            DataSource.BindDataTable(True, GetScale())
            Dim pieChart As New MultiplePieChart(Width, Height)
            pieChart.DataSource = DataSource
            pieChart.EnableLegend = _content.EnableLegend
            pieChart.FrontStyle = _content.FrontStyle
            pieChart.TopStyle = _content.TopStyle
            pieChart.ColorLine = _content.ColorLine
            ' Only the pie chart honours the content's Enable3D setting.
            pieChart.Enable3D = _content.Enable3D
            pieChart.DepthValue = _content.DepthValue
            Return pieChart
        End Function

        Private Function CheckData() As Boolean

            ' Returns True only when every cell after the first column reads exactly "0" as text.
            ' An empty table also gives True, while "0.0" or an empty DBNull cell gives False.
            ' Column 0 is never checked.
            For Each myRow As DataRow In _content.DataTable.Rows
                For t As Integer = 1 To myRow.ItemArray.Length - 1
                    Dim s As String = myRow.ItemArray.GetValue(t).ToString()
                    If s <> "0" Then Return False
                Next
            Next
            Return True
        End Function

        Private Sub SaveChanges()
            ' Each target gets its own clone, so later edits to Format do not leak into the saved
            ' copies.
            Select Case _content.fie
                Case FormattableItemsEnum.All
                    _content.ReferenceFormat = _content.Format.Clone()
                    _content.AxisFormat = _content.Format.Clone()
                    _content.ContentFormat = _content.Format.Clone()
                Case FormattableItemsEnum.Reference
                    _content.ReferenceFormat = _content.Format.Clone()
                Case FormattableItemsEnum.Axis
                    _content.AxisFormat = _content.Format.Clone()
                Case FormattableItemsEnum.ContentElements
                    _content.ContentFormat = _content.Format.Clone()
            End Select
        End Sub


        Private Sub ChartView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        End Sub


        Private Sub _content_Refresh()
            ' Invalidate only queues a paint, so clearing the buffer right after still happens
            ' before the next repaint.
            Invalidate()
            _buffer = Nothing
        End Sub

        Private Sub ChartView_Resize(ByVal sender As Object, ByVal e As EventArgs)
            Invalidate()
            _buffer = Nothing
        End Sub

        ''' <summary>
        ''' Background erasing is suppressed; nothing is drawn here.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)

        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' With no content or no table, nothing is painted at all.
            If _content IsNot Nothing AndAlso _content.DataTable IsNot Nothing Then
                Me.Render(e.Graphics)

            End If

        End Sub


        Private Function GetScale() As Single
            ' A scale missing from ContentFormat falls back to 1, meaning values are bound
            ' unscaled.
            If Not _content.ContentFormat.ScaleIsNull Then
                Return _content.ContentFormat.Scale
            Else
                Return 1
            End If
        End Function

    End Class
End Namespace
