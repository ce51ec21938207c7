' Stacks a column of nPanelButton controls built from the comma-separated ButtonTags string, and
' selects among them by tag. Setting ButtonTags rebuilds the buttons, selects the topmost one, and
' then loads images from imageList1 into the buttons and into an optional nToolbar. The panel
' height is kept at a whole number of button heights, VisibleElements. A resize recomputes that
' count, and toolbar icons at indexes at or beyond it get True from SetIconsVisibility. Without a
' toolbar, CargaIconos returns before it assigns even the buttons' icons, so IconsToolbar has to
' be set before ButtonTags.
Imports System.ComponentModel
Imports System.Collections.Specialized

Namespace News.Windows.Forms
    Partial Public Class nPanelButtonArray

        Public _iconsToolbar As nToolbar
        Public WriteOnly Property IconsToolbar() As nToolbar
            Set(ByVal Value As nToolbar)
                _iconsToolbar = Value
            End Set
        End Property


        Public ReadOnly Property Botones() As System.Collections.Specialized.ListDictionary
            Get
                Return _botones
            End Get
        End Property


        Public Event SelectedItemChange As EventHandler
        Public Property VisibleElements() As Integer
            Get
                Return _visibleElements
            End Get
            Set(ByVal Value As Integer)
                _visibleElements = Value
                UpdateHeight()
            End Set
        End Property

        Public Property SelectedItemTag() As String
            Get
                Return _selectedItemTag
            End Get
            Set(ByVal Value As String)

                ' An empty tag only clears the stored tag, and the buttons keep their current
                ' highlight.
                If Value = "" Then
                    _selectedItemTag = Value
                Else
                    Dim elem As nPanelButton
                    ' Each button whose Tag matches is selected and all the others are deselected,
                    ' and SelectedItemChange is raised once per match. A tag that matches nothing
                    ' deselects every button and leaves _selectedItemTag unchanged.
                    For Each elem In _botones.Values
                        If elem.Tag.ToString = Value Then
                            _selectedItemTag = Value
                            elem.Selected = True
                            RaiseEvent SelectedItemChange(Me, New EventArgs)
                        Else
                            elem.Selected = False
                        End If
                    Next elem
                End If

            End Set
        End Property

        Private _buttonTags As String = "Button1"

        Public Property ButtonTags() As String
            Get
                Return _buttonTags
            End Get
            Set(ByVal Value As String)
                _buttonTags = Value
                ' The buttons must be in _botones before CargaIconos looks them up by tag.
                RegenerarBotones()
                CargaIconos()
            End Set
        End Property

        Public Property ButtonIcons() As String
            Get
                Return _buttonIcons
            End Get
            Set(ByVal Value As String)
                _buttonIcons = Value
            End Set
        End Property

        Private _botones As New System.Collections.Specialized.ListDictionary
        Private _visibleElements As Integer = 2

        Private _selectedItemTag As String = ""
        Private _buttonIcons As String = ""

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            Me.BackColor = Paleta.GrisLinea
        End Sub

        Private Sub panSuperior_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        End Sub

        Private Sub nPanelButtonArray_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub CargaIconos()
            If Me._iconsToolbar Is Nothing Then Exit Sub
            ' Image i from imageList1 goes to the button whose tag is at position i in ButtonTags.
            ' ButtonIcons contributes only its item count, so with "a,b" two images are assigned.
            Dim tags() As String = Me._buttonIcons.Split(","c)
            Dim elems() As String = Me._buttonTags.Split(","c)
            Dim i As Integer

            Me._iconsToolbar.ClearIcons()

            For i = tags.Length - 1 To 0 Step -1
                Dim icono As PictureBox = DirectCast(Me._botones.Item(elems(i)), nPanelButton).IconPicture
                icono.Image = imageList1.Images(i)
                Me._iconsToolbar.AddIcon(icono.Image)
            Next i
            SetIconsVisibility()
            UpdateHeight()
        End Sub

        Private Sub SetIconsVisibility()
            If _iconsToolbar IsNot Nothing Then
                For i As Integer = 0 To _botones.Count - 1
                    ' With VisibleElements 2 and four buttons, indexes 0 and 1 get False and
                    ' indexes 2 and 3 get True.
                    _iconsToolbar.SetIconVisible(i, i >= VisibleElements)
                Next
            End If
        End Sub

        Private Sub RegenerarBotones()
            'Crea todos los botones necesarios

            Me._botones.Clear()
            ' This removes every child control, not only the previous buttons.
            Me.Controls.Clear()
            Dim tags() As String = Me.ButtonTags.Split(","c)
            ' Tags are added last to first, so Controls(Controls.Count - 1) holds the first tag in
            ' ButtonTags.
            For i As Integer = tags.Length - 1 To 0 Step -1
                Dim tag As String = tags(i)
                Dim elem As New nPanelButton()
                elem.Tag = tag
                Try
                    elem.Text = Ixnetra.News.Resources.Tx.Get(tag)
                Catch
                    elem.Text = tag
                End Try
                elem.Dock = DockStyle.Top
                Me.Controls.Add(elem)
                ' A duplicate tag makes ListDictionary.Add throw ArgumentException.
                Me._botones.Add(tag, elem)
                AddHandler elem.Click, AddressOf but_Click
            Next

            ' After a rebuild, the button for the first tag is selected, and SelectedItemChange is
            ' raised.
            If Me.Controls.Count > 0 Then SelectedItemTag = DirectCast(Me.Controls(Controls.Count - 1).Tag, String)
            UpdateHeight()
        End Sub

        ' Ajusta el componente para que los botones se vean enteros
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)

            If Me._botones.Count <> 0 Then
                ' The height is divided by the button height and rounded to the nearest whole
                ' number, then capped at the button count. A height of 60 with 27-pixel buttons
                ' gives Fix(2.22 + 0.5) = 2. Setting VisibleElements calls UpdateHeight, which may
                ' resize the panel again.
                Me.VisibleElements = System.Math.Min(Me._botones.Count, CInt(Fix(CSng(Me.Height) / CSng(Me.Controls(0).Height) + 0.5F)))
            Else
                VisibleElements = 0
            End If
            SetIconsVisibility()
        End Sub

        Private Sub UpdateHeight()
            If Me._botones.Count = 0 Then
                Me.Height = 0
            Else
                Dim elems As Integer = System.Math.Min(Me._visibleElements, Me._botones.Count)
                ' Two 27-pixel buttons give a height of 52, and 52/27 rounds back to 2 in
                ' OnResize.
                Me.Height = Me.Controls(0).Height * elems - 2
            End If
        End Sub

        Private Sub but_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Clicking the button that is already selected still raises SelectedItemChange.
            Me.SelectedItemTag = DirectCast(sender, nPanelButton).Tag.ToString
        End Sub

    End Class

End Namespace
