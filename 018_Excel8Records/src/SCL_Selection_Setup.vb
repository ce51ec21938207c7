Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
<System.Runtime.InteropServices.ProgId("SCL_NET.SCL")> Public Class SCL
	
    Private Const ID As Short = &HA0s
    Private field_1_numerator As Short
    Private field_2_denominator As Short
	
	''' <summary>
	''' Eight-byte record: &amp;HA0 in byte 0, length 4, then numerator and denominator as given.
	''' </summary>
	Public Function Serialize() As Byte()
		
		' Indices 0 to 7 hold four header bytes, then two 2-byte Shorts, which end exactly at the
		' last index.
		Dim record(7) As Byte
		
		record(0) = &HA0s
		record(2) = 4
		
        ' The numerator fills offsets 4 to 5 and the denominator fills 6 to 7; if either was never
        ' set, its two bytes stay zero.
        CopyMemoryArr(record, 4, field_1_numerator, 2)
        CopyMemoryArr(record, 6, field_2_denominator, 2)
		
		Serialize = record
	End Function
    Public WriteOnly Property Numerator() As Short
		Set(ByVal Value As Short)
			field_1_numerator = Value
		End Set
	End Property
    Public WriteOnly Property Denominator() As Short
		Set(ByVal Value As Short)
			field_2_denominator = Value
		End Set
	End Property
End Class
<System.Runtime.InteropServices.ProgId("Selection_NET.Selection")> Public Class Selection
	
    Private Const ID As Short = &H1Ds
    ''' <summary>
    ''' The pane and the index are fixed for every record, so only the row and the column change
    ''' between calls.
    ''' </summary>
    Private Const paneID As Short = 3
	Private Const index As Short = 0
    Private field_2_active_row As Short
    Private field_3_active_col As Short
	
	''' <summary>
	''' 19-byte record with length 15: pane 3 in one byte, then active row and column, then index 0,
	''' then a range count of 1, then a 6-byte range at offset 13.
	''' </summary>
	Public Function Serialize() As Byte()
        ' Indices 0 to 18 hold the 4 header bytes plus the 15 bytes counted by the length in byte
        ' 2.
        Dim record(18) As Byte
		Dim rgref() As Byte
		
		' The id is copied here as a full two-byte Short, while the other records set it one byte
		' at a time.
		CopyMemoryArr(record, 0, ID, 2)
		record(2) = 15
		
		' Only one byte of the Short constant is copied, so the pane takes offset 4 alone and the
		' row starts at the odd offset 5.
		CopyMemoryArr(record, 4, paneID, 1)
        CopyMemoryArr(record, 5, field_2_active_row, 2)
        CopyMemoryArr(record, 7, field_3_active_col, 2)
		' The index fills bytes 9 and 10, so the range count occupies bytes 11 and 12, and byte 12
		' keeps its initial zero.
		CopyMemoryArr(record, 9, index, 2)
		record(11) = 1

        ' The range covers only the active cell. Row bounds take two bytes each, but each column
        ' bound takes only one byte of the column.
        ReDim rgref(5)
        ' With Row 5 and Column 2, the range bytes hold 5 and 5 as two-byte rows, then 2 and 2 as
        ' one-byte columns, so its first and last cells are the same.
        CopyMemoryArr(rgref, 0, field_2_active_row, 2)
        CopyMemoryArr(rgref, 2, field_2_active_row, 2)
        CopyMemoryArr(rgref, 4, field_3_active_col, 1)
        CopyMemoryArr(rgref, 5, field_3_active_col, 1)
		' The six range bytes land at offsets 13 to 18 and exactly fill the record up to its last
		' index.
		CopyMemoryArr(record, 13, rgref)
		
		Serialize = record
	End Function
	Public WriteOnly Property Row() As Short
		Set(ByVal Value As Short)
			field_2_active_row = Value
		End Set
	End Property
	Public WriteOnly Property Column() As Short
		Set(ByVal Value As Short)
            field_3_active_col = Value
        End Set
    End Property
End Class
<System.Runtime.InteropServices.ProgId("Setup_NET.Setup")> Public Class Setup
	
    Private Const ID As Short = &HA1s
    Private field_1_page_size As Short
	Private field_2_scale_factor As Short
    Private field_3_start_page As Short
	Private field_4_fit_wide As Short
    Private field_5_fit_high As Short
	Private field_6_options As Short
	Private field_7_horiz_dpi As Short
	Private field_8_vert_dpi As Short
	Private field_9_header_margin As Double
	Private field_10_footer_margin As Double
	Private field_11_copies As Short
	
	''' <summary>
	''' 38-byte record with length 34. The header and footer margins are Doubles at offsets 20 and
	''' 28, and Copies sits last at offset 36.
	''' </summary>
	Public Function Serialize() As Byte()
        ' Indices 0 to 37 hold 4 header bytes plus 34 bytes of data, and the final Short ends at
        ' index 37.
        Dim record(37) As Byte
		
		record(0) = &HA1s
        record(2) = 34

        ' The eight Shorts fill offsets 4 to 19 back to back, two bytes each, so the first Double
        ' begins right after them.
        CopyMemoryArr(record, 4, field_1_page_size, 2)
        CopyMemoryArr(record, 6, field_2_scale_factor, 2)
        CopyMemoryArr(record, 8, field_3_start_page, 2)
        CopyMemoryArr(record, 10, field_4_fit_wide, 2)
        CopyMemoryArr(record, 12, field_5_fit_high, 2)
        CopyMemoryArr(record, 14, field_6_options, 2)
        CopyMemoryArr(record, 16, field_7_horiz_dpi, 2)
        CopyMemoryArr(record, 18, field_8_vert_dpi, 2)
        ' Each Double takes 8 bytes, so the header margin ends at 27 and the footer margin at 35,
        ' which leaves exactly two bytes for Copies.
        CopyMemoryArr(record, 20, field_9_header_margin, 8)
        CopyMemoryArr(record, 28, field_10_footer_margin, 8)
        CopyMemoryArr(record, 36, field_11_copies, 2)
		
		Serialize = record
	End Function
	''' <summary>
	''' None of these setters checks or converts its value, and Serialize copies the stored values
	''' as they are, writing zero for any field that was never set.
	''' </summary>
	Public WriteOnly Property PaperSize() As Short
		Set(ByVal Value As Short)
			field_1_page_size = Value
		End Set
	End Property
	Public WriteOnly Property ScaleFactor() As Short
		Set(ByVal Value As Short)
			field_2_scale_factor = Value
		End Set
	End Property
	Public WriteOnly Property StartPage() As Short
		Set(ByVal Value As Short)
			field_3_start_page = Value
		End Set
	End Property
	Public WriteOnly Property FitPagesWide() As Short
		Set(ByVal Value As Short)
			field_4_fit_wide = Value
		End Set
	End Property
	Public WriteOnly Property FitPagesHigh() As Short
		Set(ByVal Value As Short)
			field_5_fit_high = Value
		End Set
	End Property
    Public WriteOnly Property OptionFlags() As Short
		Set(ByVal Value As Short)
			field_6_options = Value
		End Set
	End Property
    Public WriteOnly Property HorizontalDpi() As Short
		Set(ByVal Value As Short)
			field_7_horiz_dpi = Value
		End Set
	End Property
    Public WriteOnly Property VerticalDpi() As Short
		Set(ByVal Value As Short)
			field_8_vert_dpi = Value
		End Set
	End Property
	Public WriteOnly Property HeaderMargin() As Double
		Set(ByVal Value As Double)
			field_9_header_margin = Value
		End Set
	End Property
	Public WriteOnly Property FooterMargin() As Double
		Set(ByVal Value As Double)
			field_10_footer_margin = Value
		End Set
	End Property
	Public WriteOnly Property Copies() As Short
		Set(ByVal Value As Short)
			field_11_copies = Value
		End Set
	End Property
End Class
