Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

''' <summary>
''' Cell format record. Each setter keeps its part already shifted in a private field and rebuilds
''' the packed field from all parts, so most setters can be called in any order.
''' </summary>
<System.Runtime.InteropServices.ProgId("ExtendedFormat_NET.ExtendedFormat")> Public Class ExtendedFormat
    ''' <summary>
    ''' Record type code returned by SID; Serialize writes the literal &amp;HE0S rather than this
    ''' constant, so the two must be changed together.
    ''' </summary>
    Private Const ID As Short = &HE0S

    ''' <summary>
    ''' The fields numbered 1 to 9 are the payload values that Serialize copies byte for byte; the
    ''' setters below only ever write to these and to the shifted parts that feed them.
    ''' </summary>
    Private field_1_font_index As Short
    Private field_2_format_index As Short
    ''' <summary>
    ''' Holds the lock bit (bit 0), the formula-hidden bit (bit 1), the style bit (bit 2) and, after
    ''' StyleType 1, bits 4 to 15. Each setter changes only its own bits.
    ''' </summary>
    Private field_3_cell_options As Short
    ''' <summary>
    ''' Rebuilt from mHAlign, mWrapText and mVAlign on every alignment or wrap change. A direct
    ''' write here would be lost at the next such call.
    ''' </summary>
    Private field_4_alignment_options As Byte
    ''' <summary>
    ''' Written whole by TextRotationAngle, or set to &amp;HFF by StackText; whichever of the two
    ''' runs last decides the byte.
    ''' </summary>
    Private field_4a_rotation_options As Byte
    Private field_5_indentation_options As Byte
    ''' <summary>
    ''' OR-ed with &amp;H20 by every line style and diagonal setter; only UsedAttribute replaces it.
    ''' </summary>
    Private field_6_used_Attribute As Byte
    ''' <summary>
    ''' Rebuilt from the eight word-1 parts below by each word-1 setter. It is an Integer, so bit 31
    ''' (mDiagTRBL) makes it negative.
    ''' </summary>
    Private field_7_border_options1 As Integer
    Private field_8_border_options2 As Integer
    ''' <summary>
    ''' Rebuilt from mPatternFore and mPatternBack by both pattern colour setters.
    ''' </summary>
    Private field_9_fill_pallete_options As Short

    ''' <summary>
    ''' mHAlign is kept unshifted, mWrapText as &amp;H8 or 0, and mVAlign already multiplied by
    ''' &amp;H10, so a rebuild only ORs them together.
    ''' </summary>
    Private mHAlign As Byte
    Private mWrapText As Byte
    Private mVAlign As Byte

    ''' <summary>
    ''' Each part is stored already shifted to its place in its border word, so a rebuild is a plain
    ''' OR and a part left at 0 adds nothing.
    ''' </summary>
    Private mLeftLineStyle As Integer
    Private mRightLineStyle As Integer
    Private mTopLineStyle As Integer
    Private mBottomLineStyle As Integer
    ''' <summary>
    ''' The colour parts from here down are each pre-multiplied by their own setter: left by
    ''' &amp;H10000, right by &amp;H800000, top by 1, bottom by &amp;H80, diagonal by &amp;H4000.
    ''' </summary>
    Private mLeftColourIndex As Integer
    Private mRightColourIndex As Integer
    Private mDiagTLBR As Integer
    Private mDiagTRBL As Integer
    Private mTopColourIndex As Integer
    Private mBottomColourIndex As Integer
    Private mDiagColourIndex As Integer
    Private mDiagLineStyle As Integer
    Private mFillPattern As Integer

    ''' <summary>
    ''' Foreground is kept at bit 0; background is kept already multiplied by 128.
    ''' </summary>
    Private mPatternFore As Short
    Private mPatternBack As Short

    Public Function Serialize() As Byte()
        ' 24 bytes: a 4-byte header and a 20-byte payload; the indentation byte at offset 12 has
        ' no setter and is always 0.
        Dim Data(23) As Byte

        ' Bytes 0-1 take the record ID. The payload offsets 4 to 23 that follow add up to exactly
        ' the 20 bytes declared in the length field.
        VarPtr.CopyMemoryArr(Data, 0, &HE0S, 2) 'ID

        ' The length is written by hand, low byte first, with the high byte 0. Its value 20
        ' matches the 24-byte buffer less the 4-byte header.
        Data(2) = &H14 'Size - NOT including first 4 bytes
        Data(3) = &H0

        ' Each copy length matches the width of its field (2 for Short, 1 for Byte, 4 for
        ' Integer), so the fields sit back to back with no gaps.
        VarPtr.CopyMemoryArr(Data, 4, field_1_font_index, 2)
        VarPtr.CopyMemoryArr(Data, 6, field_2_format_index, 2)
        VarPtr.CopyMemoryArr(Data, 8, field_3_cell_options, 2)
        VarPtr.CopyMemoryArr(Data, 10, field_4_alignment_options, 1)
        VarPtr.CopyMemoryArr(Data, 11, field_4a_rotation_options, 1)
        VarPtr.CopyMemoryArr(Data, 12, field_5_indentation_options, 1)
        VarPtr.CopyMemoryArr(Data, 13, field_6_used_Attribute, 1)
        VarPtr.CopyMemoryArr(Data, 14, field_7_border_options1, 4)
        VarPtr.CopyMemoryArr(Data, 18, field_8_border_options2, 4)
        VarPtr.CopyMemoryArr(Data, 22, field_9_fill_pallete_options, 2)


        ' A new array is built on each call from the current field values; setters called
        ' afterwards do not change bytes that were already returned.
        Serialize = Data
    End Function

    ReadOnly Property SID() As Short
        Get
            ' Stays equal to the ID constant.
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            ' Counts the header as well as the payload, so it is 4 more than the 20 written at
            ' bytes 2-3.
            RecordSize = 24
        End Get
    End Property


    WriteOnly Property FontIndex() As Short
        Set(ByVal Value As Short)
            ' Stored as given and written to bytes 4-5; no range is applied.
            field_1_font_index = Value
        End Set
    End Property

    WriteOnly Property FormatIndex() As Short
        Set(ByVal Value As Short)
            ' Stored as given and written to bytes 6-7.
            field_2_format_index = Value
        End Set
    End Property

    WriteOnly Property CellIsLocked() As Boolean
        Set(ByVal Value As Boolean)
            ' Bit 0 of the cell options word; the other bits are kept.
            If Value Then field_3_cell_options = field_3_cell_options Or &H1 Else field_3_cell_options = field_3_cell_options And Not &H1
        End Set
    End Property

    WriteOnly Property FormulaHidden() As Boolean
        Set(ByVal Value As Boolean)
            ' Bit 1 of the cell options word; the other bits are kept.
            If Value Then field_3_cell_options = field_3_cell_options Or &H2 Else field_3_cell_options = field_3_cell_options And Not &H2
        End Set
    End Property

    ''' <summary>
    ''' Style 1 sets bit 2 and fills bits 4 to 15 with ones; any other value clears only bit 2, so
    ''' those upper bits stay set if they were.
    ''' </summary>
    WriteOnly Property StyleType() As Byte
        Set(ByVal Value As Byte)
            If Value = 1 Then
                ' Both ORs run in the same branch, so the set bits 4 to 15 are never cleared again
                ' by this setter.
                field_3_cell_options = field_3_cell_options Or &H4
                field_3_cell_options = field_3_cell_options Or &HFFF0S
            Else
                field_3_cell_options = field_3_cell_options And Not &H4
            End If
        End Set
    End Property


    WriteOnly Property HorizontalAlignment() As Byte
        Set(ByVal Value As Byte)
            ' Needs no shift because horizontal alignment occupies the low bits.
            mHAlign = Value

            ' Alignment byte: horizontal in bits 0-2, wrap in bit 3, vertical in bits 4-6. A
            ' horizontal value of 8 or more runs into the wrap bit.
            field_4_alignment_options = 0
            ' Rebuilding from zero uses the current values of all three parts. For example,
            ' horizontal 2, wrap on and vertical 1 give 2 Or &H8 Or &H10 = &H1A, whichever order
            ' the setters ran in.
            field_4_alignment_options = field_4_alignment_options Or mHAlign
            field_4_alignment_options = field_4_alignment_options Or mWrapText
            field_4_alignment_options = field_4_alignment_options Or mVAlign
        End Set
    End Property


    WriteOnly Property WrapText() As Boolean
        Set(ByVal Value As Boolean)
            ' Kept as the finished bit value, so the rebuild ORs it in without shifting.
            If Value Then mWrapText = &H8 Else mWrapText = &H0

            field_4_alignment_options = 0
            field_4_alignment_options = field_4_alignment_options Or mHAlign
            field_4_alignment_options = field_4_alignment_options Or mWrapText
            field_4_alignment_options = field_4_alignment_options Or mVAlign
        End Set
    End Property

    WriteOnly Property VerticalAlignment() As Byte
        Set(ByVal Value As Byte)
            mVAlign = Value
            ' The product is converted back to a Byte, so the vertical value must be 0 to 15; e.g.
            ' 2 gives &H20.
            mVAlign = CType(mVAlign * &H10, Byte)

            field_4_alignment_options = 0
            field_4_alignment_options = field_4_alignment_options Or mHAlign
            field_4_alignment_options = field_4_alignment_options Or mWrapText
            field_4_alignment_options = field_4_alignment_options Or mVAlign
        End Set
    End Property


    WriteOnly Property TextRotationAngle() As Byte
        Set(ByVal Value As Byte)
            ' Replaces the whole byte, including an &HFF left there by StackText.
            field_4a_rotation_options = Value
        End Set
    End Property

    ''' <summary>
    ''' Only True has an effect; False leaves the rotation byte as it was, and a later
    ''' TextRotationAngle overwrites the &amp;HFF.
    ''' </summary>
    WriteOnly Property StackText() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then field_4a_rotation_options = &HFF
        End Set
    End Property


    ''' <summary>
    ''' Replaces the whole byte, including the &amp;H20 bit set by the line style setters, so it
    ''' must be called before them.
    ''' </summary>
    WriteOnly Property UsedAttribute() As Byte
        Set(ByVal Value As Byte)
            field_6_used_Attribute = Value
        End Set
    End Property


    WriteOnly Property LeftLineStyle() As Byte
        Set(ByVal Value As Byte)
            ' Stored unshifted in bits 0-3; a style above 15 spills into the right-style group.
            mLeftLineStyle = Value
            ' Every line style setter sets &H20; colour setters do not, and only UsedAttribute
            ' clears it.
            field_6_used_Attribute = field_6_used_Attribute Or &H20
            ' Border word 1: left, right, top and bottom styles in 4-bit groups from bit 0, left
            ' colour from bit 16, right colour from bit 23, diagonals in bits 30 and 31.
            field_7_border_options1 = 0
            ' OR order does not matter, but the reset to 0 on the line above does: without it, a
            ' part changed to a smaller value would leave its old bits set.
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            ' Worked value: left style 1, top style 2 and left colour 8 give 1 Or &H200 Or &H80000
            ' = &H80201.
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL


        End Set
    End Property

    WriteOnly Property LeftLineColour() As Byte
        Set(ByVal Value As Byte)
            ' Colour indices take 7 bits; a value above 127 spills into the next field, e.g. left
            ' colour 128 sets bit 23, the right colour's lowest bit.
            mLeftColourIndex = Value * &H10000

            ' Colour setters rebuild the same word as the style setters but leave the
            ' used-attribute byte alone.
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property

    WriteOnly Property RightLineStyle() As Byte
        Set(ByVal Value As Byte)
            ' A style above 15 spills into the next 4-bit group; e.g. 2 gives &H20.
            mRightLineStyle = Value * &H10

            ' Sets the same &H20 bit as LeftLineStyle, so any one line style setter is enough to
            ' set it.
            field_6_used_Attribute = field_6_used_Attribute Or &H20

            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property

    WriteOnly Property RightLineColour() As Byte
        Set(ByVal Value As Byte)
            ' The right colour occupies bits 23-29. A value above 127 reaches bit 30, the top-left
            ' diagonal bit; for example, 128 gives &H40000000.
            mRightColourIndex = Value * &H800000



            ' The rebuild uses the stored values of every other word-1 part, so setting the right
            ' colour alone leaves the other parts as they were.
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property


    WriteOnly Property TopLineStyle() As Byte
        Set(ByVal Value As Byte)
            ' Top style goes in bits 8-11; for example, 3 gives &H300. A value above 15 spills
            ' into the bottom-style group.
            mTopLineStyle = Value * &H100

            field_6_used_Attribute = field_6_used_Attribute Or &H20

            ' The same eight-part rebuild as the other word-1 setters.
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL

        End Set
    End Property

    WriteOnly Property TopLineColour() As Byte
        Set(ByVal Value As Byte)
            ' The top colour sits in the low bits of word 2. A value above 127 sets bit 7, the
            ' bottom colour's lowest bit. This setter does not set the &H20 used-attribute bit.
            mTopColourIndex = Value * 1
            'SBorder Options2

            field_8_border_options2 = 0
            ' Border word 2: top colour in bits 0-6, bottom colour from bit 7, diagonal colour
            ' from bit 14, diagonal style from bit 21, fill pattern from bit 26.
            field_8_border_options2 = field_8_border_options2 Or mTopColourIndex
            ' All five word-2 setters OR the same five parts, so they may be called in any order.
            field_8_border_options2 = field_8_border_options2 Or mBottomColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagLineStyle
            field_8_border_options2 = field_8_border_options2 Or mFillPattern

        End Set
    End Property

    WriteOnly Property BottomLineStyle() As Byte
        Set(ByVal Value As Byte)
            ' Bottom style goes in bits 12-15. A value above 15 spills into bit 16, the lowest bit
            ' of the left colour.
            mBottomLineStyle = Value * &H1000

            field_6_used_Attribute = field_6_used_Attribute Or &H20
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property

    WriteOnly Property BottomLineColour() As Byte
        Set(ByVal Value As Byte)
            ' E.g. bottom colour 8 gives &H400.
            mBottomColourIndex = Value * &H80
            ' Starting from 0 removes the previous bottom colour before the new one is ORed in.
            field_8_border_options2 = 0
            field_8_border_options2 = field_8_border_options2 Or mTopColourIndex
            field_8_border_options2 = field_8_border_options2 Or mBottomColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagLineStyle
            field_8_border_options2 = field_8_border_options2 Or mFillPattern
        End Set
    End Property

    WriteOnly Property DiagLineTopLeftToBottonRight() As Byte
        Set(ByVal Value As Byte)
            ' Only 0 or 1 fit; 2 or more overflows the Integer product.
            mDiagTLBR = Value * &H40000000

            ' Diagonal setters mark the used-attribute byte just as the line style setters do.
            field_6_used_Attribute = field_6_used_Attribute Or &H20
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property

    WriteOnly Property DiagLineTopRightToBottonLeft() As Byte
        Set(ByVal Value As Byte)
            ' &H80000000 is a negative Integer in VB, so 1 gives bit 31 alone (the word becomes
            ' negative), 0 clears it, and 2 or more overflows.
            mDiagTRBL = Value * &H80000000

            field_6_used_Attribute = field_6_used_Attribute Or &H20
            field_7_border_options1 = 0
            field_7_border_options1 = field_7_border_options1 Or mLeftLineStyle
            field_7_border_options1 = field_7_border_options1 Or mRightLineStyle
            field_7_border_options1 = field_7_border_options1 Or mTopLineStyle
            field_7_border_options1 = field_7_border_options1 Or mBottomLineStyle
            field_7_border_options1 = field_7_border_options1 Or mLeftColourIndex
            field_7_border_options1 = field_7_border_options1 Or mRightColourIndex
            field_7_border_options1 = field_7_border_options1 Or mDiagTLBR
            field_7_border_options1 = field_7_border_options1 Or mDiagTRBL
        End Set
    End Property


    WriteOnly Property DiagLineStyle() As Byte
        Set(ByVal Value As Byte)
            ' The diagonal style starts at bit 21; for example, 1 gives &H200000. Unlike the
            ' word-2 colour setters, this one also sets the &H20 used-attribute bit.
            mDiagLineStyle = Value * &H200000


            field_6_used_Attribute = field_6_used_Attribute Or &H20
            field_8_border_options2 = 0
            field_8_border_options2 = field_8_border_options2 Or mTopColourIndex
            field_8_border_options2 = field_8_border_options2 Or mBottomColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagLineStyle
            field_8_border_options2 = field_8_border_options2 Or mFillPattern
        End Set
    End Property

    WriteOnly Property DiagLineColour() As Byte
        Set(ByVal Value As Byte)
            ' The diagonal colour starts at bit 14; for example, 10 gives &H28000. A value above
            ' 127 spills into bit 21, the diagonal style.
            mDiagColourIndex = Value * &H4000

            field_8_border_options2 = 0
            field_8_border_options2 = field_8_border_options2 Or mTopColourIndex
            field_8_border_options2 = field_8_border_options2 Or mBottomColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagLineStyle
            field_8_border_options2 = field_8_border_options2 Or mFillPattern
        End Set
    End Property

    ''' <summary>
    ''' The fill pattern starts at bit 26; for example, 1 gives &amp;H4000000. It does not set the
    ''' used-attribute bit.
    ''' </summary>
    WriteOnly Property FillPattern() As Byte
        Set(ByVal Value As Byte)
            ' The Integer product overflows from 32 upward, so the pattern must be 0 to 31.
            mFillPattern = Value * &H4000000

            field_8_border_options2 = 0
            field_8_border_options2 = field_8_border_options2 Or mTopColourIndex
            field_8_border_options2 = field_8_border_options2 Or mBottomColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagColourIndex
            field_8_border_options2 = field_8_border_options2 Or mDiagLineStyle
            field_8_border_options2 = field_8_border_options2 Or mFillPattern
        End Set
    End Property

    WriteOnly Property PatternForeColour() As Byte
        Set(ByVal Value As Byte)
            ' The factor of 1 keeps the foreground at bit 0. A value above 127 overlaps bit 7,
            ' where the background starts.
            mPatternFore = Value
            mPatternFore = mPatternFore * 1
            ' Rebuilt from both parts, so setting one colour keeps the other.
            field_9_fill_pallete_options = 0
            field_9_fill_pallete_options = field_9_fill_pallete_options Or mPatternFore

            field_9_fill_pallete_options = field_9_fill_pallete_options Or mPatternBack
        End Set
    End Property

    WriteOnly Property PatternBackColour() As Byte
        Set(ByVal Value As Byte)
            mPatternBack = Value

            ' Foreground in bits 0-6, background from bit 7; e.g. background 65 gives 8320
            ' (&H2080).
            mPatternBack = mPatternBack * 128


            ' The largest background, 255, gives 32640, which still fits the Short field. The same
            ' two-part rebuild is done as in PatternForeColour.
            field_9_fill_pallete_options = 0
            field_9_fill_pallete_options = field_9_fill_pallete_options Or mPatternFore

            field_9_fill_pallete_options = field_9_fill_pallete_options Or mPatternBack
        End Set
    End Property

End Class
