' Represents one worksheet cell: its value, row, column, sheet number, style index and style
' object. Setting Value also stores it as the resolved value, except for strings starting with
' "=", which stay unresolved. WriteCell picks a record by the value's VarType (Blank, Label,
' Number or RK), creates that record on first use and reuses it on later calls. Row, column and
' style index must be set before WriteCell, because each call copies them into the record.
Imports Excel8Records
Imports Excel8Interface

<System.Runtime.InteropServices.ProgId("ExcelCell_NET.ExcelCell")> Public Class ExcelCell
    Implements Excel8Interface.ICell

    Private _Workbook As ExcelWorkbook

    Private m_cellStyle As ExcelCellStyle
    Private m_blank As Blank
    Private m_label As Label
    Private m_integer As RK
    Private m_float As Number

    ''' <summary>
    ''' Starts at -1 and is passed to every record unchanged, so a cell written before StyleIndex is
    ''' set carries -1.
    ''' </summary>
    Private m_styleIndex As Short
    Private m_row As Integer
    Private m_col As Short
    Private m_sheetNumber As Short

    Private m_value As Object
    ''' <summary>
    ''' Filled only by the Value setter for non-formula values; CalculationResolved reads it.
    ''' </summary>
    Private m_resolvedValue As Object
    Private m_SSTIndex As Short

    Private Sub Class_Initialize_Renamed()
        Me.m_cellStyle = New ExcelCellStyle
        Me.m_styleIndex = -1
    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        Me.m_blank = Nothing
        Me.m_label = Nothing
        Me.m_integer = Nothing
        Me.m_float = Nothing
        Me.m_cellStyle = Nothing
    End Sub

    ''' <summary>
    ''' Returns nothing; the only check on the value has an empty body.
    ''' </summary>
    Friend Function Calculate(ByRef sheetCells As Collection)
        If Me.m_value = "" Then

        End If

    End Function

    ''' <summary>
    ''' Returns True only when the resolved value is present, not DBNull and numeric; otherwise the
    ''' Boolean default False. For example, Value "12" gives True, while a formula like "=A1" leaves
    ''' the resolved value Nothing and gives False.
    ''' </summary>
    Friend ReadOnly Property CalculationResolved() As Boolean
        Get
            If Not IsNothing(Me.m_resolvedValue) And Not IsDBNull(Me.m_resolvedValue) Then
                If IsNumeric(Me.m_resolvedValue) Then
                    CalculationResolved = True
                Else

                End If
            Else

            End If
        End Get
    End Property

    ''' <summary>
    ''' Codes: 1 empty, 4 formula, 2 text, 3 numeric, 5 date. Strings are tested before IsNumeric,
    ''' so the string "12" is 2, not 3. A Boolean passes IsNumeric and is reported as 3. Any other
    ''' type raises error 1001.
    ''' </summary>
    Friend ReadOnly Property CellType() As Object
        Get
            If IsNothing(Me.m_value) Or IsDBNull(Me.m_value) Then
                CellType = 1
            ElseIf VarType(Me.m_value) = vbString Then
                If Left(Me.m_value, 1) = "=" Then
                    CellType = 4
                Else
                    CellType = 2
                End If
            ElseIf IsNumeric(Me.m_value) Then
                CellType = 3
            ElseIf VarType(Me.m_value) = vbDate Then
                CellType = 5
            Else
                Err.Raise(vbObjectError + 1001, "{Excel8}.{ExcelCell}.{CellType}", "Unknown Cell Type")
            End If
        End Get
    End Property


    ''' <summary>
    ''' Alias for Column, so it applies the same clamp.
    ''' </summary>
    Friend WriteOnly Property columnNumber() As Short
        Set(ByVal Value As Short)
            Me.Column = Value
        End Set
    End Property

    Friend WriteOnly Property Column() As Short
        Set(ByVal Value As Short)
            ' A negative column is clamped, so -3 is stored as 0.
            If Value < 0 Then Value = 0
            Me.m_col = Value
        End Set
    End Property


    ''' <summary>
    ''' Built from the current row and column, so it changes when either one is set again.
    ''' </summary>
    Friend ReadOnly Property CellReference() As String
        Get
            CellReference = CellReferenceFromRowColumn(Me.m_row, Me.m_col)
        End Get
    End Property

    ''' <summary>
    ''' Returns False whatever the style's borders are.
    ''' </summary>
    Friend ReadOnly Property HasThickBorderAbove() As Boolean
        Get
            HasThickBorderAbove = False

        End Get
    End Property

    Friend ReadOnly Property HasThickBorderBelow() As Boolean
        Get
            HasThickBorderBelow = False

        End Get
    End Property

    ''' <summary>
    ''' Alias for row, so it applies the same clamp.
    ''' </summary>
    Friend WriteOnly Property rowNumber() As Integer
        Set(ByVal Value As Integer)
            Me.row = Value
        End Set
    End Property

    Friend WriteOnly Property row() As Integer
        Set(ByVal Value As Integer)

            ' A negative row is clamped, so -5 is stored as 0.
            If Value < 0 Then Value = 0
            Me.m_row = Value
        End Set
    End Property

    Friend Property sheetNumber() As Short
        Get
            sheetNumber = Me.m_sheetNumber
        End Get
        Set(ByVal Value As Short)
            Me.m_sheetNumber = Value
        End Set
    End Property

    Friend Property StyleIndex() As Short
        Get
            StyleIndex = Me.m_styleIndex
        End Get
        Set(ByVal Value As Short)
            Me.m_styleIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' The Integer passed in is narrowed into a Short field, so a value outside -32768 to 32767
    ''' throws an OverflowException.
    ''' </summary>
    Friend WriteOnly Property SSTindex() As Integer
        Set(ByVal Value As Integer)
            Me.m_SSTIndex = Value
        End Set
    End Property

    Friend Property Workbook() As ExcelWorkbook
        Get
            Return _Workbook
        End Get
        Set(ByVal Value As ExcelWorkbook)
            _Workbook = Value
        End Set
    End Property

    ''' <summary>
    ''' Private, so it is reachable only through the ICell interface.
    ''' </summary>
    Private ReadOnly Property ResolvedValue() As Object Implements Excel8Interface.ICell.ResolvedValue
        Get
            ResolvedValue = Me.m_resolvedValue
        End Get
    End Property

    Public Property Value() As Object Implements Excel8Interface.ICell.Value
        Get
            Value = Me.m_value
        End Get
        Set(ByVal Value As Object)
            Me.m_value = Value
            ' AndAlso makes Left run only on strings. A formula leaves any earlier resolved value
            ' in place, so "=A1" after 5 still resolves to 5.
            If VarType(Me.m_value) = vbString AndAlso Left(Me.m_value, 1) = "=" Then
                '' unresolved expression
            Else
                ' Assigning Nothing also keeps the previous resolved value.
                If Not IsNothing(Me.m_value) Then Me.m_resolvedValue = Me.m_value

            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the assigned style object itself, so changes through the caller's reference affect
    ''' this cell.
    ''' </summary>
    Public Property Style() As Excel8.ExcelCellStyle Implements Excel8Interface.ICell.Style
        Get
            Return Me.m_cellStyle
        End Get
        Set(ByVal Value As Excel8.ExcelCellStyle)
            Me.m_cellStyle = Value

        End Set
    End Property

    ''' <summary>
    ''' Builds one cell record from the current value, row, column and style index and returns its
    ''' bytes. If an error is raised, nothing is returned.
    ''' </summary>
    Friend Function WriteCell() As Byte()
        Dim cellString As String
        Dim cellDate As System.DateTime

        Dim ThisB() As Byte

        ' Nothing and DBNull both produce a Blank record that carries only the style and position.
        If IsNothing(Me.m_value) Or IsDBNull(Me.m_value) Then
            '----------------------------------------------------------------
            '   Blank cell
            '----------------------------------------------------------------
            If Me.m_blank Is Nothing Then Me.m_blank = New Blank
            With Me.m_blank
                .CellStyle = Me.m_styleIndex
                .Row = Me.m_row
                .Column = Me.m_col
                ThisB = .Serialize
            End With
        ElseIf VarType(Me.m_value) = vbString Then
            ' An empty string is written as Blank too, not as an empty Label.
            If Me.m_value = "" Then
                If Me.m_blank Is Nothing Then Me.m_blank = New Blank
                With Me.m_blank
                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    ThisB = .Serialize
                End With
            Else
                If Me.m_label Is Nothing Then Me.m_label = New Label()
                With Me.m_label

                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    .Value = Me.m_value
                    ThisB = .Serialize
                End With
            End If
        ElseIf VarType(Me.m_value) = vbDate Then
            cellDate = Me.m_value
            ' The invariant culture makes the decimal separator always ".". A date at midnight has
            ' a whole OA value and takes the RK record; one with a time of day has a fraction and
            ' takes Number. For example, 3 goes to RK and 3.5 to Number.
            cellString = cellDate.ToOADate.ToString(System.Globalization.CultureInfo.InvariantCulture)
            If InStr(cellString, ".") > 0 Then
                If Me.m_float Is Nothing Then Me.m_float = New Number()
                With Me.m_float

                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    .Value = cellDate.ToOADate
                    ThisB = .Serialize
                End With

            Else
                If Me.m_integer Is Nothing Then Me.m_integer = New RK()
                With Me.m_integer

                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    .Value = cellDate.ToOADate
                    ThisB = .Serialize
                End With
            End If
        ElseIf IsNumeric(Me.m_value) Then
            ' Single and Double, like Long, Decimal and Byte, always take the Number record, even
            ' when they hold a whole value such as 3.0.
            If VarType(Me.m_value) = vbDouble Or VarType(Me.m_value) = vbSingle Or VarType(Me.m_value) = vbLong _
               Or VarType(Me.m_value) = vbDecimal Or VarType(Me.m_value) = vbByte Then
                If Me.m_float Is Nothing Then Me.m_float = New Number()
                With Me.m_float
                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    .Value = Me.m_value
                    ThisB = .Serialize
                End With

            ElseIf VarType(Me.m_value) = VariantType.Short Or VarType(Me.m_value) = VariantType.Integer Then
                If Me.m_integer Is Nothing Then Me.m_integer = New RK()
                With Me.m_integer
                    .CellStyle = Me.m_styleIndex
                    .Row = Me.m_row
                    .Column = Me.m_col
                    .Value = Me.m_value
                    ThisB = .Serialize
                End With
            Else
                ' Boolean counts as numeric but has no record here: error 1001, as below.
                Err.Raise(vbObjectError + 1001, "{Excel8}.{Cell}.{WriteCell}", "Unknown value type")
            End If
        Else
            ' Reached by any value that is not empty, a string, a date or numeric, such as an
            ' arbitrary object.
            Err.Raise(vbObjectError + 1001, "{Excel8}.{Cell}.{WriteCell}", "Unknown value type")
        End If
        WriteCell = ThisB
    End Function

    ''' <summary>
    ''' Does the same as the Style setter and returns nothing.
    ''' </summary>
    Public Function setStyle(ByRef vData As Excel8.ExcelCellStyle) As Object Implements Excel8Interface.ICell.setStyle
        Me.m_cellStyle = vData
    End Function

End Class
