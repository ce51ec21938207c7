' Builds the 16-byte COLINFO record (ID &H7D, size 12) for a range of columns. It holds the first
' and last column, a width, the XF index, a flags word and an unused word. All inputs come from
' write-only setters. Serialize clamps the width before writing it.
Option Strict Off
Option Explicit On

Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("ColInfo_NET.ColInfo")> Public Class ColInfo
    Private Const ID As Short = &H7D

    Private field_1_first_col As Short
    Private field_2_last_col As Short
    Private field_3_width As Short
    Private field_4_xf As Short 'O/F
    Private field_5_flags As Short 'B0=hide, B8=collapsed
    Private field_6_not_used As Short


    Public Function Serialize() As Byte()
        Dim Data(15) As Byte

        Data(0) = &H7D 'ID
        Data(1) = &H0

        Data(2) = &HC 'Size - NOT including first 4 bytes
        Data(3) = &H0

        ' The width is written as a single byte, so values above 255 are cut to 255. The clamp is
        ' stored back into the field, and a negative width would raise an overflow on the byte
        ' assignment below.
        If field_3_width > 255 Then field_3_width = 255

        VarPtr.CopyMemoryArr(Data, 4, field_1_first_col, 2)
        VarPtr.CopyMemoryArr(Data, 6, field_2_last_col, 2)

        ' Byte 8 is always 255, so bytes 8 and 9 read as a 16-bit width of width*256+255. For
        ' example, width 10 gives &H0AFF, which is 2815.
        Data(8) = 255 'Column Options
        Data(9) = field_3_width 'Column Width

        VarPtr.CopyMemoryArr(Data, 10, field_4_xf, 2)
        VarPtr.CopyMemoryArr(Data, 12, field_5_flags, 2)
        VarPtr.CopyMemoryArr(Data, 14, field_6_not_used, 2)

        Serialize = Data
    End Function

    Public WriteOnly Property FirstColumn() As Short
        Set(ByVal Value As Short)
            field_1_first_col = Value
        End Set
    End Property
    Public WriteOnly Property LastColumn() As Short
        Set(ByVal Value As Short)
            field_2_last_col = Value
        End Set
    End Property

    Public WriteOnly Property Width() As Short
        Set(ByVal Value As Short)
            field_3_width = Value
        End Set
    End Property


    Public WriteOnly Property CellStyle() As Short
        Set(ByVal Value As Short)
            field_4_xf = Value
        End Set
    End Property

    Public WriteOnly Property Hidden() As Boolean
        Set(ByVal Value As Boolean)
            ' Assigns the whole flags word, so True sets bit 0 (hidden) and also clears any other
            ' flag bits, such as bit 8 (collapsed).
            If Value Then field_5_flags = 1 Else field_5_flags = 0
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
