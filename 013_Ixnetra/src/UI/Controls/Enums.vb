Imports System.Windows.Forms

Namespace UI.Controls

''' <summary>
''' Where a part of a pivot (table, chart, drill-through) sits. Up, Down and Remove are the names
''' the preview uses for Top, Bottom and None; Center and the corners are the chart view's names
''' for the same four sides, paired as opposites (Center/LeftDown, RightUp/RightDown), Center being
''' the table's default side.
''' </summary>
Public Enum LayoutPosition
    None = 0
    Top = 1
    Bottom = 2
    Left = 3
    Right = 4
    Center = Left
    LeftDown = Right
    RightUp = Top
    RightDown = Bottom
    Remove = None
    Up = Top
    Down = Bottom
End Enum

''' <summary>
''' What a format applies to. The members are flags, so a control reports several at once. The
''' controls report their items under one name and the format panel offers them under another:
''' a pivot's Whole, Rows, Columns, Members and Values are the panel's All, RowHeader, ColumnHeader,
''' Selection and Content; a chart's Scale and ValueInBars its Axis and Reference, its series (bars,
''' or slices of a pie) SeriesIn and Slices.
''' </summary>
<Flags()> _
Public Enum FormattableItemsEnum
    None = 0
    [Nothing] = None
    All = &H1
    Whole = All
    RowHeader = &H40
    Rows = RowHeader
    ColumnHeader = &H80
    Columns = ColumnHeader
    Selection = &H100
    Members = Selection
    Content = &H200
    Values = Content
    ContentElements = &H400
    Axis = &H800
    Scale = Axis
    Reference = &H1000
    ValueInBars = Reference
    Title = &H2000
    SeriesIn = &H8000
    TitleSeries = SeriesIn
    Bars = SeriesIn
    Lines = &H100000
    Slices = &H200000
    NumberMethod = Slices
End Enum

''' <summary>
''' Pivot axes: the value is the index of the axis (columns 0, rows 1).
''' </summary>
Public Enum Axe
    Column = 0
    Row = 1
    Col = Column
    COLUMNS = Column
    ROWS = Row
    X = Column
    Y = Row
End Enum

''' <summary>
''' Chart kinds. The first six follow the order of the format dialog's list; the other names are
''' the ones older code uses for the same kinds.
''' </summary>
Public Enum ChartType
    HorizontalWithDodge = 0
    Vertical = 1
    HorizontalWithStack = 2
    VerticalWithStack = 3
    LineWithoutCap = 4
    Pie = 5
    Columns3d = 6
    Radar = 7
    VerticalBarChart = Vertical
    Columns = Vertical
    Bars = HorizontalWithDodge
    Lines = LineWithoutCap
    PieChart = Pie
    Camembert = Pie
End Enum

Public Enum Units
    Centimeters = 0
    Inches = 1
    Mm = 2
End Enum

''' <summary>
''' The side of the linked control an nSplitter sits on.
''' </summary>
Public Enum SplitterPosition
    Top
    Bottom
    Left
    Right
End Enum

''' <summary>
''' Format slots: each value is the slot's index in Format.Values and Format.IsNull.
''' </summary>
Public Enum Properties
    Bold = 0
    Italic = 1
    Underlined = 2
    FontFamily = 3
    FontSize = 4
    FontColor = 5
    BackColor = 6
    Decimals = 7
    ScalingFactor = 8
    Alignment = 9
    Prefix = 10
    Suffix = 11
    ThousandSeparator = 12
    Zeros = 13
    Negatives = 14
    MissingColor = 15
    Scale = 16
    MaxValue = 17
    BarColors = 18
    ShowNumbersOnBars = 19
    ChartType = 20
    SeriesIn = 21
    Border = 22
    Traffic = 23
    SelectedCategory = 24
    SelectedNegativeNumberOption = 25
    Multiplier = 26
End Enum

''' <summary>
''' Values of Traffic.BelowSelection and AboveSelection: whether the limit value itself belongs to
''' the band (-1, the Traffic default, means not chosen).
''' </summary>
Public Class TrafficSelectionOptions
    Public Const IncludeValue As Integer = 0
    Public Const ExcludeValue As Integer = 1
End Class

''' <summary>
''' A font style switch with a third, undefined state. It converts to and from CheckState
''' (Unchecked, Checked, Indeterminate) and from the integers 0, 1 and 2.
''' </summary>
<Serializable()> _
Public Structure TriState
    Private _value As Integer

    Private Sub New(ByVal value As Integer)
        _value = value
    End Sub

    Public Shared ReadOnly [False] As New TriState(0)
    Public Shared ReadOnly [True] As New TriState(1)
    Public Shared ReadOnly Undefined As New TriState(2)
    Public Shared ReadOnly Null As TriState = Undefined

    Public Shared Operator =(ByVal a As TriState, ByVal b As TriState) As Boolean
        Return a._value = b._value
    End Operator

    Public Shared Operator <>(ByVal a As TriState, ByVal b As TriState) As Boolean
        Return a._value <> b._value
    End Operator

    Public Shared Widening Operator CType(ByVal value As Integer) As TriState
        Return New TriState(value)
    End Operator

    Public Shared Widening Operator CType(ByVal value As TriState) As Integer
        Return value._value
    End Operator

    Public Shared Widening Operator CType(ByVal value As CheckState) As TriState
        Return New TriState(CInt(value))
    End Operator

    Public Shared Widening Operator CType(ByVal value As TriState) As CheckState
        Return CType(value._value, CheckState)
    End Operator

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return TypeOf obj Is TriState AndAlso CType(obj, TriState)._value = _value
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _value
    End Function

    ''' <summary>
    ''' Format compares slots by their text, so each state has its own.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _value
            Case 0
                Return "False"
            Case 1
                Return "True"
            Case Else
                Return "Undefined"
        End Select
    End Function
End Structure

End Namespace
