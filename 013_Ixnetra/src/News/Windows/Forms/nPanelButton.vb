' Builds a fixed-height panel button from a label and an icon picture, and its Selected state
' switches all three to one of two Paleta colors. Clicks on the panel, the label or the icon are
' all routed through Element_Click into this class's own Click event, so subscribers always get
' the button itself as sender, whichever part was hit.
Imports System.ComponentModel

Namespace News.Windows.Forms
    Partial Public Class nPanelButton

        Public Event Click As EventHandler

        <System.ComponentModel.BrowsableAttribute(True)> _
        Public Property Selected() As Boolean
            Get
                Return _selected
            End Get
            Set(ByVal value As Boolean)
                _selected = value
                Dim BackColor As System.Drawing.Color
                If Not _selected Then
                    BackColor = Paleta.BotonPanel
                Else
                    BackColor = Paleta.BotonPanelSeleccionado
                End If
                ' Colors are reassigned only when they differ, so setting Selected to its current
                ' value leaves the child controls untouched.
                If Me.BackColor <> BackColor Then
                    Me.BackColor = BackColor
                    label1.BackColor = BackColor
                    IconPicture.BackColor = BackColor
                End If
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(True)> _
        Public Shadows Property Text() As String
            Get
                Return label1.Text
            End Get
            Set(ByVal Value As String)
                label1.Text = Value
            End Set
        End Property

        Private _selected As Boolean = False

        Public Sub New()
            MyBase.New()
            InitializeComponent()

            ' The caption is the control's Name until Text is set.
            label1.Text = Me.Name

            AddHandler IconPicture.Click, AddressOf Element_Click
            AddHandler label1.Click, AddressOf Element_Click
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            ' Only a click on the panel itself is checked against Enabled; clicks on the label and
            ' icon reach Element_Click directly without this check.
            If Me.Enabled Then
                Element_Click(Me, e)
            End If
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)

            ' Height is pinned at 27 on every resize, and nPanelButtonArray derives its own height
            ' from a button's height.
            Me.Height = 27
        End Sub

        Private Sub Element_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

    End Class
End Namespace
