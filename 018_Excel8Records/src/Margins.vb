Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
''' <summary>
''' 12-byte record: 38 in byte 0, length 8, then the Double in 8 bytes.
''' </summary>
<System.Runtime.InteropServices.ProgId("LMargin_NET.LMargin")> Public Class LMargin
	
    Private Const ID As Short = 38
	Private field_1_value As Double
	
	Public Function Serialize() As Byte()
		
		' Dim record(11) allocates indices 0 to 11: the four header bytes plus the 8 bytes the
		' Double fills at offsets 4 to 11.
		Dim record(11) As Byte
		
		' Bytes 1 and 3 keep the zero that every new array starts with, so only one byte each is
		' written for the id and the length.
		record(0) = 38
		record(2) = 8
		
		CopyMemoryArr(record, 4, field_1_value, 8)
		
		Serialize = record
	End Function
	Public WriteOnly Property Value() As Double
		Set(ByVal Value As Double)
			' Serialize writes whatever value was last set here, or 0.0 if nothing was set.
			field_1_value = Value
		End Set
	End Property
End Class
''' <summary>
''' Same layout as LMargin, with 39 in byte 0.
''' </summary>
<System.Runtime.InteropServices.ProgId("RMargin_NET.RMargin")> Public Class RMargin
	
    Private Const ID As Short = 39
	Private field_1_value As Double
	
	Public Function Serialize() As Byte()
	
        Dim record(11) As Byte
		
		record(0) = 39
		record(2) = 8
		
		CopyMemoryArr(record, 4, field_1_value, 8)
		
		Serialize = record
	End Function
	Public WriteOnly Property Value() As Double
		Set(ByVal Value As Double)
			field_1_value = Value
		End Set
	End Property

End Class
