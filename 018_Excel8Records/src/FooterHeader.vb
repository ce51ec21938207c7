' Footer and Header each wrap a caller-supplied byte array, the already serialized text, in a
' record. The record's first byte is the class's ID (21 or 20), followed by two 16-bit lengths,
' then the array from offset 7. The array property must be set before Serialize is called.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("Footer_NET.Footer")> Public Class Footer
	
	Private Const ID As Short = &H15s
	Private mFooter() As Byte 'byte array that's got the serialized string
	
	Public Function Serialize() As Byte()
		Dim data As Byte()
		Dim Length As Short
        ' The buffer ends exactly where the copied array does. A 10-byte array has UBound 9,
        ' giving a 17-byte record with 13 at offset 2 and 10 at offset 4; byte 6 stays zero.
        Length = 8 + UBound(mFooter)
        ReDim data(Length - 1)
        data(0) = 21
        CopyMemoryArr(data, 2, Length - 4, 2) 'Total Length
        CopyMemoryArr(data, 4, Length - 7, 2) 'Continue Record Length
        CopyMemoryArr(data, 7, mFooter)

        Serialize = (data)
	End Function
	Public WriteOnly Property Header() As Byte()
		Set(ByVal Value() As Byte)
			mFooter = Value
		End Set
	End Property
End Class
Public Class Header
    Private Const ID As Short = &H14s
    Private mHeader() As Byte 'byte array that's got the serialized string
    Public Function Serialize() As Byte()
        Dim data As Byte()
        Dim Length As Short
        Length = 8 + UBound(mHeader)
        ReDim data(Length - 1)
        data(0) = 20
        CopyMemoryArr(data, 2, CShort(Length - 4), 2) 'Total Length
        CopyMemoryArr(data, 4, CShort(Length - 7), 2) 'Continue Record Length
        CopyMemoryArr(data, 7, mHeader)

        Serialize = (data)
    End Function
    Public WriteOnly Property Header_Renamed() As Byte()
        Set(ByVal Value() As Byte)
            mHeader = Value
        End Set
    End Property
End Class
