Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("DBCell_NET.DBCell")> Public Class DBCell
    Private Const ID As Short = &HD7

    Private field_1_RowOffset As Integer

    'offsets to the 1st CELL, EXCEPT if is first cell column is A then this should be A13 for 20 rows.
    Private m_NumberOfCellOffsets As Integer
    Private m_CellOffset() As Short

    Public Function Serialize() As Byte()
        ' 4-byte header, 4-byte row offset, then 2 bytes per cell offset; e.g. 3 offsets give 14
        ' bytes.
        Dim RecordSize As Integer = 8 + (2 * m_NumberOfCellOffsets)
        Dim Data(RecordSize - 1) As Byte
        Dim iIndex As Integer
        Dim iLoop As Integer

        Data(0) = &HD7 'ID
        Data(1) = &H0

        ' Only the low size byte is written and the cast must fit a Byte, so at most 125 cell
        ' offsets (payload 254).
        Data(2) = CType(RecordSize - 4, Byte) 'Size - NOT including first 4 bytes
        Data(3) = 0

        Call VarPtr.CopyMemoryArr(Data, 4, field_1_RowOffset, 4)

        'Blank Bytes at the end if Row references more Cell.  Used to add LOOP
        iIndex = 8
        ' With no offsets set, only the 8-byte fixed part is written.
        If m_NumberOfCellOffsets > 0 Then
            For iLoop = 1 To m_NumberOfCellOffsets
                Call VarPtr.CopyMemoryArr(Data, iIndex, m_CellOffset(iLoop - 1), 2)
                iIndex = iIndex + 2
            Next
        End If

        Serialize = Data
    End Function

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 8 + (2 * m_NumberOfCellOffsets)
        End Get
    End Property

    WriteOnly Property CellOffsets() As Object
        Set(ByVal Value As Object)
            ' The count comes from the upper bound; the value must be a Short array, or the cast
            ' below fails.
            m_NumberOfCellOffsets = UBound(Value) + 1
            m_CellOffset = CType(Value, Short())
        End Set
    End Property

    WriteOnly Property RowOffset() As Integer
        Set(ByVal Value As Integer)
            Me.field_1_RowOffset = Value
        End Set
    End Property
End Class
