' Builds the fixed 20-byte row record: ID, body length 16, row number, first and last column, and
' height. These are followed by an option byte, a constant byte of 1, and a 16-bit word of style
' index and spacing flags. The flag properties only store bit values, and Serialize combines them
' with Or each time it runs, so setters may be called in any order before it. Bytes 12 to 15 stay
' zero.
Option Strict Off
Option Explicit On
Imports MemoryManagement.VarPtr
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
<System.Runtime.InteropServices.ProgId("Row_NET.Row")> Public Class Row
	
    Private Const ID As Short = &H208s
    Private field_1_row_number As Integer
    Private field_2_first_col As Short
    Private field_3_last_col As Short
	Private field_4_height As Short
	Private field_7_option_flags As Byte
	Private field_8_option_flags As Byte
	Private field_9_option_flags As Short
	Private mRowHidden As Byte
	Private mRowFontNoMatch As Byte
    Private mRowExplicitFormat As Byte
	Private mXFIndex As Short
	Private mSpaceAbove As Short
	Private mSpaceBelow As Short
	
	Private Sub Class_Initialize_Renamed()
		
		' A new row starts with height &H8000; the HeightInPoints setter replaces the whole field
		' and so clears this bit.
		field_4_height = field_4_height Or &H8000s
		
	End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Public Function Serialize() As Byte()
        Dim b(19) As Byte

        ' Byte 16 joins hidden (&H20), font mismatch (&H40) and explicit format (&H80). Each lives
        ' in its own bit, so the Or never mixes them.
        field_7_option_flags = mRowHidden
        field_7_option_flags = field_7_option_flags Or mRowFontNoMatch
        field_7_option_flags = field_7_option_flags Or mRowExplicitFormat

        field_8_option_flags = &H1s

        ' The style index shares bytes 18–19 with the spacing flags &H1000 and &H2000, so it keeps
        ' its meaning only while below &H1000.
        field_9_option_flags = mXFIndex
        field_9_option_flags = field_9_option_flags Or mSpaceAbove
        field_9_option_flags = field_9_option_flags Or mSpaceBelow

        CopyMemoryArr(b, 0, &H208s, 2)
        b(2) = 16

        ' Row number is held as an Integer but only two bytes of it are written.
        CopyMemoryArr(b, 4, field_1_row_number, 2)
        CopyMemoryArr(b, 6, field_2_first_col, 2)
        CopyMemoryArr(b, 8, field_3_last_col, 2)
        CopyMemoryArr(b, 10, field_4_height, 2)

        CopyMemoryArr(b, 16, field_7_option_flags, 1)
        b(17) = field_8_option_flags
        CopyMemoryArr(b, 18, field_9_option_flags, 2)

        Serialize = b
    End Function

    Public ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property
    Public ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 20
        End Get
    End Property
    Public WriteOnly Property RowNumber() As Integer
        Set(ByVal Value As Integer)
            field_1_row_number = Value
        End Set
    End Property
    Public Property FirstColumnNumber() As Short
        Get
            FirstColumnNumber = field_2_first_col
        End Get
        Set(ByVal Value As Short)
            field_2_first_col = Value
        End Set
    End Property
    Public Property LastColumnNumber() As Short
        Get
            LastColumnNumber = field_3_last_col
        End Get
        Set(ByVal Value As Short)
            field_3_last_col = Value
        End Set
    End Property
    Public WriteOnly Property Hidden() As Boolean
        Set(ByVal Value As Boolean)
            If Value = True Then
                mRowHidden = CByte(32)
            Else
                mRowHidden = 0
            End If
        End Set
    End Property
	Public Property HeightInPoints() As Short
		Get
			' Masks off bit 15 before dividing by 20, so a fresh row reads 0 and a stored 400
			' reads 20.
			HeightInPoints = CShort((field_4_height And &H7FFFs) / 20)
		End Get
		Set(ByVal Value As Short)
			' Converted at 20 twips per point: a value of 20 stores 400.
			' Results above 32767 overflow. Also sets the &H40 bit in mRowFontNoMatch.
			field_4_height = CShort(Value * 20)
			mRowFontNoMatch = &H40s
		End Set
	End Property

    Public WriteOnly Property ExtendedFormatIndex() As Short
        Set(ByVal Value As Short)
            mXFIndex = Value
            If Value > 0 Then
                ' Any positive index sets the &H80 bit, while zero or a negative index clears it;
                ' the index itself is stored either way.
                mRowExplicitFormat = &H80s
            Else
                mRowExplicitFormat = 0
            End If
        End Set
	End Property
	Public WriteOnly Property AdditionalSpaceAbove() As Boolean
		Set(ByVal Value As Boolean)
			If Value = True Then
				mSpaceAbove = &H1000s
			Else
				mSpaceAbove = 0
			End If
		End Set
	End Property
	Public WriteOnly Property AdditionalSpaceBelow() As Boolean
		Set(ByVal Value As Boolean)
			If Value = True Then
				mSpaceBelow = &H2000s
			Else
				mSpaceBelow = 0
			End If
		End Set
	End Property
End Class
