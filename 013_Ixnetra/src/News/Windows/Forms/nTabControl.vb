' Sets up a tab control whose own tabs are drawn as flat buttons and whose visible tab row and
' frame are drawn by an nTabHeader and four nPanelBordered strips. Those five controls are placed
' as siblings in the same parent rather than as children. The control keeps their position, size,
' visibility and z-order in step with its own. Page texts and tooltips are pushed into the header
' as comma-joined strings. Selection is kept in step both ways: a header click sets SelectedIndex,
' and SelectedIndexChanged pushes the index back to the header through SetSelectedIndex.
Namespace News.Windows.Forms
Public Class nTabControl
    Inherits System.Windows.Forms.TabControl


    Public Event RightClick As System.Windows.Forms.MouseEventHandler

    ''' <summary>
    ''' Header and the four border strips live in the parent's Controls, so every coordinate set on
    ''' them below is in parent space.
    ''' </summary>
    Dim h As New nTabHeader
    Dim bordeTop As New nPanelBordered
    Dim bordeRight As New nPanelBordered
    Dim bordeLeft As New nPanelBordered
    Dim bordeBottom As New nPanelBordered

    Public Sub New()
        MyBase.New()

        MyBase.Appearance() = System.Windows.Forms.TabAppearance.FlatButtons

        AddHandler h.SelectedItemChange, AddressOf h_SelectedItemChange
        ' Keeps keyboard focus from stopping on the header.
        h.TabStop = False

        bordeLeft.Width = 4
        bordeLeft.BackColor = Paleta.BlancoFondo
        bordeLeft.LeftBorder = True
        bordeLeft.LeftBorderColor = Paleta.GrisLinea

        bordeRight.Width = 4
        bordeRight.BackColor = Paleta.BlancoFondo
        bordeRight.RightBorder = True
        bordeRight.RightBorderColor = Paleta.GrisLinea

        ' The bottom strip draws lines on three sides, while the top strip has no border and only
        ' fills a 4-pixel band under the header.
        bordeBottom.Height = 4
        bordeBottom.BackColor = Paleta.BlancoFondo
        bordeBottom.BottomBorder = True
        bordeBottom.BottomBorderColor = Paleta.GrisLinea
        bordeBottom.RightBorder = True
        bordeBottom.RightBorderColor = Paleta.GrisLinea
        bordeBottom.LeftBorder = True
        bordeBottom.LeftBorderColor = Paleta.GrisLinea

        bordeTop.Height = 4
        bordeTop.BackColor = Paleta.BlancoFondo

        ' Routing our own SelectedIndexChanged through SetSelectedIndex lets the header follow
        ' selection changes made by code or keyboard.
        AddHandler Me.SelectedIndexChanged, AddressOf nTabControl_SelectedIndexChanged

        AddHandler h.ActivateTab, AddressOf h_ActivateTab
        AddHandler h.RightClick, AddressOf h_RightClick
    End Sub

    'Saca el foco de todos los controles, para mostrana el
    'seleccionado.
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Repaints the header and its buttons when this control takes focus.
        h.GotFocus()
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)

        ' On removal from a parent, the sibling controls are detached too, so they are not left
        ' behind in the old container.
        If Parent Is Nothing Then
            h.Parent = Nothing
            bordeLeft.Parent = Nothing
            bordeRight.Parent = Nothing
            bordeBottom.Parent = Nothing
            bordeTop.Parent = Nothing
        Else
            Parent.Controls.Add(h)
            Parent.Controls.Add(bordeLeft)
            Parent.Controls.Add(bordeRight)
            Parent.Controls.Add(bordeBottom)
            Parent.Controls.Add(bordeTop)

            ' The control brought to front last ends up on top, so the header sits above the
            ' borders and all five sit above this control.
            bordeLeft.BringToFront()
            bordeRight.BringToFront()
            bordeBottom.BringToFront()
            bordeTop.BringToFront()
            h.BringToFront()

            RefreshTabPageHeaders()
            ' OnResize also calls OnLocationChanged, so this sizes and places every sibling once
            ' it has a parent.
            OnResize(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds comma-joined lists with a leading comma that Substring(1) strips: pages "A" and "B"
    ''' give ",A,B", then "A,B".
    ''' </summary>
    Public Sub RefreshTabPageHeaders()
        Dim tags As String = ""
        Dim tooltips As String = ""
        If TabPages IsNot Nothing Then
            For Each pag As TabPage In TabPages
                tags &= "," & pag.Text
                tooltips &= "," & pag.ToolTipText
            Next
        End If

        ' Pushed before the tags because regenerating the buttons marks active the one at the
        ' header's stored index.
        h.SelectedIndex = SelectedIndex

        If tags.Length > 0 Then
            ' Tooltips are assigned before tags because the ButtonTags setter rebuilds the buttons
            ' and reads ButtonTooltips at that moment.
            h.ButtonTooltips = tooltips.Substring(1)
            h.ButtonTags = tags.Substring(1)
        Else
            ' No pages gives an empty tag string, which makes the header remove all of its
            ' buttons.
            h.ButtonTags = ""
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        h.Width = Width

        bordeLeft.Height = Height

        bordeRight.Height = Height

        ' The top band is 2 pixels narrower and starts 1 pixel right (see OnLocationChanged).
        bordeTop.Width = Width - 2

        bordeBottom.Width = Width

        ' Positions depend on the new Width and Height, so they are recomputed here.
        Me.OnLocationChanged(Nothing)
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        h.Location = Me.Location

        bordeLeft.Location = New Point(Left, Top)

        ' Example: Left 10, Width 200 and strip width 4 put the right strip at x 206.
        bordeRight.Location = New Point(Left + Width - bordeRight.Width, Top)

        ' The top band is placed directly under the header's bottom edge.
        bordeTop.Location = New Point(Left + 1, h.Top + h.Height)

        bordeBottom.Location = New Point(Left, Top + Height - bordeBottom.Height)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)

        h.Visible = Visible
        bordeBottom.Visible = Visible
        bordeTop.Visible = Visible
        bordeLeft.Visible = Visible
        bordeRight.Visible = Visible

        ' Z-order is re-applied when shown so the siblings stay above this control.
        If Visible Then
            bordeLeft.BringToFront()
            bordeRight.BringToFront()
            bordeBottom.BringToFront()
            bordeTop.BringToFront()
            h.BringToFront()
        End If
    End Sub

    Private Sub h_SelectedItemChange(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The guard stops a loop between the header event and SelectedIndexChanged, which calls
        ' back into the header.
        If SelectedIndex <> h.SelectedIndex Then
            SelectedIndex = h.SelectedIndex
        End If
    End Sub

    Private Sub nTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SetSelectedIndex(Me.SelectedIndex)
    End Sub

    ''' <summary>
    ''' A valid index is copied to the header. Index -1 or one at or past the page count falls back
    ''' to 0 in the header. Our own SelectedIndex is set only if it differs.
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal index As Integer)
        If index <> -1 AndAlso index < Me.TabPages.Count Then
            If h.SelectedIndex <> index Then
                h.SelectedIndex = index
            End If
        Else
            h.SelectedIndex = 0
        End If

        If index <> Me.SelectedIndex Then
            Me.SelectedIndex = index
        End If
    End Sub

    Private Sub h_ActivateTab(ByVal n As Integer)
        ' Ignores header indexes with no matching page.
        If n < TabPages.Count Then
            SelectedIndex = n
        End If
    End Sub

    Private Sub h_RightClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent RightClick(sender, e)
    End Sub
End Class
End Namespace
