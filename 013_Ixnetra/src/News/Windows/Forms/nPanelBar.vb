' Collapsible side-bar control holding a content panel and a button set, Botonera, whose
' selection, icons, tags and visible count pass straight through, with the icon toolbar nToolbar1
' mirroring the buttons. A toolbar click or SelectedItemTag selects through Botonera, and
' Botonera's SelectedItemChange sets the title from the chosen button and re-raises the event from
' this control. Close and Open swap the full panel for a narrow left strip, and OnResize sizes the
' width according to IsOpen.
Imports Ixnetra.News.Windows.Forms

Namespace News.Windows.Forms
Public Class nPanelBar
    Inherits System.Windows.Forms.UserControl

    Public Event SelectedItemChange As EventHandler
    ''' <summary>
    ''' Switched before each width change so the OnResize that change triggers clamps for the new
    ''' state.
    ''' </summary>
    Public IsOpen As Boolean = True

    Public ReadOnly Property Content() As Panel
        Get
            Return panContent
        End Get
    End Property

    Public Property SelectedItemTag() As String
        Get
            Return Botonera.SelectedItemTag
        End Get
        Set(ByVal Value As String)
            Botonera.SelectedItemTag = Value
        End Set
    End Property

    Public Property ButtonIcons() As String
        Get
            Return Botonera.ButtonIcons
        End Get
        Set(ByVal Value As String)
            Botonera.ButtonIcons = Value
        End Set
    End Property

    Public Property VisibleElements() As Integer
        Get
            Return Botonera.VisibleElements
        End Get
        Set(ByVal Value As Integer)
            Botonera.VisibleElements = Value
        End Set
    End Property

    Public Property ButtonTags() As String
        Get
            Return Botonera.ButtonTags
        End Get
        Set(ByVal Value As String)
            Botonera.ButtonTags = Value
        End Set
    End Property

    ''' <summary>
    ''' n is a zero-based position in the comma-separated ButtonTags: with "a,b,c", n = 1 selects
    ''' "b".
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal n As Integer)
        SelectedItemTag = Botonera.ButtonTags.Split(","c)(n)
    End Sub

    ''' <summary>
    ''' Tags with no entry in Botones are ignored; otherwise the button and the toolbar icon at the
    ''' same position switch together.
    ''' </summary>
    Public Sub Enable(ByVal Tag As String, ByVal state As Boolean)
        Dim nPanelButton As nPanelButton = CType(Botonera.Botones(Tag), nPanelButton)
        If Not nPanelButton Is Nothing Then
            nPanelButton.Enabled = state
            nToolbar1.Enable(GetIndex(Tag), state)
        End If
    End Sub

    Private Function GetIndex(ByVal Tag As String) As Integer
        Dim actual As Integer
        ' Commas on both sides match only whole tags: with tags "a,bb,c" and Tag "bb" this gives
        ' 2, the prefix "a," splits into two pieces, so the index is 1.
        actual = ("," & Botonera.ButtonTags & ",").IndexOf("," & Tag & ",")
        Dim topTags As String = Botonera.ButtonTags.Substring(0, actual)
        Return topTags.Split(","c).Length - 1
    End Function

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        AddHandler Botonera.SelectedItemChange, AddressOf Botonera_SelectedItemChange
        Botonera.IconsToolbar = nToolbar1
        AddHandler nToolbar1.ClickIcon, AddressOf nToolbar1_ClickIcon
        ' With 256 colours or fewer, the background images give way to flat grey.
        If CurrentMachine.ScreenColors <= 256 Then
            Me.margenDerechoPicture.BackColor = Paleta.GrisPocosColores
            Me.margenDerechoPicture.Image = Nothing
            Me.nToolbar1.BackColor = Paleta.GrisPocosColores
            Me.nToolbar1.BackgroundImage = Nothing
        End If
    End Sub

    Private Sub Botonera_SelectedItemChange(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.nTitle2.Text = CType(Botonera.Botones(Botonera.SelectedItemTag), nPanelButton).Text
        OnSelecteItemChange()
    End Sub

    Private Sub OnSelecteItemChange()
        RaiseEvent SelectedItemChange(Me, New EventArgs)
    End Sub

    Private Sub nToolbar1_ClickIcon(ByVal n As Integer)
        Botonera.SelectedItemTag = CStr(Botonera.ButtonTags.Split(","c).GetValue(n))
    End Sub

    Private Sub nClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Public Sub Close()
        If IsOpen Then
            IsOpen = False
            ' For example, a 230-wide panel and a 20-wide strip shrink the width by 210; OnResize
            ' then pins it to the strip width because IsOpen is already False.
            MyBase.Width -= panGeneral.Width - Me.nPanelBotonIzquierdo.Width
            panGeneral.Visible = False
            Me.nPanelBotonIzquierdo.Visible = True
        End If
    End Sub

    Public Sub Open()
        If Not IsOpen Then
            IsOpen = True
            panGeneral.Visible = True
            Me.nPanelBotonIzquierdo.Visible = False
            MyBase.Width += panGeneral.Width - Me.nPanelBotonIzquierdo.Width
        End If
    End Sub

    Private Sub nOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Open()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If (IsOpen) Then
            ' Open widths stay within 230..300: 240 becomes 230, 320 becomes 300, 260 is left as
            ' is.
            If (MyBase.Width < 250) Then
                MyBase.Width = 230
            End If
            If MyBase.Width > 300 Then
                MyBase.Width = 300
            End If
        Else
            MyBase.Width = Me.nPanelBotonIzquierdo.Width
        End If
    End Sub


End Class
End Namespace
