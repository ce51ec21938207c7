''' <summary>
''' Holds a cell's formatting and keeps an extended-format record in step with it. The formatting
''' covers font and format objects and their indexes, protection, alignment, borders and fill. Each
''' setter stores its value, copies it into the record and marks the style updated, and WriteRecord
''' serializes that record. Match compares two styles field by field so equal styles can be found.
''' Clone builds a copy through the same setters. StyleUpdated also turns True once the font or
''' format reports its own update. When a border style setter turns on a visible line that has no
''' colour, it supplies a default colour.
''' </summary>
Public Class ExcelCellStyle
    Private m_font As ExcelFont
    Private m_format As ExcelFormat

    ''' <summary>
    ''' Only setter calls reach this record. A field changed directly, as in Init, is not serialized
    ''' until its setter runs again.
    ''' </summary>
    Private m_xf As Excel8Records.ExtendedFormat
    ''' <summary>
    ''' These indexes are set by callers and are not worked out here from m_font or m_format; both
    ''' start at 0.
    ''' </summary>
    Private m_fontIndex As Short
    Private m_formatIndex As Short
    ' Member variables
    Private m_cellLocked As Boolean                             ' protection for cell
    Private m_formulaHidden As Boolean                          ' Formula hidden?
    Private m_styleType As Excel8.Enums.enumType                               ' Style or Cell
    ' Alignment
    Private m_horizAlign As Excel8.Enums.enum_H_Alignment                         ' Horizontal alignment
    Private m_wrapText As Boolean                               ' Text wrapping?
    Private m_vertAlign As Excel8.Enums.enum_V_Alignment                          ' Vertical alignment
    Private m_RotateAngle As Byte                               ' Rotation angle
    Private m_stackText As Boolean                              ' Text stacking?
    ' Borders
    Private m_L_LineStyle As Excel8.Enums.enumLineStyle                           ' Left line style
    Private m_R_LineStyle As Excel8.Enums.enumLineStyle                           ' Right line style
    Private m_T_LineStyle As Excel8.Enums.enumLineStyle                           ' Top line style
    Private m_B_LineStyle As Excel8.Enums.enumLineStyle                           ' Bottom line style
    ''' <summary>
    ''' Written only by BorderLineStyle, which also sets all four sides. Setting the four sides one
    ''' by one leaves this at its default, and Match compares it as well.
    ''' </summary>
    Private m_Bdr_LineStyle As Excel8.Enums.enumLineStyle
    Private m_D_LineStyle As Excel8.Enums.enumLineStyle                           ' Diagonal line style
    Private m_D_TLBR As Boolean                                 ' Diagonal line from top left
    ' to bottom right
    Private m_D_TRBL As Boolean                                 ' Diagonal line from top right
    ' to bottom left
    Private m_L_Colour As Excel8.Enums.enumColours                                ' Left line colour
    Private m_R_Colour As Excel8.Enums.enumColours                                ' Right line colour
    Private m_T_Colour As Excel8.Enums.enumColours                                ' Top line colour
    Private m_B_Colour As Excel8.Enums.enumColours                                ' Bottom line colour
    Private m_D_Colour As Excel8.Enums.enumColours                                ' Diagonal line colour
    ''' <summary>
    ''' Written only by BorderColour, which also sets all four side colours, and Match compares it
    ''' separately.
    ''' </summary>
    Private m_Bdr_Colour As Excel8.Enums.enumColours
    ' Background
    Private m_fillPattern As Excel8.Enums.enumFill                                ' Fill pattern
    Private m_fillForeColour As Excel8.Enums.enumColours                          ' Fill foreground colour
    Private m_fillBackColour As Excel8.Enums.enumColours                          ' Fill background colour
    ''' <summary>
    ''' Set True by every setter. Nothing in this class sets it back to False.
    ''' </summary>
    Private m_styleUpdated As Boolean
    ''' <summary>
    ''' Kept so Clone can pass it on. Match does not compare it.
    ''' </summary>
    Private m_usedAttribute As Excel8.Enums.enumUsedAttrib

    Private Sub Class_Initialize_Renamed()
        Me.m_font = New ExcelFont
        Me.m_format = New ExcelFormat
        Me.m_xf = New Excel8Records.ExtendedFormat
        ' These fields are assigned directly rather than through their setters, so a new style
        ' starts with the updated flag False. The block below copies the values into the record by
        ' hand.
        Me.m_cellLocked = True
        Me.m_vertAlign = Excel8.Enums.enum_V_Alignment.xfvaBottom
        Me.m_fillForeColour = Excel8.Enums.enumColours.cSystemBorder
        Me.m_fillBackColour = Excel8.Enums.enumColours.cSystemBackground
        With Me.m_xf
            .CellIsLocked = Me.m_cellLocked
            .VerticalAlignment = Me.m_vertAlign
            .PatternForeColour = Me.m_fillForeColour
            .PatternBackColour = Me.m_fillBackColour
        End With
        Me.m_formatIndex = 0
        Me.m_fontIndex = 0

    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Me.m_xf = Nothing
        Me.m_font = Nothing
        Me.m_format = Nothing
    End Sub
    ''' <summary>
    ''' Resets only the fields, without the record or the updated flag. For example, after
    ''' VerticalAlignment is set to another value, Init puts the field back to bottom while the
    ''' record still holds the earlier alignment.
    ''' </summary>
    Friend Sub Init()
        Me.m_vertAlign = Excel8.Enums.enum_V_Alignment.xfvaBottom
        Me.m_fillForeColour = Excel8.Enums.enumColours.cSystemBorder
        Me.m_fillBackColour = Excel8.Enums.enumColours.cSystemBackground
        Me.m_cellLocked = True
        Me.m_styleType = Excel8.Enums.enumType.xftCell
    End Sub
    ''' <summary>
    ''' Leaves at the first differing field with the Boolean default False and returns True only
    ''' when every field checked is equal. The font and format objects are not compared, only their
    ''' indexes.
    ''' </summary>
    Friend Function Match(ByRef RHS As ExcelCellStyle) As Boolean
        If Me.m_fontIndex <> RHS.FontIndex Then Exit Function
        If Me.m_formatIndex <> RHS.FormatIndex Then Exit Function

        If Me.m_cellLocked <> RHS.CellIsLocked Then Exit Function
        If Me.m_formulaHidden <> RHS.FormulaHidden Then Exit Function
        If Me.m_styleType <> RHS.StyleType Then Exit Function

        If Me.m_horizAlign <> RHS.HorizontalAlignment Then Exit Function
        If Me.m_wrapText <> RHS.WrapText Then Exit Function
        If Me.m_vertAlign <> RHS.VerticalAlignment Then Exit Function
        If Me.m_RotateAngle <> RHS.TextRotationAngle Then Exit Function
        If Me.m_stackText <> RHS.StackText Then Exit Function

        If Me.m_L_LineStyle <> RHS.LeftLineStyle Then Exit Function
        If Me.m_T_LineStyle <> RHS.TopLineStyle Then Exit Function
        If Me.m_R_LineStyle <> RHS.RightLineStyle Then Exit Function
        If Me.m_B_LineStyle <> RHS.BottomLineStyle Then Exit Function

        If Me.m_L_Colour <> RHS.LeftLineColour Then Exit Function
        If Me.m_T_Colour <> RHS.TopLineColour Then Exit Function
        If Me.m_R_Colour <> RHS.RightLineColour Then Exit Function
        If Me.m_B_Colour <> RHS.BottomLineColour Then Exit Function
        If Me.m_Bdr_Colour <> RHS.BorderColour Then Exit Function
        If Me.m_Bdr_LineStyle <> RHS.BorderLineStyle Then Exit Function

        If Me.m_fillPattern <> RHS.Pattern Then Exit Function
        If Me.m_fillForeColour <> RHS.PatternForeColour Then Exit Function
        If Me.m_fillBackColour <> RHS.PatternBackColour Then Exit Function

        If Me.m_D_Colour <> RHS.DiagLineColour Then Exit Function
        If Me.m_D_LineStyle <> RHS.DiagLineStyle Then Exit Function
        If Me.m_D_TLBR <> RHS.DiagLineTopLeftToBottomRight Then Exit Function
        If Me.m_D_TRBL <> RHS.DiagLineTopRightToBottomLeft Then Exit Function
        Match = True
    End Function
    ''' <summary>
    ''' Reading this has a side effect: once the font or format reports an update, the flag stays
    ''' True even if that object is later replaced.
    ''' </summary>
    Friend ReadOnly Property StyleUpdated() As Boolean
        Get
            If Me.m_font.FontUpdated Then Me.m_styleUpdated = True
            If Me.m_format.FormatUpdated Then Me.m_styleUpdated = True
            StyleUpdated = Me.m_styleUpdated
        End Get
    End Property
    Friend Property FontIndex() As Short
        Get
            Return Me.m_fontIndex
        End Get
        Set(ByVal Value As Short)
            Me.m_fontIndex = Value
            Me.m_xf.FontIndex = Me.m_fontIndex
            Me.m_styleUpdated = True
        End Set
    End Property


    Friend Property FormatIndex() As Short
        Get
            Return Me.m_formatIndex
        End Get
        Set(ByVal Value As Short)
            Me.m_formatIndex = Value
            Me.m_xf.FormatIndex = Me.m_formatIndex
            Me.m_styleUpdated = True
        End Set
    End Property
    ''' <summary>
    ''' The Byte is stored in the enum field and the record unchanged, with no range check.
    ''' </summary>
    Friend WriteOnly Property UseParentStyleOptions() As Byte
        Set(ByVal value As Byte)
            Me.m_usedAttribute = value
            Me.m_xf.UsedAttribute = value
            Me.m_styleUpdated = True
        End Set
    End Property
    ''' <summary>
    ''' Replacing the font changes neither FontIndex nor the updated flag. Only the new object's own
    ''' FontUpdated is seen later.
    ''' </summary>
    Public Property Font() As ExcelFont
        Get
            Return Me.m_font
        End Get
        Set(ByVal Value As ExcelFont)
            Me.m_font = Value
        End Set
    End Property
    ''' <summary>
    ''' Like Font, this does not touch FormatIndex or the updated flag.
    ''' </summary>
    Public Property Format_Renamed() As ExcelFormat
        Get
            Return Me.m_format
        End Get
        Set(ByVal Value As ExcelFormat)
            Me.m_format = Value
        End Set
    End Property
    Public Property CellIsLocked() As Boolean
        Get
            Return Me.m_cellLocked
        End Get
        Set(ByVal Value As Boolean)
            Me.m_cellLocked = Value
            Me.m_xf.CellIsLocked = Me.m_cellLocked
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property FormulaHidden() As Boolean
        Get
            Return Me.m_formulaHidden
        End Get
        Set(ByVal Value As Boolean)
            Me.m_formulaHidden = Value
            Me.m_xf.FormulaHidden = Me.m_formulaHidden
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property StyleType() As Excel8.Enums.enumType
        Get
            Return Me.m_styleType
        End Get
        Set(ByVal Value As Excel8.Enums.enumType)
            Me.m_styleType = Value
            Me.m_xf.StyleType = Me.m_styleType
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property HorizontalAlignment() As Excel8.Enums.enum_H_Alignment
        Get
            Return Me.m_horizAlign
        End Get
        Set(ByVal Value As Excel8.Enums.enum_H_Alignment)
            Me.m_horizAlign = Value
            Me.m_xf.HorizontalAlignment = Me.m_horizAlign
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property WrapText() As Boolean
        Get
            Return Me.m_wrapText
        End Get
        Set(ByVal Value As Boolean)
            Me.m_wrapText = Value
            ' Boolean True converts to -1, so comparing with 0 gives the same Boolean that was
            ' set.
            Me.m_xf.WrapText = (Me.m_wrapText <> 0)
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property VerticalAlignment() As Excel8.Enums.enum_V_Alignment
        Get
            Return Me.m_vertAlign
        End Get
        Set(ByVal Value As Excel8.Enums.enum_V_Alignment)
            Me.m_vertAlign = Value
            Me.m_xf.VerticalAlignment = Me.m_vertAlign
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property TextRotationAngle() As Byte
        Get
            Return Me.m_RotateAngle
        End Get
        Set(ByVal Value As Byte)
            ' Angles above 180 are ignored without error. For example, 200 keeps the previous
            ' angle and the updated flag is not set.
            If Value > 180 Then Exit Property
            Me.m_RotateAngle = Value
            Me.m_xf.TextRotationAngle = Me.m_RotateAngle
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property StackText() As Boolean
        Get
            Return Me.m_stackText
        End Get
        Set(ByVal Value As Boolean)
            Me.m_stackText = Value
            Me.m_xf.StackText = Me.m_stackText
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property LeftLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_L_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)
            Me.m_L_LineStyle = Value
            Me.m_xf.LeftLineStyle = Me.m_L_LineStyle
            Me.m_styleUpdated = True
            ' When a visible line is set and no colour has been chosen (0), the colour
            ' defaults to cSystemBorder. An explicit non-zero colour is kept.
            If Me.m_L_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.m_L_Colour = 0 Then Me.LeftLineColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property LeftLineColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_L_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_L_Colour = Value
            Me.m_xf.LeftLineColour = Me.m_L_Colour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property RightLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_R_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)
            Me.m_R_LineStyle = Value
            Me.m_xf.RightLineStyle = Me.m_R_LineStyle
            Me.m_styleUpdated = True
            ' The default colour goes through RightLineColour, so it reaches the record as well as
            ' the field.
            If Me.m_R_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.m_R_Colour = 0 Then Me.RightLineColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property RightLineColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_R_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_R_Colour = Value
            Me.m_xf.RightLineColour = Me.m_R_Colour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property TopLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_T_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)
            Me.m_T_LineStyle = Value
            Me.m_xf.TopLineStyle = Me.m_T_LineStyle
            Me.m_styleUpdated = True
            ' The same rule applies to the top side: only a colour of 0 is replaced.
            If Me.m_T_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.m_T_Colour = 0 Then Me.TopLineColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property TopLineColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_T_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_T_Colour = Value
            Me.m_xf.TopLineColour = Me.m_T_Colour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property BottomLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_B_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)
            Me.m_B_LineStyle = Value
            Me.m_xf.BottomLineStyle = Me.m_B_LineStyle
            Me.m_styleUpdated = True
            ' The same rule applies to the bottom side: only a colour of 0 is replaced.
            If Me.m_B_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.m_B_Colour = 0 Then Me.BottomLineColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property BottomLineColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_B_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_B_Colour = Value
            Me.m_xf.BottomLineColour = Me.m_B_Colour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property Pattern() As Excel8.Enums.enumFill
        Get
            Return Me.m_fillPattern
        End Get
        Set(ByVal Value As Excel8.Enums.enumFill)
            Me.m_fillPattern = Value
            Me.m_xf.FillPattern = Me.m_fillPattern
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property PatternForeColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_fillForeColour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_fillForeColour = Value
            Me.m_xf.PatternForeColour = Me.m_fillForeColour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property PatternBackColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_fillBackColour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_fillBackColour = Value
            Me.m_xf.PatternBackColour = Me.m_fillBackColour
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property DiagLineTopLeftToBottomRight() As Boolean
        Get
            Return Me.m_D_TLBR
        End Get
        Set(ByVal Value As Boolean)
            Me.m_D_TLBR = Value
            ' The record takes a Byte here: 1 for True and 0 for False.
            Me.m_xf.DiagLineTopLeftToBottonRight = CByte(IIf(Value = True, 1, 0))
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property DiagLineTopRightToBottomLeft() As Boolean
        Get
            Return Me.m_D_TRBL
        End Get
        Set(ByVal Value As Boolean)
            Me.m_D_TRBL = Value
            ' Encoded like the other diagonal flag.
            Me.m_xf.DiagLineTopRightToBottonLeft = CByte(IIf(Value = True, 1, 0))
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property DiagLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_D_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)
            Me.m_D_LineStyle = Value
            Me.m_xf.DiagLineStyle = Value
            Me.m_styleUpdated = True
            ' The default goes through DiagLineColour, so the record gets it too.
            If Me.m_D_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.m_D_Colour = 0 Then Me.DiagLineColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property DiagLineColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_D_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            Me.m_D_Colour = Value
            Me.m_xf.DiagLineColour = Value
            Me.m_styleUpdated = True
        End Set
    End Property
    Public Property BorderLineStyle() As Excel8.Enums.enumLineStyle
        Get
            Return Me.m_Bdr_LineStyle
        End Get
        Set(ByVal Value As Excel8.Enums.enumLineStyle)

            ' Sets all four sides at once. A per-side setter called afterwards changes just that
            ' side.
            Me.m_Bdr_LineStyle = Value
            Me.m_T_LineStyle = Value
            Me.m_L_LineStyle = Value
            Me.m_B_LineStyle = Value
            Me.m_R_LineStyle = Value

            Me.m_xf.TopLineStyle = Value
            Me.m_xf.LeftLineStyle = Value
            Me.m_xf.BottomLineStyle = Value
            Me.m_xf.RightLineStyle = Value

            Me.m_styleUpdated = True
            ' Unlike the per-side setters, this tests only the shared colour. For example, with
            ' LeftLineColour set to a colour and BorderColour still 0, a visible border style
            ' writes cSystemBorder over all four colours, replacing the left one.
            If Me.m_Bdr_LineStyle <> Enums.enumLineStyle.xfbtNone Then If Me.BorderColour = 0 Then Me.BorderColour = Enums.enumColours.cSystemBorder
        End Set
    End Property
    Public Property BorderColour() As Excel8.Enums.enumColours
        Get
            Return Me.m_Bdr_Colour
        End Get
        Set(ByVal Value As Excel8.Enums.enumColours)
            ' Overwrites every side colour, whatever was set on each side before.
            Me.m_Bdr_Colour = Value
            Me.m_T_Colour = Value
            Me.m_L_Colour = Value
            Me.m_B_Colour = Value
            Me.m_R_Colour = Value

            Me.m_xf.TopLineColour = Value
            Me.m_xf.LeftLineColour = Value
            Me.m_xf.BottomLineColour = Value
            Me.m_xf.RightLineColour = Value
            Me.m_styleUpdated = True
        End Set
    End Property

    Friend Function WriteRecord() As Byte()
        WriteRecord = Me.m_xf.Serialize
    End Function
    ''' <summary>
    ''' Uses the public setters, so the copy's record is filled and its updated flag is True. The
    ''' shared border values are assigned first, so the per-side values that follow override them.
    ''' Each side's colour is set before its style, so a side with a visible style but colour 0
    ''' comes out with cSystemBorder.
    ''' </summary>
    Public Function Clone() As Excel8.ExcelCellStyle
        Dim NewStyle As New Excel8.ExcelCellStyle
        With NewStyle
            .FontIndex = Me.m_fontIndex
            .FormatIndex = Me.m_formatIndex

            ' The font and format are cloned rather than shared, while their indexes are copied as
            ' plain numbers.
            .Font = Me.m_font.Clone
            .Format_Renamed = Me.m_format.Clone

            .UseParentStyleOptions = Me.m_usedAttribute
            .BorderColour = Me.m_Bdr_Colour
            .BorderLineStyle = Me.m_Bdr_LineStyle


            .BottomLineColour = Me.m_B_Colour
            .BottomLineStyle = Me.m_B_LineStyle
            .CellIsLocked = Me.m_cellLocked
            .DiagLineColour = Me.m_D_Colour
            .DiagLineStyle = Me.m_D_LineStyle
            .DiagLineTopLeftToBottomRight = Me.m_D_TLBR
            .DiagLineTopRightToBottomLeft = Me.m_D_TRBL
            .FormulaHidden = Me.m_formulaHidden
            .HorizontalAlignment = Me.m_horizAlign
            .LeftLineColour = Me.m_L_Colour
            .LeftLineStyle = Me.m_L_LineStyle
            .Pattern = Me.m_fillPattern
            .PatternBackColour = Me.m_fillBackColour
            .PatternForeColour = Me.m_fillForeColour
            .RightLineColour = Me.m_R_Colour
            .RightLineStyle = Me.m_R_LineStyle
            .StackText = Me.m_stackText
            .StyleType = Me.m_styleType
            .TextRotationAngle = Me.m_RotateAngle
            .TopLineColour = Me.m_T_Colour
            .TopLineStyle = Me.m_T_LineStyle
            .VerticalAlignment = Me.m_vertAlign
            .WrapText = Me.m_wrapText
        End With
        Clone = NewStyle
    End Function

End Class
