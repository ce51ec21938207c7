Namespace News.Windows.Forms
    Partial Class nPanelButton
        Inherits System.Windows.Forms.UserControl

        Public IconPicture As System.Windows.Forms.PictureBox
        Private label1 As System.Windows.Forms.Label
        Private line1Gris As System.Windows.Forms.PictureBox
        Private line2Blanca As System.Windows.Forms.PictureBox
        Private line2Gris As System.Windows.Forms.PictureBox
        Private line1Blanca As System.Windows.Forms.PictureBox

        Private components As System.ComponentModel.Container = Nothing

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.IconPicture = New System.Windows.Forms.PictureBox
            Me.label1 = New System.Windows.Forms.Label
            Me.line1Gris = New System.Windows.Forms.PictureBox
            Me.line2Blanca = New System.Windows.Forms.PictureBox
            Me.line2Gris = New System.Windows.Forms.PictureBox
            Me.line1Blanca = New System.Windows.Forms.PictureBox
            Me.SuspendLayout()
            '
            'IconPicture
            '
            Me.IconPicture.Location = New System.Drawing.Point(12, 5)
            Me.IconPicture.Name = "IconPicture"
            Me.IconPicture.Size = New System.Drawing.Size(16, 16)
            Me.IconPicture.TabIndex = 0
            Me.IconPicture.TabStop = False
            '
            'label1
            '
            Me.label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.label1.Location = New System.Drawing.Point(44, 0)
            Me.label1.Name = "label1"
            Me.label1.Size = New System.Drawing.Size(108, 25)
            Me.label1.TabIndex = 1
            Me.label1.Text = "label1"
            Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'line1Gris
            '
            Me.line1Gris.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
            Me.line1Gris.Location = New System.Drawing.Point(36, 0)
            Me.line1Gris.Name = "line1Gris"
            Me.line1Gris.Size = New System.Drawing.Size(1, 32)
            Me.line1Gris.TabIndex = 2
            Me.line1Gris.TabStop = False
            '
            'line2Blanca
            '
            Me.line2Blanca.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.line2Blanca.BackColor = System.Drawing.Color.White
            Me.line2Blanca.Location = New System.Drawing.Point(2, 26)
            Me.line2Blanca.Name = "line2Blanca"
            Me.line2Blanca.Size = New System.Drawing.Size(146, 1)
            Me.line2Blanca.TabIndex = 3
            Me.line2Blanca.TabStop = False
            '
            'line2Gris
            '
            Me.line2Gris.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.line2Gris.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
            Me.line2Gris.Location = New System.Drawing.Point(2, 25)
            Me.line2Gris.Name = "line2Gris"
            Me.line2Gris.Size = New System.Drawing.Size(146, 1)
            Me.line2Gris.TabIndex = 4
            Me.line2Gris.TabStop = False
            '
            'line1Blanca
            '
            Me.line1Blanca.BackColor = System.Drawing.Color.White
            Me.line1Blanca.Location = New System.Drawing.Point(37, -3)
            Me.line1Blanca.Name = "line1Blanca"
            Me.line1Blanca.Size = New System.Drawing.Size(1, 32)
            Me.line1Blanca.TabIndex = 5
            Me.line1Blanca.TabStop = False
            '
            'nPanelButton
            '
            Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(231, Byte), Integer))
            Me.Controls.Add(Me.line2Gris)
            Me.Controls.Add(Me.line2Blanca)
            Me.Controls.Add(Me.line1Gris)
            Me.Controls.Add(Me.label1)
            Me.Controls.Add(Me.IconPicture)
            Me.Controls.Add(Me.line1Blanca)
            Me.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Name = "nPanelButton"
            Me.Size = New System.Drawing.Size(150, 27)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
