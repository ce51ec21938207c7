Namespace News.Windows.Forms
Partial Public Class nTabHeader
    Inherits System.Windows.Forms.UserControl

    Private panScrollerButtons As nPanelBordered
    Private panContainer As System.Windows.Forms.Panel
    Private linCompleta As nPanelBordered
    Private btnScrollForward As nButton
    Private btnScrollBackward As nButton

    Private components As System.ComponentModel.Container = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.panScrollerButtons = New nPanelBordered
        Me.btnScrollForward = New nButton
        Me.btnScrollBackward = New nButton
        Me.panContainer = New System.Windows.Forms.Panel
        Me.linCompleta = New nPanelBordered
        Me.panScrollerButtons.SuspendLayout()
        Me.panContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'panScrollerButtons
        '
        Me.panScrollerButtons.BottomBorder = True
        Me.panScrollerButtons.BottomBorderColor = System.Drawing.Color.Gray
        Me.panScrollerButtons.Controls.Add(Me.btnScrollForward)
        Me.panScrollerButtons.Controls.Add(Me.btnScrollBackward)
        Me.panScrollerButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.panScrollerButtons.LeftBorder = False
        Me.panScrollerButtons.LeftBorderColor = System.Drawing.Color.Empty
        Me.panScrollerButtons.Location = New System.Drawing.Point(400, 0)
        Me.panScrollerButtons.Name = "panScrollerButtons"
        Me.panScrollerButtons.RightBorder = False
        Me.panScrollerButtons.RightBorderColor = System.Drawing.Color.Empty
        Me.panScrollerButtons.Size = New System.Drawing.Size(44, 108)
        Me.panScrollerButtons.TabIndex = 7
        Me.panScrollerButtons.TopBorder = False
        Me.panScrollerButtons.TopBorderColor = System.Drawing.Color.Empty
        '
        'btnScrollForward
        '
        Me.btnScrollForward.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.btnScrollForward.Font = New System.Drawing.Font("Wingdings 3", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnScrollForward.Location = New System.Drawing.Point(24, 1)
        Me.btnScrollForward.Name = "btnScrollForward"
        Me.btnScrollForward.Size = New System.Drawing.Size(18, 18)
        Me.btnScrollForward.TabIndex = 1
        Me.btnScrollForward.Text = "}"
        AddHandler Me.btnScrollForward.Click, AddressOf Me.btnScrollForward_Click
        '
        'btnScrollBackward
        '
        Me.btnScrollBackward.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.btnScrollBackward.Font = New System.Drawing.Font("Wingdings 3", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnScrollBackward.Location = New System.Drawing.Point(4, 1)
        Me.btnScrollBackward.Name = "btnScrollBackward"
        Me.btnScrollBackward.Size = New System.Drawing.Size(18, 18)
        Me.btnScrollBackward.TabIndex = 0
        Me.btnScrollBackward.Text = "|"
        AddHandler Me.btnScrollBackward.Click, AddressOf Me.btnScrollBackward_Click
        '
        'panContainer
        '
        Me.panContainer.Controls.Add(Me.linCompleta)
        Me.panContainer.Location = New System.Drawing.Point(0, 0)
        Me.panContainer.Name = "panContainer"
        Me.panContainer.Size = New System.Drawing.Size(444, 108)
        Me.panContainer.TabIndex = 6
        '
        'linCompleta
        '
        Me.linCompleta.BackColor = System.Drawing.Color.White
        Me.linCompleta.BottomBorder = True
        Me.linCompleta.BottomBorderColor = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.linCompleta.LeftBorder = False
        Me.linCompleta.LeftBorderColor = System.Drawing.Color.Empty
        Me.linCompleta.Location = New System.Drawing.Point(168, 16)
        Me.linCompleta.Name = "linCompleta"
        Me.linCompleta.RightBorder = False
        Me.linCompleta.RightBorderColor = System.Drawing.Color.Empty
        Me.linCompleta.Size = New System.Drawing.Size(112, 68)
        Me.linCompleta.TabIndex = 6
        Me.linCompleta.TopBorder = False
        Me.linCompleta.TopBorderColor = System.Drawing.Color.Empty
        '
        'nTabHeader
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.panScrollerButtons)
        Me.Controls.Add(Me.panContainer)
        Me.Name = "nTabHeader"
        Me.Size = New System.Drawing.Size(444, 108)
        Me.panScrollerButtons.ResumeLayout(False)
        Me.panContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
