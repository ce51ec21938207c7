' Builds a fixed 6-byte record: ID 131 in byte 0, body length 2 at offset 2, and the Center value
' as two bytes at offset 4.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("HCenter_NET.HCenter")> Public Class HCenter
	
    Private Const ID As Short = 131
	Private field_1_align As Short
	
	Public Function Serialize() As Byte()
		
        Dim record(5) As Byte
		
		record(0) = 131
		record(2) = 2
        CopyMemoryArr(record, 4, field_1_align, 2)
		
		Serialize = record
	End Function
	Public WriteOnly Property Center() As Short
		Set(ByVal Value As Short)
			field_1_align = Value
		End Set
	End Property
End Class
