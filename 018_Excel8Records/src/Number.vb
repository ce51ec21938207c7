' Builds a fixed 18-byte cell record holding a Double: ID, body length 14, then row, column and
' style index as two bytes each, then the 8-byte value at offset 10.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("Number_NET.Number")> Public Class Number
	
    Private Const ID As Short = 515
    Private field_1_row As Short
    Private field_2_col As Short
	Private field_3_xf As Short
	Private field_4_value As Double
	
	Public Function Serialize() As Byte()
        Dim record(17) As Byte
		
		CopyMemoryArr(record, 0, ID, 2)
		' Only byte 2 is set, since 14 fits in one byte; it counts the 6 bytes of row, column and
		' style plus the 8-byte value.
		record(2) = 14
		
		CopyMemoryArr(record, 4, field_1_row, 2)
		CopyMemoryArr(record, 6, field_2_col, 2)
		CopyMemoryArr(record, 8, field_3_xf, 2)
		CopyMemoryArr(record, 10, field_4_value, 8)
		
		Serialize = record
	End Function
    Public WriteOnly Property Row() As Short
		Set(ByVal Value As Short)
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
	Public WriteOnly Property Value() As Double
		Set(ByVal Value As Double)
			field_4_value = Value
		End Set
	End Property
End Class
