' Clears bits fromBit through toBit of vValue by masking each one with the complement of 2^n.
Option Strict Off
Option Explicit On
Module API

    Public Sub ClearBits(ByRef vValue As Object, ByVal fromBit As Byte, ByVal toBit As Byte)
        Dim n As Byte
        For n = fromBit To toBit
            vValue = vValue And Not (CType(2 ^ n, Long))
        Next
    End Sub

End Module
