Namespace News.Windows.Forms
Partial Class nPanelBar
    Inherits System.Windows.Forms.UserControl

    'nPanelBar reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.Container = Nothing

    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private WithEvents nLine1 As nLine
    Private WithEvents nLine2 As nLine
    Private WithEvents nLine7 As nLine
    Private WithEvents nLine8 As nLine
    Private WithEvents nLine3 As nLine
    Private WithEvents panel2 As System.Windows.Forms.Panel
    Private WithEvents panSuperior As System.Windows.Forms.Panel
    Private WithEvents panContenido As System.Windows.Forms.Panel
    Private WithEvents button1 As nLine
    Private WithEvents nToolbar1 As nToolbar
    Private WithEvents panMargenSuperiorContendio As System.Windows.Forms.Panel
    Private WithEvents Botonera As nPanelButtonArray
    Private WithEvents panMargenDerecho As System.Windows.Forms.Panel
    Private WithEvents margenDerechoPicture As System.Windows.Forms.PictureBox
    Private WithEvents panContent As System.Windows.Forms.Panel
    Private WithEvents splitter1 As System.Windows.Forms.Splitter
    Private WithEvents panGeneral As System.Windows.Forms.Panel
    Private WithEvents nTitle1 As nTitle
    Private WithEvents nOpen As nButton
    Private WithEvents nPanelBotonIzquierdo As System.Windows.Forms.Panel
    Private WithEvents nLine4 As nLine
    Private WithEvents panContenedorTitulo As System.Windows.Forms.Panel
    Private WithEvents nTitle2 As nTitle
    Private WithEvents nClose As nButton

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(nPanelBar))
        Me.panel1 = New System.Windows.Forms.Panel
        Me.nLine2 = New nLine
        Me.nToolbar1 = New nToolbar
        Me.nLine1 = New nLine
        Me.panSuperior = New System.Windows.Forms.Panel
        Me.panContenido = New System.Windows.Forms.Panel
        Me.panContent = New System.Windows.Forms.Panel
        Me.splitter1 = New System.Windows.Forms.Splitter
        Me.panMargenSuperiorContendio = New System.Windows.Forms.Panel
        Me.Botonera = New nPanelButtonArray
        Me.panContenedorTitulo = New System.Windows.Forms.Panel
        Me.nClose = New nButton
        Me.nTitle2 = New nTitle
        Me.nLine7 = New nLine
        Me.nLine8 = New nLine
        Me.button1 = New nLine
        Me.panMargenDerecho = New System.Windows.Forms.Panel
        Me.margenDerechoPicture = New System.Windows.Forms.PictureBox
        Me.panel2 = New System.Windows.Forms.Panel
        Me.nLine3 = New nLine
        Me.panGeneral = New System.Windows.Forms.Panel
        Me.nTitle1 = New nTitle
        Me.nOpen = New nButton
        Me.nPanelBotonIzquierdo = New System.Windows.Forms.Panel
        Me.nLine4 = New nLine
        Me.panel1.SuspendLayout()
        Me.panSuperior.SuspendLayout()
        Me.panContenido.SuspendLayout()
        Me.panContenedorTitulo.SuspendLayout()
        Me.panMargenDerecho.SuspendLayout()
        Me.panGeneral.SuspendLayout()
        Me.nPanelBotonIzquierdo.SuspendLayout()
        Me.SuspendLayout()
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.nLine2)
        Me.panel1.Controls.Add(Me.nToolbar1)
        Me.panel1.Controls.Add(Me.nLine1)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panel1.Location = New System.Drawing.Point(0, 340)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(337, 24)
        Me.panel1.TabIndex = 0
        '
        'nLine2
        '
        Me.nLine2.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine2.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine2.BackColor = System.Drawing.SystemColors.Window
        Me.nLine2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.nLine2.Location = New System.Drawing.Point(1, 23)
        Me.nLine2.Name = "nLine2"
        Me.nLine2.Size = New System.Drawing.Size(336, 1)
        Me.nLine2.TabIndex = 1
        Me.nLine2.TabStop = False
        Me.nLine2.Text = "nLine2"
        '
        'nToolbar1
        '
        Me.nToolbar1.BackgroundImage = CType(resources.GetObject("nToolbar1.BackgroundImage"), System.Drawing.Image)
        Me.nToolbar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nToolbar1.Location = New System.Drawing.Point(1, 0)
        Me.nToolbar1.Name = "nToolbar1"
        Me.nToolbar1.Size = New System.Drawing.Size(336, 24)
        Me.nToolbar1.TabIndex = 2
        Me.nToolbar1.Vertical = False
        '
        'nLine1
        '
        Me.nLine1.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine1.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine1.BackColor = System.Drawing.SystemColors.Window
        Me.nLine1.Dock = System.Windows.Forms.DockStyle.Left
        Me.nLine1.Location = New System.Drawing.Point(0, 0)
        Me.nLine1.Name = "nLine1"
        Me.nLine1.Size = New System.Drawing.Size(1, 24)
        Me.nLine1.TabIndex = 0
        Me.nLine1.TabStop = False
        Me.nLine1.Text = "nLine1"
        '
        'panSuperior
        '
        Me.panSuperior.Controls.Add(Me.panContenido)
        Me.panSuperior.Controls.Add(Me.nLine8)
        Me.panSuperior.Controls.Add(Me.button1)
        Me.panSuperior.Controls.Add(Me.panMargenDerecho)
        Me.panSuperior.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panSuperior.Location = New System.Drawing.Point(0, 0)
        Me.panSuperior.Name = "panSuperior"
        Me.panSuperior.Size = New System.Drawing.Size(337, 340)
        Me.panSuperior.TabIndex = 2
        '
        'panContenido
        '
        Me.panContenido.Controls.Add(Me.panContent)
        Me.panContenido.Controls.Add(Me.splitter1)
        Me.panContenido.Controls.Add(Me.panMargenSuperiorContendio)
        Me.panContenido.Controls.Add(Me.Botonera)
        Me.panContenido.Controls.Add(Me.panContenedorTitulo)
        Me.panContenido.Controls.Add(Me.nLine7)
        Me.panContenido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panContenido.Location = New System.Drawing.Point(0, 0)
        Me.panContenido.Name = "panContenido"
        Me.panContenido.Size = New System.Drawing.Size(332, 339)
        Me.panContenido.TabIndex = 1
        '
        'panContent
        '
        Me.panContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panContent.Location = New System.Drawing.Point(0, 35)
        Me.panContent.Name = "panContent"
        Me.panContent.Size = New System.Drawing.Size(332, 194)
        Me.panContent.TabIndex = 12
        '
        'splitter1
        '
        Me.splitter1.BackColor = System.Drawing.Color.Gray
        Me.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitter1.Location = New System.Drawing.Point(0, 229)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(332, 4)
        Me.splitter1.TabIndex = 13
        Me.splitter1.TabStop = False
        '
        'panMargenSuperiorContendio
        '
        Me.panMargenSuperiorContendio.Dock = System.Windows.Forms.DockStyle.Top
        Me.panMargenSuperiorContendio.Location = New System.Drawing.Point(0, 23)
        Me.panMargenSuperiorContendio.Name = "panMargenSuperiorContendio"
        Me.panMargenSuperiorContendio.Size = New System.Drawing.Size(332, 12)
        Me.panMargenSuperiorContendio.TabIndex = 5
        '
        'Botonera
        '
        Me.Botonera.BackColor = System.Drawing.Color.FromArgb(CType(119, Byte), CType(119, Byte), CType(119, Byte))
        Me.Botonera.ButtonIcons = "Panel_Formatting,Panel_Formatting,Panel_Formatting,Panel_Printing,Panel_Printing"
        Me.Botonera.ButtonTags = "LBL_CUBOS,LBL_CALCULOS,LBL_FORMATO,LBL_IMPRIMIR"
        Me.Botonera.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Botonera.DockPadding.Left = 1
        Me.Botonera.Location = New System.Drawing.Point(0, 233)
        Me.Botonera.Name = "Botonera"
        Me.Botonera.SelectedItemTag = "LBL_IMPRIMIR"
        Me.Botonera.Size = New System.Drawing.Size(332, 106)
        Me.Botonera.TabIndex = 8
        Me.Botonera.VisibleElements = 4
        '
        'panContenedorTitulo
        '
        Me.panContenedorTitulo.Controls.Add(Me.nClose)
        Me.panContenedorTitulo.Controls.Add(Me.nTitle2)
        Me.panContenedorTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.panContenedorTitulo.Location = New System.Drawing.Point(0, 1)
        Me.panContenedorTitulo.Name = "panContenedorTitulo"
        Me.panContenedorTitulo.Size = New System.Drawing.Size(332, 22)
        Me.panContenedorTitulo.TabIndex = 15
        '
        'nClose
        '
        Me.nClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nClose.BackColor = System.Drawing.Color.FromArgb(CType(246, Byte), CType(246, Byte), CType(246, Byte))
        Me.nClose.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nClose.ForeColor = System.Drawing.Color.Black
        Me.nClose.Location = New System.Drawing.Point(314, 3)
        Me.nClose.Name = "nClose"
        Me.nClose.Size = New System.Drawing.Size(14, 15)
        Me.nClose.TabIndex = 16
        Me.nClose.Text = "<"
        AddHandler Me.nClose.Click, AddressOf Me.nClose_Click
        '
        'nTitle2
        '
        Me.nTitle2.ActiveBorderColor = System.Drawing.SystemColors.WindowText
        Me.nTitle2.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nTitle2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nTitle2.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(227, Byte), CType(231, Byte))
        Me.nTitle2.BottomBorder = False
        Me.nTitle2.BottomBorderColor = System.Drawing.Color.Empty
        Me.nTitle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nTitle2.LeftBorder = False
        Me.nTitle2.LeftBorderColor = System.Drawing.Color.Empty
        Me.nTitle2.Location = New System.Drawing.Point(0, 0)
        Me.nTitle2.Name = "nTitle2"
        Me.nTitle2.RightBorder = False
        Me.nTitle2.RightBorderColor = System.Drawing.Color.Empty
        Me.nTitle2.Size = New System.Drawing.Size(332, 22)
        Me.nTitle2.TabIndex = 15
        Me.nTitle2.Text = "Format"
        Me.nTitle2.TopBorder = False
        Me.nTitle2.TopBorderColor = System.Drawing.Color.Empty
        '
        'nLine7
        '
        Me.nLine7.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine7.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine7.BackColor = System.Drawing.SystemColors.Window
        Me.nLine7.Dock = System.Windows.Forms.DockStyle.Top
        Me.nLine7.Location = New System.Drawing.Point(0, 0)
        Me.nLine7.Name = "nLine7"
        Me.nLine7.Size = New System.Drawing.Size(332, 1)
        Me.nLine7.TabIndex = 3
        Me.nLine7.TabStop = False
        Me.nLine7.Text = "nLine7"
        '
        'nLine8
        '
        Me.nLine8.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine8.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine8.BackColor = System.Drawing.SystemColors.Window
        Me.nLine8.Dock = System.Windows.Forms.DockStyle.Right
        Me.nLine8.Location = New System.Drawing.Point(332, 0)
        Me.nLine8.Name = "nLine8"
        Me.nLine8.Size = New System.Drawing.Size(1, 339)
        Me.nLine8.TabIndex = 2
        Me.nLine8.TabStop = False
        Me.nLine8.Text = "nLine8"
        '
        'button1
        '
        Me.button1.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.button1.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.button1.BackColor = System.Drawing.SystemColors.Window
        Me.button1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.button1.Location = New System.Drawing.Point(0, 339)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(333, 1)
        Me.button1.TabIndex = 6
        Me.button1.TabStop = False
        Me.button1.Text = "button1"
        '
        'panMargenDerecho
        '
        Me.panMargenDerecho.Controls.Add(Me.margenDerechoPicture)
        Me.panMargenDerecho.Dock = System.Windows.Forms.DockStyle.Right
        Me.panMargenDerecho.Location = New System.Drawing.Point(333, 0)
        Me.panMargenDerecho.Name = "panMargenDerecho"
        Me.panMargenDerecho.Size = New System.Drawing.Size(4, 340)
        Me.panMargenDerecho.TabIndex = 0
        '
        'margenDerechoPicture
        '
        Me.margenDerechoPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.margenDerechoPicture.Image = CType(resources.GetObject("margenDerechoPicture.Image"), System.Drawing.Image)
        Me.margenDerechoPicture.Location = New System.Drawing.Point(0, 0)
        Me.margenDerechoPicture.Name = "margenDerechoPicture"
        Me.margenDerechoPicture.Size = New System.Drawing.Size(4, 340)
        Me.margenDerechoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.margenDerechoPicture.TabIndex = 1
        Me.margenDerechoPicture.TabStop = False
        '
        'panel2
        '
        Me.panel2.Location = New System.Drawing.Point(0, 0)
        Me.panel2.Name = "panel2"
        Me.panel2.TabIndex = 0
        '
        'nLine3
        '
        Me.nLine3.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine3.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine3.BackColor = System.Drawing.SystemColors.Window
        Me.nLine3.Dock = System.Windows.Forms.DockStyle.Right
        Me.nLine3.Location = New System.Drawing.Point(359, 0)
        Me.nLine3.Name = "nLine3"
        Me.nLine3.Size = New System.Drawing.Size(1, 364)
        Me.nLine3.TabIndex = 3
        Me.nLine3.TabStop = False
        Me.nLine3.Text = "nLine3"
        '
        'panGeneral
        '
        Me.panGeneral.Controls.Add(Me.panSuperior)
        Me.panGeneral.Controls.Add(Me.panel1)
        Me.panGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panGeneral.Location = New System.Drawing.Point(22, 0)
        Me.panGeneral.Name = "panGeneral"
        Me.panGeneral.Size = New System.Drawing.Size(337, 364)
        Me.panGeneral.TabIndex = 4
        '
        'nTitle1
        '
        Me.nTitle1.ActiveBorderColor = System.Drawing.SystemColors.WindowText
        Me.nTitle1.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nTitle1.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(227, Byte), CType(231, Byte))
        Me.nTitle1.BottomBorder = False
        Me.nTitle1.BottomBorderColor = System.Drawing.Color.Empty
        Me.nTitle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nTitle1.LeftBorder = False
        Me.nTitle1.LeftBorderColor = System.Drawing.Color.Empty
        Me.nTitle1.Location = New System.Drawing.Point(0, 1)
        Me.nTitle1.Name = "nTitle1"
        Me.nTitle1.RightBorder = False
        Me.nTitle1.RightBorderColor = System.Drawing.Color.Empty
        Me.nTitle1.Size = New System.Drawing.Size(22, 22)
        Me.nTitle1.TabIndex = 5
        Me.nTitle1.TopBorder = False
        Me.nTitle1.TopBorderColor = System.Drawing.Color.Empty
        '
        'nOpen
        '
        Me.nOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nOpen.BackColor = System.Drawing.Color.FromArgb(CType(246, Byte), CType(246, Byte), CType(246, Byte))
        Me.nOpen.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nOpen.ForeColor = System.Drawing.Color.Black
        Me.nOpen.Location = New System.Drawing.Point(4, 4)
        Me.nOpen.Name = "nOpen"
        Me.nOpen.Size = New System.Drawing.Size(14, 15)
        Me.nOpen.TabIndex = 15
        Me.nOpen.Text = ">"
        AddHandler Me.nOpen.Click, AddressOf Me.nOpen_Click
        '
        'nPanelBotonIzquierdo
        '
        Me.nPanelBotonIzquierdo.Controls.Add(Me.nOpen)
        Me.nPanelBotonIzquierdo.Controls.Add(Me.nLine4)
        Me.nPanelBotonIzquierdo.Controls.Add(Me.nTitle1)
        Me.nPanelBotonIzquierdo.Dock = System.Windows.Forms.DockStyle.Left
        Me.nPanelBotonIzquierdo.Location = New System.Drawing.Point(0, 0)
        Me.nPanelBotonIzquierdo.Name = "nPanelBotonIzquierdo"
        Me.nPanelBotonIzquierdo.Size = New System.Drawing.Size(22, 364)
        Me.nPanelBotonIzquierdo.TabIndex = 7
        Me.nPanelBotonIzquierdo.Visible = False
        '
        'nLine4
        '
        Me.nLine4.ActiveBorderColor = System.Drawing.SystemColors.Window
        Me.nLine4.ActiveBorderColorLight = System.Drawing.Color.Empty
        Me.nLine4.BackColor = System.Drawing.SystemColors.Window
        Me.nLine4.Dock = System.Windows.Forms.DockStyle.Top
        Me.nLine4.Location = New System.Drawing.Point(0, 0)
        Me.nLine4.Name = "nLine4"
        Me.nLine4.Size = New System.Drawing.Size(22, 1)
        Me.nLine4.TabIndex = 4
        Me.nLine4.TabStop = False
        Me.nLine4.Text = "nLine4"
        '
        'nPanelBar
        '
        Me.Controls.Add(Me.panGeneral)
        Me.Controls.Add(Me.nLine3)
        Me.Controls.Add(Me.nPanelBotonIzquierdo)
        Me.Name = "nPanelBar"
        Me.Size = New System.Drawing.Size(360, 364)
        Me.panel1.ResumeLayout(False)
        Me.panSuperior.ResumeLayout(False)
        Me.panContenido.ResumeLayout(False)
        Me.panContenedorTitulo.ResumeLayout(False)
        Me.panMargenDerecho.ResumeLayout(False)
        Me.panGeneral.ResumeLayout(False)
        Me.nPanelBotonIzquierdo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
