Namespace News.Windows.Forms
	Partial Class nToolbar
		Inherits System.Windows.Forms.UserControl

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.Container = Nothing

		Private imgLeft As System.Windows.Forms.PictureBox
		Private imgRight As System.Windows.Forms.PictureBox

		Private Sub InitializeComponent()
			' CODEGEN: la invocación al Diseñador de formularios Windows requiere
			' el siguiente procedimiento
			Dim resources As New System.Resources.ResourceManager(GetType(nToolbar))
			Me.imgLeft = New System.Windows.Forms.PictureBox
			Me.imgRight = New System.Windows.Forms.PictureBox
			Me.SuspendLayout()
			'
			'imgLeft
			'
			Me.imgLeft.Image = CType(resources.GetObject("imgLeft.Image"), System.Drawing.Image)
			Me.imgLeft.Location = New System.Drawing.Point(0, 0)
			Me.imgLeft.Name = "imgLeft"
			Me.imgLeft.Size = New System.Drawing.Size(24, 24)
			Me.imgLeft.TabIndex = 0
			Me.imgLeft.TabStop = False
			'
			'imgRight
			'
			Me.imgRight.Image = CType(resources.GetObject("imgRight.Image"), System.Drawing.Image)
			Me.imgRight.Location = New System.Drawing.Point(243, 0)
			Me.imgRight.Name = "imgRight"
			Me.imgRight.Size = New System.Drawing.Size(21, 24)
			Me.imgRight.TabIndex = 1
			Me.imgRight.TabStop = False
			'
			'nToolbar
			'
			Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
			Me.Controls.Add(Me.imgRight)
			Me.Controls.Add(Me.imgLeft)
			Me.Name = "nToolbar"
			Me.Size = New System.Drawing.Size(264, 24)
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
