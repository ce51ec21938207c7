Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("BoundSheet_NET.BoundSheet")> Public Class BoundSheet
    Private Const ID As Short = &H85

    Private field_1_stream_Position As Integer
    Private field_2_visibility As Byte
    Private Const field_3_sheet_type As Byte = 0
    Private field_4_sheet_name As String

    Private recLen As Short

    Function Serialize() As Byte()
        Dim bTempdata() As Byte
        Dim sTemp As String

        ' 12 fixed bytes plus two bytes per name character (UTF-16); e.g. a 6-character name gives
        ' 24 bytes with a size field of 20.
        recLen = Len(field_4_sheet_name) * 2 + 12
        Dim Data(recLen - 1) As Byte

        Call VarPtr.CopyMemoryArr(Data, 0, &H85S, 2) 'ID 

        ' Only the low size byte is set, so the name must be at most 123 characters.
        Data(2) = UBound(Data) - 3 'Size - NOT including first 4 bytes

        Call VarPtr.CopyMemoryArr(Data, 4, field_1_stream_Position, 4) 'Position in Excel File

        Call VarPtr.CopyMemoryArr(Data, 8, field_2_visibility, 1)

        Data(9) = field_3_sheet_type

        Data(10) = Len(field_4_sheet_name)
        Data(11) = 1 'two bytes per character

        sTemp = StrConv(field_4_sheet_name, VbStrConv.None)

        bTempdata = System.Text.Encoding.Unicode.GetBytes(sTemp)

        VarPtr.CopyMemoryArr(Data, 12, bTempdata)

        Serialize = Data

    End Function

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            ' recLen is set only by Serialize, so this reads 0 until Serialize has run.
            RecordSize = recLen
        End Get
    End Property

    WriteOnly Property StreamPosition() As Integer
        Set(ByVal Value As Integer)
            field_1_stream_Position = Value
        End Set
    End Property


    WriteOnly Property SheetName() As String
        Set(ByVal Value As String)
            field_4_sheet_name = Value
        End Set
    End Property


    '@ value = 0 for Visible
    '@ Value = 1 for Hidden
    '@ Value = 2 for very Hidden
    WriteOnly Property Visible() As Byte
        Set(ByVal Value As Byte)
            '0 - Shown
            '1 - Hidden but can be unhidden from excel
            '2 - Hidden and cannot be unhidden from excel
            field_2_visibility = field_2_visibility Or Value
        End Set
    End Property

End Class
