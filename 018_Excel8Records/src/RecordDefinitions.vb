' Builds binary workbook records in a type-and-length layout, one class per record kind. Each
' class keeps its field values in private variables filled through write-only properties, and its
' Serialize method returns a new byte array: the 2-byte record ID at offset 0, a length at offset
' 2, and the payload from offset 4. All byte placement goes through VarPtr.CopyMemoryArr from the
' imported MemoryManagement module. Serialize reads the fields as they are at the time of the
' call, so properties must be set before it runs. A later call reflects any setters used since.
' The classes share no state.
Imports MemoryManagement

<System.Runtime.InteropServices.ProgId("SST_NET.SST")> Public Class SST

    Private Const ID As Short = &HFC
    Private field_1_total_strings As Int32
    Private field_2_string_number As Int32
    ''' <summary>
    ''' Late-bound store for whatever array SharedStrings received, read by index from 0 to
    ''' field_2_string_number - 1.
    ''' </summary>
    Private mStrings As Object

    Public Function Serialize() As Byte()
        Dim iLen As Int32
        Dim nIdx As Int32
        Dim bData() As Byte
        Dim nCount As Int16
        Dim nPos As Int32

        ' First pass sums two bytes per character of every string, so the array can be sized
        ' before anything is written.
        If field_2_string_number > 0 Then
            For nIdx = 0 To field_2_string_number - 1
                iLen = iLen + 2 * Len(mStrings(nIdx))
            Next
        End If
        ' Each string takes a 3-byte header plus two bytes per character (UTF-16), after a
        ' 12-byte record header. For "ab" and "xyz" this gives 10 + 12 + 6 = 28 bytes, and the
        ' length field holds 24.
        iLen = iLen + 12 + (3 * field_2_string_number)

        ' ReDim yields a zero-filled array, so bytes that are never written stay zero.
        ReDim Serialize(iLen - 1)
        VarPtr.CopyMemoryArr(Serialize, 0, CType(ID, Int16), 2)
        ' The length is converted to a 2-byte Int16, so a total above 32767 makes the conversion
        ' raise an overflow error.
        VarPtr.CopyMemoryArr(Serialize, 2, CType(iLen - 4, Int16), 2)
        ' The total is written as given and is not checked against the number of strings.
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_total_strings, 4)
        VarPtr.CopyMemoryArr(Serialize, 8, field_2_string_number, 4)
        If field_2_string_number > 0 Then
            nPos = 12
            For nIdx = 0 To field_2_string_number - 1
                ' Len counts UTF-16 code units, which matches the two bytes per character that
                ' GetBytes produces below.
                nCount = CType(Len(mStrings(nIdx)), Int16)
                VarPtr.CopyMemoryArr(Serialize, nPos, nCount, 2)
                ' After the 2-byte character count, option byte 1 marks two bytes per character.
                VarPtr.CopyMemoryArr(Serialize, nPos + 2, 1, 1)
                nPos = nPos + 3
                ' An empty string writes only its 3-byte header, and nPos then advances by zero
                ' bytes for its text.
                If nCount > 0 Then
                    ReDim bData(Len(mStrings(nIdx)) - 1)
                    ' Encoding.Unicode gives little-endian UTF-16 without a byte-order mark, so
                    ' the result is exactly 2 * Len bytes.
                    bData = System.Text.Encoding.Unicode.GetBytes(mStrings(nIdx))
                    VarPtr.CopyMemoryArr(Serialize, nPos, bData)
                End If
                ' Advancing by 2 * Len keeps nPos in step with the first pass, so the last string
                ' ends exactly at the end of the array.
                nPos = nPos + 2 * Len(mStrings(nIdx))
            Next
        End If
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public WriteOnly Property TotalStringCells() As Int32
        Set(ByVal Value As Int32)
            field_1_total_strings = Value
        End Set
    End Property

    Public WriteOnly Property SharedStrings() As Object
        Set(ByVal Value As Object)
            On Error GoTo Error_Renamed
            ' UBound of an empty array is -1, which gives a count of zero. A value that is not an
            ' array, including Nothing, makes UBound raise an error, and that error is handled
            ' below.
            field_2_string_number = UBound(Value) + 1
            mStrings = Value
            Exit Property
Error_Renamed:
            ' On error the count drops to zero and mStrings keeps its earlier value. Serialize
            ' then emits only the 12-byte header, with a length of 8.
            field_2_string_number = 0
        End Set
    End Property


End Class

<System.Runtime.InteropServices.ProgId("Style_NET.Style")> Public Class Style

    Private Const ID As Short = &H293

    Private sType As sStyleType

    Public Enum sStyleType
        sUserDefined = 0
        sBuiltIn = 1
    End Enum

    Private field_1_xf_index As Short
    Private field_2_builtin_style As Byte
    Private field_2_name_length As Short
    Private field_4_name As String

    Public Enum sBuiltInStyles
        bsNormal = 0
        bsComma = 3
        bsCurrency = 4
        bsPercent = 5
        bsCommaZero = 6
        bsCurrencyZero = 7
    End Enum

    ''' <summary>
    ''' Built-in styles take 8 bytes: the prefix, the XF word, the style byte and a trailing zero
    ''' byte. User-defined styles take 8 bytes plus one byte per name character.
    ''' </summary>
    Public Function Serialize() As Byte()
        If sType = sStyleType.sBuiltIn Then
            ReDim Serialize(7)
        Else
            ReDim Serialize(Len(field_4_name) + 7)
        End If
        VarPtr.CopyMemoryArr(Serialize, 0, CType(ID, Int16), 2)
        ' The length is the array size minus the 4-byte prefix. That gives 4 for built-in styles.
        ' For a 5-character name the array has 13 bytes, UBound is 12 and the length is 9, which
        ' is 2 + 2 + 5. Because the value goes through Byte, names over 251 characters make the
        ' conversion overflow.
        VarPtr.CopyMemoryArr(Serialize, 2, CType(UBound(Serialize) - 3, Byte), 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_xf_index, 2)

        If sType = sStyleType.sBuiltIn Then
            VarPtr.CopyMemoryArr(Serialize, 6, field_2_builtin_style, 1)
        Else
            VarPtr.CopyMemoryArr(Serialize, 6, field_2_name_length, 2)
            ' Code page 1252 is single-byte, so the name fills exactly Len bytes from offset 8,
            ' matching the array size.
            VarPtr.CopyMemoryArr(Serialize, 8, System.Text.Encoding.GetEncoding(1252).GetBytes(field_4_name))
        End If

    End Function

    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 22
        End Get
    End Property

    Public WriteOnly Property StyleType() As sStyleType
        Set(ByVal Value As sStyleType)
            Dim Number As Short
            sType = Value
            Number = CType(Value, Short)
            ' Any non-zero type value maps to the same single bit.
            If Number <> 0 Then Number = &H8000S
            ' Bit 15 follows the type: set for built-in (as the constructor chooses), cleared for
            ' user-defined. The XF index bits are kept.
            field_1_xf_index = (field_1_xf_index And &H7FFFS) Or Number
        End Set
    End Property

    Public WriteOnly Property XFIndex() As Short
        Set(ByVal Value As Short)
            ' ORs rather than assigns, so repeated calls combine indexes. StyleType and XFIndex
            ' may be set in either order, and only a new instance clears the index.
            field_1_xf_index = field_1_xf_index Or Value
        End Set
    End Property

    Public WriteOnly Property BuiltinStyle() As sBuiltInStyles
        Set(ByVal Value As sBuiltInStyles)
            ' The byte is written only when the type is built-in. For a user-defined style the
            ' name length is written at offset 6 instead.
            field_2_builtin_style = CByte(Value)
        End Set
    End Property

    Public WriteOnly Property UserStyleName() As String
        Set(ByVal Value As String)
            ' The length and text are used only when the style type is user-defined. Len of
            ' Nothing is 0.
            field_2_name_length = Len(Value)
            field_4_name = Value
        End Set
    End Property

    Private Sub Class_Initialize_Renamed()

        ' This goes through the StyleType setter, so a new instance already has bit 15 of the XF
        ' word set and serializes in the 8-byte built-in form.
        StyleType = sStyleType.sBuiltIn

    End Sub

    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub
End Class

<System.Runtime.InteropServices.ProgId("SupBook_NET.SupBook")> Public Class SupBook

    Private Const ID As Short = &H1AE
    Private field_1_num_sheets As Short
    Private Const field_2 As Short = 1025

    ''' <summary>
    ''' Fixed 8-byte record: the prefix with length 4, the sheet count, then the constant field_2
    ''' word.
    ''' </summary>
    Public Function Serialize() As Byte()
        ReDim Serialize(7)

        VarPtr.CopyMemoryArr(Serialize, 0, CType(ID, Int16), 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 4, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_num_sheets, 2)
        VarPtr.CopyMemoryArr(Serialize, 6, CType(field_2, Int16), 2)

    End Function

    ''' <summary>
    ''' This is the only variable part of the record.
    ''' </summary>
    Public WriteOnly Property TotalSheets() As Short
        Set(ByVal Value As Short)
            field_1_num_sheets = Value
        End Set
    End Property


End Class

<System.Runtime.InteropServices.ProgId("TMargin_NET.TMargin")> Public Class TMargin

    Private Const ID As Short = &H28
    Private field_1_value As Double

    Public Function Serialize() As Byte()
        ReDim Serialize(11)

        ' Short and Int16 are the same type, so this matches the CType(ID, Int16) form used in
        ' other classes.
        VarPtr.CopyMemoryArr(Serialize, 0, ID, 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 8, 1)
        ' The Double's 8 bytes go to offset 4 and fill the 12-byte array.
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_value, 8)

    End Function

    Public WriteOnly Property Value() As Double
        Set(ByVal Value As Double)
            field_1_value = Value
        End Set
    End Property


End Class

<System.Runtime.InteropServices.ProgId("VCenter_NET.VCenter")> Public Class VCenter

    Private Const ID As Short = &H84

    Private field_1_align As Short

    ''' <summary>
    ''' Six bytes: the prefix with length 2, then the single alignment word.
    ''' </summary>
    Public Function Serialize() As Byte()
        ReDim Serialize(5)

        VarPtr.CopyMemoryArr(Serialize, 0, ID, 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 2, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_align, 2)
    End Function

    Public WriteOnly Property Center() As Short
        Set(ByVal Value As Short)
            field_1_align = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("Window1_NET.Window1")> Public Class Window1

    Private Const ID As Short = &H3D

    Private field_1_h_hold As Short
    Private field_2_v_hold As Short
    Private field_3_width As Short
    Private field_4_height As Short
    Private field_5_options As Short
    Private field_6_selected_tab As Short
    Private field_7_displayed_tab As Short
    Private field_8_num_selected_tabs As Short
    Private field_9_tab_width_ratio As Short

    ''' <summary>
    ''' 22 bytes: the 4-byte prefix with length 18, then nine 2-byte words in field order.
    ''' </summary>
    Public Function Serialize() As Byte()
        ReDim Serialize(21)

        VarPtr.CopyMemoryArr(Serialize, 0, CType(ID, Int16), 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 18, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_h_hold, 2)
        VarPtr.CopyMemoryArr(Serialize, 6, field_2_v_hold, 2)
        VarPtr.CopyMemoryArr(Serialize, 8, field_3_width, 2)
        VarPtr.CopyMemoryArr(Serialize, 10, field_4_height, 2)
        ' The options word is built only by the Boolean flag setters below.
        VarPtr.CopyMemoryArr(Serialize, 12, field_5_options, 2)
        VarPtr.CopyMemoryArr(Serialize, 14, field_6_selected_tab, 2)
        VarPtr.CopyMemoryArr(Serialize, 16, field_7_displayed_tab, 2)
        VarPtr.CopyMemoryArr(Serialize, 18, field_8_num_selected_tabs, 2)
        VarPtr.CopyMemoryArr(Serialize, 20, field_9_tab_width_ratio, 2)

    End Function

    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property
    ' The length of this should always be 22.
    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 22
        End Get
    End Property

    Public WriteOnly Property HorizontalPosition() As Short
        Set(ByVal Value As Short)
            field_1_h_hold = Value
        End Set
    End Property

    Public WriteOnly Property VerticalPosition() As Short
        Set(ByVal Value As Short)
            field_2_v_hold = Value
        End Set
    End Property

    Public WriteOnly Property Width() As Short
        Set(ByVal Value As Short)
            field_3_width = Value
        End Set
    End Property
    Public WriteOnly Property Height() As Short
        Set(ByVal Value As Short)
            field_4_height = Value
        End Set
    End Property

    Public WriteOnly Property ActivewWorksheet() As Short
        Set(ByVal Value As Short)
            field_6_selected_tab = Value
        End Set
    End Property

    Public WriteOnly Property FirstVisibleWorksheet() As Short
        Set(ByVal Value As Short)
            field_7_displayed_tab = Value
        End Set
    End Property

    Public WriteOnly Property SelectedWorksheets() As Short
        Set(ByVal Value As Short)
            field_8_num_selected_tabs = Value
        End Set
    End Property

    Public WriteOnly Property TabWidth() As Short
        Set(ByVal Value As Short)
            field_9_tab_width_ratio = Value
        End Set
    End Property

    ''' <summary>
    ''' Each flag setter only ORs its bit in, so passing False leaves the bit as it was. A set flag
    ''' is cleared only by creating a new instance. The bits used are 1, 2, 8, 16 and 32.
    ''' </summary>
    Public WriteOnly Property WindowHidden() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_5_options = field_5_options Or 1
        End Set
    End Property

    Public WriteOnly Property Iconic() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_5_options = field_5_options Or 2
        End Set
    End Property

    Public WriteOnly Property HorizontalScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_5_options = field_5_options Or 8
        End Set
    End Property
    Public WriteOnly Property VerticalScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_5_options = field_5_options Or 16
        End Set
    End Property
    Public WriteOnly Property DisplayTabsAtBottom() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_5_options = field_5_options Or 32
        End Set
    End Property


    ''' <summary>
    ''' field_5_options is not set here and starts at zero, so no flags are present until the flag
    ''' setters run. There is one selected tab, with tab 0 both active and first shown.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        field_1_h_hold = 0
        field_2_v_hold = 0
        field_3_width = &H3C00
        field_4_height = &H2D00
        field_6_selected_tab = 0
        field_7_displayed_tab = 0
        field_8_num_selected_tabs = 1
        field_9_tab_width_ratio = 600

    End Sub

    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()

    End Sub
End Class

<System.Runtime.InteropServices.ProgId("Window2_NET.Window2")> Public Class Window2

    Private Const ID As Short = &H23E
    Private field_1_option_flags As Short
    Private field_2_first_visible_row As Short
    Private field_3_first_visible_col As Short
    Private field_4_gridline_colour_index As Short
    ''' <summary>
    ''' field_5 through field_8 are never assigned in this class, so they serialize as zeros.
    ''' </summary>
    Private field_5_not_used As Short
    Private field_6_cached1 As Short
    Private field_7_cached2 As Short
    Private field_8_not_used As Int32

    ''' <summary>
    ''' Same 22-byte shape as Window1, except that the last four bytes hold one Int32 from offset
    ''' 18.
    ''' </summary>
    Public Function Serialize() As Byte()

        ReDim Serialize(21)

        VarPtr.CopyMemoryArr(Serialize, 0, CType(ID, Int16), 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 18, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_option_flags, 2)
        VarPtr.CopyMemoryArr(Serialize, 6, field_2_first_visible_row, 2)
        VarPtr.CopyMemoryArr(Serialize, 8, field_3_first_visible_col, 2)
        VarPtr.CopyMemoryArr(Serialize, 10, field_4_gridline_colour_index, 2)
        VarPtr.CopyMemoryArr(Serialize, 12, field_5_not_used, 2)
        VarPtr.CopyMemoryArr(Serialize, 14, field_6_cached1, 2)
        VarPtr.CopyMemoryArr(Serialize, 16, field_7_cached2, 2)
        VarPtr.CopyMemoryArr(Serialize, 18, field_8_not_used, 4)

    End Function

    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property
    ' The length of this should always be 22.
    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 22
        End Get
    End Property

    Public WriteOnly Property OptionFlags() As Short
        Set(ByVal Value As Short)
            ' The whole flags word is replaced, unlike the OR-only flag setters in Window1.
            field_1_option_flags = Value
        End Set
    End Property
    Public WriteOnly Property FirstVisibleRow() As Short
        Set(ByVal Value As Short)
            field_2_first_visible_row = Value
        End Set
    End Property
    Public WriteOnly Property FirstVisibleColumn() As Short
        Set(ByVal Value As Short)
            field_3_first_visible_col = Value
        End Set
    End Property
    Public WriteOnly Property GridLineColour() As Short
        Set(ByVal Value As Short)
            field_4_gridline_colour_index = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("WindowProtect_NET.WindowProtect")> Public Class WindowProtect

    Private Const ID As Short = &H19

    Private field_1_protect As Short

    ''' <summary>
    ''' Six bytes: the prefix with length 2, then the protect word as given.
    ''' </summary>
    Public Function Serialize() As Byte()
        ReDim Serialize(5)

        VarPtr.CopyMemoryArr(Serialize, 0, ID, 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 2, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_protect, 2)
    End Function

    Public WriteOnly Property Protect() As Short
        Set(ByVal Value As Short)
            field_1_protect = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("WSBool_NET.WSBool")> Public Class WSBool

    Private Const ID As Short = &H81

    Private field_1_options As Short

    ''' <summary>
    ''' Six bytes: the prefix with length 2, then the options word exactly as passed to Options.
    ''' </summary>
    Public Function Serialize() As Byte()
        ReDim Serialize(5)

        VarPtr.CopyMemoryArr(Serialize, 0, ID, 2)
        VarPtr.CopyMemoryArr(Serialize, 2, 2, 1)
        VarPtr.CopyMemoryArr(Serialize, 4, field_1_options, 2)
    End Function

    Public WriteOnly Property Options() As Short
        Set(ByVal Value As Short)
            field_1_options = Value
        End Set
    End Property
End Class
