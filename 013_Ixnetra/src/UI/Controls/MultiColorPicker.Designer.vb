Namespace UI.Controls
Partial Class MultiColorPicker
  Inherits System.Windows.Forms.UserControl

  Private panel1 As System.Windows.Forms.Panel
  Private pck1 As ColorPicker
    Private lblName1 As System.Windows.Forms.Label

    ' Required by the Control Designer
    Private components As System.ComponentModel.Container = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  ' Required by the Control Designer
  Private Sub InitializeComponent()
        Me.panel1 = New System.Windows.Forms.Panel
        Me.pck1 = New ColorPicker
        Me.lblName1 = New System.Windows.Forms.Label
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panel1
        '
        Me.panel1.AutoScroll = True
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panel1.Controls.Add(Me.pck1)
        Me.panel1.Controls.Add(Me.lblName1)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(184, 352)
        Me.panel1.TabIndex = 9
        '
        'pck1
        '
        Me.pck1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pck1.Color = System.Drawing.Color.Empty
        Me.pck1.Location = New System.Drawing.Point(108, 8)
        Me.pck1.Name = "pck1"
        Me.pck1.Size = New System.Drawing.Size(32, 16)
        Me.pck1.TabIndex = 11
        '
        'lblName1
        '
        Me.lblName1.BackColor = System.Drawing.SystemColors.Control
        Me.lblName1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblName1.Location = New System.Drawing.Point(8, 8)
        Me.lblName1.Name = "lblName1"
        Me.lblName1.Size = New System.Drawing.Size(104, 16)
        Me.lblName1.TabIndex = 10
        Me.lblName1.Text = "NAME"
        '
        'MultiColorPicker
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.panel1)
        Me.Name = "MultiColorPicker"
        Me.Size = New System.Drawing.Size(184, 352)
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
