Namespace News.Charting
Partial Class Reference
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.Container = Nothing

    Private pictureBox1 As System.Windows.Forms.PictureBox
    Private label1 As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.pictureBox1 = New System.Windows.Forms.PictureBox
        Me.label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pictureBox1
        '
        Me.pictureBox1.BackColor = System.Drawing.Color.Red
        Me.pictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.Size = New System.Drawing.Size(8, 8)
        Me.pictureBox1.TabIndex = 0
        Me.pictureBox1.TabStop = False
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(24, 8)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(128, 16)
        Me.label1.TabIndex = 1
        Me.label1.Text = "Referencia 1"
        '
        'Reference
        '
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.pictureBox1)
        Me.Name = "Reference"
        Me.Size = New System.Drawing.Size(192, 96)
        Me.ResumeLayout(False)

    End Sub

#End Region


End Class
End Namespace
