Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class nPanelBorderedActive
    Inherits nPanelBordered
    Implements IActiveBorderColor


    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ActiveBorder.UpdateColors(Me)
        MyBase.OnPaint(e)
    End Sub

    Public Property ActiveBorderColor() As Color Implements IActiveBorderColor.ActiveBorderColor
        Get
            Return Me.TopBorderColor
        End Get
        Set(ByVal Value As Color)
            ' Writes the fields directly, skipping the base setters' Invalidate, and copies one
            ' colour to all four edges; the getter reads back the top colour.
            _topBorderColor = Value
            _bottomBorderColor = Me.TopBorderColor
            _leftBorderColor = Me.TopBorderColor
            _rightBorderColor = Me.TopBorderColor
        End Set
    End Property

    Public Property ActiveBorderColorLight() As Color Implements IActiveBorderColor.ActiveBorderColorLight
        Get
            Return Nothing
        End Get
        Set(ByVal Value As Color)

        End Set
    End Property


    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
