' Panel that draws an optional one-pixel line along each of its four edges, each edge with its own
' on/off flag and colour. Every property setter invalidates the panel so a change shows on the
' next paint, and OnResize invalidates too because the edge positions move with the size; OnPaint
' reads the current settings each time.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class nPanelBordered
    Inherits Panel

    ''' <summary>
    ''' All flags start False, so no border is drawn until one is switched on.
    ''' </summary>
    Private _rightBorder As Boolean
    Private _leftBorder As Boolean
    Private _topBorder As Boolean
    Private _bottomBorder As Boolean

    ''' <summary>
    ''' Protected so subclasses can set colours without going through the setters and their
    ''' Invalidate call.
    ''' </summary>
    Protected _rightBorderColor As Color
    Protected _leftBorderColor As Color
    Protected _topBorderColor As Color
    Protected _bottomBorderColor As Color

    Public Sub New()
        MyBase.New()
        ' Keeps the panel out of the tab order.
        Me.TabStop = False
    End Sub

    Public Property RightBorder() As Boolean
        Get
            Return _rightBorder
        End Get
        Set(ByVal v As Boolean)
            _rightBorder = v
            Me.Invalidate()
        End Set
    End Property

    Public Property LeftBorder() As Boolean
        Get
            Return _leftBorder
        End Get
        Set(ByVal v As Boolean)
            _leftBorder = v
            Me.Invalidate()
        End Set
    End Property

    Public Property TopBorder() As Boolean
        Get
            Return _topBorder
        End Get
        Set(ByVal v As Boolean)
            _topBorder = v
            Me.Invalidate()
        End Set
    End Property

    Public Property BottomBorder() As Boolean
        Get
            Return _bottomBorder
        End Get
        Set(ByVal v As Boolean)
            _bottomBorder = v
            Me.Invalidate()
        End Set
    End Property

    Public Property RightBorderColor() As Color
        Get
            Return _rightBorderColor
        End Get
        Set(ByVal v As Color)
            _rightBorderColor = v
            Me.Invalidate()
        End Set
    End Property

    Public Property LeftBorderColor() As Color
        Get
            Return _leftBorderColor
        End Get
        Set(ByVal v As Color)
            _leftBorderColor = v
            Me.Invalidate()
        End Set
    End Property

    Public Property TopBorderColor() As Color
        Get
            Return _topBorderColor
        End Get
        Set(ByVal v As Color)
            _topBorderColor = v
            Me.Invalidate()
        End Set
    End Property

    Public Property BottomBorderColor() As Color
        Get
            Return _bottomBorderColor
        End Get
        Set(ByVal v As Color)
            _bottomBorderColor = v
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Base painting runs first so the border lines sit on top of the background; each Pen
        ' lives for one line only, through Using.
        MyBase.OnPaint(e)
        If Me.RightBorder Then
            Using p As New Pen(Me.RightBorderColor)
                ' Pixel coordinates end at Width - 1, so a 100-pixel-wide panel gets its right
                ' line at x = 99; the bottom line uses Height - 1 the same way.
                e.Graphics.DrawLine(p, Me.Width - 1, 0, Me.Width - 1, Me.Height)
            End Using
        End If
        If Me.LeftBorder Then
            Using p As New Pen(Me.LeftBorderColor)
                e.Graphics.DrawLine(p, 0, 0, 0, Me.Height)
            End Using
        End If
        If Me.TopBorder Then
            Using p As New Pen(Me.TopBorderColor)
                e.Graphics.DrawLine(p, 0, 0, Me.Width, 0)
            End Using
        End If
        If Me.BottomBorder Then
            Using p As New Pen(Me.BottomBorderColor)
                e.Graphics.DrawLine(p, 0, Me.Height - 1, Me.Width, Me.Height - 1)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Edges move with the size, so the whole panel is repainted rather than leaving old lines
        ' behind.
        Me.Invalidate()
    End Sub

End Class
End Namespace
