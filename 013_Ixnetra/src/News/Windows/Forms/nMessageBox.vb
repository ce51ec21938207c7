' Shows a modal message box built on this form, through static Show overloads that mirror
' MessageBox.Show and all lead into the six-argument version. That version fills a new instance
' with caption, text, buttons, icon and default button, then calls OrderControls to size the form
' and place its controls. It then either shows the form modally or takes the next answer from a
' shared queue. When the text holds an HTML page, the caption comes from its title and the text
' from the "Parser Error Message:" paragraph. Button handlers set Result, which stores the answer
' and closes the form.
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Imports Ixnetra.News.Resources

Namespace News.Windows.Forms

	Public Class nMessageBox
		'************************************************************************
		' Methods
		'************************************************************************

		Public Sub New()
			InitializeComponent()
		End Sub

		#Region " Answer queue management "

		''' <summary>
		''' Shared first-in, first-out list of results that Show uses instead of displaying the
		''' dialog, so it is drained by every Show call from any caller until emptied or cleared.
		''' </summary>
		Private Shared answers as ArrayList = new ArrayList

		Shared Public Sub AddToAnswerQueue(ByVal res as DialogResult)
			' None is dropped, so every queued entry is a real answer that Show can return.
			If res <> DialogResult.None Then
				answers.add(res)
			End if
		End Sub

		Shared Public Sub ClearAnswersQueue()
			answers.Clear
		End sub
		#End Region

		''' <summary>
		''' Each shorter overload adds one MessageBox-style default and passes on: empty caption, OK
		''' only, no icon, first button as default, DefaultDesktopOnly.
		''' </summary>
		Overloads Public Shared Function Show(ByVal text As String) As Dialogresult
			Return Show(text, "")
		End Function

		'Overloaded Show
		Overloads Public Shared Function Show(ByVal text As String, ByVal caption As String) As Dialogresult
			Return Show(text, caption, MessageBoxButtons.OK)
		End Function

		'Overloaded Show
		Overloads Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons) As DialogResult
			Return Show(text, caption, buttons, MessageBoxIcon.None)
		End Function

		'Overloaded Show
		Overloads Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
			Return Show(text, caption, buttons, icon, MessageBoxDefaultButton.Button1)
		End Function

		'Overloaded Show
		Overloads Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
			Return Show(text, caption, buttons, icon, defaultButton, MessageBoxOptions.DefaultDesktopOnly)
		End Function

		'Overloaded Show
		Overloads Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal options as MessageBoxOptions) as DialogResult
			'Since we are implementing the features of the MessageBox
			'using our own form, we need to set the owner and the suggested
			'parent center position
			Dim msg As New nMessageBox

			' The HTML path is taken only when text has both an opening and a closing tag named
			' text/html with something between them; otherwise caption and text are used as given.
			If ExtractHTMLTag(text, "text/html") <> "" Then
				msg.Caption = ExtractHTMLTag(text, "title")
				' For "...Parser Error Message: Bad input<br>...", the paragraph is " Bad input",
				' which is then trimmed and has any "</b>" removed.
				msg.DisplayText = StripHTMLTags(ExtractHTMLParagraph(text, "Parser Error Message:").Trim())
			Else
				msg.Caption = caption
				msg.DisplayText = text
			End If
			' Buttons must be set before DefaultButton, which indexes the list the Buttons setter
			' builds. The icon must be set before OrderControls, which reads _IconIsVisible.
			msg.Buttons = buttons
			msg.MessageBoxIcon = icon
			msg.DefaultButton = defaultButton
			msg.Options = options
			msg.OrderControls()
			' A queued answer is removed and returned without the form ever being shown; setting
			' Result also calls Close on the unshown form.
			If answers.Count > 0 Then
				msg.Result = CType(answers.Item(0), DialogResult)
				answers.RemoveAt(0)
			Else
				msg.ShowDialog()
			End if
			' Stays Cancel, its initial value, unless a handler or a queued answer set it.
			Dim res As DialogResult = msg.Result
			' The bitmap made by the MessageBoxIcon setter is disposed along with the form.
			If Not msg.pctIcon.Image Is Nothing Then msg.pctIcon.Image.Dispose()
			msg.Dispose()
			Return res
		End Function

		private shared function StripHTMLTags(ByVal html As String) As String
			' This is ugly but serves an elegant purpose
			Return html.Replace("</b>", "")
		end function

		private shared function ExtractHTMLParagraph(ByVal html As String, ByVal startingText as String) As String
			' This is ugly but serves an elegant purpose
			Dim indexBegin as Integer = html.IndexOf(startingText)
			' A missing marker gives -1 from IndexOf, which ends here with an empty result.
			if indexBegin <= 0 then return ""
			Dim indexEnd as Integer = html.IndexOf("<br>", indexBegin)
			' The paragraph ends at the first "<br>" after the marker, or else at the first "</p>"
			' after it.
			if indexEnd = -1 then indexEnd = html.IndexOf("</p>", indexBegin)
			if indexEnd = -1 then return ""
			' For "x Parser Error Message: Bad<br>", the marker is at 2 with length 22, so the
			' substring runs from 24 up to the "<br>" at 28 and returns " Bad".
			Return html.Substring(indexBegin + startingText.Length, indexEnd - (indexBegin + startingText.Length))
		End Function

		private shared Function ExtractHTMLTag(ByVal html As String, ByVal tag As String) As String
			' Matches an opening tag with optional spaces after "<" and any attributes, for
			' example "<title>" or "< title lang=en>".
			Dim pattern As String = "(<\s*" + tag + "[^>]*>)"
			Dim tagRegex As Regex = New Regex(pattern)
			' Matching runs on a lowercased copy so tag case does not matter; the indexes found
			' are then applied to the original string to keep its case.
			Dim m as Match = tagRegex.Match(html.tolower)

			If m.Length <= 0 Then
				Return ""
			End If

			pattern = "(</\s*" + tag + "[^>]*>)"
			tagRegex = New Regex(pattern)
			Dim e as Match = tagRegex.Match(html.tolower)

			If e.Length <= 0 Then
				Return ""
			End If

			' For "<title>Err</title>", the opening match is at 0 with length 7 and the closing
			' match is at 10, so Substring(7, 3) returns "Err".
			Return html.Substring(m.Index + m.Length, e.Index - (m.Index + m.Length))
		End Function

		'Caption property
		Public Property Caption() As String
			Get
				Return Me.Text
			End Get

			Set(ByVal Value As String)
				Me.Text = Value
			End Set

		End Property

		'Text property
		Public Property DisplayText() As String
			Get
				Return lblMessage.Text
			End Get

			Set(ByVal Value As String)
				lblMessage.Text = Value
			End Set

		End Property

		Private _buttons As MessageBoxButtons
		'Buttons property
		Public Property Buttons() As MessageBoxButtons
			Get
				Return _buttons
			End Get

			Set(ByVal Value As MessageBoxButtons)
				' Rebuilds _activeButtons in display order; DefaultButton and OrderControls rely
				' on that order.
				_buttons = Value
				'clear all the buttons from the array
				_activeButtons.Clear()

				'Add the buttons to the array that will be
				'displayed on the form
				Select Case _buttons
					Case MessageBoxButtons.AbortRetryIgnore
						_activeButtons.Add(btnAbort)
						_activeButtons.Add(btnRetry)
						_activeButtons.Add(btnIgnore)
					Case MessageBoxButtons.OK
						_activeButtons.Add(btnOK)
					Case MessageBoxButtons.OKCancel
						_activeButtons.Add(btnOK)
						_activeButtons.Add(btnCancel)
					Case MessageBoxButtons.RetryCancel
						_activeButtons.Add(btnRetry)
						_activeButtons.Add(btnCancel)
					Case MessageBoxButtons.YesNo
						_activeButtons.Add(btnYes)
						_activeButtons.Add(btnNo)
					Case MessageBoxButtons.YesNoCancel
						_activeButtons.Add(btnYes)
						_activeButtons.Add(btnNo)
						_activeButtons.Add(btnCancel)
				End Select

				'Now that the active buttons are set,
				'make them visible
				HideAllButtons()
				Dim btn As Button
				For Each btn in _activeButtons
					btn.Visible = true
				Next

				'Set cancel button
				If _activeButtons.Contains(btnCancel) Then
					Me.CancelButton = btnCancel
				Elseif _activeButtons.Contains(btnNo) then
					Me.CancelButton = btnNo
				End If

				'set accept button

				If _activeButtons.Contains(btnOK) Then
					Me.Acceptbutton = btnOK
				ElseIf  _activeButtons.Contains(btnYes) then
					Me.AcceptButton = btnYes
				End If

			End Set
		End Property

		Private Sub HideAllButtons()
			' Relies on the second control of the form being the panel that holds the buttons; any
			' other control there makes this cast throw.
			Dim p As Panel = CType(Me.Controls(1), Panel)
			Dim c As Control
			For Each c in p.Controls
				If TypeOf c Is Button Then
					Dim b As Button = CType(c, Button)
					b.Visible = False
				End If
			Next
		End Sub

		'Icon Property
		Private _icon As MessageBoxIcon
		Private _IconIsVisible As Boolean = True
		Public Property MessageBoxIcon() As MessageBoxIcon
			Get
				Return _icon
			End Get
			Set(ByVal Value As MessageBoxIcon)
				_icon = Value
				' Clears the previous image and visibility so that a second assignment starts
				' fresh.
				pctIcon.Image = Nothing
				_IconIsVisible = True
				pctIcon.Visible = True
				' MessageBoxIcon values share numbers, so Error and Hand fall under Stop, Warning
				' under Exclamation, and Asterisk under Information.
				Select Case _icon
					Case MessageBoxIcon.None
						_IconIsVisible = False
						pctIcon.Visible = False
					Case MessageBoxIcon.Stop
						pctIcon.Image = SystemIcons.Error.ToBitmap
					Case MessageBoxIcon.Exclamation
						pctIcon.Image = SystemIcons.Exclamation.ToBitmap
					Case MessageBoxIcon.Information
						pctIcon.Image = SystemIcons.Information.ToBitmap
					Case MessageBoxIcon.Question
						pctIcon.Image = SystemIcons.Question.ToBitmap
					Case Else
						' Any value outside these cases stops Show before the form is displayed.
						Throw New Exception("Icon " + _icon.ToString + " not supported by nMessageBox")
				End Select
			End Set
		End Property

		'DefaultButton Property
		Private _defaultButton As MessageBoxDefaultButton
		Public Property DefaultButton() As MessageBoxDefaultButton
			Get
				Return _defaultButton
			End Get
			Set(ByVal Value As MessageBoxDefaultButton)
				_defaultButton = Value
				' Gives focus to the first, second or third active button; a position beyond the
				' number of shown buttons is ignored.
				Select Case _defaultButton
					Case MessageBoxDefaultButton.Button1
						If _activeButtons.Count > 0 Then
							CType(_activeButtons(0), Button).Select()
						End If
					Case MessageBoxDefaultButton.Button2
						If _activeButtons.Count > 1 Then
							CType(_activeButtons(1), Button).Select()
						End If
					Case MessageBoxDefaultButton.Button3
						If _activeButtons.Count > 2 Then
							CType(_activeButtons(2), Button).Select()
						End If
				End Select
			End Set
		End Property

		'Result property
		Private _result As DialogResult = DialogResult.Cancel
		Public Property Result() As DialogResult
			Get
				Return _result
			End Get
			Set(ByVal Value As DialogResult)
				' Closing here is what ends ShowDialog once any button handler assigns a result.
				_result = Value
				Me.Close()
			End Set
		End Property

		'Sets the postion of the controls according to the
		'number of buttons, and sets the size of the form
		'according to the size of the controls
		Private Sub OrderControls()
			' 115 is the minimum height; the final height is only ever raised from it.
			Me.Height = 115
			'Put the icon in its place
			pctIcon.Left = LEFT_MARGIN
			pctIcon.Top = TOP_MARGIN
			lblMessage.Left = SPACE_BETWEEN_IMAGE_AND_TEXT
			If _IconIsVisible Then
				' With an icon the label starts 20 pixels right of the icon; without one it starts
				' at 20.
				lblMessage.Left += pctIcon.Right
			End If
			Dim g As Graphics = Me.CreateGraphics()
			Dim textSize As SizeF = g.MeasureString(lblMessage.Text, lblMessage.Font)
			' Widest unwrapped text allowed; the icon's width comes out of it when shown.
			Dim maxsize As Integer = 591
			If _IconIsVisible Then
				maxsize -= pctIcon.Width
			End If
			Dim buttonCount As Integer = _activeButtons.Count
			' Text wider than that limit wraps: the form takes MAX_WIDTH and the label the limit
			' as its fixed width.
			If textSize.Width > maxsize Then
				lblMessage.AutoSize = False
				'adjust the width of the message box
				Me.Width = MAX_WIDTH
				lblMessage.Width = maxsize
			Else	'Resize the form to accomodate the text width
				lblMessage.AutoSize = True
				' For one 75-pixel button this totals 75 + 15 + 5 - 1 + 10 = 104. A 200-pixel
				' label with a 32-pixel icon gives 200 + 15 + 20 + 10 + 32 = 277, so the form is
				' 277 wide.
				Dim tmpWidth As Integer = 0
				Dim activeButton As Button
				For Each activeButton in _activeButtons
					tmpWidth += activeButton.Width
				Next
				'allow SPACE_BETWEEN_BUTTONS pixels between each button,
				'LEFT_MARGIN pixels from the left, and RIGHT_MARGIN
				'from the right
				tmpWidth += LEFT_MARGIN + (SPACE_BETWEEN_BUTTONS * buttonCount)-1+ RIGHT_MARGIN
				'Now let's see if the width of the text + if the width of the
				'icon is larger than the width of all the buttons + the margins
				'+ the space between them
				Dim textWidth As Integer
				textWidth = lblMessage.Width + LEFT_MARGIN + SPACE_BETWEEN_IMAGE_AND_TEXT + RIGHT_MARGIN
				If _IconIsVisible Then
					textWidth += pctIcon.Width
				End If
				'Now set Me.Width to be the bigger of WidthButtons ro WidthText
				Me.Width = Math.Max(tmpWidth, textWidth)
			End If
			Dim characterStartingLineN As Integer
			Dim lName As Integer
			Dim sf As New StringFormat()
			' Measuring again against the final label width with unlimited height gives the
			' wrapped text's height.
			textSize = g.MeasureString(lblMessage.Text, lblMessage.Font, New SizeF( _
			 lblMessage.Width, Single.MaxValue), sf, _
				 characterStartingLineN, lName)
			sf.Dispose()
			g.Dispose()

			Dim width2 As Integer = lblMessage.Width
			' With AutoSize off, the width and measured height set next stay fixed.
			lblMessage.AutoSize = False	'turned off for either result (AutoSize)
			lblMessage.Width = width2
			lblMessage.Height = CInt(Fix(textSize.Height))

			'Adjust vertically the controls for the text message
			If lblMessage.Height > pctIcon.Height Then
				' A label taller than the icon aligns to its top; otherwise it is centered against
				' it, for example a 32-pixel icon and 13-pixel label give top 10 + 19 \ 2 = 19.
				lblMessage.Top = pctIcon.Top
			Else
				lblMessage.Top = TOP_MARGIN + (pctIcon.Height - lblMessage.Height) \ 2
			End If
			' Height grows to fit label, button panel and both margins, but never below 115.
			Me.Height = Math.Max(Me.Height, _
				lblMessage.Height + _
				panButtons.Height + TOP_MARGIN + BOTTOM_MARGIN) 'height of button space
			'Now adjust the buttons
			Dim formCenter As Integer = Me.Width \ 2
			' One button is centered; two sit 5 pixels either side of the center line, leaving a
			' 10-pixel gap.
			Select Case buttonCount
				Case 1
					CType(_activeButtons(0), Button).Left = formCenter - (CType(_activeButtons(0), Button).Width \ 2)
				Case 2
					CType(_activeButtons(0), Button).Left = formCenter - SPACE_BETWEEN_BUTTONS - CType(_activeButtons(0), Button).Width
					CType(_activeButtons(1), Button).Left = formCenter + SPACE_BETWEEN_BUTTONS
				Case 3
					' The middle button is centered using the first button's width, and the outer
					' two are placed 5 pixels from it on each side.
					CType(_activeButtons(1), Button).Left = formCenter - (CType(_activeButtons(0), Button).Width \ 2)
					CType(_activeButtons(0), Button).Left = CType(_activeButtons(1), Button).Left - SPACE_BETWEEN_BUTTONS - CType(_activeButtons(0), Button).Width
					CType(_activeButtons(2), Button).Left = CType(_activeButtons(1), Button).Right + SPACE_BETWEEN_BUTTONS
			End Select
			Dim b As Button
			For Each b In _activeButtons
				' Each button sits 10 pixels above the bottom of the button panel.
				b.Top = panButtons.Height - (b.Height + BOTTOM_MARGIN)
			Next
		End Sub

		Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			' Each button handler only sets Result; the Result setter closes the form.
			Me.Result = DialogResult.OK
		End Sub

		Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.Cancel
		End Sub

		Private Sub btnAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.Abort
		End Sub

		Private Sub btnIgnore_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.Ignore
		End Sub

		Private Sub btnRetry_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.Retry
		End Sub

		Private Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.No
		End Sub

		Private Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Result = DialogResult.Yes
		End Sub

		Private Sub nMessageBox_Load(ByVal sender As Object, ByVal e As System.EventArgs)
			Tx.ReplaceTags(Me)
		End Sub

		'*************************************************************************
		' Fields
		'*************************************************************************
		Private Const LEFT_MARGIN As Integer = 15
		Private Const RIGHT_MARGIN As Integer = 10
		Private Const TOP_MARGIN As Integer = 10
		Private Const BOTTOM_MARGIN As Integer = 10
		Private Const SPACE_BETWEEN_IMAGE_AND_TEXT As Integer = 20
		''' <summary>
		''' Equals 591 plus the left margin, image-to-text gap and right margin, matching the wrap
		''' limit in OrderControls.
		''' </summary>
		Private Const MAX_WIDTH As Integer = 636
		Private Const SPACE_BETWEEN_BUTTONS As Integer = 5

		''' <summary>
		''' Set by Show from the options argument.
		''' </summary>
		Public Options As MessageBoxOptions

		'An array of buttons that are actually displayed on the form
		'(according the users request)
		Private _activeButtons As ArrayList = New ArrayList

	End Class

End Namespace
