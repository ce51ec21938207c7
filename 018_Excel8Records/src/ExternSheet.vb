' Builds an EXTERNSHEET record from an array of 6-byte entries, each made of three Shorts: index,
' first sheet and last sheet. ExternSheets stores the array and its count. Serialize then writes
' ID &H17, the size, the count and each entry's raw bytes. If no entries were set, Serialize
' returns Nothing.
Option Strict Off
Option Explicit On

Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("ExternSheet_NET.ExternSheet")> Public Class ExternSheet
    Private Const ID As Short = &H17

    Private field_1_num As Short
    Private field_2_structs() As tExternSheet

    Structure tExternSheet
        Dim tIndex As Short
        Dim tFirstSheet As Short
        Dim tLastSheet As Short
    End Structure

    Public Function Serialize() As Byte()
        Dim Data() As Byte
        Dim iCounter As Integer

        Dim recLen As Short
        Dim i As Integer

        If field_1_num = 0 Then
            'Can be called when Sub before building the Records
            Exit Function
        End If


        ' The record is 6 header and count bytes plus 6 per entry. For example, 3 entries give 24
        ' bytes and a size field of 20.
        recLen = 6 + 6 * field_1_num
        ReDim Data(recLen - 1)

        Data(0) = &H17
        Data(1) = &H0

        VarPtr.CopyMemoryArr(Data, 2, recLen - 4, 2)
        VarPtr.CopyMemoryArr(Data, 4, field_1_num, 2)

        i = 6
        For iCounter = 0 To field_1_num - 1
            ' Copies raw struct memory, so the layout relies on the three Shorts lying back to
            ' back with no padding.
            Call VarPtr.CopyMemoryPtr(Data(i), VarPtr.VarPtr(field_2_structs(iCounter)), 6)
            i = i + 6
        Next iCounter


        Serialize = Data
    End Function

    WriteOnly Property ExternSheets() As tExternSheet()
        Set(ByVal Value As tExternSheet())
            ' Empty input leaves any previously stored entries and count unchanged.
            If VarPtr.IsArrayEmpty(Value) Then
                'Can be called when Sub before building the Records
                Exit Property
            End If

            field_1_num = UBound(Value) + 1
            field_2_structs = Value

        End Set
    End Property

End Class
