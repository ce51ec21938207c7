' Shows a right-aligned row of 16-pixel icons and raises ClickIcon with the index of the icon
' clicked. Icons live in _iconos, alongside parallel hover, visibility and enable arrays that
' AddIcon rebuilds each time. GetX places icons leftwards from the right-hand end image, skipping
' hidden ones, and all mouse handlers and DrawN rely on it. A click requires both the press and
' the release to land on the same enabled, visible icon; the pressed index is held in down between
' the two events.
Option Strict On

Namespace News.Windows.Forms
	Public Class nToolbar

		Public Delegate Sub DelegateInt(ByVal n As Integer)

		Public Event ClickIcon As DelegateInt

#Region "Miembros propios"
		Private _vertical As Boolean = False

		Public Property Vertical() As Boolean
			Get
				Return _vertical
			End Get
			Set(ByVal Value As Boolean)
				_vertical = Value
			End Set
		End Property

		''' <summary>
		''' Thickness is fixed at 24 pixels. In horizontal mode, imgRight is moved to the right
		''' edge, which moves every icon with it because GetX starts from imgRight.Left.
		''' </summary>
		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			MyBase.OnResize(e)

			If _vertical Then
				MyBase.Width = 24
			Else
				imgRight.Left = MyBase.Width - imgRight.Width
				MyBase.Height = 24
			End If
			MyBase.Invalidate()
		End Sub
		Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
			If _hover IsNot Nothing Then
				System.Array.Clear(_hover, 0, _hover.Length)
			End If
			MyBase.Invalidate()
			MyBase.OnMouseLeave(e)

		End Sub
		Private _iconos As New System.Collections.ArrayList
		Private _hover() As Boolean
		Private _visible() As Boolean
		Private _enable() As Boolean

		Private down As Integer = -1

		Public Sub New()
			InitializeComponent()
			If CurrentMachine.ScreenColors <= 256 Then
				imgRight.Image = Nothing
				imgLeft.Image = Nothing
				imgRight.BackColor = Paleta.GrisPocosColores
				imgLeft.BackColor = Paleta.GrisPocosColores
				MyBase.BackColor = Paleta.GrisPocosColores
			End If

		End Sub
		''' <summary>
		''' Sets the flag without repainting. The index must refer to an icon already added, and
		''' calling this before any AddIcon fails because the array is Nothing.
		''' </summary>
		Public Shadows Sub Enable(ByVal index As Integer, ByVal value As Boolean)
			_enable(index) = value
		End Sub
		''' <summary>
		''' Only the image list is emptied; the flag arrays keep their old length until the next
		''' AddIcon.
		''' </summary>
		Public Sub ClearIcons()
			_iconos.Clear()
		End Sub

		Public Sub AddIcon(ByVal i As System.Drawing.Image)
			' Inserting at 0 makes the newest icon index 0, the leftmost, and shifts earlier
			' indices up by one. The arrays are then rebuilt, so all earlier Enable and
			' SetIconVisible choices are reset to True.
			_iconos.Insert(0, i)
			_hover = New Boolean(_iconos.Count - 1) {}
			_visible = New Boolean(_hover.Length - 1) {}
			_enable = New Boolean(_hover.Length - 1) {}
			Dim n As Integer
			For n = 0 To _visible.Length - 1
				_visible(n) = True
				_enable(n) = True
			Next


		End Sub

		Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			Dim n As Integer
			MyBase.OnPaint(e)

			For n = 0 To _iconos.Count - 1
				DrawN(n, e.Graphics, False)
			Next
		End Sub

		''' <summary>
		''' The background under the icon is repainted first to erase the previous drawing. A
		''' hovered icon that is not pressed gets a second copy offset one pixel up and to the left.
		''' </summary>
		Private Sub DrawN(ByVal n As Integer, ByVal g As System.Drawing.Graphics, ByVal down As Boolean)
			If _visible(n) = False Then
				Exit Sub
			End If
			Dim e As System.Windows.Forms.PaintEventArgs = New System.Windows.Forms.PaintEventArgs(g, New System.Drawing.Rectangle(Me.GetX(n) - 1, 3, 16, 17))
			MyBase.InvokePaintBackground(Me, e)
			g.DrawImage(CType(_iconos(n), System.Drawing.Image), Me.GetX(n), 4)
			If _hover(n) AndAlso down = False Then
				g.DrawImage(CType(_iconos(n), System.Drawing.Image), Me.GetX(n) - 1, 3)
			End If

		End Sub


		Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim n As Integer
			For n = 0 To _iconos.Count - 1
				If _enable(n) = True AndAlso _visible(n) = True Then
					Dim r As System.Drawing.Rectangle = New System.Drawing.Rectangle(GetX(n) - 1, 3, 17, 17)
					If (r.Contains(e.X, e.Y)) Then
						Using g As System.Drawing.Graphics = MyBase.CreateGraphics
							DrawN(n, g, True)
						End Using
						down = n
					End If
				End If
			Next
		End Sub

		Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim n As Integer
			For n = 0 To _iconos.Count - 1
				Dim r As System.Drawing.Rectangle = New System.Drawing.Rectangle(Me.GetX(n) - 1, 3, 17, 17)
				If (r.Contains(e.X, e.Y)) Then
					Using g As System.Drawing.Graphics = MyBase.CreateGraphics
						DrawN(n, g, False)
					End Using
					' The click is raised only when the release lands on the same icon that was
					' pressed.
					If down = n AndAlso _enable(n) = True AndAlso _visible(n) = True Then
						OnClickIcon(n)
					End If
				End If
			Next
			' Reset on every release, so a later release cannot match a stale press.
			down = -1
		End Sub

		Private Sub OnClickIcon(ByVal n As Integer)
			RaiseEvent ClickIcon(n)
		End Sub

		''' <summary>
		''' Each visible icon to the right of n pushes it 24 pixels further left. Example: with
		''' imgRight.Left at 300 and three visible icons, index 2 is at 283, index 1 at 259 and
		''' index 0 at 235.
		''' </summary>
		Private Function GetX(ByVal n As Integer) As Integer
			Dim r As Integer = Me.imgRight.Left - 17
			Dim i As Integer
			For i = _visible.Length - 1 To n + 1 Step -1
				If _visible(i) = True Then
					r = r - 24
				End If
			Next
			Return r
		End Function

		Public Sub SetIconVisible(ByVal n As Integer, ByVal value As Boolean)
			If _visible Is Nothing Then
				Exit Sub
			End If
			If n < _visible.Length Then
				If _visible(n) <> value Then
					_visible(n) = value
					MyBase.Invalidate()
				End If
			End If
		End Sub
		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim n As Integer
			For n = 0 To _iconos.Count - 1
				Dim nx As Integer = Me.GetX(n)
				If _visible(n) = True AndAlso _enable(n) = True Then
					Dim flag As Boolean
					' The hover area is the 16 by 16 image at (nx, 4); only icons whose hover
					' state changes are redrawn.
					If (e.Y >= 4 AndAlso e.Y < 20) AndAlso (e.X >= nx AndAlso e.X < (nx + 16)) Then
						flag = True
					Else
						flag = False
					End If
					If _hover(n) <> flag Then
						_hover(n) = flag
						Using g As System.Drawing.Graphics = MyBase.CreateGraphics
							Dim pa As New System.Windows.Forms.PaintEventArgs(g, New System.Drawing.Rectangle(Me.GetX(n), 4, 17, 17))
							MyBase.InvokePaintBackground(Me, pa)
							DrawN(n, g, False)
						End Using
					End If
				End If
			Next

		End Sub

#End Region

	End Class
End Namespace
