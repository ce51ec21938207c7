' Shows progress as a thin horizontal bar made of three panels: panBorde carries the border color,
' panContenedor the track, and panCompleto a fill whose width is Value percent of the track. Every
' style setter except ProgressLineWidth, and each resize, goes through updateProperties. That
' method reapplies padding and colors, fixes the height from the margins and line width, and
' recomputes the fill. Setting Value updates the fill and sets a truncated percentage tooltip on
' the control and on all three panels.
Namespace News.Windows.Forms
    Partial Public Class nProgressLine

        Public Property Value() As Single
            Get
                Return _Value
            End Get
            Set(ByVal Value As Single)
                Me._Value = Value
                ' Any value below 0 or above 100 becomes 100, so -5 displays as a full bar.
                If _Value < 0 OrElse _Value > 100 Then _Value = 100
                updateProgress()
                ' Fix truncates, so 42.9 is shown as 42%.
                Dim txt As String = CInt(Fix(_Value)).ToString & "%"
                toolTip1.SetToolTip(Me, txt)
                toolTip1.SetToolTip(panBorde, txt)
                toolTip1.SetToolTip(panCompleto, txt)
                toolTip1.SetToolTip(panContenedor, txt)
                ' Refresh repaints the track at once rather than waiting for the next paint cycle.
                panContenedor.Refresh()
            End Set
        End Property

        Public Property CompletedColor() As Color
            Get
                Return _CompletedColor
            End Get
            Set(ByVal Value As Color)
                Me._CompletedColor = Value
                updateProperties()
            End Set
        End Property

        Public Property BarColor() As Color
            Get
                Return _BarColor
            End Get
            Set(ByVal Value As Color)
                Me._BarColor = Value
                updateProperties()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal Value As Color)
                Me._BorderColor = Value
                updateProperties()
            End Set
        End Property

        Public Property ProgressVerticalMargin() As Integer
            Get
                Return _ProgressVerticalMargin
            End Get
            Set(ByVal Value As Integer)
                Me._ProgressVerticalMargin = Value
                updateProperties()
            End Set
        End Property

        Public Property ProgressHorizontalMargin() As Integer
            Get
                Return _ProgressHorizontalMargin
            End Get
            Set(ByVal Value As Integer)
                Me._ProgressHorizontalMargin = Value
                updateProperties()
            End Set
        End Property

        Public Property ProgressLineWidth() As Integer
            Get
                Return _ProgressLineWidth
            End Get
            Set(ByVal Value As Integer)
                ' This setter does not call updateProperties, so the new width affects Height only
                ' on the next resize or style change.
                Me._ProgressLineWidth = Value
            End Set
        End Property


        Private _Value As Single = 20
        Private _CompletedColor As Color = Color.Gray
        Private _BarColor As Color = Color.White
        Private _BorderColor As Color = Paleta.GrisLinea
        Private _ProgressVerticalMargin As Integer = 4
        Private _ProgressHorizontalMargin As Integer = 2
        Private _ProgressLineWidth As Integer = 3

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            Me.BackColor = Paleta.BlancoFondo
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            updateProperties()
        End Sub

        Private Sub updateProgress()
            ' The fill width is the track width times Value over 100, truncated: a 150-pixel track
            ' at 20 gives 30 pixels. It depends on the current width of panContenedor, so it is
            ' recomputed after the padding changes.
            Me.panCompleto.Width = CInt(Fix(Me.panContenedor.Width * Me._Value / 100))
        End Sub

        Private Sub updateProperties()
            ' Any exception from these steps is discarded, and the steps after it are skipped.
            Try
                Me.DockPadding.Left = Me._ProgressHorizontalMargin
                Me.DockPadding.Right = Me._ProgressHorizontalMargin
                Me.DockPadding.Top = Me._ProgressVerticalMargin
                Me.DockPadding.Bottom = Me._ProgressVerticalMargin
                Me.panBorde.BackColor = Me._BorderColor
                Me.panContenedor.BackColor = Me._BarColor
                Me.panCompleto.BackColor = Me._CompletedColor
                ' The default margins give 4*2 + 2 + 3 = 13 pixels. Changing Height raises
                ' OnResize, which re-enters this method, and that pass sets the same height again.
                Me.Height = (Me._ProgressVerticalMargin * 2) + 2 + Me._ProgressLineWidth
                updateProgress()
            Catch

            End Try
        End Sub

    End Class
End Namespace
