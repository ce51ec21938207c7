' Builds a FONT record of 20 fixed bytes followed by the font name in UTF-16. The setters fill in
' size, attributes, colour, weight, escapement, underline, family, charset and name. Serialize
' places these at fixed offsets and sizes the record from the stored name length. FontName must be
' set first, otherwise Serialize returns Nothing.
Option Strict Off
Option Explicit On

Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("Font_NET.Font")> Public Class Font
    Private Const ID As Short = &H31

    Private field_1_size As Short '20th of a point
    Private field_2_Attributes As Short
    Private field_3_colour_index As Short
    Private field_4_bold_weight As Short
    Private field_5_super_sub_script As Short '0=Normal,1=Super,2=Sub
    Private field_6_underline As Byte
    Private field_7_family As Byte
    Private field_8_charset As Byte 'Only if FontName is Nothing
    Private field_10_font_name_len As Byte
    Private field_11_font_name As String

    Private recLen As Short

    Public Function Serialize() As Byte()
        Dim Data() As Byte

        Dim bTempdata() As Byte

        ' The record is 20 bytes plus 2 per character. For example, a 5-character name gives 30
        ' bytes and a size field of 26.
        recLen = field_10_font_name_len * 2 + 20
        ReDim Data(recLen - 1)

        ' An empty name returns Nothing, but recLen has already been updated, so RecordSize then
        ' reports 20.
        If Len(field_11_font_name) = 0 Then
            Exit Function
        End If

        ReDim bTempdata(field_10_font_name_len - 1)

        Call VarPtr.CopyMemoryArr(Data, 0, &H31S, 2) 'ID

        ' The size excludes the 4-byte header: 16 fixed data bytes plus the name bytes.
        VarPtr.CopyMemoryArr(Data, 2, CShort(field_10_font_name_len * 2 + 16), 2)

        VarPtr.CopyMemoryArr(Data, 4, field_1_size, 2)

        VarPtr.CopyMemoryArr(Data, 6, field_2_Attributes, 2)

        VarPtr.CopyMemoryArr(Data, 8, field_3_colour_index, 2)

        VarPtr.CopyMemoryArr(Data, 10, field_4_bold_weight, 2)

        VarPtr.CopyMemoryArr(Data, 12, field_5_super_sub_script, 2)

        VarPtr.CopyMemoryArr(Data, 14, field_6_underline, 1)
        VarPtr.CopyMemoryArr(Data, 15, field_7_family, 1)
        VarPtr.CopyMemoryArr(Data, 16, field_8_charset, 1)
        ' The name length is a character count, not a byte count. Byte 17 stays zero.
        VarPtr.CopyMemoryArr(Data, 18, field_10_font_name_len, 1)

        '+1 for BYTE ode string
        Data(19) = Data(19) & 1

        ' Unicode encoding yields two bytes per character, which matches the doubled length used
        ' for recLen.
        bTempdata = System.Text.Encoding.Unicode.GetBytes(field_11_font_name)
        Call VarPtr.CopyMemoryArr(Data, 20, bTempdata)

        Serialize = Data
    End Function

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            RecordSize = recLen
        End Get
    End Property


    Property Size() As Short
        Get
            ' Divides the stored twentieths by 20 with rounding: 230 gives 11.5, which rounds to
            ' 12. A zero or negative stored size returns 0.
            If field_1_size > 0 Then Size = CType(field_1_size / 20, Short) Else
        End Get

        Set(ByVal Value As Short)
            ' Stores twentieths of a point, so 11 points becomes 220. Values above 1638 overflow
            ' the Short.
            field_1_size = Value * 20
        End Set
    End Property

    WriteOnly Property Attributes() As Short
        Set(ByVal Value As Short)
            field_2_Attributes = Value

            ' Bit 0 sets the bold weight to 700. A later Bold_Weight call overrides it, and
            ' clearing the bit does not reset the weight.
            If (Value And &H1) Then field_4_bold_weight = 700
        End Set
    End Property

    WriteOnly Property ColourIndex() As Short
        Set(ByVal Value As Short)
            field_3_colour_index = Value
        End Set
    End Property
    WriteOnly Property Bold_Weight() As Short
        Set(ByVal Value As Short)
            field_4_bold_weight = Value
        End Set
    End Property
    WriteOnly Property Escapement() As Short
        Set(ByVal Value As Short)
            field_5_super_sub_script = Value
        End Set
    End Property
    WriteOnly Property Underline() As Byte
        Set(ByVal Value As Byte)
            field_6_underline = Value
        End Set
    End Property
    WriteOnly Property Family() As Byte
        Set(ByVal Value As Byte)
            field_7_family = Value
        End Set
    End Property
    WriteOnly Property Charset() As Byte
        Set(ByVal Value As Byte)
            field_8_charset = Value
        End Set
    End Property


    WriteOnly Property FontName() As String
        Set(ByVal Value As String)
            ' Len of Nothing is 0. A name longer than 255 characters overflows the Byte length.
            field_10_font_name_len = Len(Value)
            field_11_font_name = Value
        End Set
    End Property
End Class
