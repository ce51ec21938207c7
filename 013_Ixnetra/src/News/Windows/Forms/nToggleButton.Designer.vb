Namespace News.Windows.Forms
	Partial Class nToggleButton
		Inherits nButton

		Private components As System.ComponentModel.Container = Nothing

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private Sub InitializeComponent()
			components = New System.ComponentModel.Container
		End Sub
	End Class
End Namespace
