Option Strict Off
Option Explicit On
Imports MemoryManagement

'Formats the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("BMargin_NET.BMargin")> Public Class BMargin
    Private Const ID As Short = &H29

    Private field_1_value As Double

    Public Function Serialize() As Byte()
        Dim Data(11) As Byte

        Data(0) = &H29 'ID
        Data(1) = &H0

        Data(2) = &H8 'Size - NOT including first 4 bytes
        Data(3) = &H0

        ' The Double's 8 raw bytes form the whole payload after the 4-byte header, giving a
        ' 12-byte record.
        Call VarPtr.CopyMemoryArr(Data, 4, field_1_value, 8)

        Serialize = Data
    End Function

    WriteOnly Property Value() As Double
        Set(ByVal Value As Double)
            field_1_value = Value
        End Set
    End Property
End Class
