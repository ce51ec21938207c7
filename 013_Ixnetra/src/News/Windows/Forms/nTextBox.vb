' Wraps a designer-created inner TextBox inside a panel so that the control's own background shows
' as a thin frame around it. The base BackColor serves as that frame color and is exposed as
' ActiveBorderColor, while the shadowed BackColor and the text properties pass straight through to
' the inner TextBox. GotFocus, Click and TextChanged from the inner box, and Click from the panel,
' are re-raised as this control's own shadowed events with Me as sender. Resizing keeps the outer
' height tied to the inner box's height.
Namespace News.Windows.Forms
	Public Class nTextBox
		Implements IActiveBorderColor

		Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			' ActiveBorder.UpdateColors receives this control on every repaint, ahead of the base
			' paint.
			Ixnetra.News.Windows.Forms.ActiveBorder.UpdateColors(Me)
			MyBase.OnPaint(e)
		End Sub

		''' <summary>
		''' MyBase.BackColor is set before InitializeComponent, so the frame starts as WindowFrame;
		''' ActiveBorderColor later reads and writes this same value.
		''' </summary>
		Public Sub New()
			'
			' Required for Windows Form Designer support
			'
			MyBase.BackColor = System.Drawing.SystemColors.WindowFrame
			InitializeComponent()
			' Handlers can only be attached after InitializeComponent, because innerTextbox and
			' panel1 exist only once it has run. The panel's Click goes to the same handler, so
			' clicks on the panel margin around the text box also count as clicks on the control.
			AddHandler innerTextbox.GotFocus, AddressOf innerTextbox_GotFocus
			AddHandler innerTextbox.Click, AddressOf innerTextbox_Click
			AddHandler panel1.Click, AddressOf innerTextbox_Click
			AddHandler innerTextbox.TextChanged, AddressOf innerTextbox_TextChanged
		End Sub

		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			Resizing()
			MyBase.OnResize(e)
		End Sub

		''' <summary>
		''' Heights are derived inside out and widths outside in. Example: an inner height of 20 and
		''' a control width of 200 give a 22 by 198 panel, a control height of 24 and an inner width
		''' of 194. Setting MyBase.Height here overrides any height the caller chose, and the nested
		''' OnResize it triggers recomputes the same sizes.
		''' </summary>
		Private Sub Resizing()
			panel1.Height = innerTextbox.Height + 2
			MyBase.Height = panel1.Height + 2

			panel1.Width = MyBase.Width - 2
			innerTextbox.Width = panel1.Width - 4
		End Sub

		''' <summary>
		''' Selecting everything on focus means the first keystroke after tabbing in replaces the
		''' existing text.
		''' </summary>
		Private Sub innerTextbox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
			innerTextbox.SelectAll()
			RaiseEvent GotFocus(Me, e)
		End Sub

		Public Overrides Property ForeColor() As System.Drawing.Color
			Get
				Return innerTextbox.ForeColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				innerTextbox.ForeColor = Value
			End Set
		End Property

		''' <summary>
		''' Shadows rather than overrides, so the base BackColor, which is the frame, is left
		''' untouched; the getter reports the inner box's color.
		''' </summary>
		Public Shadows Property BackColor() As System.Drawing.Color
			Get
				Return innerTextbox.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				panel1.BackColor = Value
				innerTextbox.BackColor = Value
			End Set
		End Property

		Public Property MaxLength() As Integer
			Get
				Return innerTextbox.MaxLength
			End Get
			Set(ByVal Value As Integer)
				innerTextbox.MaxLength = Value
			End Set
		End Property

		Public ReadOnly Property SelectedText() As String
			Get
				Return innerTextbox.SelectedText
			End Get
		End Property


		Public Property SelectionLength() As Integer
			Get
				Return innerTextbox.SelectionLength
			End Get
			Set(ByVal Value As Integer)
				innerTextbox.SelectionLength = Value
			End Set
		End Property

		Public Overrides Property Text() As String
			Get
				Return innerTextbox.Text
			End Get
			Set(ByVal Value As String)
				innerTextbox.Text = Value
			End Set
		End Property

		Public ReadOnly Property TextLength() As Integer
			Get
				Return innerTextbox.TextLength
			End Get
		End Property
		Public Property PasswordChar() As Char
			Get
				Return innerTextbox.PasswordChar
			End Get
			Set(ByVal Value As Char)
				innerTextbox.PasswordChar = Value
			End Set
		End Property
		Public Property Modified() As Boolean
			Get
				Return innerTextbox.Modified
			End Get
			Set(ByVal Value As Boolean)
				innerTextbox.Modified = Value
			End Set
		End Property

		Public Property [ReadOnly]() As Boolean
			Get
				Return innerTextbox.ReadOnly
			End Get
			Set(ByVal Value As Boolean)
				innerTextbox.ReadOnly = Value
			End Set
		End Property
		Public Property SelectionStart() As Integer
			Get
				Return innerTextbox.SelectionStart
			End Get

			Set(ByVal Value As Integer)
				innerTextbox.SelectionStart = Value
			End Set
		End Property

		Public Property TextAlign() As System.Windows.Forms.HorizontalAlignment
			Get
				Return innerTextbox.TextAlign
			End Get
			Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
				innerTextbox.TextAlign = Value
			End Set
		End Property

		Public Property WordWrap() As Boolean
			Get
				Return innerTextbox.WordWrap
			End Get
			Set(ByVal Value As Boolean)
				innerTextbox.WordWrap = Value
			End Set
		End Property

		' Methods
		Public Sub SelectAll()
			innerTextbox.SelectAll()
		End Sub


		Public Shadows Sub [Select]()
			innerTextbox.Select()
		End Sub

		Public Shadows Sub [Select](ByVal start As Integer, ByVal length As Integer)
			innerTextbox.Select(start, length)
		End Sub

		Private Sub innerTextbox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			RaiseEvent Click(Me, e)
		End Sub

		Private Sub innerTextbox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			RaiseEvent TextChanged(Me, e)
		End Sub

		Public Shadows Event GotFocus As EventHandler
		Public Shadows Event [Click] As EventHandler
		Public Shadows Event TextChanged As EventHandler

		''' <summary>
		''' The frame color is the base BackColor itself rather than a separate field, so setting it
		''' recolors the area visible around the panel.
		''' </summary>
		Public Property ActiveBorderColor() As System.Drawing.Color Implements IActiveBorderColor.ActiveBorderColor
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				MyBase.BackColor = Value
			End Set
		End Property

		''' <summary>
		''' Stored only to satisfy IActiveBorderColor; nothing in this class reads it.
		''' </summary>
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
