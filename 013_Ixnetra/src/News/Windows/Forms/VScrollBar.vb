' Scrollbar whose constructor sets vertical orientation.
Namespace  News.Windows.Forms
Public Class VScrollBar
  Inherits Scrollbar

  Public Sub New()
    Me.Orientation = Scrollbar.OrientationMode.VERTICAL
  End Sub
End Class

End Namespace
