Namespace UI.Controls.Grid
    Partial Class GridView
        Inherits CustomScrollControl

        'Required by the Windows Form Designer 
        Private components As System.ComponentModel.IContainer
        Friend backContainer As BackContainer
        Private m_MenuImage As Chris.Beckett.MenuImageLib.MenuImage
        Private imageListCommon As System.Windows.Forms.ImageList

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                If Not _content Is Nothing Then
                    RemoveHandler _content.SelectionChange, AddressOf Selection_SelectionChanged
                    RemoveHandler _content.InvalidateCellEvent, AddressOf InvalidateCellView
                    RemoveHandler _content.InvalidateCellsEvent, AddressOf InvalidateCellsView
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' NOTE: The following procedure is required by the Windows Form Designer 
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor. 
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.imageListCommon = New System.Windows.Forms.ImageList(components)
            Me.m_MenuImage = New Chris.Beckett.MenuImageLib.MenuImage(components)
            Me.backContainer = New Ixnetra.UI.Controls.Grid.BackContainer
            Me.SuspendLayout()
            '
            'imageListCommon
            '
            Me.imageListCommon.ImageSize = New System.Drawing.Size(16, 16)
            Me.imageListCommon.TransparentColor = System.Drawing.Color.Transparent
            '
            'm_MenuImage
            '
            Me.m_MenuImage.ImageList = Nothing
            '
            'backContainer
            '
            Me.backContainer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.backContainer.Grid = Nothing
            Me.backContainer.Location = New System.Drawing.Point(0, 0)
            Me.backContainer.Name = "backContainer"
            Me.backContainer.Size = New System.Drawing.Size(200, 200)
            Me.backContainer.TabIndex = 0
            Me.backContainer.ToolTipActive = True
            Me.backContainer.ToolTipText = ""
            '
            'GridView
            '
            Me.BackColor = System.Drawing.Color.White
            Me.Controls.Add(Me.backContainer)
            Me.Size = New System.Drawing.Size(200, 200)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
