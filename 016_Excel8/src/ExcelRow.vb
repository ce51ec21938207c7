''' <summary>
''' Represents one worksheet row. It holds a 256-slot cell array, a default ExcelCellStyle, and an
''' Excel8Records.Row record that receives the row number, format index (default 15), height, hidden
''' flag and spacing flags through setters. AddCell stores a cell at the given array index; the
''' caller must call SetFirstLastCol separately to widen the used-column range, which stays -1 until
''' the first call. rowNumber returns the stored value plus one, so setting 4 reads back 5. Cell
''' returns Nothing for index -1. DeleteCell takes a one-based column and clears slot 0 for 1 or
''' less. WriteRecord serializes only the row record.
''' </summary>
<System.Runtime.InteropServices.ProgId("ExcelRow_NET.ExcelRow")> Public Class ExcelRow

	Private m_iRowBlock As Short
	Private arrCells() As ExcelCell
    Private m_cellStyle As ExcelCellStyle
	Private m_row As Excel8Records.Row
	Private m_firstCol As Short, m_lastCol As Short
	Private m_rowNumber As Integer
	Private m_sheetNumber As Short
	Private m_styleIndex As Short
	Private m_streamPosition As Integer
	Private m_hidden As Boolean

	Private Sub Class_Initialize_Renamed()
		m_row = New Excel8Records.Row
		m_cellStyle = New ExcelCellStyle
		m_cellStyle.Init()
		m_styleIndex = 15S
		m_firstCol = -1S
		m_lastCol = -1S
	End Sub
    Public Sub New()
        MyBase.New()
        ReDim arrCells(255)
        Class_Initialize_Renamed()
    End Sub
	Private Sub Class_Terminate_Renamed()
		m_row = Nothing
		m_cellStyle = Nothing
	End Sub

    Friend Sub DeleteCell(ByVal Index As Short)
        Index = CShort(Index - 1)
        If Index < 0 Then
            Index = 0
        End If
        arrCells(Index) = Nothing
    End Sub
    Default Friend ReadOnly Property Cell(ByVal Index As Short) As ExcelCell
        Get
            If Index = -1 Then
                Exit Property
            End If
            Return arrCells(Index)
        End Get
    End Property

	Friend ReadOnly Property FirstUsedCol() As Short
		Get
			FirstUsedCol = m_firstCol
		End Get
	End Property
	Friend ReadOnly Property LastUsedCol() As Short
		Get
			LastUsedCol = m_lastCol
		End Get
	End Property
	Friend WriteOnly Property sheetNumber() As Short
		Set(ByVal Value As Short)
			m_sheetNumber = Value
		End Set
	End Property
	Friend Property rowNumber() As Integer
		Get
            Return (m_rowNumber + 1)
        End Get
        Set(ByVal Value As Integer)
            m_rowNumber = Value
            m_row.RowNumber = m_rowNumber
        End Set
    End Property
	Friend Property StyleIndex() As Short
		Get
			StyleIndex = m_styleIndex
		End Get
		Set(ByVal Value As Short)
			m_styleIndex = Value
			m_row.ExtendedFormatIndex = Value

		End Set
	End Property
	Friend Property RowBlock() As Short
		Get
			RowBlock = m_iRowBlock
		End Get
		Set(ByVal oValue As Short)
			m_iRowBlock = oValue
		End Set
	End Property

	Friend WriteOnly Property AdditionalSpaceAbove() As Boolean
		Set(ByVal Value As Boolean)
			m_row.AdditionalSpaceAbove = Value
		End Set
	End Property

	Friend WriteOnly Property AdditionalSpaceBelow() As Boolean
		Set(ByVal Value As Boolean)
			m_row.AdditionalSpaceBelow = Value
		End Set
	End Property

	Friend Property StreamPosition() As Integer
		Get
			StreamPosition = m_streamPosition
		End Get
		Set(ByVal Value As Integer)
			m_streamPosition = Value
		End Set
	End Property

	Public Property Height() As Short
		Get
			Height = m_row.HeightInPoints
		End Get
		Set(ByVal Value As Short)
			m_row.HeightInPoints = Value
		End Set
	End Property

	Public Property Hidden() As Boolean
		Get
			Hidden = m_hidden
		End Get
		Set(ByVal Value As Boolean)
			m_hidden = Value
			m_row.Hidden = Value
		End Set
	End Property

	Public Property Style() As ExcelCellStyle
		Get
			Style = m_cellStyle
		End Get
		Set(ByVal Value As ExcelCellStyle)
			m_cellStyle = Value
		End Set
	End Property

	Friend Sub AddCell(ByVal iColumn As Integer, ByRef oCell As ExcelCell)
		arrCells(iColumn) = oCell
	End Sub

	Friend Sub SetFirstLastCol(ByVal iColumn As Integer)
		If m_firstCol = -1S Then
			m_firstCol = CShort(iColumn)
		Else
			If iColumn < m_firstCol Then
				m_firstCol = CShort(iColumn)
			End If
		End If

		If m_lastCol = -1 Then
			m_lastCol = CShort(iColumn)
		Else
            If iColumn > m_lastCol Then
                m_lastCol = CShort(iColumn)
            End If
        End If
    End Sub
	Friend Function WriteRecord() As Byte()
		WriteRecord = m_row.Serialize
	End Function
End Class
