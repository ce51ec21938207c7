Namespace UI.Controls.Grid

    ''' <summary>
    ''' Which edge of a cell a resize drag moves: its right edge (Horizontal), its bottom edge
    ''' (Vertical) or both.
    ''' </summary>
    <Flags()> _
    Public Enum ResizeDirection
        None = 0
        Horizontal = 1
        Vertical = 2
        Both = Horizontal Or Vertical
    End Enum

    Public Class ScrollPositionChangedEventArgs
        Inherits EventArgs

        Private m_OldValue As Integer
        Private m_NewValue As Integer

        Public Sub New(ByVal p_NewValue As Integer, ByVal p_OldValue As Integer)
            m_NewValue = p_NewValue
            m_OldValue = p_OldValue
        End Sub

        ''' <summary>
        ''' The new scroll position on the axis (0 or below, like CustomScrollPosition).
        ''' </summary>
        Public ReadOnly Property NewValue() As Integer
            Get
                Return m_NewValue
            End Get
        End Property

        Public ReadOnly Property OldValue() As Integer
            Get
                Return m_OldValue
            End Get
        End Property
    End Class

    Public Delegate Sub ScrollPositionChangedEventHandler(ByVal sender As Object, ByVal e As ScrollPositionChangedEventArgs)

    ''' <summary>
    ''' A control that scrolls a virtual area with its own scroll bars. CustomScrollArea is the size
    ''' of the area and CustomScrollPosition the offset of its top left corner, 0 or negative, both
    ''' in unzoomed units; the bars work in the same units, so a page is the visible size divided by
    ''' the zoom.
    ''' </summary>
    Public Class CustomScrollControl
        Inherits System.Windows.Forms.UserControl

        Protected _zoom As Single = 1.0F

        Private WithEvents m_VScroll As System.Windows.Forms.VScrollBar
        Private WithEvents m_HScroll As System.Windows.Forms.HScrollBar
        Private m_ScrollArea As Size = Size.Empty
        Private m_ScrollPosition As Point = Point.Empty
        Private m_ShowScrollbars As Boolean = True
        Private m_Flat As Boolean = False
        Private m_PreScrollValue As Point = Point.Empty
        Private m_Updating As Boolean = False

        Public Event VScrollPositionChanged As ScrollPositionChangedEventHandler
        Public Event HScrollPositionChanged As ScrollPositionChangedEventHandler
        ''' <summary>
        ''' Raised while the user drags a scroll bar.
        ''' </summary>
        Public Event Scrolling(ByVal sender As Object, ByVal Vertical As Boolean)

        Public Sub New()
            MyBase.New()
            m_VScroll = New System.Windows.Forms.VScrollBar
            m_HScroll = New System.Windows.Forms.HScrollBar
            m_VScroll.Dock = DockStyle.Right
            m_HScroll.Dock = DockStyle.Bottom
            m_VScroll.Visible = False
            m_HScroll.Visible = False
            Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Sub

        ''' <summary>
        ''' The bars become children only once the derived control is built, because adding a child
        ''' reads properties (such as Font) a derived control may answer from its own fields.
        ''' </summary>
        Private Sub EnsureBars()
            If m_VScroll.Parent Is Me Then Return
            Me.Controls.Add(m_VScroll)
            Me.Controls.Add(m_HScroll)
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            EnsureBars()
            MyBase.OnHandleCreated(e)
        End Sub

        ''' <summary>
        ''' Keeps the bars docked before any other child, so a filling child never lies under them.
        ''' </summary>
        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If e.Control IsNot m_VScroll AndAlso e.Control IsNot m_HScroll Then
                EnsureBars()
                m_HScroll.SendToBack()
                m_VScroll.SendToBack()
            End If
        End Sub

        Public Property ShowScrollbars() As Boolean
            Get
                Return m_ShowScrollbars
            End Get
            Set(ByVal Value As Boolean)
                m_ShowScrollbars = Value
                UpdateScrollBars()
            End Set
        End Property

        ''' <summary>
        ''' A flat control draws no border (as when it is printed).
        ''' </summary>
        Public Property Flat() As Boolean
            Get
                Return m_Flat
            End Get
            Set(ByVal Value As Boolean)
                m_Flat = Value
                Me.BorderStyle = If(m_Flat, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        ''' <summary>
        ''' A position to return to once the area has been rebuilt: while it is not empty, every new
        ''' CustomScrollArea scrolls back to it. Scrolling by hand replaces it.
        ''' </summary>
        Public Property PreScrollValue() As Point
            Get
                Return m_PreScrollValue
            End Get
            Set(ByVal Value As Point)
                m_PreScrollValue = Value
            End Set
        End Property

        Public Property CustomScrollArea() As Size
            Get
                Return m_ScrollArea
            End Get
            Set(ByVal Value As Size)
                m_ScrollArea = Value
                If Not m_PreScrollValue.IsEmpty Then
                    SetScrollPosition(m_PreScrollValue)
                Else
                    SetScrollPosition(m_ScrollPosition)
                End If
                UpdateScrollBars()
            End Set
        End Property

        ''' <summary>
        ''' The offset of the area, kept between the area's far edge and 0: for example with an
        ''' area of 1000 and 300 visible, Y goes from -700 to 0.
        ''' </summary>
        Public Property CustomScrollPosition() As Point
            Get
                Return m_ScrollPosition
            End Get
            Set(ByVal Value As Point)
                SetScrollPosition(Value)
                UpdateScrollBars()
            End Set
        End Property

        ''' <summary>
        ''' The client area less the visible scroll bars, in pixels.
        ''' </summary>
        Public ReadOnly Property CustomClientRectangle() As Rectangle
            Get
                Dim w As Integer = ClientSize.Width - If(m_VScroll.Visible, m_VScroll.Width, 0)
                Dim h As Integer = ClientSize.Height - If(m_HScroll.Visible, m_HScroll.Height, 0)
                Return New Rectangle(0, 0, Math.Max(0, w), Math.Max(0, h))
            End Get
        End Property

        Private ReadOnly Property VisibleArea() As Size
            Get
                Dim r As Rectangle = CustomClientRectangle
                Return New Size(CInt(Fix(r.Width / _zoom)), CInt(Fix(r.Height / _zoom)))
            End Get
        End Property

        Private Sub SetScrollPosition(ByVal p As Point)
            Dim visible As Size = VisibleArea
            Dim minX As Integer = Math.Min(0, visible.Width - m_ScrollArea.Width)
            Dim minY As Integer = Math.Min(0, visible.Height - m_ScrollArea.Height)
            Dim x As Integer = Math.Max(minX, Math.Min(0, p.X))
            Dim y As Integer = Math.Max(minY, Math.Min(0, p.Y))
            Dim old As Point = m_ScrollPosition
            m_ScrollPosition = New Point(x, y)
            If old.X <> x Then
                Invalidate(True)
                RaiseEvent HScrollPositionChanged(Me, New ScrollPositionChangedEventArgs(x, old.X))
            End If
            If old.Y <> y Then
                Invalidate(True)
                RaiseEvent VScrollPositionChanged(Me, New ScrollPositionChangedEventArgs(y, old.Y))
            End If
        End Sub

        ''' <summary>
        ''' Shows a bar only where the area is larger than what is visible, and sets its range to
        ''' the area and its page to the visible part.
        ''' </summary>
        Private Sub UpdateScrollBars()
            If m_Updating Then Return
            m_Updating = True
            Try
                EnsureBars()
                Dim zoomedW As Integer = CInt(m_ScrollArea.Width * _zoom)
                Dim zoomedH As Integer = CInt(m_ScrollArea.Height * _zoom)
                Dim needH As Boolean = m_ShowScrollbars AndAlso zoomedW > ClientSize.Width
                Dim needV As Boolean = m_ShowScrollbars AndAlso zoomedH > ClientSize.Height
                If m_ShowScrollbars AndAlso needH AndAlso Not needV Then needV = zoomedH > ClientSize.Height - m_HScroll.Height
                If m_ShowScrollbars AndAlso needV AndAlso Not needH Then needH = zoomedW > ClientSize.Width - m_VScroll.Width
                m_HScroll.Visible = needH
                m_VScroll.Visible = needV

                Dim visible As Size = VisibleArea
                SetBar(m_HScroll, m_ScrollArea.Width, visible.Width, -m_ScrollPosition.X)
                SetBar(m_VScroll, m_ScrollArea.Height, visible.Height, -m_ScrollPosition.Y)
            Finally
                m_Updating = False
            End Try
        End Sub

        Private Shared Sub SetBar(ByVal bar As System.Windows.Forms.ScrollBar, ByVal area As Integer, ByVal page As Integer, ByVal value As Integer)
            bar.Minimum = 0
            bar.Maximum = Math.Max(0, area - 1)
            bar.LargeChange = Math.Max(1, page)
            bar.SmallChange = Math.Max(1, Math.Min(20, page \ 10))
            bar.Value = Math.Max(0, Math.Min(value, Math.Max(0, area - page)))
        End Sub

        Private Sub m_VScroll_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_VScroll.Scroll
            If m_Updating Then Return
            SetScrollPosition(New Point(m_ScrollPosition.X, -e.NewValue))
            m_PreScrollValue = m_ScrollPosition
            RaiseEvent Scrolling(Me, True)
        End Sub

        Private Sub m_HScroll_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_HScroll.Scroll
            If m_Updating Then Return
            SetScrollPosition(New Point(-e.NewValue, m_ScrollPosition.Y))
            m_PreScrollValue = m_ScrollPosition
            RaiseEvent Scrolling(Me, False)
        End Sub

        Public Sub CustomScrollPageDown()
            CustomScrollPosition = New Point(m_ScrollPosition.X, m_ScrollPosition.Y - VisibleArea.Height)
            m_PreScrollValue = m_ScrollPosition
        End Sub

        Public Sub CustomScrollPageUp()
            CustomScrollPosition = New Point(m_ScrollPosition.X, m_ScrollPosition.Y + VisibleArea.Height)
            m_PreScrollValue = m_ScrollPosition
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateScrollBars()
            SetScrollPosition(m_ScrollPosition)
        End Sub
    End Class

    ''' <summary>
    ''' The surface a GridView paints its cells on, filling the view inside its scroll bars. It
    ''' takes the focus and keys, and shows the tooltip of the cell under the mouse.
    ''' </summary>
    Public Class BackContainer
        Inherits System.Windows.Forms.UserControl

        Private m_Grid As GridView
        Private m_ToolTip As ToolTip = New ToolTip
        Private m_ToolTipText As String = String.Empty

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint _
                Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        End Sub

        Public Property Grid() As GridView
            Get
                Return m_Grid
            End Get
            Set(ByVal Value As GridView)
                m_Grid = Value
            End Set
        End Property

        Public Property ToolTipActive() As Boolean
            Get
                Return m_ToolTip.Active
            End Get
            Set(ByVal Value As Boolean)
                m_ToolTip.Active = Value
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return m_ToolTipText
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing Then Value = String.Empty
                If Value = m_ToolTipText Then Return
                m_ToolTipText = Value
                m_ToolTip.SetToolTip(Me, Value)
            End Set
        End Property

        ''' <summary>
        ''' Arrow keys, Tab and the page keys are the grid's own: they move the focus cell instead
        ''' of the form's focus.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub
    End Class

    ''' <summary>
    ''' The editing controls of a GridView: one text box, placed over the cell being edited.
    ''' </summary>
    Public Class ControlsRepository
        Private m_View As GridView
        Private m_TextBox As TextBox
        Private m_Cell As Cell

        Public Sub New(ByVal p_View As GridView)
            m_View = p_View
        End Sub

        Friend Sub ShowEditor(ByVal p_Cell As Cell, ByVal p_Text As String)
            If m_TextBox Is Nothing Then
                m_TextBox = New TextBox
                m_TextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
                m_TextBox.Visible = False
                AddHandler m_TextBox.KeyDown, AddressOf Editor_KeyDown
                m_View.backContainer.Controls.Add(m_TextBox)
            End If
            m_Cell = p_Cell
            Dim r As Rectangle = Cell.ZoomRectangle(p_Cell.DisplayRectangle(m_View), m_View.Zoom)
            m_TextBox.Bounds = New Rectangle(r.X + 1, r.Y + 1, Math.Max(1, r.Width - 2), Math.Max(1, r.Height - 2))
            m_TextBox.Text = p_Text
            m_TextBox.Visible = True
            m_TextBox.Focus()
            m_TextBox.SelectAll()
        End Sub

        ''' <summary>
        ''' Hides the editor and gives back its text.
        ''' </summary>
        Friend Function HideEditor() As String
            If m_TextBox Is Nothing Then Return String.Empty
            m_TextBox.Visible = False
            m_Cell = Nothing
            m_View.SetFocusOnCellsContainer()
            Return m_TextBox.Text
        End Function

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If m_Cell Is Nothing Then Return
            If e.KeyCode = Keys.Enter Then
                m_Cell.EndEdit(False)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                m_Cell.EndEdit(True)
                e.Handled = True
            End If
        End Sub
    End Class

End Namespace
