' Owner-drawn drop-down list for choosing a line style. Populate fills it with five DashStyle
' values, optionally after a blank entry. OnDrawItem draws each entry as a sample line, and
' OnSelectedIndexChanged records the choice in the read-only DashStyle property.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace UI.Controls

	Public Class BorderComboBox
		Inherits System.Windows.Forms.ComboBox

#Region " Control variables and properties "

		Private _ds As DashStyle = Drawing2D.DashStyle.Solid

		Public ReadOnly Property DashStyle() As System.Drawing.Drawing2D.DashStyle
			Get
				Return _ds
			End Get
		End Property

#End Region

#Region " Main Body "

		Public Sub New()
			Me.MaxDropDownItems = 20
			Me.IntegralHeight = False
			Me.Sorted = False
			Me.DropDownStyle = ComboBoxStyle.DropDownList
			Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
		End Sub

  Public Sub Populate(ByVal firstBlank As Boolean)
   If (firstBlank) Then
    ' The blank is a String, not a DashStyle. OnDrawItem skips its custom drawing, and selecting
    ' it leaves _ds at its previous value.
    Me.Items.Add("")
   End If
   Me.Items.Add(Drawing2D.DashStyle.Solid)
   Me.Items.Add(Drawing2D.DashStyle.Dash)
   Me.Items.Add(Drawing2D.DashStyle.DashDot)
   Me.Items.Add(Drawing2D.DashStyle.DashDotDot)
   Me.Items.Add(Drawing2D.DashStyle.Dot)
   ' Selecting index 0 raises OnSelectedIndexChanged. Calling Populate twice appends a second set
   ' of entries.
   Me.SelectedIndex = 0
  End Sub

		Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
			If e.Index > -1 AndAlso TypeOf Items(e.Index) Is DashStyle Then
				Dim color As Color
				If (e.State And DrawItemState.Focus) = 0 Then
					e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
					color = Color.Black
				Else
					e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
					e.DrawFocusRectangle()
					color = SystemColors.HighlightText
				End If
				Using pen As Pen = New Pen(color, 2)
				pen.DashStyle = CType(Items(e.Index), DashStyle)
				' The line is 2 pixels wide, runs 10 pixels in from each side and sits at the
				' vertical middle of the item bounds.
				e.Graphics.DrawLine(pen, e.Bounds.Left + 10, (e.Bounds.Top + e.Bounds.Bottom) \ 2, e.Bounds.Right - 10, (e.Bounds.Top + e.Bounds.Bottom) \ 2)
				End Using
			End If
			MyBase.OnDrawItem(e)
		End Sub

		Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
			If SelectedItem IsNot Nothing AndAlso SelectedItem.ToString() <> "" Then
				_ds = CType(SelectedItem, DashStyle)
			End If
			MyBase.OnSelectedIndexChanged(e)
		End Sub

#End Region

	End Class

End Namespace
