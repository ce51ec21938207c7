Imports System.Resources

Namespace News.Windows.Forms
    Partial Class nPanelButtonArray
        Inherits System.Windows.Forms.UserControl

        Private nPanelButton2 As nPanelButton
        Private nPanelButton7 As nPanelButton
        Private components As System.ComponentModel.IContainer
        Private imageList1 As System.Windows.Forms.ImageList

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Windows Form Designer generated code "

        '''<summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        '''</summary>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(nPanelButtonArray))
            Me.nPanelButton2 = New nPanelButton
            Me.nPanelButton7 = New nPanelButton
            Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
            '
            'nPanelButton2
            '
            Me.nPanelButton2.BackColor = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(231, Byte), Integer))
            Me.nPanelButton2.Cursor = System.Windows.Forms.Cursors.Hand
            Me.nPanelButton2.Location = New System.Drawing.Point(0, 0)
            Me.nPanelButton2.Name = "nPanelButton2"
            Me.nPanelButton2.Selected = False
            Me.nPanelButton2.Size = New System.Drawing.Size(150, 27)
            Me.nPanelButton2.TabIndex = 0
            '
            'nPanelButton7
            '
            Me.nPanelButton7.BackColor = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(231, Byte), Integer))
            Me.nPanelButton7.Cursor = System.Windows.Forms.Cursors.Hand
            Me.nPanelButton7.Location = New System.Drawing.Point(0, 0)
            Me.nPanelButton7.Name = "nPanelButton7"
            Me.nPanelButton7.Selected = False
            Me.nPanelButton7.Size = New System.Drawing.Size(150, 27)
            Me.nPanelButton7.TabIndex = 0
            '
            'imageList1
            '
            Me.imageList1.ImageSize = New System.Drawing.Size(16, 16)
            Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
            '
            'nPanelButtonArray
            '
            Me.DockPadding.Left = 1
            Me.Name = "nPanelButtonArray"
            Me.Size = New System.Drawing.Size(352, 168)
            AddHandler Me.Load, AddressOf Me.nPanelButtonArray_Load

        End Sub

#End Region

    End Class
End Namespace
