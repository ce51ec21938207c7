' Builds a fixed 14-byte cell record that refers to a string by its SSTIndex instead of holding
' the text. Row, column and style index take two bytes each, then the index takes four bytes.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("LabelSST_NET.LabelSST")> Public Class LabelSST
	
    Private Const ID As Short = &HFDs
    Private field_1_row As Integer
    Private field_2_col As Short
	Private field_3_xf As Short
    Private field_4_sstIdx As Integer
	
	Public Function Serialize() As Byte()
        Dim record(13) As Byte
		
		CopyMemoryArr(record, 0, &HFDs, 2)
		' Body length 10 is the record size minus the 4-byte ID and length header; byte 3 stays
		' zero.
		record(2) = 10
		
		CopyMemoryArr(record, 4, field_1_row, 2)
		CopyMemoryArr(record, 6, field_2_col, 2)
		CopyMemoryArr(record, 8, field_3_xf, 2)
		CopyMemoryArr(record, 10, field_4_sstIdx, 4)
		
		Serialize = record
	End Function
	Public WriteOnly Property Row() As Integer
		Set(ByVal Value As Integer)
			field_1_row = Value
		End Set
	End Property
	Public WriteOnly Property Column() As Short
		Set(ByVal Value As Short)
			field_2_col = Value
		End Set
	End Property
	Public WriteOnly Property CellStyle() As Short
		Set(ByVal Value As Short)
			field_3_xf = Value
		End Set
    End Property
    Public WriteOnly Property SSTIndex() As Integer
		Set(ByVal Value As Integer)
			field_4_sstIdx = Value
		End Set
	End Property
End Class
