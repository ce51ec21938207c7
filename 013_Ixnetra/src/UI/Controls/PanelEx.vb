' A Panel subclass with a public Separator field set to 5; its paint and resize overrides pass
' straight through to the base Panel.
Namespace UI.Controls
Public Class PanelEx
    Inherits Panel

    Public Separator As Integer = 5
    Private _lastLeft As Integer = 0
    Private _lastTop As Integer = 0

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
    End Sub
End Class
End Namespace
