' Draws a toggle button that shows Texto1 in the control font and Texto2 in FontTexto2 side by
' side. The texts sit under an optional bevel that looks raised or sunken according to Pushed, and
' everything is scaled by Zoom. Text and pushed setters go through RePaint, which invalidates only
' when the state string differs from the one recorded at the last paint. The mouse handlers draw
' the button pushed while it is held, and a release toggles Pushed only if the pointer was last
' inside the control.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math

Namespace UI.Controls
Public Class PushButton

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        FontTexto2 = Me.Font
    End Sub

    Private _zoom As Single = 1.0F
    Public Shadows Property Zoom() As Single
        Get
            Return _zoom
        End Get
        Set(ByVal Value As Single)
            _zoom = Value
            ' OnResize is called only for its Invalidate, so the control repaints at the new scale
            ' without changing size.
            OnResize(New EventArgs)
        End Set
    End Property

    Private _borderStyle As BorderStyle

    Public Shadows Property BorderStyle() As BorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            _borderStyle = Value
            Me.Invalidate(True)
        End Set
    End Property

    Private _fontTexto2 As Font

    Public Property FontTexto2() As Font
        Get
            Return _fontTexto2
        End Get
        Set(ByVal Value As Font)
            _fontTexto2 = Value
            Me.Invalidate(True)
        End Set
    End Property

    Private _texto As String
    Public Shadows Property Texto1() As String
        Get
            Return _texto
        End Get
        Set(ByVal Value As String)
            _texto = Value
            Me.RePaint()
        End Set
    End Property

    Private _texto2 As String

    Public Shadows Property Texto2() As String
        Get
            Return _texto2
        End Get
        Set(ByVal Value As String)
            _texto2 = Value
            Me.RePaint()
        End Set
    End Property


    Private futurePushed As Boolean
    Private _pushed As Boolean
    Public Property Pushed() As Boolean
        Get
            ' While the mouse is held, this reports the state a release would apply, not the state
            ' being drawn.
            If Me.OnMoused Then
                Return futurePushed
            End If
            Return _pushed
        End Get
        Set(ByVal Value As Boolean)
            _pushed = Value
            Me.RePaint()
        End Set
    End Property

    Private OnMoused As Boolean = False
    Private prevPushed As Boolean = False

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
    End Sub

    Private LastState As String = ""
    Private Sub RePaint()
        Dim state As String = Me.GetState()
        If state <> LastState Then
            LastState = state
            Me.Invalidate(True)
        End If
    End Sub

    Private Function GetState() As String
        ' Builds a tab-separated string of width, height, both texts and the pushed flag, e.g. 80,
        ' 20, "A", "B", pushed gives 80 tab 20 tab A tab B tab Y. Font, zoom and border style are
        ' not part of it, and their setters call Invalidate directly instead.
        Return MyBase.Width.ToString() + Chr(9) + MyBase.Height.ToString() + Chr(9) + _texto + Chr(9) + _texto2 + Chr(9) + If(_pushed, "Y", "N")
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Recording the state here stops later RePaint calls from invalidating again for a state
        ' already drawn.
        LastState = Me.GetState()
        Dim g As Graphics = e.Graphics

        g.ScaleTransform(Zoom, Zoom)
        If Zoom < 1 Then
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        End If

        Dim light As New Pen(SystemColors.ControlLightLight)
        Dim dark As New Pen(SystemColors.ControlDark)
        Dim black As New Pen(SystemColors.WindowFrame)
        Dim textBrush As Brush = New SolidBrush(SystemColors.ControlText)

        ' Gives the logical size in scaled coordinates. A 200×40 control at zoom 0.5 gives 400×80,
        ' which the transform maps back onto the full 200×40 pixels.
        Dim Size As New SizeF(CSng(MyBase.Width / _zoom), CSng(MyBase.Height / _zoom))

        ' BorderStyle is tested as a number here. None (0) skips the bevel, while FixedSingle and
        ' Fixed3D draw the same bevel.
        If _borderStyle Then
            ' Pushed draws dark edges top-left and light edges bottom-right, which looks sunken;
            ' the other branch reverses them to look raised.
            If _pushed Then
                g.DrawLine(black, 0, 0, Size.Width - 2, 0)
                g.DrawLine(black, 0, 0, 0, Size.Height - 2)

                g.DrawLine(dark, 1, 1, Size.Width - 3, 1)
                g.DrawLine(dark, 1, 1, 1, Size.Height - 3)

                g.DrawLine(light, Size.Width - 1, 0, Size.Width - 1, Size.Height - 1)
                g.DrawLine(light, 0, Size.Height - 1, Size.Width - 1, Size.Height - 1)

            Else
                g.DrawLine(light, 0, 0, Size.Width - 2, 0)
                g.DrawLine(light, 0, 0, 0, Size.Height - 2)

                g.DrawLine(dark, Size.Width - 2, Size.Height - 2, Size.Width - 2, 1)
                g.DrawLine(dark, 1, Size.Height - 2, Size.Width - 2, Size.Height - 2)

                g.DrawLine(black, Size.Width - 1, 0, Size.Width - 1, Size.Height - 1)
                g.DrawLine(black, 0, Size.Height - 1, Size.Width - 1, Size.Height - 1)

            End If
        End If


        Dim point As PointF
        Dim desp As Single

        desp = 0
        Dim measure As SizeF = g.MeasureString(Texto1, Me.Font)
        point = New PointF(0 + 4 + desp, Size.Height / 2 - measure.Height / 2 + desp)
        g.DrawString(Texto1, Me.Font, textBrush, point)

        Dim maxWidth As Single = Size.Width - 2
        point = New PointF(point.X + measure.Width, point.Y)
        ' Texto2 starts right after Texto1 and is clipped to the remaining width and to Texto1's
        ' line height. A width of 100 with Texto1 30 wide gives X = 34 and a box 98 - 34 = 64
        ' wide.
        Dim rect2 As New RectangleF(point, New SizeF(maxWidth - point.X, Fix(measure.Height)))
        g.DrawString(Texto2, Me.FontTexto2, textBrush, rect2)
        g.ResetTransform()
        light.Dispose()
        dark.Dispose()
        black.Dispose()
        textBrush.Dispose()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        OnMoused = True
        ' prevPushed keeps the state from before the press, the button is drawn pushed while held,
        ' and futurePushed is the toggled state a release would commit.
        prevPushed = _pushed
        Me.Pushed = True
        futurePushed = Not prevPushed
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If OnMoused Then
            If Me.ClientRectangle.Contains(e.X, e.Y) Then
                Me.Pushed = True
                futurePushed = Not prevPushed
            Else
                ' Outside the control, a release would keep the old state. A button that was up is
                ' redrawn up; one that was down stays down.
                futurePushed = prevPushed
                If prevPushed = False Then
                    Me.Pushed = False
                End If
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        OnMoused = False
        ' Commits futurePushed through the setter, which repaints if the state changed.
        Me.Pushed = futurePushed
        MyBase.OnMouseUp(e)
    End Sub
End Class
End Namespace
