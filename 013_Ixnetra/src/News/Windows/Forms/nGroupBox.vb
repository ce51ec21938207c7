' A panel that paints its caption at the top left, plus a dotted line running from the caption's
' end to the right edge. Its mnemonic sends focus onward in tab order.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class nGroupBox
    Inherits System.Windows.Forms.Panel

    <System.ComponentModel.BrowsableAttribute(True)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The default line color comes from Paleta.GrisLinea; setting LineColor repaints.
    ''' </summary>
    Private _lineColor As Color = Paleta.GrisLinea
    '<!-- Insert Properties -->
    <System.ComponentModel.BrowsableAttribute(True)> _
    Public Property LineColor() As Color
        Get
            Return _lineColor
        End Get
        Set(ByVal Value As Color)
            _lineColor = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If Not Visible OrElse Not Enabled Then Return False

        Dim result As Boolean = IsMnemonic(charCode, Me.Text)

        If result Then
            ' Focuses the control that GetNextControl(Me, True) returns. The mnemonic is reported
            ' as unhandled when there is no such control or it cannot take focus.
            Dim c As Control = GetNextControl(Me, True)
            If c IsNot Nothing AndAlso c.CanFocus Then
                c.Focus()
            Else
                result = False
            End If
        End If

        Return result
    End Function


    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics
        ' The caption is drawn at (0,0) with & underlining and no wrapping. It is then measured
        ' with the same format, so the line starts where the text ends.
        Dim format As StringFormat = StringFormat.GenericDefault
        format.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Near
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
        Using textBrush As New SolidBrush(Me.ForeColor)
            g.DrawString(Me.Text, Me.Font, textBrush, New Point(0, 0), format)
        End Using

        Dim textSize As SizeF = g.MeasureString(Me.Text, Me.Font, New Point(0, 0), format)
        Dim linePen As New Pen(Me.LineColor)
        ' The custom {1, 2} pattern gives 1-pixel dashes with 2-pixel gaps at this pen's width of
        ' 1.
        linePen.DashStyle = DashStyle.Custom

        With linePen
            .DashPattern = New Single() {1, 2}
        End With

        ' The line starts 3 pixels inside the measured text width and sits at 80% of the text
        ' height. A height of 15 gives y = 12.
        g.DrawLine(linePen, textSize.Width - 3, CInt(Math.Truncate(CDbl(textSize.Height) * 0.8)), Me.ClientRectangle.Width, CInt(Math.Truncate(CDbl(textSize.Height) * 0.8)))
        linePen.Dispose()
    End Sub
End Class
End Namespace
