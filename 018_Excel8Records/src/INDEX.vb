Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("INdex_NET.INdex")> Public Class INdex
	
    Private Const ID As Short = 523
	Private field_1_notUsed As Integer
	Private field_2_firstRowUsed As Integer
    Private field_3_LastRowUsedPlus1 As Integer
	Private field_4_DefColOffset As Integer
    Private m_NumberOfRowBlocks As Integer
	Private m_RowBlockOffsets() As Integer
	
	''' <summary>
	''' Builds 20 fixed bytes plus 4 per row block. For example, 3 blocks give 32 bytes and a length
	''' field of 28.
	''' </summary>
	Public Function Serialize() As Byte()
		
		Dim record() As Byte
		Dim d10_DBCellOffset As Integer
		Dim i As Integer
        Dim Length, lengthTotal As Integer
		
        Length = 20 + (4 * m_NumberOfRowBlocks)
        ReDim record(Length - 1)
		
		CopyMemoryArr(record, 0, ID, 2)
        lengthTotal = Length - 4
        CopyMemoryArr(record, 2, lengthTotal, 2)
		
		' field_1_notUsed is never assigned in this class, so these 4 bytes are always zero.
		CopyMemoryArr(record, 4, field_1_notUsed, 4)
		CopyMemoryArr(record, 8, field_2_firstRowUsed, 4)
		CopyMemoryArr(record, 12, field_3_LastRowUsedPlus1, 4)
		CopyMemoryArr(record, 16, field_4_DefColOffset, 4)
		
        d10_DBCellOffset = 20

        ' If DBCellOffsets was never set, the count is zero, the loop is skipped and the record
        ' stays 20 bytes.
        If m_NumberOfRowBlocks > 0 Then
            For i = 1 To m_NumberOfRowBlocks
                CopyMemoryArr(record, d10_DBCellOffset, m_RowBlockOffsets(i - 1), 4)
                d10_DBCellOffset = d10_DBCellOffset + 4
            Next
        End If

        Serialize = record

	End Function
    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property
    ''' <summary>
    ''' Must stay equal to the length computed in Serialize.
    ''' </summary>
    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 20 + (4 * m_NumberOfRowBlocks)
        End Get
    End Property
	Public WriteOnly Property FirstRowIndex() As Integer
        'Row number of the first record block of the sheet. This is 0 for empty or worksheet
        'that does not contain DEFROW records.
		Set(ByVal Value As Integer)
			field_2_firstRowUsed = Value
		End Set
	End Property
	Public WriteOnly Property LastRowIndex() As Integer
        'Row number of the last record block of the sheet. This is 0 for empty or worksheet
        'that does not contain DEFROW records
        Set(ByVal Value As Integer)
            ' Stored as given, with no adjustment.
            field_3_LastRowUsedPlus1 = Value
        End Set
    End Property
    Public WriteOnly Property DefColumnRecordOffset() As Integer
        'The lowest byte offset containing a column record in this sheet. This is 0 If
        'the sheet no longer contains DEFROW records.
        Set(ByVal Value As Integer)
            field_4_DefColOffset = Value
        End Set
    End Property
	''' <summary>
	''' Expects an array of Integer. The block count comes from its upper bound, so this one setter
	''' fixes both the count and the offsets written.
	''' </summary>
	Public WriteOnly Property DBCellOffsets() As Object
		Set(ByVal Value As Object)
			m_NumberOfRowBlocks = UBound(Value) + 1
			m_RowBlockOffsets = Value
		End Set
	End Property
End Class
