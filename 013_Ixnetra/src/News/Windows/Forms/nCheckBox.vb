' Draws a check box whose box is a picture and whose check mark is a pair of nested filled frames,
' shown only while the state is Checked. Presses on the control, the picture or either frame,
' space key presses and mnemonics all go through ChangeValue. ChangeValue cycles the state and
' repaints at once on a fresh Graphics. The frame colors come from this control's own active
' border colors, overwritten on each repaint by any IActiveBorderColor ancestor.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Ixnetra.News.UI.Components

Namespace News.Windows.Forms
Public Class nCheckBox
    Inherits System.Windows.Forms.Control
    Implements Ixnetra.News.Windows.Forms.IActiveBorderColor

    '<!-- Events -->
    Public Event Click As EventHandler

    '<!-- Colors -->
    Private _selectedFrame As System.Windows.Forms.Control
    Private _selectedFrameInner As System.Windows.Forms.Control

    '<!-- Control -->
    Private _picture As PictureBox

    ''' <summary>
    ''' Loaded once for the class and shared by every instance's picture.
    ''' </summary>
    Friend Shared CheckBoxImage As Image = ResourceLoader.LoadBitmap("CheckBox")

    '<!-- Properties -->
    Public Property Checked() As Boolean
        Get
            ' Only Checked reads as True. Indeterminate reads as False, so its frame stays hidden.
            Return _checkState = CheckState.Checked
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                CheckState = CheckState.Checked
            Else
                CheckState = CheckState.Unchecked
            End If
        End Set
    End Property

    ''' <summary>
    ''' Toggles through ChangeValue and takes focus when the control can focus and the character
    ''' matches the &amp; mnemonic in Text.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim result As Boolean = If(CanFocus, IsMnemonic(charCode, Text), False)

        If result Then
            ChangeValue()
            Focus()
        End If

        Return result
    End Function

    Public Property TriState() As Boolean
        Get
            Return _triState
        End Get
        Set(ByVal Value As Boolean)
            _triState = Value
        End Set
    End Property

    Public Property CheckState() As CheckState
        Get
            Return _checkState
        End Get
        Set(ByVal Value As CheckState)
            ' Setting repaints immediately and raises Click on every assignment, even when the
            ' value is unchanged. ChangeValue bypasses this setter and raises nothing.
            _checkState = Value
            Using g As Graphics = CreateGraphics()
                Refresh(g)
            End Using
            RaiseEvent Click(Me, New EventArgs())
        End Set
    End Property

    Private _checkState As CheckState = CheckState.Unchecked
    Private _triState As Boolean = False

    '<!-- Cosntructor -->
    Public Sub New()
        _picture = New PictureBox()
        _picture.SizeMode = PictureBoxSizeMode.AutoSize
        _picture.Image = CheckBoxImage

        ' The outer frame is a child of the picture, inset 3 pixels, and the inner frame is inset
        ' 1 more. For a 13x13 image that gives 8x8 at (3,3) and 6x6 at (1,1), with the lighter
        ' color inside.
        _selectedFrame = New System.Windows.Forms.Control(_picture, "", 3, 3, _picture.Width - 5, _picture.Height - 5)
        _selectedFrameInner = New System.Windows.Forms.Control(_selectedFrame, "", 1, 1, _selectedFrame.Width - 2, _selectedFrame.Height - 2)

        _selectedFrame.TabStop = False
        _selectedFrameInner.TabStop = False
        ' Hidden until Refresh finds the state Checked.
        _selectedFrame.Visible = False

        '<!-- In My Control & Label it Sets Center of Image -->
        Dim g As Graphics = CreateGraphics()
        ' Measured with the font in effect at construction, so later font changes do not move the
        ' box.
        Dim textSize As SizeF = g.MeasureString("A", Font)
        g.Dispose()

        ' Centers the box on the first text line and clamps it at 0. Text height 15 and a 13-pixel
        ' image give Fix(7.5 - 6) = 1.
        _picture.Top = CInt(Fix(textSize.Height / 2.0F - _picture.Height \ 2))
        If _picture.Top < 0 Then _picture.Top = 0

        Controls.Add(_picture)

        ' Presses on the box or on either frame are forwarded to OnMouseDown, so they toggle just
        ' like presses on the text.
        AddHandler _picture.MouseDown, AddressOf _picture_MouseDown
        AddHandler _selectedFrame.MouseDown, AddressOf _picture_MouseDown
        AddHandler _selectedFrameInner.MouseDown, AddressOf _picture_MouseDown
    End Sub

    '<!-- Methods -->
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Focus()
        ChangeValue()
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Space toggles on key press, whereas nButton acts on key release.
        If e.KeyChar = Convert.ToChar(" ") Then ChangeValue()
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        ' Repaints on focus changes so the dotted focus outline appears or is painted over.
        Using g As Graphics = CreateGraphics()
            Refresh(g)
        End Using
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        Using g As Graphics = CreateGraphics()
            Refresh(g)
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Refresh(e.Graphics)
        MyBase.OnPaint(e)
    End Sub

    Private Sub Refresh(ByVal g As Graphics)
        ' Keeps the check frame in step with the state; it is assigned only when it differs.
        If Checked <> _selectedFrame.Visible Then _selectedFrame.Visible = Checked

        ' Ancestor colors overwrite this control's own colors before they are applied. This
        ' control's ActiveBorderColor therefore holds only when no such ancestor exists.
        ActiveBorder.UpdateColors(Me)
        _selectedFrame.BackColor = ActiveBorderColor
        _selectedFrameInner.BackColor = ActiveBorderColorLight

        ' The text starts 3 pixels to the right of the box image.
        Dim textPos As New Point(_picture.Width + 3, 1)

        Dim format As StringFormat = StringFormat.GenericDefault
        format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Near

        Using textBrush As New SolidBrush(ForeColor)
            g.DrawString(Text, Font, textBrush, textPos, format)
        End Using

        Dim textSize As SizeF = g.MeasureString(Text, Font, New Point(0, 0), format)
        ' The focus outline starts at y 0 and is floor(width) - 2 wide and floor(height) + 2 tall.
        ' Text measuring 40.6 by 15.2 gives a 38 by 17 rectangle. When unfocused it is drawn in
        ' BackColor, which erases the dotted outline.
        Dim rect As New Rectangle(textPos.X, textPos.Y - 1, CInt(Math.Floor(CDbl(textSize.Width))) - 2, CInt(Math.Floor(CDbl(textSize.Height))) + 2)

        Dim borderPen As New Pen(If(Focused, ForeColor, BackColor))
        If Focused Then borderPen.DashStyle = DashStyle.Dot
        g.DrawRectangle(borderPen, rect)
        borderPen.Dispose()
    End Sub

    Private Sub ChangeValue()
        ' Unchecked goes to Checked. Checked goes to Indeterminate only when TriState is set, and
        ' otherwise back to Unchecked. Indeterminate goes to Unchecked. The field is written
        ' directly, so no Click is raised.
        Select Case _checkState
            Case CheckState.Unchecked
                _checkState = CheckState.Checked

            Case CheckState.Checked
                If _triState Then
                    _checkState = CheckState.Indeterminate
                Else
                    _checkState = CheckState.Unchecked
                End If

            Case CheckState.Indeterminate
                _checkState = CheckState.Unchecked
        End Select

        Using g As Graphics = CreateGraphics()
            Refresh(g)
        End Using
    End Sub

    '<!-- Active Border Colors -->
    Private _activeBorderColor As Color = SystemColors.WindowFrame
    ''' <summary>
    ''' Defaults used when no IActiveBorderColor ancestor supplies colors.
    ''' </summary>
    Private _activeBorderColorLight As Color = SystemColors.ControlDark

    Public Property ActiveBorderColor() As Color Implements IActiveBorderColor.ActiveBorderColor
        Get
            Return _activeBorderColor
        End Get
        Set(ByVal Value As Color)
            _activeBorderColor = Value
        End Set
    End Property

    Public Property ActiveBorderColorLight() As Color Implements IActiveBorderColor.ActiveBorderColorLight
        Get
            Return _activeBorderColorLight
        End Get
        Set(ByVal Value As Color)
            _activeBorderColorLight = Value
        End Set
    End Property

    Private Sub _picture_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Forwards a child's press with the child's coordinates, which OnMouseDown does not read.
        OnMouseDown(e)
    End Sub
End Class
End Namespace
