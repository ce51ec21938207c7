Namespace UI.Controls
Partial Class PositionSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents rdoTop As System.Windows.Forms.RadioButton
    Private WithEvents rdoLeft As System.Windows.Forms.RadioButton
    Private WithEvents rdoRight As System.Windows.Forms.RadioButton
    Private WithEvents rdoBottom As System.Windows.Forms.RadioButton

    Private Sub InitializeComponent()
        Me.rdoTop = New RadioButton
        Me.rdoLeft = New RadioButton
        Me.rdoRight = New RadioButton
        Me.rdoBottom = New RadioButton
        Me.SuspendLayout()
        '
        'rdoTop
        '
        Me.rdoTop.Location = New System.Drawing.Point(20, 4)
        Me.rdoTop.Name = "rdoTop"
        Me.rdoTop.Size = New System.Drawing.Size(12, 12)
        Me.rdoTop.TabIndex = 0
        '
        'rdoLeft
        '
        Me.rdoLeft.Location = New System.Drawing.Point(4, 20)
        Me.rdoLeft.Name = "rdoLeft"
        Me.rdoLeft.Size = New System.Drawing.Size(12, 12)
        Me.rdoLeft.TabIndex = 1
        '
        'rdoRight
        '
        Me.rdoRight.Location = New System.Drawing.Point(36, 20)
        Me.rdoRight.Name = "rdoRight"
        Me.rdoRight.Size = New System.Drawing.Size(12, 12)
        Me.rdoRight.TabIndex = 2
        '
        'rdoBottom
        '
        Me.rdoBottom.Location = New System.Drawing.Point(20, 36)
        Me.rdoBottom.Name = "rdoBottom"
        Me.rdoBottom.Size = New System.Drawing.Size(12, 12)
        Me.rdoBottom.TabIndex = 3
        '
        'PositionSelector
        '
        Me.Controls.Add(rdoBottom)
        Me.Controls.Add(rdoRight)
        Me.Controls.Add(rdoLeft)
        Me.Controls.Add(rdoTop)

        Me.Name = "PositionSelector"
        Me.Size = New System.Drawing.Size(52, 52)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
