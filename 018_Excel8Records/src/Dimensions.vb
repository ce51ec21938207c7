Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
''' <summary>
''' 18-byte record with length 14: first used row and one past the last used row in 4 bytes each,
''' then first used column and one past the last used column in 2 bytes each, then 2 unused bytes.
''' </summary>
<System.Runtime.InteropServices.ProgId("Dimensions_NET.Dimensions")> Public Class Dimensions

    Private Const ID As Short = &H200S
    Private field_1_first_row As Integer
    Private field_2_last_row As Integer
    Private field_3_first_col As Short
    Private field_4_last_col As Short

    Public Function Serialize() As Byte()
        Dim record(17) As Byte

        CopyMemoryArr(record, 0, ID, 2)
        record(2) = 14

        CopyMemoryArr(record, 4, field_1_first_row, 4)
        CopyMemoryArr(record, 8, field_2_last_row, 4)
        CopyMemoryArr(record, 12, field_3_first_col, 2)
        CopyMemoryArr(record, 14, field_4_last_col, 2)

        Serialize = record
    End Function
    Public WriteOnly Property FirstRow() As Integer
        Set(ByVal Value As Integer)
            field_1_first_row = Value
        End Set
    End Property
    Public WriteOnly Property LastRow() As Integer
        Set(ByVal Value As Integer)
            field_2_last_row = Value
        End Set
    End Property
    Public WriteOnly Property FirstColumn() As Short
        Set(ByVal Value As Short)
            field_3_first_col = Value
        End Set
    End Property
    Public WriteOnly Property LastColumn() As Short
        Set(ByVal Value As Short)
            field_4_last_col = Value
        End Set
    End Property
End Class
