' Builds the 10-byte BLANK record (ID &H201, size 6) for one empty cell. It holds the row, the
' column and the XF style index, each written as two bytes. Values come from the write-only
' properties, and any field left unset is written as zero.
Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("Blank_NET.Blank")> Public  Class Blank
    Private Const ID As Short = &H201

    Private field_1_row As Integer
    Private field_2_col As Short
    Private field_3_xf As Short

    Public Function Serialize() As Byte()
        Dim Data(9) As Byte

        Call VarPtr.CopyMemoryArr(Data, 0, &H201S, 2) 'ID


        Data(2) = &H6 'Size - NOT including first 4 bytes
        Data(3) = &H0


        ' Only two bytes of the 32-bit row are copied, so the row must fit in 0 to 65535.
        Call VarPtr.CopyMemoryArr(Data, 4, field_1_row, 2)

        Call VarPtr.CopyMemoryArr(Data, 6, field_2_col, 2)

        Call VarPtr.CopyMemoryArr(Data, 8, field_3_xf, 2)

        Serialize = Data
    End Function

    WriteOnly Property Row() As Integer
        Set(ByVal Value As Integer)
            field_1_row = Value
        End Set
    End Property

    WriteOnly Property Column() As Short
        Set(ByVal Value As Short)
            field_2_col = Value
        End Set
    End Property

    WriteOnly Property CellStyle() As Short
        Set(ByVal Value As Short)
            field_3_xf = Value
        End Set
    End Property

End Class
