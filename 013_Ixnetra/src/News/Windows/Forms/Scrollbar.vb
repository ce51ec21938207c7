Namespace News.Windows.Forms
''' <summary>
''' Base of HScrollBar and VScrollBar: a scroll bar whose direction is chosen by Orientation.
''' It shows the standard bar of that direction and passes its range, position and Scroll on.
''' </summary>
Public Class Scrollbar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Chooses whether CreateBar builds an HScrollBar or a VScrollBar.
    ''' </summary>
    Public Enum OrientationMode
        HORIZONTAL
        VERTICAL
    End Enum

    ''' <summary>
    ''' Vertical by default, so the constructor builds a VScrollBar.
    ''' </summary>
    Private _orientation As OrientationMode = OrientationMode.VERTICAL
    ''' <summary>
    ''' WithEvents keeps _bar_Scroll attached to whichever bar CreateBar last assigned.
    ''' </summary>
    Private WithEvents _bar As System.Windows.Forms.ScrollBar

    Public Event Scroll As ScrollEventHandler

    Public Sub New()
        MyBase.New()
        CreateBar()
    End Sub

    Public Property Orientation() As OrientationMode
        Get
            Return _orientation
        End Get
        Set(ByVal Value As OrientationMode)
            ' Setting the same direction again does not rebuild the bar.
            If Value = _orientation Then Return
            _orientation = Value
            CreateBar()
        End Set
    End Property

    ''' <summary>
    ''' Replaces the inner bar with one of the current direction, keeping its range and position.
    ''' </summary>
    Private Sub CreateBar()
        Dim old As System.Windows.Forms.ScrollBar = _bar
        If _orientation = OrientationMode.HORIZONTAL Then
            _bar = New System.Windows.Forms.HScrollBar
            ' Only the thickness across the bar follows the standard bar; the length stays the
            ' control's own.
            Me.Height = _bar.Height
        Else
            _bar = New System.Windows.Forms.VScrollBar
            Me.Width = _bar.Width
        End If
        _bar.Dock = DockStyle.Fill
        If Not old Is Nothing Then
            ' Minimum and Maximum are copied before Value, so the position is set inside a range
            ' that already matches the old bar's.
            _bar.Minimum = old.Minimum
            _bar.Maximum = old.Maximum
            _bar.LargeChange = old.LargeChange
            _bar.SmallChange = old.SmallChange
            _bar.Value = old.Value
            ' The old bar is removed before it is disposed, so the control holds one bar at a
            ' time.
            Me.Controls.Remove(old)
            old.Dispose()
        End If
        Me.Controls.Add(_bar)
    End Sub

    ''' <summary>
    ''' These properties pass straight through to the current inner bar; their values carry over an
    ''' orientation change only through CreateBar's copy.
    ''' </summary>
    Public Property Minimum() As Integer
        Get
            Return _bar.Minimum
        End Get
        Set(ByVal Value As Integer)
            _bar.Minimum = Value
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _bar.Maximum
        End Get
        Set(ByVal Value As Integer)
            _bar.Maximum = Value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _bar.Value
        End Get
        Set(ByVal Value As Integer)
            _bar.Value = Value
        End Set
    End Property

    Public Property LargeChange() As Integer
        Get
            Return _bar.LargeChange
        End Get
        Set(ByVal Value As Integer)
            _bar.LargeChange = Value
        End Set
    End Property

    Public Property SmallChange() As Integer
        Get
            Return _bar.SmallChange
        End Get
        Set(ByVal Value As Integer)
            _bar.SmallChange = Value
        End Set
    End Property

    Private Sub _bar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles _bar.Scroll
        ' Raised again with this control as sender, so handlers see the wrapper rather than the
        ' inner bar.
        RaiseEvent Scroll(Me, e)
    End Sub
End Class
End Namespace
