' Builds a fixed 14-byte cell record for an integer packed into four bytes. Row, column and style
' index take two bytes each, then the packed value sits at offset 10.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("RK_NET.RK")> Public Class RK
	
    Private Const ID As Short = &H27Es
	Private field_1_row As Integer
    Private field_2_col As Short
	Private field_3_xf As Short
	Private field_4_RK As Integer
	
	Public Function Serialize() As Byte()
        Dim record(13) As Byte
		
        CopyMemoryArr(record, 0, &H27Es, 2)
		record(2) = 10
		
        CopyMemoryArr(record, 4, field_1_row, 2)
        CopyMemoryArr(record, 6, field_2_col, 2)
		CopyMemoryArr(record, 8, field_3_xf, 2)
		CopyMemoryArr(record, 10, field_4_RK, 4)
		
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
    Public WriteOnly Property Value() As Integer
        Set(ByVal Value As Integer)
            field_4_RK = Value
            ' Multiplying by 4 shifts the value left two bits, then bit 1 is set, so 5 becomes 20
            ' and then 22. Inputs above 536870911 or below -536870912 overflow the Integer.
            field_4_RK = field_4_RK * 4#
            field_4_RK = field_4_RK Or 2
        End Set
    End Property
End Class
