Namespace News.Windows.Forms

	Partial Public Class nMessageBox
		Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
		Dim components As System.ComponentModel.Container = Nothing

		'Tha dynamic panel
		Private panButtons As System.Windows.Forms.Panel
		Private panContent As System.Windows.Forms.Panel
		Private lblMessage As System.Windows.Forms.Label
		Private pctIcon As System.Windows.Forms.PictureBox

		'Buttons
		Private btnOK As System.Windows.Forms.Button
		Private btnAbort As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
		Private btnRetry As System.Windows.Forms.Button
		Private btnNo As System.Windows.Forms.Button
		Private btnYes As System.Windows.Forms.Button
		Private btnIgnore As System.Windows.Forms.Button

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		' Required method for Designer support - do not modify
		' the contents of this method with the code editor.
		Private Sub InitializeComponent()
			Me.panButtons = New System.Windows.Forms.Panel
			Me.btnIgnore = New System.Windows.Forms.Button
			Me.btnYes = New System.Windows.Forms.Button
			Me.btnNo = New System.Windows.Forms.Button
			Me.btnRetry = New System.Windows.Forms.Button
			Me.btnCancel = New System.Windows.Forms.Button
			Me.btnAbort = New System.Windows.Forms.Button
			Me.btnOK = New System.Windows.Forms.Button
			Me.panContent = New System.Windows.Forms.Panel
			Me.pctIcon = New System.Windows.Forms.PictureBox
			Me.lblMessage = New System.Windows.Forms.Label
			Me.panButtons.SuspendLayout()
			Me.panContent.SuspendLayout()
			Me.SuspendLayout()
			'
			'panButtons
			'
			Me.panButtons.Controls.Add(Me.btnIgnore)
			Me.panButtons.Controls.Add(Me.btnYes)
			Me.panButtons.Controls.Add(Me.btnNo)
			Me.panButtons.Controls.Add(Me.btnRetry)
			Me.panButtons.Controls.Add(Me.btnCancel)
			Me.panButtons.Controls.Add(Me.btnAbort)
			Me.panButtons.Controls.Add(Me.btnOK)
			Me.panButtons.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.panButtons.Location = New System.Drawing.Point(0, 69)
			Me.panButtons.Name = "panButtons"
			Me.panButtons.Size = New System.Drawing.Size(432, 40)
			Me.panButtons.TabIndex = 0
			'
			'btnIgnore
			'
			Me.btnIgnore.Location = New System.Drawing.Point(184, 8)
			Me.btnIgnore.Name = "btnIgnore"
			Me.btnIgnore.TabIndex = 2
			Me.btnIgnore.Text = "CMD_IGNORE"
			AddHandler Me.btnIgnore.Click, New System.EventHandler(AddressOf Me.btnIgnore_Click)
			'
			'btnYes
			'
			Me.btnYes.Location = New System.Drawing.Point(8, 8)
			Me.btnYes.Name = "btnYes"
			Me.btnYes.TabIndex = 5
			Me.btnYes.Text = "CMD_YES"
			AddHandler Me.btnYes.Click, New System.EventHandler(AddressOf Me.btnYes_Click)
			'
			'btnNo
			'
			Me.btnNo.Location = New System.Drawing.Point(72, 8)
			Me.btnNo.Name = "btnNo"
			Me.btnNo.TabIndex = 6
			Me.btnNo.Text = "CMD_NO"
			AddHandler Me.btnNo.Click, New System.EventHandler(AddressOf Me.btnNo_Click)
			'
			'btnRetry
			'
			Me.btnRetry.Location = New System.Drawing.Point(152, 8)
			Me.btnRetry.Name = "btnRetry"
			Me.btnRetry.TabIndex = 4
			Me.btnRetry.Text = "CMD_RETRY"
			AddHandler Me.btnRetry.Click, New System.EventHandler(AddressOf Me.btnRetry_Click)
			'
			'btnCancel
			'
			Me.btnCancel.Location = New System.Drawing.Point(320, 0)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.TabIndex = 7
			Me.btnCancel.Text = "CMD_CANCEL"
			AddHandler Me.btnCancel.Click, New System.EventHandler(AddressOf Me.btnCancel_Click)
			'
			'btnAbort
			'
			Me.btnAbort.Location = New System.Drawing.Point(232, 8)
			Me.btnAbort.Name = "btnAbort"
			Me.btnAbort.TabIndex = 0
			Me.btnAbort.Text = "CMD_ABORT"
			AddHandler Me.btnAbort.Click, New System.EventHandler(AddressOf Me.btnAbort_Click)
			'
			'btnOK
			'
			Me.btnOK.Location = New System.Drawing.Point(320, 16)
			Me.btnOK.Name = "btnOK"
			Me.btnOK.TabIndex = 3
			Me.btnOK.Text = "CMD_OK"
			AddHandler Me.btnOK.Click, New System.EventHandler(AddressOf Me.btnOK_Click)
			'
			'panContent
			'
			Me.panContent.Controls.Add(Me.pctIcon)
			Me.panContent.Controls.Add(Me.lblMessage)
			Me.panContent.Dock = System.Windows.Forms.DockStyle.Fill
			Me.panContent.Location = New System.Drawing.Point(0, 0)
			Me.panContent.Name = "panContent"
			Me.panContent.Size = New System.Drawing.Size(432, 69)
			Me.panContent.TabIndex = 1
			'
			'pctIcon
			'
			Me.pctIcon.Location = New System.Drawing.Point(48, 16)
			Me.pctIcon.Name = "pctIcon"
			Me.pctIcon.Size = New System.Drawing.Size(32, 32)
			Me.pctIcon.TabIndex = 1
			Me.pctIcon.TabStop = False
			'
			'lblMessage
			'
			Me.lblMessage.Location = New System.Drawing.Point(120, 16)
			Me.lblMessage.Name = "lblMessage"
			Me.lblMessage.Size = New System.Drawing.Size(264, 16)
			Me.lblMessage.TabIndex = 0
			Me.lblMessage.Text = "label1"
			'
			'nMessageBox
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(432, 109)
			Me.Controls.Add(Me.panContent)
			Me.Controls.Add(Me.panButtons)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "nMessageBox"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.TopMost = True
			AddHandler Me.Load, New System.EventHandler(AddressOf Me.nMessageBox_Load)
			Me.panButtons.ResumeLayout(False)
			Me.panContent.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub 'InitializeComponent
#End Region

	End Class

End Namespace
