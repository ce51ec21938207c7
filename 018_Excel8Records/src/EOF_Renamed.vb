Option Strict Off
Option Explicit On
Imports Excel8Records.API

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("EOF_Renamed_NET.EOF_Renamed")> Public Class EOF_Renamed
    Private Const ID As Short = &HA

    ''' <summary>
    ''' End-of-stream record: a 4-byte header with an empty payload, which is why RecordSize is
    ''' fixed at 4.
    ''' </summary>
    Public Function Serialize() As Byte()
        Dim Data(3) As Byte

        Data(0) = 10 'ID
        Data(1) = 0

        Data(2) = 0 'Size - NOT including first 4 bytes
        Data(3) = 0

        Serialize = CType(Data, Byte())
    End Function

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 4
        End Get
    End Property
End Class
