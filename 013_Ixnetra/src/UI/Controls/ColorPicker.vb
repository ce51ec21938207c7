Namespace UI.Controls
''' <summary>
''' A colour swatch: a click opens the colour dialog and the chosen colour becomes Color. When
''' several selected items disagree, DrawConflicted shows a hatched swatch until a colour is set.
''' </summary>
Public Class ColorPicker
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Color.Empty means no colour has been chosen; OnPaint then fills the swatch with the window
    ''' background.
    ''' </summary>
    Private _color As Color = Color.Empty
    ''' <summary>
    ''' Set by DrawConflicted and cleared by any assignment to Color, including one made from the
    ''' dialog.
    ''' </summary>
    Private _conflicted As Boolean = False

    Public Event ColorChanged As EventHandler

    Public Sub New()
        MyBase.New()
        Me.Size = New Size(32, 16)
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub

    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal Value As Color)
            _color = Value
            _conflicted = False
            Invalidate()
            ' Raised on every assignment, even when the new colour equals the old one.
            RaiseEvent ColorChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Sub DrawConflicted()
        _conflicted = True
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Width - 1 and Height - 1 keep the outline inside the client area.
        Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
        If _conflicted Then
            e.Graphics.FillRectangle(New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Gray, Color.White), r)
        ElseIf _color.IsEmpty Then
            e.Graphics.FillRectangle(SystemBrushes.Window, r)
        Else
            e.Graphics.FillRectangle(New SolidBrush(_color), r)
        End If
        e.Graphics.DrawRectangle(If(Enabled, Pens.Black, SystemPens.GrayText), r)
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim dlg As New ColorDialog
        dlg.FullOpen = True
        ' The dialog opens on the current colour only when one is set.
        If Not _color.IsEmpty Then dlg.Color = _color
        ' Cancelling the dialog leaves both the colour and the conflicted state as they were.
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            Me.Color = dlg.Color
        End If
        MyBase.OnClick(e)
    End Sub
End Class
End Namespace
