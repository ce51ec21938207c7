' Builds a cell record holding a text value written as UTF-16, after a header with row, column,
' style index, character count and a flag byte of 1.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("Label_NET.Label")> Public Class Label
	
    Private Const ID As Short = 516
	Private field_1_row As Integer
    Private field_2_col As Short
    Private field_3_xf As Short
	Private field_4_value As String
	
	'Length of string for record
	'Label is in Unicode format
	Public Function Serialize() As Byte()
        Dim rgchars() As Byte
        Dim length, labelLen As Short
        Dim totaln As Integer
		
		' Value must be set first, because Encoding.GetBytes rejects Nothing.
		rgchars = System.Text.Encoding.Unicode.GetBytes(field_4_value)
        ' The character count goes to offset 10 while the byte count sizes the buffer. "Hi" gives
        ' 2 characters and 4 bytes, so the record is 17 bytes with 13 written at offset 2.
        length = Len(field_4_value)
        labelLen = UBound(rgchars) + 1
        Dim record(10 + labelLen + 3 - 1) As Byte
        totaln = 6 + labelLen + 3
		
        CopyMemoryArr(record, 0, ID, 2)
        CopyMemoryArr(record, 2, totaln, 2)
		
		' Row is held as an Integer but only two bytes of it are written.
		CopyMemoryArr(record, 4, field_1_row, 2)
        CopyMemoryArr(record, 6, field_2_col, 2)
		CopyMemoryArr(record, 8, field_3_xf, 2)
        CopyMemoryArr(record, 10, length, 2)
        CopyMemoryArr(record, 12, 1, 1)
		
        CopyMemoryArr(record, 13, rgchars)
		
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
	Public WriteOnly Property Value() As String
		Set(ByVal Value As String)
			field_4_value = Value
		End Set
	End Property
End Class
