Namespace News.Windows.Forms
	''' <summary>
	''' Repeats Image left to right from x = 0.
	''' </summary>
	Public Class nTile
		Inherits System.Windows.Forms.Control

		Private _Image As System.Drawing.Image
		<System.ComponentModel.Browsable(True)> _
		Public Property Vertical() As Boolean
			Get
				Return _vertical
			End Get
			Set(ByVal Value As Boolean)
				_vertical = Value
				Invalidate()
			End Set
		End Property

		<System.ComponentModel.Browsable(True)> _
		Public Property Image() As System.Drawing.Image
			Get
				Return _Image
			End Get
			Set(ByVal Value As System.Drawing.Image)
				_Image = Value
				Invalidate()
			End Set
		End Property

		Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			Dim i As Integer
			If _Image Is Nothing Then
				Exit Sub
			End If
			If _vertical = False Then
				i = 0
				' Only whole tiles that end at or before the right edge are drawn. Example: width 100
				' with 30-pixel tiles gives tiles at 0, 30 and 60, leaving 10 pixels blank. When
				' Vertical is True, nothing is drawn.
				Do While (i + _Image.Width) <= Me.Width
					e.Graphics.DrawImage(_Image, i, 0)
					i = i + _Image.Width
				Loop
			End If
		End Sub
		Private _vertical As Boolean = False

		Public Sub New()
			MyBase.New()
		End Sub

	End Class
End Namespace
