Namespace News.Windows.Forms
	Partial Class nTextBox
		Inherits System.Windows.Forms.Control

		Private innerTextbox As System.Windows.Forms.TextBox
		Private panel1 As System.Windows.Forms.Panel

		Private Sub InitializeComponent()
			Me.innerTextbox = New System.Windows.Forms.TextBox
			Me.panel1 = New System.Windows.Forms.Panel
			Me.panel1.SuspendLayout()
			Me.SuspendLayout()
			'
			'innerTextbox
			'
			Me.innerTextbox.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.innerTextbox.Location = New System.Drawing.Point(3, 1)
			Me.innerTextbox.Name = "innerTextbox"
			Me.innerTextbox.Size = New System.Drawing.Size(60, 13)
			Me.innerTextbox.TabIndex = 0
			Me.innerTextbox.Text = "textBox1"
			'
			'panel1
			'
			Me.panel1.BackColor = System.Drawing.SystemColors.Window
			Me.panel1.Controls.Add(Me.innerTextbox)
			Me.panel1.Location = New System.Drawing.Point(1, 1)
			Me.panel1.Name = "panel1"
			Me.panel1.Size = New System.Drawing.Size(123, 20)
			Me.panel1.TabIndex = 1
			'
			'nTextbox
			'
			Me.BackColor = System.Drawing.SystemColors.Window
			Me.Controls.Add(Me.panel1)
			Me.Name = "nTextbox"
			Me.Size = New System.Drawing.Size(150, 60)
			Me.panel1.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub
	End Class
End Namespace
