Namespace News.Charting

    ''' <summary>
    ''' How a face of a bar or a pie is filled from its colour.
    ''' </summary>
    Public Enum ColorStyle
        ''' <summary>A gradient from the lighter colour at the top to the colour at the bottom.</summary>
        AscGradient
        ''' <summary>A gradient from the lighter to the darker colour.</summary>
        LightDarkColor
        ''' <summary>The darker colour.</summary>
        DarkColor
    End Enum

    ''' <summary>
    ''' How outlines are drawn: DarkLine uses the darker shade of the filled colour.
    ''' </summary>
    Public Enum ColorLine
        DarkLine
    End Enum

    Public Enum VerticalAlign
        Top
        Middle
        Bottom
    End Enum

    Public Enum HorizontalAlign
        Left
        Center
        Right
    End Enum

    ''' <summary>
    ''' The data a chart draws: a name and its series.
    ''' </summary>
    Public Interface IChartDataSource
        ReadOnly Property Name() As String
        ReadOnly Property SeriesCollection() As IList
    End Interface

    ''' <summary>
    ''' A named, coloured list of data points.
    ''' </summary>
    Public Class Series
        Private m_Name As String
        Private m_Color As Color
        Private m_DataPoints As ArrayList = New ArrayList

        Public Sub New(ByVal name As String, ByVal color As Color)
            m_Name = name
            m_Color = color
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
            End Set
        End Property

        Public ReadOnly Property DataPoints() As ArrayList
            Get
                Return m_DataPoints
            End Get
        End Property

        ''' <summary>
        ''' The smallest value of the points; Single.MaxValue when there is none.
        ''' </summary>
        Public ReadOnly Property MininumValue() As Single
            Get
                Dim m As Single = Single.MaxValue
                For Each dp As DataPoint In m_DataPoints
                    If dp.Value < m Then m = dp.Value
                Next
                Return m
            End Get
        End Property

        ''' <summary>
        ''' The largest value of the points; Single.MinValue when there is none.
        ''' </summary>
        Public ReadOnly Property MaximumValue() As Single
            Get
                Dim m As Single = Single.MinValue
                For Each dp As DataPoint In m_DataPoints
                    If dp.Value > m Then m = dp.Value
                Next
                Return m
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A data source read from a DataTable: each value column is a series (named by its caption)
    ''' and each row a data point of every series (named by the row's label in column 0). Series
    ''' and points take the colours of a fixed palette in order.
    ''' </summary>
    Public Class DefaultDataSource
        Implements IChartDataSource

        Private Shared ReadOnly Palette() As Color = { _
            Color.FromArgb(49, 106, 197), Color.FromArgb(220, 57, 18), Color.FromArgb(255, 153, 0), _
            Color.FromArgb(16, 150, 24), Color.FromArgb(153, 0, 153), Color.FromArgb(0, 153, 198), _
            Color.FromArgb(221, 68, 119), Color.FromArgb(102, 170, 0), Color.FromArgb(184, 46, 46), _
            Color.FromArgb(49, 99, 149), Color.FromArgb(153, 68, 153), Color.FromArgb(34, 170, 153)}

        Private m_Name As String
        Private m_Table As DataTable
        Private m_Series As ArrayList = New ArrayList

        Public Sub New(ByVal table As DataTable, ByVal name As String)
            m_Table = table
            m_Name = name
        End Sub

        ''' <summary>
        ''' A source holding one given series.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal series As Series)
            m_Name = name
            m_Series.Add(series)
        End Sub

        Public ReadOnly Property Name() As String Implements IChartDataSource.Name
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property SeriesCollection() As IList Implements IChartDataSource.SeriesCollection
            Get
                Return m_Series
            End Get
        End Property

        Public Shared Function PaletteColor(ByVal index As Integer) As Color
            Return Palette(index Mod Palette.Length)
        End Function

        ''' <summary>
        ''' Reads the table into series. With firstColumnIsLabel, column 0 names the points and the
        ''' other columns are series; otherwise every column is a series and points are named by
        ''' their row number from 1. Values are divided by scale (1000 shows thousands); an empty
        ''' or non-numeric value counts as 0.
        ''' </summary>
        Public Sub BindDataTable(ByVal firstColumnIsLabel As Boolean, ByVal scale As Single)
            m_Series.Clear()
            If m_Table Is Nothing Then Return
            If scale = 0 Then scale = 1
            Dim firstValue As Integer = If(firstColumnIsLabel, 1, 0)
            For c As Integer = firstValue To m_Table.Columns.Count - 1
                Dim column As DataColumn = m_Table.Columns(c)
                Dim s As New Series(column.Caption, PaletteColor(c - firstValue))
                For r As Integer = 0 To m_Table.Rows.Count - 1
                    Dim row As DataRow = m_Table.Rows(r)
                    Dim pointName As String = If(firstColumnIsLabel, Convert.ToString(row(0)), (r + 1).ToString())
                    Dim value As Single = 0
                    If Not row.IsNull(c) AndAlso IsNumeric(row(c)) Then value = CSng(Convert.ToDouble(row(c)) / scale)
                    s.DataPoints.Add(New DataPoint(pointName, value, PaletteColor(r)))
                Next
                m_Series.Add(s)
            Next
        End Sub
    End Class

End Namespace
