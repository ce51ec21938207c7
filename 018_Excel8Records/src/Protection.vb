' Five small record builders that each write a 6-byte record: the class's ID in byte 0, body
' length 2 at offset 2, and one 16-bit setting at offset 4. In each class the byte literal equals
' the ID constant. PrintGridLines differs by appending a second 6-byte record of the same shape.
' Each setting is written as given, with nothing checked or converted.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("ObjectProtection_NET.ObjectProtection")> Public Class ObjectProtection
	
    Private Const ID As Short = &H63s
    Private field_1_protect As Short
	
	Public Function Serialize() As Byte()
		
        Dim record(5) As Byte
		
        ' Byte 1 of the ID stays zero, since every ID in these classes is below 256.
        record(0) = 99
		record(2) = 2
        CopyMemoryArr(record, 4, field_1_protect, 2)
		
		Serialize = record
	End Function
	Public WriteOnly Property Protect() As Short
		Set(ByVal Value As Short)
			field_1_protect = Value
		End Set
	End Property
End Class
''' <summary>
''' The PasswordHash value is copied unchanged; no hashing happens in this class.
''' </summary>
<System.Runtime.InteropServices.ProgId("Password_NET.Password")> Public Class Password
    Private Const ID As Short = &H13s
    Private field_1_password As Short

    Public Function Serialize() As Byte()

        Dim record(5) As Byte

        record(0) = 19
        record(2) = 2
        CopyMemoryArr(record, 4, field_1_password, 2)

        Serialize = record
    End Function
    Public WriteOnly Property PasswordHash() As Short
        Set(ByVal Value As Short)
            field_1_password = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("PrintGridLines_NET.PrintGridLines")> Public Class PrintGridLines
    Private Const ID As Short = &H2Bs
    Private field_1_print As Short

    Public Function Serialize() As Byte()

        Dim record(11) As Byte

        record(0) = 43
        record(2) = 2
        CopyMemoryArr(record, 4, field_1_print, 2)
        ' Bytes 6 to 11 form a second record with ID 130, body length 2 and value 1, so Serialize
        ' returns 12 bytes rather than 6.
        record(6) = 130
        record(8) = 2
        record(10) = 1

        Serialize = record
    End Function
    Public WriteOnly Property PrintLines() As Short
        Set(ByVal Value As Short)
            field_1_print = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("PrintSheetHeaders_NET.PrintSheetHeaders")> Public Class PrintSheetHeaders
    Private Const ID As Short = &H2As
    Private field_1_print As Short

    Public Function Serialize() As Byte()

        Dim record(5) As Byte

        record(0) = 42
        record(2) = 2
        CopyMemoryArr(record, 4, field_1_print, 2)

        Serialize = record
    End Function
    Public WriteOnly Property PrintHeaders() As Short
        Set(ByVal Value As Short)
            field_1_print = Value
        End Set
    End Property
End Class
<System.Runtime.InteropServices.ProgId("Protect_NET.Protect")> Public Class Protect
    Private Const ID As Short = &H12s
    Private field_1_protect As Short

    Public Function Serialize() As Byte()

        Dim record(5) As Byte

        record(0) = 18
        record(2) = 2
        CopyMemoryArr(record, 4, field_1_protect, 2)

        Serialize = record
    End Function
    ''' <summary>
    ''' Protect_Renamed stores a 16-bit value written the same way as ObjectProtection.Protect, but
    ''' under ID 18.
    ''' </summary>
    Public WriteOnly Property Protect_Renamed() As Short
        Set(ByVal Value As Short)
            field_1_protect = Value
        End Set
    End Property
End Class
<System.Runtime.InteropServices.ProgId("ScenProtect_NET.ScenProtect")> Public Class ScenProtect
    Private Const ID As Short = &HDDs
    Private field_1_protect As Short

    Public Function Serialize() As Byte()

        Dim record(5) As Byte

        ' 221 still fits in byte 0, so the two-byte ID reads back as &HDD.
        record(0) = 221
        record(2) = 2
        CopyMemoryArr(record, 4, field_1_protect, 2)

        Serialize = record
    End Function
    Public WriteOnly Property Protect() As Short
        Set(ByVal Value As Short)
            field_1_protect = Value
        End Set
    End Property
End Class
