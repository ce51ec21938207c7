' Draws a picture box with a one-pixel outer frame and, while Selected, a two-pixel inner frame,
' using the two colors exposed through IActiveBorderColor. Each paint first passes the control to
' ActiveBorder.UpdateColors, then runs the base paint, and then draws the frames on top of it.
Namespace News.Windows.Forms
    Partial Public Class nPictureBox
        Implements IActiveBorderColor


        Public Property Selected() As Boolean
            Get
                Return _selected
            End Get
            Set(ByVal Value As Boolean)
                _selected = Value
                ' Invalidate makes the inner frame appear or disappear on the next paint.
                Invalidate()
            End Set
        End Property


        Private _selected As Boolean = False

        Private _activeBorderColor As Color = SystemColors.WindowFrame
        Private _activeBorderColorLight As Color = SystemColors.ControlDark

        Public Sub New()
            MyBase.New()

            InitializeComponent()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ActiveBorder.UpdateColors(Me)
            ' The frames are drawn after the base paint so that they lie over the image.
            MyBase.OnPaint(e)

            DrawBorder(e.Graphics)

            If _selected Then
                DrawSelectionBorder(e.Graphics)
            End If
        End Sub

        Private Sub DrawBorder(ByVal g As Graphics)
            Using p As New Pen(_activeBorderColor, 1)
                ' Width - 1 and Height - 1 keep the right and bottom edges inside the client area.
                g.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End Sub

        Private Sub DrawSelectionBorder(ByVal g As Graphics)
            Using p As New Pen(_activeBorderColorLight, 2)
                ' With x at 2 and a width of Width - 4, the right edge sits at Width - 2, which
                ' gives the same 2-pixel inset as on the left.
                g.DrawRectangle(p, 2, 2, Me.Width - 4, Me.Height - 4)
            End Using
        End Sub

#Region "IActiveBorder Interface"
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
#End Region

    End Class
End Namespace
