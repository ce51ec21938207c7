Namespace News.UI.Components.Ixnetra.News.Charting

	Partial Public Class Legend
		Inherits System.Windows.Forms.UserControl

		''' <summary>
		''' Required designer variable.
		''' </summary>
		Private components As System.ComponentModel.Container = Nothing

		''' <summary>
		''' Clean up any resources being used.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If components IsNot Nothing Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

#Region "Component Designer generated code"
		''' <summary>
		''' Required method for Designer support - do not modify
		''' the contents of this method with the code editor.
		''' </summary>
		Private Sub InitializeComponent()
			Me.Name = "Legend"
			Me.Size = New System.Drawing.Size(272, 208)
			AddHandler Me.Paint, New System.Windows.Forms.PaintEventHandler(AddressOf Me.Legend_Paint)

		End Sub
#End Region

	End Class
End Namespace
