Namespace News.Windows.Forms
Partial Public Class nToolbarButton
    Inherits System.Windows.Forms.Control

    Private components As System.ComponentModel.Container = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub

#Region "Designer generated Code"

    Private A1 As System.Windows.Forms.PictureBox
    Private B1 As System.Windows.Forms.PictureBox
    Private C1 As System.Windows.Forms.PictureBox
    Private A2 As System.Windows.Forms.PictureBox
    Private A3 As System.Windows.Forms.PictureBox
    Private C3 As System.Windows.Forms.PictureBox
    Private B3 As System.Windows.Forms.PictureBox
    Private C2 As System.Windows.Forms.PictureBox
#End Region

#Region "Windows Form Designer generated code"

    Private Sub InitializeComponent()
        Me.A1 = New System.Windows.Forms.PictureBox
        Me.B1 = New System.Windows.Forms.PictureBox
        Me.A3 = New System.Windows.Forms.PictureBox
        Me.C1 = New System.Windows.Forms.PictureBox
        Me.C3 = New System.Windows.Forms.PictureBox
        Me.B3 = New System.Windows.Forms.PictureBox
        Me.C2 = New System.Windows.Forms.PictureBox
        Me.A2 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'A1
        '
        Me.A1.Location = New System.Drawing.Point(0, 0)
        Me.A1.Name = "A1"
        Me.A1.Size = New System.Drawing.Size(4, 4)
        Me.A1.TabIndex = 0
        Me.A1.TabStop = False
        '
        'B1
        '
        Me.B1.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.B1.Location = New System.Drawing.Point(- 50, 0)
        Me.B1.Name = "B1"
        Me.B1.Size = New System.Drawing.Size(216, 4)
        Me.B1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.B1.TabIndex = 1
        Me.B1.TabStop = False
        '
        'A3
        '
        Me.A3.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.A3.Location = New System.Drawing.Point(0, 18)
        Me.A3.Name = "A3"
        Me.A3.Size = New System.Drawing.Size(4, 4)
        Me.A3.TabIndex = 2
        Me.A3.TabStop = False
        '
        'C1
        '
        Me.C1.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.C1.Location = New System.Drawing.Point(66, 0)
        Me.C1.Name = "C1"
        Me.C1.Size = New System.Drawing.Size(4, 4)
        Me.C1.TabIndex = 3
        Me.C1.TabStop = False
        '
        'C3
        '
        Me.C3.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.C3.Location = New System.Drawing.Point(66, 18)
        Me.C3.Name = "C3"
        Me.C3.Size = New System.Drawing.Size(4, 4)
        Me.C3.TabIndex = 4
        Me.C3.TabStop = False
        '
        'B3
        '
        Me.B3.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.B3.Location = New System.Drawing.Point(- 50, 18)
        Me.B3.Name = "B3"
        Me.B3.Size = New System.Drawing.Size(216, 4)
        Me.B3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.B3.TabIndex = 5
        Me.B3.TabStop = False
        '
        'C2
        '
        Me.C2.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.C2.Location = New System.Drawing.Point(66, - 50)
        Me.C2.Name = "C2"
        Me.C2.Size = New System.Drawing.Size(4, 1482)
        Me.C2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.C2.TabIndex = 6
        Me.C2.TabStop = False
        '
        'A2
        '
        Me.A2.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.A2.Location = New System.Drawing.Point(0, - 50)
        Me.A2.Name = "A2"
        Me.A2.Size = New System.Drawing.Size(4, 132)
        Me.A2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.A2.TabIndex = 7
        Me.A2.TabStop = False
        '
        'nButton
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(246, Byte), CType(246, Byte), CType(246, Byte))
        Me.Controls.Add(Me.C3)
        Me.Controls.Add(Me.C1)
        Me.Controls.Add(Me.A3)
        Me.Controls.Add(Me.A1)
        Me.Controls.Add(Me.B1)
        Me.Controls.Add(Me.A2)
        Me.Controls.Add(Me.B3)
        Me.Controls.Add(Me.C2)
        Me.Name = "nButton"
        Me.Size = New System.Drawing.Size(70, 22)
        Me.Pushed = False
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
