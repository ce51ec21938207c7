Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
Public Class Format_Renamed

    Private Const ID As Short = 1054
    Private field_1_index As Short
    Private field_2_string As String
    Private mFormatLen As Short
    Private recLen As Short

    ''' <summary>
    ''' The record is 9 bytes plus two per character of the format string, written as UTF-16 (flag
    ''' 1). For example, "0.00" gives 17 bytes and a length byte of 13.
    ''' </summary>
    Public Function Serialize() As Byte()

        recLen = 9 + 2 * Len(field_2_string)
        Dim rec(recLen - 1) As Byte
        Dim rgchars() As Byte
        ReDim rgchars(Len(field_2_string) - 1)         'chars in format string
        rgchars = System.Text.Encoding.Unicode.GetBytes(field_2_string)
        CopyMemoryArr(rec, 0, ID, 2)
        ' The length occupies a single byte, so recLen - 4 must stay under 256 or the assignment
        ' overflows.
        rec(2) = recLen - 4
        CopyMemoryArr(rec, 4, field_1_index, 2)
        CopyMemoryArr(rec, 6, mFormatLen, 2)
        rec(8) = &H1
        CopyMemoryArr(rec, 9, rgchars)
        Serialize = rec
    End Function
    Public WriteOnly Property Index() As Short
        Set(ByVal Value As Short)
            field_1_index = Value
        End Set
    End Property
    Public WriteOnly Property FormatString() As String
        Set(ByVal Value As String)
            field_2_string = Value
            mFormatLen = Len(Value)
        End Set
    End Property
    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property
    ''' <summary>
    ''' Must match the size Serialize builds.
    ''' </summary>
    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 9 + 2 * Len(field_2_string)
        End Get
    End Property

End Class
