' A line control whose color is its BackColor, exposed as ActiveBorderColor. Each paint first
' copies colors from IActiveBorderColor ancestors, so the line takes the outermost ancestor's
' color; without one it keeps its starting Blue.
Imports System.Drawing
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class nLine
    Implements IActiveBorderColor

    ''' <summary>
    ''' Holds the light color for the interface; unlike ActiveBorderColor, it is not tied to
    ''' BackColor.
    ''' </summary>
    Private _activeBorderColorLight As System.Drawing.Color

    '<!-- On Paint -->
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Pulled on every paint so the line follows the ancestors' current colors.
        ActiveBorder.UpdateColors(Me)
        MyBase.OnPaint(e)
    End Sub

    '<!-- Constructor -->
    Public Sub New()
        MyBase.New()

        BackColor = System.Drawing.Color.Blue
        TabStop = False

        InitializeComponent()
    End Sub

    '<!-- Properties -->
    Public Property ActiveBorderColor() As Color Implements IActiveBorderColor.ActiveBorderColor
        Get
            Return BackColor
        End Get
        Set(ByVal Value As Color)
            BackColor = Value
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
End Class
End Namespace
