' Builds a fixed 6-byte DEFCOLWIDTH record: ID &H55, size 2 and the constant width 8. RecordSize
' reports the same 6 bytes.
Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("DefaultColWidth_NET.DefaultColWidth")> Public  Class DefaultColWidth
    Private Const ID As Short = &H55
    Private Const field_1_Width As Short = &H8

    Public Function Serialize() As Byte()
        Dim Data(5) As Byte
        Dim sTemp As Short

        sTemp = &H55
        VarPtr.CopyMemoryArr(Data, 0, sTemp, 2)

        ' Data(3) stays zero from array initialization, which completes the 16-bit size of 2.
        Data(2) = &H2 'Size - NOT including first 4 bytes

        sTemp = field_1_Width
        VarPtr.CopyMemoryArr(Data, 4, sTemp, 2)



        Serialize = Data
    End Function

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 6
        End Get
    End Property

End Class
