Namespace News.Windows.Forms
    Partial Class nProgressLine
        Inherits System.Windows.Forms.UserControl

        Private Components As System.ComponentModel.IContainer
        Private panBorde As System.Windows.Forms.Panel
        Private panContenedor As System.Windows.Forms.Panel
        Private panCompleto As System.Windows.Forms.Panel
        Private toolTip1 As System.Windows.Forms.ToolTip

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (Components Is Nothing) Then
                    Components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.Components = New System.ComponentModel.Container()
            Me.panBorde = New System.Windows.Forms.Panel()
            Me.panContenedor = New System.Windows.Forms.Panel()
            Me.panCompleto = New System.Windows.Forms.Panel()
            Me.toolTip1 = New System.Windows.Forms.ToolTip(Components)
            Me.panBorde.SuspendLayout()
            Me.panContenedor.SuspendLayout()
            Me.SuspendLayout()
            '
            'panBorde
            '
            Me.panBorde.Controls.Add(Me.panContenedor)
            Me.panBorde.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panBorde.DockPadding.All = 1
            Me.panBorde.Location = New System.Drawing.Point(0, 0)
            Me.panBorde.Name = "panBorde"
            Me.panBorde.Size = New System.Drawing.Size(240, 128)
            Me.panBorde.TabIndex = 0
            '
            'panContenedor
            '
            Me.panContenedor.Controls.Add(Me.panCompleto)
            Me.panContenedor.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panContenedor.DockPadding.All = 1
            Me.panContenedor.Location = New System.Drawing.Point(1, 1)
            Me.panContenedor.Name = "panContenedor"
            Me.panContenedor.Size = New System.Drawing.Size(238, 126)
            Me.panContenedor.TabIndex = 0
            '
            'panCompleto
            '
            Me.panCompleto.Location = New System.Drawing.Point(0, 0)
            Me.panCompleto.Name = "panCompleto"
            Me.panCompleto.TabIndex = 0
            '
            'ProgressLine
            '
            Me.Controls.Add(Me.panBorde)
            Me.Name = "ProgressLine"
            Me.Size = New System.Drawing.Size(240, 128)
            Me.panBorde.ResumeLayout(False)
            Me.panContenedor.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
