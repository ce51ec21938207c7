' User control that draws a caption in ForeColor and, while it holds focus, a translucent
' background tinted with ActiveCaption. OnEnter and OnLeave toggle _onhover and repaint. OnResize
' forces the width to 85 and sets the height from the measured caption.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Windows.Forms

Namespace UI.Controls
	Partial Public Class BlueButton : Inherits System.Windows.Forms.UserControl
        Private _onhover As Boolean = False
        Private _text As String = "BlueButton"

        Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

		End Sub

        Public Property Texto() As String
            Get
                Return _text
			End Get
            Set(ByVal Value As String)
                _text = Value
                Invalidate()
            End Set
        End Property


        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            _onhover = False
            Me.Invalidate()
            MyBase.OnLeave(e)
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
            _onhover = True
            Me.Invalidate()
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If _onhover Then

                Dim c As Color = SystemColors.ActiveCaption

                ' Alpha 64 out of 255 makes the tint about a quarter opaque, so it blends over the
                ' background.
                Dim brush As Brush = New SolidBrush(Color.FromArgb(64, c.R, c.G, c.B))
                e.Graphics.FillRectangle(brush, ClientRectangle)
                brush.Dispose()
            End If

            ' The caption starts at y 36, with its left edge placed so the measured width is
            ' centered. Example: Width 85 and text width 40 give x = 42 - 20 = 22.
            Dim stringSize As Integer = CInt(Fix(e.Graphics.MeasureString(_text, Font, Width).Width))
            Dim brush2 As Brush = New SolidBrush(ForeColor)
            e.Graphics.DrawString(_text, Font, brush2, _
                New Rectangle(Width \ 2 - stringSize \ 2, 36, Width, Height))
            brush2.Dispose()

            MyBase.OnPaint(e)
        End Sub

        Private Sub button1_Click(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            Dim z As Graphics = Me.CreateGraphics()
            Me.Width = 85
            ' The height is 51 plus the caption height measured at width 85. Example: a text
            ' height of 13.8 gives 64.8, stored as 65. Setting Width and Height here raises Resize
            ' again, which settles once both already hold these values.
            Me.Height = 51 + z.MeasureString(_text, Font, Width).Height
            z.Dispose()

            MyBase.OnResize(e)
        End Sub

        Private Sub BlueButton_Load(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

    End Class

End Namespace
