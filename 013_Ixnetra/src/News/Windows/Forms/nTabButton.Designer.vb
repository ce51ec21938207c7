Namespace News.Windows.Forms
    Partial Class nTabButton
        Inherits System.Windows.Forms.UserControl

        Private panelBordered1 As nPanelBordered
        Private lblTexto As System.Windows.Forms.Label
        Private components As System.ComponentModel.Container = Nothing

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.panelBordered1 = New nPanelBordered
            Me.lblTexto = New System.Windows.Forms.Label
            Me.panelBordered1.SuspendLayout()
            Me.SuspendLayout()
            '
            'panelBordered1
            '
            Me.panelBordered1.BackColor = System.Drawing.Color.WhiteSmoke
            Me.panelBordered1.BottomBorder = False
            Me.panelBordered1.BottomBorderColor = System.Drawing.Color.Gray
            Me.panelBordered1.Controls.Add(Me.lblTexto)
            Me.panelBordered1.LeftBorder = True
            Me.panelBordered1.LeftBorderColor = System.Drawing.Color.Gray
            Me.panelBordered1.Location = New System.Drawing.Point(0, 0)
            Me.panelBordered1.Name = "panelBordered1"
            Me.panelBordered1.RightBorder = True
            Me.panelBordered1.RightBorderColor = System.Drawing.Color.Gray
            Me.panelBordered1.Size = New System.Drawing.Size(88, 36)
            Me.panelBordered1.TabIndex = 0
            Me.panelBordered1.TopBorder = True
            Me.panelBordered1.TopBorderColor = System.Drawing.Color.Gray
            '
            'lblTexto
            '
            Me.lblTexto.AutoSize = True
            Me.lblTexto.BackColor = System.Drawing.Color.WhiteSmoke
            Me.lblTexto.Location = New System.Drawing.Point(20, 8)
            Me.lblTexto.Name = "lblTexto"
            Me.lblTexto.Size = New System.Drawing.Size(23, 17)
            Me.lblTexto.TabIndex = 0
            Me.lblTexto.Text = "Tab"
            Me.lblTexto.UseMnemonic = False
            '
            'nTabButton
            '
            Me.Controls.Add(Me.panelBordered1)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Name = "nTabButton"
            Me.Size = New System.Drawing.Size(88, 36)
            Me.panelBordered1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
