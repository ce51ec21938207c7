' Draws a title strip: eight image pieces are laid out around the edges, and the Text is painted
' at the left in ActiveBorderColor. The piece bitmaps are loaded once into shared fields and
' assigned to each instance in the constructor. On displays with 256 colors or fewer, the pieces
' are hidden and a single-line border is used instead. Height is recalculated from the font on
' every resize, and the bottom and right pieces are repositioned to match.
Imports Ixnetra.News.UI.Components

Namespace News.Windows.Forms
	Public Class nTitle
		Implements IActiveBorderColor

		Private Const C_Pushed As Integer = 1
		Private Const C_UnPushed As Integer = 0

		''' <summary>
		''' Shared initializers run once for the type, so every instance shows the same Image
		''' objects.
		''' </summary>
		Friend Shared ImagesA1 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarA1")
		Friend Shared ImagesA2 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarA2")
		Friend Shared ImagesA3 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarA3")

		Friend Shared ImagesB1 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarB1")
		Friend Shared ImagesB3 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarB3")

		Friend Shared ImagesC1 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarC1")
		Friend Shared ImagesC2 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarC2")
		Friend Shared ImagesC3 As System.Drawing.Image = ResourceLoader.LoadBitmap("TitleBarC3")

		Public Sub New()
			MyBase.Text = Name
			Me.TabStop = False
			InitializeComponent()

			A1.Image = ImagesA1
			A2.Image = ImagesA2
			A3.Image = ImagesA3
			B1.Image = ImagesB1
			B3.Image = ImagesB3
			C1.Image = ImagesC1
			C2.Image = ImagesC2
			C3.Image = ImagesC3
			If CurrentMachine.ScreenColors <= 256 Then
				MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
				A1.Visible = False
				A2.Visible = False
				A3.Visible = False
				B1.Visible = False
				B3.Visible = False
				C1.Visible = False
				C2.Visible = False
				C3.Visible = False
			End If
		End Sub

		''' <summary>
		''' The setter ignores Value: it always applies a fixed light gray, or
		''' Paleta.GrisPocosColores on 256-color displays, so callers cannot choose the background.
		''' </summary>
		Public Overrides Property BackColor() As System.Drawing.Color
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				If CurrentMachine.ScreenColors > 256 Then
					MyBase.BackColor = System.Drawing.Color.FromArgb(231, 227, 231)
				Else
					MyBase.BackColor = Paleta.GrisPocosColores
				End If
			End Set
		End Property

		<System.ComponentModel.Browsable(True)> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal Value As String)
				MyBase.Text = Value
				' Invalidate is needed because OnPaint draws the text itself, so a new value would
				' not otherwise appear.
				Invalidate()
			End Set
		End Property

		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			Resizing()
			MyBase.OnResize(e)
		End Sub

		''' <summary>
		''' Height is one measured line of the font plus 7 pixels; for example, a measured height of
		''' 13.2 gives 20. Setting Height fires OnResize again, which computes the same value. C1
		''' and C3 are both placed from C3's width, so they share a left edge.
		''' </summary>
		Private Sub Resizing()
			SuspendLayout()
			Dim stringSize As SizeF
			Using g As System.Drawing.Graphics = CreateGraphics()
				stringSize = g.MeasureString("A", Font)
			End Using
			MyBase.Height = CInt(stringSize.Height) + 7
			A3.Top = MyBase.Height - A3.Height
			B3.Top = MyBase.Height - B3.Height
			C3.Top = MyBase.Height - C3.Height
			C3.Left = MyBase.Width - C3.Width
			C1.Left = MyBase.Width - C3.Width
			ResumeLayout()
		End Sub

		Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			Ixnetra.News.Windows.Forms.ActiveBorder.UpdateColors(Me)
			Dim sfChars As System.Drawing.StringFormat = System.Drawing.StringFormat.GenericDefault
			sfChars.Alignment = Drawing.StringAlignment.Near
			sfChars.LineAlignment = Drawing.StringAlignment.Near
			sfChars.FormatFlags = sfChars.FormatFlags Or Drawing.StringFormatFlags.NoWrap
			Dim strsize As Drawing.SizeF = e.Graphics.MeasureString(Me.Text, Me.Font, New Drawing.Point(0, 0), sfChars)

			' Text starts 7 pixels from the left and is centered vertically: with Height 20 and a
			' measured height of 13.6, y = 10 - 6 = 4.
			Dim rect As New System.Drawing.Point(7, Me.Height \ 2 - CInt(Fix(strsize.Height / 2)))

			Using textBrush As New SolidBrush(Me.ActiveBorderColor)
				e.Graphics.DrawString(Me.Text, Me.Font, textBrush, rect, sfChars)
			End Using
		End Sub

		''' <summary>
		''' Used as the text color in OnPaint; defaults to the system window text color.
		''' </summary>
		Private _activeBorderColor As System.Drawing.Color = SystemColors.WindowText

		Public Property ActiveBorderColor() As System.Drawing.Color Implements IActiveBorderColor.ActiveBorderColor
			Get
				Return _activeBorderColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				_activeBorderColor = Value
			End Set
		End Property

		Private _activeBorderColorLight As System.Drawing.Color
		Public Property ActiveBorderColorLight() As System.Drawing.Color Implements IActiveBorderColor.ActiveBorderColorLight
			Get
				Return _activeBorderColorLight
			End Get
			Set(ByVal Value As System.Drawing.Color)
				_activeBorderColorLight = Value
			End Set
		End Property

	End Class
End Namespace
