Imports UIFormat = Ixnetra.UI.Controls.Format
Imports UINumberFormat = Ixnetra.UI.Controls.NumberFormat

Namespace News.Charting

    ''' <summary>
    ''' A text drawn on a chart. Position is the top left corner of its box. A text that reads as a
    ''' number is shown the way its format shows numbers, unless CancelAdditionalFormatting.
    ''' </summary>
    Public Class Label
        ''' <summary>
        ''' Never Nothing after the constructor, so Text, getWidth, getHeight and draw always work
        ''' on a string.
        ''' </summary>
        Private m_Text As String
        ''' <summary>
        ''' When Nothing, Text returns m_Text unchanged, so no numeric reformatting happens; the
        ''' font and colour then stay at their defaults as well.
        ''' </summary>
        Private m_Format As UIFormat
        Private m_Position As PointF
        ''' <summary>
        ''' Set to Tahoma 8 first and replaced only when the format supplies a font; the Font setter
        ''' replaces it as a whole.
        ''' </summary>
        Private m_Font As Font
        Private m_Color As Color = Color.Black

        ''' <summary>
        ''' Read each time Text is read, so changing it after construction affects the next measure
        ''' or draw.
        ''' </summary>
        Public CancelAdditionalFormatting As Boolean = False
        ''' <summary>
        ''' Both alignment fields are used only by draw; getWidth and getHeight measure the text
        ''' without them.
        ''' </summary>
        Public VerticalAlign As VerticalAlign = VerticalAlign.Top
        Public HorizontalAlign As HorizontalAlign = HorizontalAlign.Left

        ''' <summary>
        ''' With useFormatFont the font (family, size, bold, italic, underline) and colour come
        ''' from format; otherwise the label uses Tahoma 8 in black.
        ''' </summary>
        Public Sub New(ByVal text As String, ByVal format As UIFormat, ByVal useFormatFont As Boolean)
            m_Text = If(text Is Nothing, String.Empty, text)
            m_Format = format
            ' Assigned before the format is examined, so a Nothing format or useFormatFont False
            ' still leaves a usable font.
            m_Font = New Font("Tahoma", 8)
            If useFormatFont AndAlso Not format Is Nothing Then
                ' An unset or empty family falls back to Tahoma, and an unset size or one not
                ' above 0 falls back to 8, matching the defaults above.
                Dim family As String = If(format.FontFamilyIsNull OrElse format.FontFamily = String.Empty, "Tahoma", format.FontFamily)
                Dim size As Single = If(format.FontSizeIsNull OrElse format.FontSize <= 0, 8, CSng(format.FontSize))
                Dim style As FontStyle = FontStyle.Regular
                ' Only TriState.True adds a style; False and Undefined both leave it off.
                If format.Bold = Ixnetra.UI.Controls.TriState.True Then style = style Or FontStyle.Bold
                If format.Italic = Ixnetra.UI.Controls.TriState.True Then style = style Or FontStyle.Italic
                If format.Underlined = Ixnetra.UI.Controls.TriState.True Then style = style Or FontStyle.Underline
                m_Font = New Font(family, size, style)
                ' An unset or empty format colour keeps the black default.
                If Not format.FontColorIsNull AndAlso Not format.FontColor.IsEmpty Then m_Color = format.FontColor
            End If
        End Sub

        Public Property Position() As PointF
            Get
                Return m_Position
            End Get
            Set(ByVal value As PointF)
                m_Position = value
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal value As Font)
                m_Font = value
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
            End Set
        End Property

        Public ReadOnly Property Text() As String
            Get
                ' Numeric text is reformatted on every read. For example, "1234.5" parses to
                ' 1234.5 and is returned as NumberFormat.FormatValue renders it under m_Format.
                ' "abc" fails to parse and comes back as it is.
                If CancelAdditionalFormatting OrElse m_Format Is Nothing Then Return m_Text
                Dim v As Double
                If Double.TryParse(m_Text, v) Then Return UINumberFormat.FormatValue(v, m_Format)
                Return m_Text
            End Get
        End Property

        Public Function getWidth(ByVal g As Graphics) As Integer
            ' Measures the formatted Text on a single line with no width limit, rounded up.
            Return CInt(Math.Ceiling(g.MeasureString(Text, m_Font).Width))
        End Function

        Public Function getHeight(ByVal g As Graphics) As Integer
            Return CInt(Math.Ceiling(g.MeasureString(Text, m_Font).Height))
        End Function

        ''' <summary>
        ''' Draws the text from Position, wrapping before maxRight, aligned in that width by
        ''' HorizontalAlign; height receives the height drawn.
        ''' </summary>
        Public Sub draw(ByVal g As Graphics, ByVal maxRight As Integer, ByRef height As Integer)
            ' The room to the right of the position. For example, Position.X 40 and maxRight 120
            ' give 80.
            Dim width As Single = maxRight - m_Position.X
            ' When the position is at or past maxRight, the unwrapped width is used instead, so
            ' the text is still drawn on one line rather than in a box of no width.
            If width <= 0 Then width = getWidth(g)
            ' Measuring against a width lets the text wrap; the wrapped height is what the caller
            ' gets back through height.
            Dim size As SizeF = g.MeasureString(Text, m_Font, CInt(Math.Ceiling(width)))
            height = CInt(Math.Ceiling(size.Height))
            Using sf As New StringFormat
                sf.Alignment = If(HorizontalAlign = HorizontalAlign.Left, StringAlignment.Near, If(HorizontalAlign = HorizontalAlign.Center, StringAlignment.Center, StringAlignment.Far))
                sf.LineAlignment = If(VerticalAlign = VerticalAlign.Top, StringAlignment.Near, If(VerticalAlign = VerticalAlign.Middle, StringAlignment.Center, StringAlignment.Far))
                Using b As New SolidBrush(m_Color)
                    ' The box is exactly as tall as the measured text, so VerticalAlign positions
                    ' the text only within that height.
                    g.DrawString(Text, m_Font, b, New RectangleF(m_Position.X, m_Position.Y, width, height), sf)
                End Using
            End Using
        End Sub
    End Class

End Namespace
