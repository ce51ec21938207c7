' Draws a horizontal row of tab buttons from a comma-separated label string. Each label becomes an
' nTabButton plus a separator panel inside panContainer, and the pair is kept as a tabButonElement
' in _botones in display order. Assigning ButtonTags rebuilds the row: it drops a single deleted
' entry, moves existing buttons into the new order, creates missing ones and disposes the extras.
' ApplySizes then lays the row out and shows scroll buttons when it overflows. Scrolling shifts
' panContainer by _currentOffset, using the partly hidden neighbours that ApplySizes records in
' _nextTabToShow. A click raises ActivateTab with the button's position, and SelectedIndex marks
' one button Active.
Imports System.ComponentModel
Namespace News.Windows.Forms
Partial Public Class nTabHeader

#Region " Members & Events "

    ''' <summary>
    ''' Carries the position of the clicked button in the row.
    ''' </summary>
    Public Delegate Sub VoidInt(ByVal n As Integer)

    Public Event ActivateTab As VoidInt
    Public Event RightClick As System.Windows.Forms.MouseEventHandler

    ''' <summary>
    ''' Each comma-separated entry becomes one button's Tag and Text.
    ''' </summary>
    Private _buttonTags As String = "Button1"
    Private _botones As New ArrayList

    ''' <summary>
    ''' Comma-separated and matched to buttons by position. It is read only while ButtonTags
    ''' regenerates the row, so it must be set before ButtonTags.
    ''' </summary>
    Public ButtonTooltips As String = ""
    Public toolTip As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip

    Dim _selectedItemIndex As Integer = 0

    ''' <summary>
    ''' Left position of panContainer. It is 0 when everything fits and goes negative as the row is
    ''' scrolled forward.
    ''' </summary>
    Dim _currentOffset As Integer = 0

    ''' <summary>
    ''' Slot 0 holds the last element whose left edge is scrolled out on the left. Slot 1 holds the
    ''' first element past the visible right limit. ApplySizes refills both slots on every pass.
    ''' </summary>
    Dim _nextTabToShow(1) As tabButonElement

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        ' Delays are in milliseconds.
        toolTip.AutoPopDelay = 5000
        toolTip.InitialDelay = 1000
        toolTip.ReshowDelay = 500
        toolTip.ShowAlways = True
        Me.TabStop = False
        AddHandler Me.Disposed, AddressOf nTabHeader_Disposed

        InitializeComponent()

        If Not DesignMode Then
            ' At run time the scroll buttons start hidden (width 0) until ApplySizes finds
            ' overflow.
            panScrollerButtons.Width = 0
        End If

    End Sub
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Layout runs before the base raises Resize, so handlers see the final positions.
        ApplySizes()
        MyBase.OnResize(e)
    End Sub
    Private Sub nTabHeader_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        toolTip.Dispose()
    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Me.Invalidate()
    End Sub
    Public Sub GotFocus()
        ' Passing True also invalidates the child buttons.
        Me.Invalidate(True)

    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        Me.Invalidate()
    End Sub

#End Region

#Region " Button List Managment "

    Public ReadOnly Property Botones() As ArrayList
        Get
            Return _botones
        End Get
    End Property

    Public Event SelectedItemChange As System.EventHandler

    Public Property SelectedIndex() As Integer
        Get
            Return _selectedItemIndex

        End Get
        Set(ByVal Value As Integer)
            ' The check uses the index already stored, not Value. With no buttons, 0 >= 0 holds,
            ' so any new value is ignored.
            If _selectedItemIndex >= _botones.Count _
               Then Exit Property

            _selectedItemIndex = Value
            ' Only the button at the new index is Active. A Value outside the range leaves every
            ' button inactive.
            For i As Integer = 0 To _botones.Count - 1
                Dim but As nTabButton = CType(_botones(i), tabButonElement).button
                If i = _selectedItemIndex Then
                    but.Active = True
                Else
                    but.Active = False
                End If
            Next

            OnResize(Nothing)
        End Set
    End Property
    Public Property ButtonTags() As String
        Get
            Return _buttonTags
        End Get
        Set(ByVal Value As String)
            _buttonTags = Value
            ' Every assignment rebuilds the row, even when the value is unchanged.
            RegenerarBotones()
        End Set
    End Property

    Private Sub nTabButtonArray_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        RegenerarBotones()
    End Sub
    Private Sub ReacomodaPorDelete(ByVal botonesTags() As String)
        ' Acts only when exactly one tag fewer than there are buttons arrives.
        If botonesTags.Length <> _botones.Count - 1 Then
            Exit Sub
        End If
        'Veo si hubo alguna eliminacion de pag para reacomodar.
        For i As Integer = 0 To botonesTags.Length - 1
            Dim tag As String = botonesTags(i)
            ' Empty tags count as matching, so only the first real mismatch is examined.
            If tag = "" _
               OrElse CType(_botones(i), tabButonElement).button.Tag.ToString = tag _
               Then
                Continue For
            End If
            Dim hubo As Boolean = True
            ' The button at i is treated as deleted only if every later button k+1 matches tag k.
            ' Example: buttons A,B,C and tags A,C mismatch at i=1, C matches, so B is removed.
            For k As Integer = i To botonesTags.Length - 1
                If CType(_botones(k + 1), tabButonElement).button.Tag.ToString <> botonesTags(k) Then
                    hubo = False
                    Exit For
                End If
            Next
            If hubo Then
                RemoveButtonElement(i)
                ' Re-examines the same position, which now holds the next button.
                i -= 1
            End If
        Next
    End Sub
    Private Sub RemoveButtonElement(ByVal n As Integer)
        ' Detaches the pair from the panel, the list, both handlers and the tooltip before
        ' disposing both controls.
        Dim be As tabButonElement = CType(_botones(n), tabButonElement)
        panContainer.Controls.Remove(be.button)
        panContainer.Controls.Remove(be.separator)
        _botones.RemoveAt(n)
        RemoveHandler be.button.Click, AddressOf but_Click
        RemoveHandler be.button.RightClick, AddressOf but_RightClick
        toolTip.SetToolTip(be.button, Nothing)
        be.button.Dispose()
        be.separator.Dispose()
    End Sub
    Private Sub RegenerarBotones()
        Try
            SuspendLayout()
            ' Both suspensions are undone in Finally even when an exception escapes, since Catch
            ' rethrows.
            Window.DisableRedraw(Me)

            Dim array() As String
            ' Split on "" would yield one empty entry, so an empty string is mapped to zero
            ' entries and all buttons get removed.
            If ButtonTags = "" Then
                array = New String() {}
            Else
                array = ButtonTags.Split(New [Char]() {","c})
            End If
            ' Tooltip entries are looked up at the same position as tags.
            Dim ToolTips() As String = If(ButtonTooltips, "").Split(New [Char]() {","c})

            ReacomodaPorDelete(array)

            'Genero o reubico los botones
            For i As Integer = 0 To array.Length - 1
                Dim tag As String = array(i)
                ' An empty tag keeps the button in its place; where there is none, an empty one is made,
                ' so later buttons stay at their pages' positions.
                If tag = "" AndAlso i < _botones.Count Then
                    Continue For
                End If
                Dim enSuLugar As Boolean = False
                If i < _botones.Count Then
                    ' True when the button already at position i carries this tag.
                    enSuLugar = CType(_botones(i), tabButonElement).button.Tag.ToString = tag
                End If
                If Not enSuLugar Then
                    ' Lo buco para reubicarlo delante.
                    If i < _botones.Count Then
                        ' Searches only past i, because positions before i already match. Example:
                        ' buttons A,B,C with tags C,A,B move C from 2 to 0, giving C,A,B.
                        For k As Integer = i + 1 To _botones.Count - 1
                            If CType(_botones(k), tabButonElement).button.Tag.ToString = tag Then
                                'Lo saco de donde estaba
                                Dim be As tabButonElement = CType(_botones(k), tabButonElement)
                                _botones.RemoveAt(k)
                                _botones.Insert(i, be)
                                enSuLugar = True
                                Exit For
                            End If
                        Next
                    End If
                    'Si lo tengo que crear:
                    If Not enSuLugar Then
                        ' A new button uses its label as both Tag and Text. Its tooltip is set
                        ' only here, so buttons that are merely moved keep their old tooltip.
                        Dim be As New tabButonElement
                        Dim but As New nTabButton
                        but.Tag = tag
                        but.Text = tag
                        If i < ToolTips.Length AndAlso ToolTips(i) <> "" Then
                            toolTip.SetToolTip(but, ToolTips(i))
                        End If
                        be.button = but
                        panContainer.Controls.Add(but)
                        but.Top = 0
                        ' The header height follows the height of the created button.
                        Me.Height = but.Height

                        'Agrego los eventos para generar el evento de tab activado
                        AddHandler but.Click, AddressOf but_Click
                        AddHandler but.RightClick, AddressOf but_RightClick

                        'Agrego un separador, sin signo
                        Dim sp As New nPanelBordered
                        sp.BottomBorder = True
                        sp.BottomBorderColor = Color.FromArgb(119, 119, 119)
                        sp.Height = Me.Height
                        sp.Width = 2
                        panContainer.Controls.Add(sp)
                        sp.Top = 0

                        be.separator = sp
                        _botones.Insert(i, be)
                    End If
                End If
                ' Re-applies the active flag at this position from the stored selection.
                CType(_botones(i), tabButonElement).button.Active = (i = _selectedItemIndex)
            Next

            'Saco los eliminados
            For i As Integer = _botones.Count - 1 To array.Length Step -1
                RemoveButtonElement(i)
            Next

            ' linCompleta fills the row after the last separator; ApplySizes sets its horizontal
            ' span.
            linCompleta.Top = 0
            linCompleta.Height = Me.Height
            'Ajusto el tamanio total
            ApplySizes()
        Catch
            Throw
        Finally
            'Libero y actualizo
            ResumeLayout()
            Window.EnableRedraw(Me)
        End Try

    End Sub

#End Region

#Region " Sizing "

    ''' <summary>
    ''' Places each button and separator left to right from 0 inside panContainer, with left
    ''' accumulating the total width. The loop runs at most twice. If the total is under Width, the
    ''' offset resets and the scrollers hide. Otherwise the first pass shows the 44-pixel scrollers
    ''' and repeats, so the right limit excludes them. Example: Width 300 with a total of 420 gives
    ''' a limit of 256 on the second pass, which then enables or disables each scroll button.
    ''' </summary>
    Private Sub ApplySizes()
        panContainer.Left = _currentOffset

        Dim left As Integer
        Do
            left = 0 'El width acumulado

            'Limpio a donde tengo que scrollar
            _nextTabToShow(0) = Nothing
            _nextTabToShow(1) = Nothing

            For i As Integer = 0 To _botones.Count - 1
                Dim be As tabButonElement = CType(_botones(i), tabButonElement)

                If be.button.Left <> left Then be.button.Left = left
                left += be.button.Width
                If be.separator.Left <> left Then be.separator.Left = left
                left += be.separator.Width

                'Obtengo el buton antes y despues del visible, mas alla de lo posible
                'Antes
                If be.button.Left + _currentOffset < 0 Then
                    _nextTabToShow(0) = be
                End If
                'Despues
                If _nextTabToShow(1) Is Nothing _
                   AndAlso be.button.Right + _currentOffset > Me.Width - panScrollerButtons.Width _
                   Then
                    _nextTabToShow(1) = be
                End If
            Next
            If left < Me.Width Then
                'No hay va solapa por fuera
                _currentOffset = 0
                panContainer.Left = _currentOffset
                panScrollerButtons.Width = 0
                Exit Do
            End If

            ' Necesito ver si puedo scrollar.
            ' Veo si los botones están visibles, y los pongo si es necesario
            If panScrollerButtons.Width = 0 Then
                panScrollerButtons.Width = 44
            Else
                'Si está visible, desactivo los botones para los que no tenga
                'a donde scrollar.
                If _nextTabToShow(0) Is Nothing Then
                    btnScrollBackward.Enabled = False
                Else
                    btnScrollBackward.Enabled = True
                End If
                If _nextTabToShow(1) Is Nothing Then
                    btnScrollForward.Enabled = False
                Else
                    btnScrollForward.Enabled = True
                End If
                Exit Do
            End If
        Loop

        ' The container is never narrower than the header, and linCompleta spans from the row's
        ' end to the container's end.
        panContainer.Width = System.Math.Max(left, Me.Width)
        linCompleta.Left = left
        linCompleta.Width = panContainer.Width - linCompleta.Left
    End Sub

#End Region

#Region " Button Events "

    Private Sub but_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Raises ActivateTab with the sender's position without changing selection here.
        ' nTabControl answers by setting its SelectedIndex, which returns to the header through
        ' SetSelectedIndex.
        For i As Integer = 0 To _botones.Count - 1
            If Not (CType(_botones(i), tabButonElement).button Is sender) _
               Then
                Continue For
            End If
            RaiseEvent ActivateTab(i)
        Next
    End Sub
    Private Sub but_RightClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent RightClick(sender, e)
    End Sub

    Private Sub btnScrollForward_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Intento scrollar a donde puedo ir.
        If _nextTabToShow(1) Is Nothing Then _
           Exit Sub

        ' Moves left by exactly the overshoot. Example: limit 300-44=256, button Right 300, offset
        ' 0 gives offset -44, putting that edge at 256.
        _currentOffset -= System.Math.Abs(_nextTabToShow(1).button.Right + _currentOffset - (Me.Width - panScrollerButtons.Width))

        ApplySizes()
    End Sub
    Private Sub btnScrollBackward_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Intento scrollar a donde puedo ir.
        If _nextTabToShow(0) Is Nothing Then _
           Exit Sub

        ' The absolute offset is the hidden width. Example: offset -150 and element Left 100 give
        ' 50, so the offset becomes -100 and the element starts at 0.
        _currentOffset += System.Math.Abs(System.Math.Abs(_currentOffset) - _nextTabToShow(0).Left)

        ApplySizes()
    End Sub

#End Region

End Class

''' <summary>
''' Pairs a button with its separator. Left comes from the button and Right from the separator, so
''' the span covers both.
''' </summary>
Class tabButonElement
    Public button As nTabButton
    Public separator As nPanelBordered
    Public ReadOnly Property Left() As Integer
        Get
            Return button.Left
        End Get
    End Property
    Public ReadOnly Property Right() As Integer
        Get
            Return separator.Right
        End Get
    End Property
End Class
End Namespace
