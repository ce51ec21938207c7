' A Scrollbar that sets its orientation to horizontal when it is constructed.
Namespace News.Windows.Forms
Public Class HScrollBar
    Inherits Scrollbar

    Public Sub New()
        MyBase.New()
        Me.Orientation = OrientationMode.HORIZONTAL
    End Sub
End Class
End Namespace
