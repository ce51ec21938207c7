Namespace UI.Controls
	Partial Class BlueButton
        Inherits System.Windows.Forms.UserControl

        Private pictureBox1 As System.Windows.Forms.PictureBox

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' NOTE: The following procedure is required by the Windows Form Designer
		' It can be modified using the Windows Form Designer.  
		' Do not modify it using the code editor.
		Private components As System.ComponentModel.Container = Nothing

        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BlueButton))
            Me.pictureBox1 = New System.Windows.Forms.PictureBox
            Me.SuspendLayout()
            '
            'pictureBox1
            '
            Me.pictureBox1.BackColor = System.Drawing.Color.Transparent
            Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
            Me.pictureBox1.Location = New System.Drawing.Point(26, 4)
            Me.pictureBox1.Name = "pictureBox1"
            Me.pictureBox1.Size = New System.Drawing.Size(32, 32)
            Me.pictureBox1.TabIndex = 0
            Me.pictureBox1.TabStop = False
            '
            'BlueButton
            '
            Me.Controls.Add(Me.pictureBox1)
            Me.Name = "BlueButton"
            Me.Size = New System.Drawing.Size(85, 196)
            AddHandler Me.Load, AddressOf Me.BlueButton_Load
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
