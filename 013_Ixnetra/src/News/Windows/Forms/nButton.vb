' Draws a push button from eight shared image sets, with a centered caption or image on top, and
' raises its own Click event. Mouse presses on the button or its image members, the space key and
' mnemonics all go through the Pushed property. Pushed picks the state image for each of A1
' through C3 and invalidates. OnPaint picks the images again, then draws the focus outline and the
' content. Click is raised on a release over the button, on a space release after a push while
' focused, on a matching mnemonic, or through OnButtonClick. Losing focus always unpushes.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Ixnetra.News.UI.Components

Namespace News.Windows.Forms
Public Class nButton

    '<!-- GDI+ Images -->
    Friend Shared ImagesA1() As Image

    Friend Shared ImagesA2() As Image

    Friend Shared ImagesA3() As Image

    Friend Shared ImagesB1() As Image

    Friend Shared ImagesB3() As Image

    Friend Shared ImagesC1() As Image

    Friend Shared ImagesC2() As Image

    Friend Shared ImagesC3() As Image

    '<!-- Events -->
    Public Event Click As EventHandler

    '<!-- Constants -->
    Const C_Pushed As Integer = 1
    ''' <summary>
    ''' These constants index every four-image array by its load order: 0 Up, 1 Down, 2 Enter, 3
    ''' DownEnter.
    ''' </summary>
    Const C_UnPushed As Integer = 0
    Const C_PushedEnter As Integer = 3
    Const C_UnPushedEnter As Integer = 2

    '<!-- Static Constructor -->
    Shared Sub New()
        ' Runs once before the class is first used, so every instance shares these bitmaps. Each
        ' array is loaded as Up, Down, Enter, DownEnter, and the constants rely on that order as
        ' indices 0 to 3.
        ImagesA1 = New Image() {ResourceLoader.LoadBitmap("ButtonUpA1"), _
                                ResourceLoader.LoadBitmap("ButtonDownA1"), _
                                ResourceLoader.LoadBitmap("ButtonEnterA1"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterA1")}
        ImagesA2 = New Image() {ResourceLoader.LoadBitmap("ButtonUpA2"), _
                                ResourceLoader.LoadBitmap("ButtonDownA2"), _
                                ResourceLoader.LoadBitmap("ButtonEnterA2"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterA2")}
        ImagesA3 = New Image() {ResourceLoader.LoadBitmap("ButtonUpA3"), _
                                ResourceLoader.LoadBitmap("ButtonDownA3"), _
                                ResourceLoader.LoadBitmap("ButtonEnterA3"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterA3")}
        ImagesB1 = New Image() {ResourceLoader.LoadBitmap("ButtonUpB1"), _
                                ResourceLoader.LoadBitmap("ButtonDownB1"), _
                                ResourceLoader.LoadBitmap("ButtonEnterB1"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterB1")}
        ImagesB3 = New Image() {ResourceLoader.LoadBitmap("ButtonUpB3"), _
                                ResourceLoader.LoadBitmap("ButtonDownB3"), _
                                ResourceLoader.LoadBitmap("ButtonEnterB3"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterB3")}
        ImagesC1 = New Image() {ResourceLoader.LoadBitmap("ButtonUpC1"), _
                                ResourceLoader.LoadBitmap("ButtonDownC1"), _
                                ResourceLoader.LoadBitmap("ButtonEnterC1"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterC1")}

        ImagesC2 = New Image() {ResourceLoader.LoadBitmap("ButtonUpC2"), _
                                ResourceLoader.LoadBitmap("ButtonDownC2"), _
                                ResourceLoader.LoadBitmap("ButtonEnterC2"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterC2")}
        ImagesC3 = New Image() {ResourceLoader.LoadBitmap("ButtonUpC3"), _
                                ResourceLoader.LoadBitmap("ButtonDownC3"), _
                                ResourceLoader.LoadBitmap("ButtonEnterC3"), _
                                ResourceLoader.LoadBitmap("ButtonDownEnterC3")}
    End Sub

    '<!-- Cosntructor -->
    Public Sub New()
        ' The caption starts as the control's Name. Writing MyBase.Text directly skips the
        ' Invalidate in the Text override.
        MyBase.Text = Me.Name
        Me.TabStop = True
        InitializeComponent()

        ' Presses on any image member act like presses on the button itself, so a click that lands
        ' on one of them still pushes the button.
        AddHandler A1.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler A2.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler A3.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler B1.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler B3.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler C1.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler C2.MouseDown, AddressOf Me.Picture_MouseDown
        AddHandler C3.MouseDown, AddressOf Me.Picture_MouseDown

        ' Releases go to Picture_MouseUp, which tests the release point against this button's
        ' bounds.
        AddHandler A1.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler A2.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler A3.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler B1.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler B3.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler C1.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler C2.MouseUp, AddressOf Me.Picture_MouseUp
        AddHandler C3.MouseUp, AddressOf Me.Picture_MouseUp
    End Sub

    '<!-- Insert Properties -->
    Private _pushed As Boolean = False

    ''' <summary>
    ''' Every assignment picks the state images again and repaints, even when the value is
    ''' unchanged.
    ''' </summary>
    Public Overridable Property Pushed() As Boolean
        Get
            Return _pushed
        End Get
        Set(ByVal Value As Boolean)
            _pushed = Value
            UpdateImages()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The override only adds an Invalidate, so a new caption appears at once.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Invalidate()
        End Set
    End Property

    '<!-- GDI+ Image Placed On Button -->
    Private _image As Image

    ''' <summary>
    ''' A non-null image replaces the caption when painting; setting Nothing brings the text back.
    ''' </summary>
    Public Property Image() As Image
        Get
            Return _image
        End Get
        Set(ByVal Value As Image)
            _image = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Unpushing first keeps the button from staying pressed when focus leaves during a mouse or
    ''' space press.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        Pushed = False
        MyBase.OnLostFocus(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Space Then Pushed = True
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)

        If e.KeyCode = Keys.Space Then
            ' Pushed is read before it is reset. A space released here without a matching press on
            ' this button leaves x False, so no Click is raised.
            Dim x As Boolean = _pushed
            Pushed = False
            If Focused Then If x Then RaiseEvent Click(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the control can take focus and the character matches the &amp; mnemonic in
    ''' Text. Pushing and then at once unpushing leaves the images in the unpushed state, and Click
    ''' is raised once.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim result As Boolean = If(CanFocus, IsMnemonic(charCode, Text), False)

        If result Then
            Pushed = True
            Pushed = False
            RaiseEvent Click(Me, EventArgs.Empty)
        End If

        Return result
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()

        ' Push and Paint Button
        Pushed = True
    End Sub

    ''' <summary>
    ''' CheckXY works from the client coordinates in e, so releasing after dragging off the button
    ''' raises no Click.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' Pop and Deselect Button
        Pushed = False

        ' If Button Released Over Control - Raise Event
        If CheckXY(Me, e.X, e.Y) Then RaiseEvent Click(Me, EventArgs.Empty)
    End Sub

    Private Sub ButtonShadow_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Invalidate()
    End Sub

    Private Sub ButtonShadow_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Invalidate()
    End Sub


    '<!-- Draw button Image on Paint Event -->
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Images are picked again on every paint because focus changes only invalidate. This keeps
        ' the Enter images in step with focus and with AcceptButton.
        UpdateImages()

        ' Draw Button
        Dim rect As New Rectangle(4, 4, Width - 9, Height - 9)

        ' The outline at (4,4), sized Width-9 by Height-9, leaves a 4-pixel margin on each side
        ' because DrawRectangle covers one extra pixel. A 75x23 button gets an outline spanning x
        ' 4..70 and y 4..18. When unfocused it is drawn in BackColor, which paints over an earlier
        ' dotted focus outline.
        Dim borderPen As New Pen(If(Focused, ForeColor, BackColor))
        If Focused Then borderPen.DashStyle = DashStyle.Dot

        e.Graphics.DrawRectangle(borderPen, rect)
        borderPen.Dispose()

        ' Control - Draw Image
        If _image IsNot Nothing Then DrawImage(e.Graphics) Else DrawText(e.Graphics)
    End Sub

    Private Sub DrawImage(ByVal g As Graphics)
        ' Centers the image by halving both sizes separately. Width 75 and a 16-pixel-wide image
        ' give x = 37 - 8 = 29. A pushed button shifts the image one pixel down and right.
        Dim imageSize As New SizeF(_image.Width, _image.Height)
        Dim imagePos As New Point( _
            Width \ 2 - CInt(Math.Round(CDbl(imageSize.Width)) \ 2), _
            Height \ 2 - CInt(Math.Round(CDbl(imageSize.Height)) \ 2))

        If _pushed Then imagePos.Offset(1, 1)
        g.DrawImage(_image, imagePos)
    End Sub

    Private Sub DrawText(ByVal g As Graphics)

        ' Align Text Center
        Dim format As StringFormat = StringFormat.GenericDefault
        ' Center alignment makes the draw point's X the middle of the text, so X = Width \ 2
        ' centers it. Near line alignment makes Y the top of the text. Show underlines the
        ' character after &.
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Near
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
        format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        Dim textSize As SizeF = g.MeasureString(Text, Font, New Point(0, 0), format)
        ' Y is half the height less half the rounded text height. Height 23 and a 13-pixel line
        ' give 11 - 6 = 5.
        Dim textPos As New Point(Width \ 2, Height \ 2 - CInt(Math.Round(CDbl(textSize.Height)) \ 2))

        ' Control - Draw Text, Gray Text If Disabled
        Dim textColor As Color = If(Enabled, ForeColor, Color.Gray)
        ' Pushed text moves one pixel down and right, matching DrawImage.
        If _pushed Then textPos.Offset(1, 1)
        Dim textBrush As New SolidBrush(textColor)
        g.DrawString(Text, Font, textBrush, textPos, format)
        textBrush.Dispose()
        format.Dispose()
    End Sub

    ''' <summary>
    ''' Focuses the button so that space handling and the focus drawing follow a press on an image
    ''' member.
    ''' </summary>
    Protected Overridable Sub Picture_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Focus()
        Pushed = True
    End Sub

    Protected Overridable Sub Picture_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Pushed = False
        ' e.X and e.Y are relative to the sender. CheckXY maps them through the sender to screen
        ' coordinates, so a release anywhere over the button's client area counts.
        If CheckXY(CType(sender, Control), e.X, e.Y) Then _
        RaiseEvent Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Converts the point from the sender's client space to screen space and tests it against this
    ''' button's client rectangle in screen space. The button and any child can therefore share one
    ''' test.
    ''' </summary>
    Protected Function CheckXY(ByVal sender As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
        Dim pt As New Point(X, Y)
        Return RectangleToScreen(ClientRectangle).Contains(sender.PointToScreen(pt))
    End Function

    Private Sub UpdateImages()
        Dim index As Integer

        ' A pushed button always gets DownEnter (3). Otherwise the index is Up (0), raised to
        ' Enter (2) when the button is its form's AcceptButton or has focus.
        If _pushed Then
            index = C_PushedEnter
        Else
            index = C_UnPushed
            Dim ownerForm As Form = Me.FindForm()

            If ownerForm IsNot Nothing AndAlso ownerForm.AcceptButton Is Me Then index = C_UnPushedEnter

            If Focused Then index = C_UnPushedEnter
        End If

        ' The same index is applied to all eight members, so every image switches state together.
        A1.Image = ImagesA1(index)
        A2.Image = ImagesA2(index)
        A3.Image = ImagesA3(index)
        B1.Image = ImagesB1(index)
        B3.Image = ImagesB3(index)
        C1.Image = ImagesC1(index)
        C2.Image = ImagesC2(index)
        C3.Image = ImagesC3(index)
    End Sub

    ''' <summary>
    ''' Lets derived classes raise Click, since Visual Basic allows RaiseEvent only inside the
    ''' declaring class.
    ''' </summary>
    Protected Sub OnButtonClick(ByVal e As EventArgs)
        RaiseEvent Click(Me, e)
    End Sub
End Class
End Namespace
