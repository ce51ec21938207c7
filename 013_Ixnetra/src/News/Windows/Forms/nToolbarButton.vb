' Focusable button control that shows its pressed look by swapping the images of eight child
' controls and nudging its centered text. Mouse presses on the control or on any child, the Space
' key and mnemonics all drive the private Pushed property, which indexes the shared image arrays
' and repaints. Its own Click is raised on a release inside the client area, on a Space release
' while pushed and focused, or on a matching mnemonic.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace News.Windows.Forms
Partial Public Class nToolbarButton
    Inherits System.Windows.Forms.Control

#Region "=================== Inicializaciones de la clase ==================="

    Public Sub New()
        MyBase.Text = MyBase.Name
        ' Lets the control take keyboard focus, which the Space handling and the dotted focus
        ' rectangle depend on.
        MyBase.TabStop = True
        InitializeComponent()

        ' Presses and releases on the child controls go through the same handling as the control's
        ' own, so clicking on them still pushes the button.
        AddHandler A1.MouseDown, AddressOf Picture_MouseDown
        AddHandler A2.MouseDown, AddressOf Picture_MouseDown
        AddHandler A3.MouseDown, AddressOf Picture_MouseDown
        AddHandler B1.MouseDown, AddressOf Picture_MouseDown
        AddHandler B3.MouseDown, AddressOf Picture_MouseDown
        AddHandler C1.MouseDown, AddressOf Picture_MouseDown
        AddHandler C2.MouseDown, AddressOf Picture_MouseDown
        AddHandler C3.MouseDown, AddressOf Picture_MouseDown
        AddHandler A1.MouseUp, AddressOf Picture_MouseUp
        AddHandler A2.MouseUp, AddressOf Picture_MouseUp
        AddHandler A3.MouseUp, AddressOf Picture_MouseUp
        AddHandler B1.MouseUp, AddressOf Picture_MouseUp
        AddHandler B3.MouseUp, AddressOf Picture_MouseUp
        AddHandler C1.MouseUp, AddressOf Picture_MouseUp
        AddHandler C2.MouseUp, AddressOf Picture_MouseUp
        AddHandler C3.MouseUp, AddressOf Picture_MouseUp

    End Sub

#End Region

#Region "Control Lógic Properties declaraction"


    ''' <summary>
    ''' Shadows Control.Click; only the code below raises it.
    ''' </summary>
    Public Shadows Event Click As EventHandler
    ''' <summary>
    ''' Index into each two-element image array: 0 selects the ButtonUp bitmap and 1 the ButtonDown
    ''' one.
    ''' </summary>
    Private Const C_Pushed As Integer = 1
    Private Const C_UnPushed As Integer = 0

    Private _pushed As Boolean = False
    Private Property Pushed() As Boolean
        Get
            Return _pushed
        End Get
        Set(ByVal Value As Boolean)
            _pushed = Value
            Dim i As Integer = If(_pushed, C_Pushed, C_UnPushed)
            Me.A1.Image = ImagesA1(i)
            Me.A2.Image = ImagesA2(i)
            Me.A3.Image = ImagesA3(i)
            Me.B1.Image = ImagesB1(i)
            Me.B3.Image = ImagesB3(i)
            Me.C1.Image = ImagesC1(i)
            Me.C2.Image = ImagesC2(i)
            Me.C3.Image = ImagesC3(i)
            Invalidate()
        End Set
    End Property

#End Region

#Region "Own Component methods"

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        ' If focus is lost during a press, the button resets without a Click, because OnKeyUp then
        ' sees neither Focused nor pushed.
        Me.Pushed = False
        MyBase.OnLostFocus(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)

        If (e.KeyCode = Keys.Space) Then
            Me.Pushed = True
        End If
    End Sub


    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)

        If (e.KeyCode = Keys.Space) Then
            ' Read before Pushed is cleared. Click fires only if Space went down on this control
            ' and focus stayed.
            Dim ResultAction As Boolean = Me._pushed

            Me.Pushed = False

            If (Focused) AndAlso (ResultAction) Then
                RaiseEvent Click(Me, New System.EventArgs)
            End If
        End If
    End Sub

    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim mnemFocusStatus As Boolean = CanFocus AndAlso IsMnemonic(charCode, Text)

        If (mnemFocusStatus) Then
            ' Set and cleared back-to-back, so the button is in the up state before Click is
            ' raised. Returning True tells the caller the key was handled.
            Me.Pushed = True
            Me.Pushed = False
            RaiseEvent Click(Me, New EventArgs)
        End If

        Return mnemFocusStatus
    End Function


    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' Taking focus on press makes OnPaint draw the dotted rectangle and lets OnLostFocus
        ' cancel the press.
        Focus()
        Pushed = True
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)

        Pushed = False

        ' A release outside the client area, after dragging off, cancels the click.
        If (CheckXY(Me, e.X, e.Y)) Then
            RaiseEvent Click(Me, New EventArgs)
        End If
    End Sub

#End Region

#Region "Handle special focus situations"

    Private Sub ButtonShadow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Invalidate()
    End Sub

    Private Sub ButtonShadow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Invalidate()
    End Sub
#End Region

#Region "Additional Custom Control painting Logic"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Inset of 4 pixels per side. It uses -9 rather than -8 because DrawRectangle covers Width
        ' + 1 pixels. Example: a 75x23 control gives (4,4) to (70,18).
        Dim rect As Rectangle = New Rectangle(4, 4, Width - 9, Height - 9)
        Dim p As Pen

        If (Focused) Then
            p = New Pen(ForeColor)
            p.DashStyle = DashStyle.Dot
        Else
            p = New Pen(BackColor)
        End If

        e.Graphics.DrawRectangle(p, rect)
        p.Dispose()

        Dim sf As StringFormat = StringFormat.GenericDefault
        ' Center puts the text's middle at position's x, Near puts its top at position's y, and
        ' Show underlines the &-marked character.
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Near
        sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
        sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

        Dim textSize As SizeF = e.Graphics.MeasureString(Text, Font, New Point(0, 0), sf)
        ' Centered vertically by the rounded text height. Example: Height 23 and text 14.6 high
        ' give 23 \ 2 = 11, Round gives 15, 15 \ 2 = 7, so y is 4.
        Dim position As New Point(Width \ 2, Height \ 2 - Math.Round(textSize.Height) \ 2)


        If (Me._pushed) Then
            position.Offset(1, 1)
        End If

        Using textBrush As New SolidBrush(ForeColor)
            e.Graphics.DrawString(Text, Font, textBrush, position, sf)
        End Using
    End Sub

    Private Sub Picture_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Focus()
        Pushed = True
    End Sub

    Private Sub Picture_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Pushed = False
        If (CheckXY(CType(sender, Control), e.X, e.Y)) Then
            RaiseEvent Click(Me, New EventArgs)
        End If
    End Sub

    Private Function CheckXY(ByVal sender As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Both points are converted to screen coordinates, so a release on a child control is
        ' tested against this control's client area.
        Return (RectangleToScreen(ClientRectangle)).Contains(sender.PointToScreen(New Point(X, Y)))
    End Function
#End Region

End Class
End Namespace
