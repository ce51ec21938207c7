Namespace UI.Controls
Partial Class LeftBarButtons
    Inherits System.Windows.Forms.UserControl

  Private button1 As System.Windows.Forms.Button
  Private button2 As System.Windows.Forms.Button
  Private imageList1 As System.Windows.Forms.ImageList
    Private button3 As System.Windows.Forms.Button
    Private button4 As System.Windows.Forms.Button
    Private button5 As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LeftBarButtons))
        Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.button2 = New System.Windows.Forms.Button
        Me.button1 = New System.Windows.Forms.Button
        Me.button3 = New System.Windows.Forms.Button
        Me.button4 = New System.Windows.Forms.Button
        Me.button5 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'imageList1
        '
        Me.imageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'button2
        '
        Me.button2.BackColor = System.Drawing.SystemColors.Info
        Me.button2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button2.Location = New System.Drawing.Point(0, 116)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(172, 28)
        Me.button2.TabIndex = 1
        Me.button2.Text = "Vista de Cubos"
        '
        'button1
        '
        Me.button1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button1.Location = New System.Drawing.Point(0, 228)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(172, 28)
        Me.button1.TabIndex = 0
        Me.button1.Text = "Imprimir && Exportar"
        '
        'button3
        '
        Me.button3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button3.Location = New System.Drawing.Point(0, 200)
        Me.button3.Name = "button3"
        Me.button3.Size = New System.Drawing.Size(172, 28)
        Me.button3.TabIndex = 2
        Me.button3.Text = "Formato"
        AddHandler button3.Click, New System.EventHandler(AddressOf Me.button3_Click)
        '
        'button4
        '
        Me.button4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button4.Location = New System.Drawing.Point(0, 172)
        Me.button4.Name = "button4"
        Me.button4.Size = New System.Drawing.Size(172, 28)
        Me.button4.TabIndex = 3
        Me.button4.Text = "Informes && Carpetas"
        '
        'button5
        '
        Me.button5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button5.Location = New System.Drawing.Point(0, 144)
        Me.button5.Name = "button5"
        Me.button5.Size = New System.Drawing.Size(172, 28)
        Me.button5.TabIndex = 4
        Me.button5.Text = "Semáforos y Cálculos"
        '
        'LeftBarButtons
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.button5)
        Me.Controls.Add(Me.button4)
        Me.Controls.Add(Me.button3)
        Me.Controls.Add(Me.button1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LeftBarButtons"
        Me.Size = New System.Drawing.Size(172, 256)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
