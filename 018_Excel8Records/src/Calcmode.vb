Option Strict Off
Option Explicit On

Imports Excel8Records.API

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("Calcmode_NET.Calcmode")> Public Class Calcmode
    Private Const ID As Short = &HD

    ''' <summary>
    ''' Returns two records back to back, each a 4-byte header and a 2-byte value: ID &amp;HD
    ''' holding 1, then ID &amp;HC holding &amp;H64.
    ''' </summary>
    Public Function Serialize() As Byte()
        Dim Data(11) As Byte

        Data(0) = &HD 'ID
        Data(1) = &H0

        Data(2) = &H2 'Size - NOT including first 4 bytes
        Data(3) = &H0

        Data(4) = &H1
        Data(5) = &H0

        Data(6) = &HC
        Data(7) = &H0

        Data(8) = &H2
        Data(9) = &H0

        Data(10) = &H64
        Data(11) = &H0


        Serialize = Data
    End Function
End Class
