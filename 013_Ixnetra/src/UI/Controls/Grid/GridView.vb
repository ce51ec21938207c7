' Hosts a scrollable, zoomable grid of Cell objects held by a GridContent, and turns the events of
' its inner backContainer into cell-level focus, selection, splitter resizing, clicking and
' painting. Nothing works until Content is assigned once: the setter hooks the content's events
' and calls GridViewInitialize, which builds the components and wires every backContainer handler.
' Mouse coordinates are divided by the zoom factor before CellAtPoint hit-tests them, and
' CellAtPoint subtracts the scroll position to reach absolute grid coordinates. Focus,
' drag-selection and resize state live in fields shared by the mouse handlers, so a drag or
' splitter resize runs across MouseDown, MouseMove and MouseUp in that order.
Imports System.Runtime.InteropServices

Namespace UI.Controls.Grid
    Public Class GridView
        ''' <summary>
        ''' One shared placeholder content for all instances; _content starts out pointing at it so
        ''' the Content setter can tell whether a real content has been bound yet.
        ''' </summary>
        Private Shared _dummy As GridContent = New GridContent
        ''' <summary>
        ''' Width in unzoomed pixels of the band inside a cell's right or bottom edge where
        ''' MouseMove shows a split cursor and arms resizing; with a cell whose display right edge
        ''' is 160, X values 156 to 160 arm a column resize.
        ''' </summary>
        Private Const SPLIT_CURSOR_AREA As Integer = 4

        ''' <summary>
        ''' Used by PreRenderCellEvent during painting: given the row and column of an empty or
        ''' out-of-range slot, the handler writes the row and column of the cell to copy into it;
        ''' Paint ignores the Boolean result.
        ''' </summary>
        Public Delegate Function CoordinateHandler(ByVal row As Integer, ByVal col As Integer, <Out()> ByRef Realrow As Integer, <Out()> ByRef Realcol As Integer) As Boolean
        ''' <summary>
        ''' Raised by OnGetDragDropData with the dragged cells; the ByRef object already holds that
        ''' cell array, and a handler may replace it with other drag data.
        ''' </summary>
        Public Delegate Sub GetDragDropDataDelegate(ByVal sender As Object, ByVal cells() As Cell, ByRef [Object] As Object)
        ''' <summary>
        ''' Raised after a splitter drag or a double-click autosize, with the resized row or column
        ''' indexes, the pixel change applied to each, and the IsLevel result at that moment.
        ''' </summary>
        Public Delegate Sub LevelPositionResizedDelegate(ByVal sender As Object, ByVal LevelsPosition As System.Collections.ArrayList, ByVal OffSet As Integer, ByVal IsLevel As Boolean)
        Public Delegate Sub RightClickHandler(ByVal sender As Object, ByVal pos As Point, ByVal c As Cell)

        ''' <summary>
        ''' Only stored and returned by ForceCellExistence in this class.
        ''' </summary>
        Private _forceCellExistence As Boolean = False
        Private _allowDrag As Boolean = False
        Private _content As GridContent = _dummy
        Private _backColor As Color = Color.White
        ''' <summary>
        ''' The ContextMenu override keeps the menu here without passing it to the base control, so
        ''' assigning ContextMenu does not attach it to the GridView itself.
        ''' </summary>
        Private m_OriginalContextMenu As System.Windows.Forms.ContextMenu = Nothing
        ''' <summary>
        ''' Set in MouseDown from the cell under the mouse; which of _activeLevel and
        ''' _activePosition holds the row or the column depends on IsLevel, and DoResize reads the
        ''' matching one back.
        ''' </summary>
        Private _activeLevel As Integer = 0
        Private _activePosition As Integer = 0

        Public Event CellLinkClicked As EventHandler
        ''' <summary>
        ''' A public delegate field rather than an event: Paint invokes it directly, and assigning
        ''' it replaces any previous callback.
        ''' </summary>
        Public PreRenderCellEvent As CoordinateHandler

        Public Sub New()
        End Sub

        Public Property ForceCellExistence() As Boolean
            Get
                Return _forceCellExistence
            End Get
            Set(ByVal Value As Boolean)
                _forceCellExistence = Value
            End Set
        End Property
        Public Property AllowDrag() As Boolean
            Get
                Return _allowDrag
            End Get
            Set(ByVal Value As Boolean)
                _allowDrag = Value
            End Set
        End Property
        ''' <summary>
        ''' Zoom must stay above zero: every unzoom in this class divides by it, and dividing by
        ''' zero makes the CInt conversions overflow. Changing it resizes the scroll area before
        ''' repainting.
        ''' </summary>
        Public Property Zoom() As Single
            Get
                Return _zoom
            End Get
            Set(ByVal Value As Single)
                _zoom = Value
                Me.Content.RecalculateScrollBar()
                InvalidateCellsView()
            End Set
        End Property
        Public Event RightClick As RightClickHandler

        ''' <summary>
        ''' The value is stored even before backContainer exists; GridViewInitialize applies it once
        ''' the container is created.
        ''' </summary>
        Public Property ContainerBackColor() As Color
            Get
                Return _backColor
            End Get
            Set(ByVal Value As Color)
                _backColor = Value
                If Not backContainer Is Nothing Then
                    backContainer.BackColor = _backColor
                End If
            End Set
        End Property
        ''' <summary>
        ''' Binding is one-shot: the first assignment replaces the placeholder, any later one throws
        ''' before handlers are added, so the content's events are hooked and the inner controls
        ''' built exactly once. The view claims the content's ActiveGridView only if no real view
        ''' has claimed it yet.
        ''' </summary>
        Public Property Content() As GridContent
            Get
                Return _content
            End Get
            Set(ByVal Value As GridContent)
                If _content Is _dummy Then
                    _content = Value
                Else
                    Throw New Exception("GridView does not support rebinding")
                End If
                AddHandler _content.SelectionChange, AddressOf Selection_SelectionChanged
                AddHandler _content.InvalidateCellEvent, AddressOf InvalidateCellView
                AddHandler _content.InvalidateCellsEvent, AddressOf InvalidateCellsView
                AddHandler _content.RecalculateScrollBarEvent, AddressOf RecalculateScrollBar
                AddHandler _content.SizeChanged, AddressOf _content_SizeChanged

                If _content.ActiveGridView Is GridContent._dummy Then
                    _content.ActiveGridView = Me
                End If
                ' Creates backContainer and the other components; before this line runs
                ' backContainer and ControlsRepository are Nothing.
                GridViewInitialize()
            End Set
        End Property
        ''' <summary>
        ''' Font, Cols and Rows forward to Content; before binding they act on the shared
        ''' placeholder, so a change made then is seen by every unbound GridView.
        ''' </summary>
        Public Overrides Property Font() As Font
            Get
                Return (Content.Font)
            End Get
            Set(ByVal Value As Font)
                Content.Font = Value
            End Set
        End Property
        Public Property Cols() As Integer
            Get
                Return Content.Cols
            End Get
            Set(ByVal Value As Integer)
                Content.Cols = Value
            End Set
        End Property
        Public Property Rows() As Integer
            Get
                Return Content.Rows
            End Get
            Set(ByVal Value As Integer)
                Content.Rows = Value
            End Set
        End Property
        ''' <summary>
        ''' With a non-empty selection the dragged cells are a copy of it, e.g. three selected cells
        ''' give a three-element array; otherwise the incoming object must be a Cell, or the CType
        ''' conversion throws, and is wrapped in a one-element array. The array is stored into the
        ''' ByRef argument before the event is raised, so it is the result unless a handler replaces
        ''' it.
        ''' </summary>
        Protected Friend Sub OnGetDragDropData(ByRef [Object] As Object)
            Dim cells() As Cell
            If Content.Selection.Count > 0 Then
                ReDim cells(Content.Selection.Count - 1)
                For c As Integer = 0 To Content.Selection.Count - 1
                    cells(c) = Content.Selection(c)
                Next
            Else
                Dim t(0) As Cell
                t(0) = CType([Object], Cell)
                cells = t
            End If
            [Object] = cells
            RaiseEvent GetDragDropData(Me, cells, [Object])
        End Sub
        Public Event GetDragDropData As GetDragDropDataDelegate

        ''' <summary>
        ''' Runs only from the Content setter. InitializeComponent must come first because the lines
        ''' after it use backContainer, m_MenuImage and imageListCommon, which it creates; since the
        ''' setter can run once, each handler here is attached once.
        ''' </summary>
        Private Sub GridViewInitialize()
            'Required by the Windows Form Designer
            InitializeComponent()

            backContainer.Grid = Me

            m_MenuImage.ImageList = imageListCommon
            m_ControlsRepository = New ControlsRepository(Me)

            AddHandler backContainer.Paint, AddressOf BackContainer_Paint
            AddHandler backContainer.MouseDown, AddressOf BackContainer_MouseDown
            AddHandler backContainer.MouseUp, AddressOf BackContainer_MouseUp
            AddHandler backContainer.MouseMove, AddressOf BackContainer_MouseMove
            AddHandler backContainer.Click, AddressOf BackContainer_Click
            AddHandler backContainer.GotFocus, AddressOf backContainer_GotFocus
            AddHandler backContainer.DoubleClick, AddressOf BackContainer_DoubleClick
            AddHandler backContainer.MouseLeave, AddressOf BackContainer_MouseLeave
            AddHandler backContainer.KeyDown, AddressOf BackContainer_KeyDown
            AddHandler backContainer.KeyUp, AddressOf BackContainer_KeyUp
            AddHandler backContainer.KeyPress, AddressOf BackContainer_KeyPress
            AddHandler backContainer.DragOver, AddressOf backContainer_DragOver
            backContainer.BackColor = _backColor

        End Sub

        ''' <summary>
        ''' Returns the index the image took, which is the new count minus one: adding to a list of
        ''' two images returns 2.
        ''' </summary>
        Public Function AddMenuImage(ByVal p_Image As Image) As Integer
            imageListCommon.Images.Add(p_Image)
            Return imageListCommon.Images.Count - 1
        End Function
        ''' <summary>
        ''' The image index is passed to the menu image helper as its string form, e.g. index 3
        ''' becomes "3".
        ''' </summary>
        Public Sub SetMenuImage(ByVal p_Menu As MenuItem, ByVal p_imageIndex As Integer)
            m_MenuImage.SetMenuImage(p_Menu, p_imageIndex.ToString)
        End Sub
        Public Sub SetMenuImage(ByVal p_Menu As MenuItem, ByVal p_image As Image)
            m_MenuImage.SetMenuImage(p_Menu, AddMenuImage(p_image).ToString)
        End Sub

        Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs)
            OnContextMenuPopup(e)
        End Sub

        Public Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
            Get
                Return m_OriginalContextMenu
            End Get
            Set(ByVal Value As System.Windows.Forms.ContextMenu)
                m_OriginalContextMenu = Value
            End Set
        End Property

        ''' <summary>
        ''' Called from MouseUp before that handler unzooms its arguments, so the reported point is
        ''' in backContainer pixels, not divided by the zoom. Nothing is raised while no cell is
        ''' under the mouse.
        ''' </summary>
        Protected Sub OnRightClick(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not RightClickEvent Is Nothing Then
                If Not m_CellUnderMouse Is Nothing Then
                    RaiseEvent RightClick(Me, New Point(e.X, e.Y), m_CellUnderMouse)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Empty hook; ContextMenu_Popup forwards here so subclasses can react to a popup.
        ''' </summary>
        Protected Overridable Sub OnContextMenuPopup(ByVal e As System.EventArgs)
        End Sub

        ''' <summary>
        ''' Menu_AutoSizeColumnWidth and Menu_AutoSizeRowHeight act on the focus cell's column or
        ''' row with the content's minimum sizes, and do nothing while no cell has focus.
        ''' </summary>
        Private Sub Menu_AutoSizeColumnWidth(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not m_FocusCell Is Nothing Then
                _content.AutoSizeColumn(m_FocusCell.Col, _content.m_AutoSizeMinWidth)
            End If
        End Sub

        Private Sub Menu_AutoSizeRowHeight(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not m_FocusCell Is Nothing Then
                _content.AutoSizeRow(m_FocusCell.Row, _content.m_AutoSizeMinHeight)
            End If
        End Sub

        Private Sub Menu_AutoSizeAll(ByVal sender As Object, ByVal e As System.EventArgs)
            Me._content.AutoSizeAll(_content.m_AutoSizeMinHeight, _content.m_AutoSizeMinWidth)
        End Sub

        Private Sub Menu_Options(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' The hyperlinked cell, not the GridView, is passed as the sender, and nothing is raised
        ''' while no cell is hyperlinked.
        ''' </summary>
        Friend Sub OnCellLinkClicked()
            If Not Me.CellLinkClickedEvent Is Nothing Then
                If Not Me.Content.m_CellHyperLinked Is Nothing Then
                    Me.CellLinkClickedEvent.Invoke(Me.Content.m_CellHyperLinked, New EventArgs)
                End If
            End If
        End Sub

        Public Overridable Function CellAtPoint(ByVal p_RelativeViewPoint As Point) As Cell
            Return CellAtPoint(p_RelativeViewPoint, True)
        End Function

        ''' <summary>
        ''' Points are view coordinates already divided by the zoom; pt adds back the scrolled-away
        ''' distance, so with a scroll X of -50 a view X of 10 becomes absolute X 60. Fixed rows are
        ''' tested before fixed columns and both before the scrolling area, so a point over a frozen
        ''' cell returns it even though a scrolling cell lies beneath. Returns Nothing when no cell
        ''' covers the point.
        ''' </summary>
        Public Overridable Function CellAtPoint(ByVal p_RelativeViewPoint As Point, _
                                                ByVal p_bManageFixedCells As Boolean) As Cell
            Dim pt As Point = New Point(p_RelativeViewPoint.X - GridScrollPosition.X, _
                                        p_RelativeViewPoint.Y - GridScrollPosition.Y)
            Dim c As Cell

            ' -------------------------------------------------------------
            ' Check Fixed Rows then Fixed Cols
            ' -------------------------------------------------------------
            If p_bManageFixedCells Then
                ' Fixed rows stay put vertically but scroll sideways, so their test point uses the
                ' raw Y and the scroll-adjusted X; fixed columns below do the reverse.
                Dim ptCellY As Point = New Point(pt.X, p_RelativeViewPoint.Y)
                Dim nRow, nCol As Integer
                For nRow = 0 To _content.m_FixedRows - 1
                    For nCol = 0 To _content.m_Cols - 1
                        If Not _content.m_Cells(nRow, nCol) Is Nothing Then
                            If _content.m_Cells(nRow, nCol).AbsoluteRectangle.Contains(ptCellY) Then
                                Return _content.m_Cells(nRow, nCol)
                            End If
                        End If
                    Next
                Next nRow

                Dim ptCellX As Point = New Point(p_RelativeViewPoint.X, pt.Y)
                For nCol = 0 To _content.m_FixedCols - 1
                    For nRow = 0 To _content.m_Rows - 1
                        If Not _content.m_Cells(nRow, nCol) Is Nothing Then
                            If _content.m_Cells(nRow, nCol).AbsoluteRectangle.Contains(ptCellX) Then
                                Return _content.m_Cells(nRow, nCol)
                            End If
                        End If
                    Next
                Next nCol
            End If

            ' -------------------------------------------------------------
            ' Check as usual cells
            ' -------------------------------------------------------------
            Dim nStartRow, nEndRow, nStartCol, nEndCol As Integer
            ' A 1x1 rectangle turns the point into its starting row and column; when the point
            ' lies outside the rows the start becomes the row count and the loop below does not
            ' run.
            GetCellRangeFromAbsRect(New Rectangle(pt, New Size(1, 1)), nStartRow, nEndRow, nStartCol, nEndCol)

            Dim nCellRow, nCellCol As Integer
            ' Rows are scanned from the start row onward and the scan stops at the first row whose
            ' Top is past the point, so every cell tested has its top at or above the point; only
            ' the bottom and right edges need checking later. For example, a row with Top 40 and
            ' height 20 catches pt.Y 45.
            For nCellRow = nStartRow To _content.m_Rows - 1
                Dim RowInfo As RowInfo = _content.m_RowsInfo(nCellRow)

                ' rowSpan mgmt
                If RowInfo.Top > pt.Y Then Exit For ' row not visible!
                Dim bCatchPointInsideRow As Boolean
                If RowInfo.Visible Then
                    bCatchPointInsideRow = _
                        RowInfo.Top + RowInfo.TheHeight >= pt.Y
                Else
                    bCatchPointInsideRow = False
                End If
                ' end of - rowSpan mgmt

                For nCellCol = nStartCol To _content.m_Cols - 1
                    Dim ColInfo As ColInfo = _content.m_ColsInfo(nCellCol)

                    ' colSpan mgmt
                    If ColInfo.Left > pt.X Then Exit For ' col not visible!

                    c = _content.m_Cells(nCellRow, nCellCol)
                    If Not c Is Nothing Then
                        ' A cell without spans in a row that does not contain the point is skipped
                        ' once its column (width 0 when hidden) ends left of the point; spanned
                        ' cells always go on to the full rectangle test.
                        If c.ColSpan <= 1 AndAlso c.RowSpan <= 1 AndAlso _
                            Not bCatchPointInsideRow Then
                            Dim nColWidth As Integer
                            If ColInfo.Visible Then
                                nColWidth = ColInfo.TheWidth
                            Else
                                nColWidth = 0
                            End If
                            If ColInfo.Left + nColWidth < pt.X Then Continue For
                        End If
                        ' end of - colSpan mgmt

                        Dim r As Rectangle = _content.GetCellAbsoluteRectangle(nCellRow, _
                                                                          nCellCol, _
                                                                              c.RowSpan, _
                                                                              c.ColSpan)

                        ' Zero-sized rectangles, such as hidden rows or columns, never match.
                        If r.Width > 0 AndAlso r.Height > 0 Then
                            If pt.Y <= r.Bottom _
                                AndAlso pt.X <= r.Right Then
                                Return c
                            End If
                        End If
                    End If ' not null cell
                Next nCellCol
            Next nCellRow

            Return Nothing
        End Function

        ''' <summary>
        ''' Created in GridViewInitialize, so ControlsRepository returns Nothing until Content has
        ''' been assigned.
        ''' </summary>
        Private m_ControlsRepository As ControlsRepository
        Public ReadOnly Property ControlsRepository() As ControlsRepository
            Get
                Return m_ControlsRepository
            End Get
        End Property

        Public Function GetCellDisplayRectangle(ByVal p_Cell As Cell) As Rectangle
            Return GetCellDisplayRectangle(p_Cell.Row, _
                                           p_Cell.Col, _
                                           p_Cell.RowSpan, _
                                           p_Cell.ColSpan)
        End Function
        ''' <summary>
        ''' Converts an absolute cell rectangle to view coordinates by adding the scroll offset only
        ''' on the axes that scroll: with one fixed row and a scroll position of (-30,-100), a cell
        ''' in row 0 at absolute (200,0) is shown at (170,0). The result is unzoomed;
        ''' InvalidateCellView scales it.
        ''' </summary>
        Public Function GetCellDisplayRectangle(ByVal p_Row As Integer, _
                                                ByVal p_Col As Integer, _
                                                ByVal p_RowSpan As Integer, _
                                                ByVal p_ColSpan As Integer) As Rectangle
            Dim absRect As Rectangle = _content.GetCellAbsoluteRectangle(p_Row, _
                                                                         p_Col, _
                                                                         p_RowSpan, _
                                                                         p_ColSpan)
            Dim x, y As Integer
            x = absRect.X
            y = absRect.Y
            Dim SP As Point = CustomScrollPosition 'gridview
            If p_Row >= _content.m_FixedRows Then
                y += CInt(SP.Y)
            End If
            If p_Col >= _content.m_FixedCols Then
                x += CInt(SP.X)
            End If
            Dim oRect As Rectangle
            oRect = New Rectangle(x, y, absRect.Width, absRect.Height)

            Return oRect
        End Function

        ''' <summary>
        ''' The visible area is the client size divided by the zoom, e.g. 400x300 at zoom 2 gives
        ''' 200x150. For scrolling cells the band taken by fixed rows or columns is cut off using
        ''' the Top of the first scrolling row or the Left of the first scrolling column; the area
        ''' is then inset by one pixel at the top and left before the cell itself decides whether it
        ''' lies inside.
        ''' </summary>
        Public Function IsCellVisible(ByVal p_Cell As Cell) As Boolean
            Dim r As Rectangle = New Rectangle(CustomClientRectangle.Left, _
                                               CustomClientRectangle.Top, _
                                               CInt(Fix(CustomClientRectangle.Width / _zoom)), _
                                               CInt(Fix(CustomClientRectangle.Height / _zoom)))
            Dim l, t, w, h As Integer
            If _content.m_FixedRows = 0 OrElse p_Cell.Row < _content.m_FixedRows Then
                t = r.Y
                h = r.Height
            Else
                Dim RowInfo As RowInfo = _content.m_RowsInfo(_content.m_FixedRows)
                t = r.Y + RowInfo.Top
                h = r.Height - RowInfo.Top
            End If
            If _content.m_FixedCols = 0 OrElse p_Cell.Col < _content.m_FixedCols Then
                l = r.X
                w = r.Width
            Else
                Dim ColInfo As ColInfo = _content.m_ColsInfo(_content.m_FixedCols)
                l = r.X + ColInfo.Left
                w = r.Width - ColInfo.Left
            End If
            Dim r2 As Rectangle = New Rectangle(l + 1, t + 1, w - 1, h - 1)

            Return p_Cell.IsInDisplayRegion(r2, Me)
        End Function

        ''' <summary>
        ''' Returns True only when the cell was already visible; otherwise it scrolls and returns
        ''' False. A cell left of or above the first scrolling column or row pushes the position
        ''' back by the overlap, and one past the right or bottom edge pulls it forward, e.g. a
        ''' right edge of 260 in a 200-wide view moves a scroll X of -40 to -100. For a cell larger
        ''' than the view both adjustments on an axis are added together.
        ''' </summary>
        Public Function ShowCell(ByVal p_CellToShow As Cell) As Boolean
            If Not IsCellVisible(p_CellToShow) Then
                Dim CellRectangle As Rectangle = p_CellToShow.DisplayRectangle(Me) ' as IsCellVisible

                Dim ScrollPosition As Point = New Point(CustomScrollPosition.X, CustomScrollPosition.Y)
                Dim bGridScrolled As Boolean = False
                Dim BackContainerRectangle As Rectangle = New Rectangle(CustomClientRectangle.Left, _
                                                                        CustomClientRectangle.Top, _
                                                                        CInt(Fix(CustomClientRectangle.Width / _zoom)), _
                                                                        CInt(Fix(CustomClientRectangle.Height / _zoom)))
                If CellRectangle.Location.X < _content.GetColLeft(Math.Min(_content.m_FixedCols, p_CellToShow.Col)) Then
                    ScrollPosition.X = ScrollPosition.X - (CellRectangle.Location.X - _content.GetColLeft(Math.Min(_content.m_FixedCols, p_CellToShow.Col)))

                    bGridScrolled = True
                End If
                If CellRectangle.Location.Y < _content.GetRowTop(Math.Min(_content.m_FixedRows, p_CellToShow.Row)) Then
                    ScrollPosition.Y = ScrollPosition.Y - (CellRectangle.Location.Y - _content.GetRowTop(Math.Min(_content.m_FixedRows, p_CellToShow.Row)))

                    bGridScrolled = True
                End If
                If CellRectangle.Right > (BackContainerRectangle.Width) Then
                    ScrollPosition.X = ScrollPosition.X - (CellRectangle.Right - BackContainerRectangle.Width)
                    bGridScrolled = True
                End If
                If CellRectangle.Bottom > (BackContainerRectangle.Height) Then
                    ScrollPosition.Y = ScrollPosition.Y - (CellRectangle.Bottom - BackContainerRectangle.Height)
                    bGridScrolled = True
                End If

                If bGridScrolled Then
                    CustomScrollPosition = ScrollPosition
                    ' After scrolling, the whole content is also invalidated when fixed rows or
                    ' columns exist.
                    If _content.m_FixedRows > 0 OrElse _content.m_FixedCols > 0 Then
                        _content.InvalidateCells()
                    End If
                End If
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Invalidates the control together with its child controls.
        ''' </summary>
        Public Sub InvalidateCellsView()
            MyBase.Invalidate(True)
        End Sub

        ''' <summary>
        ''' The display rectangle is in unzoomed units, so it is scaled by the zoom before only that
        ''' area of the container is invalidated, without its children.
        ''' </summary>
        Public Sub InvalidateCellView(ByVal p_Cell As Cell)
            Dim r As Rectangle = p_Cell.DisplayRectangle(Me)
            Dim r2 As Rectangle = Cell.ZoomRectangle(r, _zoom)

            backContainer.Invalidate(r2, False)
        End Sub

        Private m_FocusCell As Cell = Nothing
        ''' <summary>
        ''' Public field also written directly by MouseDown; ChangeCellUnderMouse is the path that
        ''' raises the cells' MouseEnter and MouseLeave.
        ''' </summary>
        Public m_CellUnderMouse As Cell = Nothing
        ''' <summary>
        ''' Cells selected by the last drag step; starts as an empty array so the first undo of a
        ''' drag has nothing to iterate.
        ''' </summary>
        Private m_OldMouseSelection() As Cell = New Cell() {}

        ''' <summary>
        ''' A cell with no Grid is treated as Nothing. Re-focusing the same cell only calls the
        ''' selection's Clear with the focus cell, unless Ctrl is held. For a new cell with
        ''' multi-selection, Shift adds every non-empty cell in the rectangle between the old and
        ''' new focus, e.g. (2,1) to (4,3) covers rows 2 to 4 and columns 1 to 3; Ctrl keeps the
        ''' selection; otherwise it is cleared. The focus field changes before Enter, selection,
        ''' scrolling and editing, so those already see the new focus.
        ''' </summary>
        Private Sub InnerChangeFocusCell(ByVal p_newCell As Cell)
            If Not p_newCell Is Nothing AndAlso p_newCell.Grid Is Nothing Then
                p_newCell = Nothing
            End If

            If p_newCell Is m_FocusCell Then
                ' This case happens when pressinf the Esc key
                If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then
                    _content.m_Selection.Clear(m_FocusCell)
                End If
            Else
                If _content.m_bEnableMultiSelection Then
                    If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                        ' Multiple Selection
                        If Not m_FocusCell Is Nothing AndAlso Not p_newCell Is Nothing Then
                            Dim nRow, nCol As Integer
                            For nRow = Math.Min(m_FocusCell.Row, p_newCell.Row) To Math.Max(m_FocusCell.Row, p_newCell.Row)
                                For nCol = Math.Min(m_FocusCell.Col, p_newCell.Col) To Math.Max(m_FocusCell.Col, p_newCell.Col)
                                    If Not _content(nRow, nCol) Is Nothing Then
                                        _content.m_Selection.Add(_content(nRow, nCol))
                                    End If
                                Next
                            Next
                        End If
                    ElseIf (Control.ModifierKeys And Keys.Control) <> Keys.Control Then
                        ' Single Selection
                        _content.m_Selection.Clear()
                    End If
                Else
                    _content.m_Selection.Clear()
                End If
                m_FocusCell = p_newCell

                If Not p_newCell Is Nothing Then
                    p_newCell.InvokeEnter(EventArgs.Empty)

                    p_newCell.Select = True
                    ShowCell(p_newCell)
                    ' Editing starts on focus only when the cell's EditableMode includes the Focus
                    ' flag.
                    If (p_newCell.EditableMode And EditableMode.Focus) = EditableMode.Focus Then
                        p_newCell.StartEdit()
                    End If
                End If
                ' Raised even when focus moves to Nothing, with Nothing as the cell.
                OnCellFocusChange(New CellEventArgs(p_newCell))
            End If
        End Sub

        Protected Event m_CellFocusChange As CellEventHandler
        ''' <summary>
        ''' Handlers added to CellFocusChange are combined into the backing delegate of the
        ''' protected m_CellFocusChange event, so OnCellFocusChange reaches subscribers of both
        ''' names.
        ''' </summary>
        Public Custom Event CellFocusChange As CellEventHandler
            AddHandler(ByVal value As CellEventHandler)
                m_CellFocusChangeEvent = CType([Delegate].Combine(m_CellFocusChangeEvent, value), CellEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As CellEventHandler)
                m_CellFocusChangeEvent = CType([Delegate].Remove(m_CellFocusChangeEvent, value), CellEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CellEventArgs)
                RaiseEvent m_CellFocusChange(sender, e)
            End RaiseEvent
        End Event
        Protected Overridable Sub OnCellFocusChange(ByVal e As CellEventArgs)
            RaiseEvent m_CellFocusChange(Me, e)
        End Sub

        <System.ComponentModel.BrowsableAttribute(False)> _
        Public ReadOnly Property FocusCell() As Cell
            Get
                Return m_FocusCell
            End Get
        End Property
        ''' <summary>
        ''' Returns False for a cell with no Grid, or when the current focus cell refuses
        ''' EndEdit(False), in which case focus stays where it was. If backContainer cannot take
        ''' input focus, the focus cell does not change but the requested cell is still marked
        ''' selected and True is returned. Leave fires on the old cell only after its edit has
        ''' ended.
        ''' </summary>
        Public Function SetFocusCell(ByVal p_CellToSetFocus As Cell) As Boolean
            If Not p_CellToSetFocus Is Nothing AndAlso p_CellToSetFocus.Grid Is Nothing Then
                Return False
            End If

            If p_CellToSetFocus IsNot FocusCell Then
                Dim bSetFocus As Boolean = SetFocusOnCellsContainer()

                If bSetFocus Then
                    If Not FocusCell Is Nothing Then
                        If FocusCell.EndEdit(False) Then
                            FocusCell.InvokeLeave(EventArgs.Empty)

                            InnerChangeFocusCell(p_CellToSetFocus)
                            If Not p_CellToSetFocus Is Nothing Then
                                p_CellToSetFocus.Select = True
                            End If

                            Return True
                        Else
                            Return False
                        End If
                    Else
                        InnerChangeFocusCell(p_CellToSetFocus)
                        If Not p_CellToSetFocus Is Nothing Then
                            p_CellToSetFocus.Select = True
                        End If
                        Return True
                    End If
                End If
            End If
            If Not p_CellToSetFocus Is Nothing Then
                p_CellToSetFocus.Select = True
            End If
            Return True
        End Function
        ''' <summary>
        ''' Returns the result of the container's Focus call, which is False when the control cannot
        ''' receive input focus.
        ''' </summary>
        Public Function SetFocusOnCellsContainer() As Boolean
            Return backContainer.Focus()
        End Function

        <System.ComponentModel.BrowsableAttribute(False)> _
        Public ReadOnly Property CellUnderMouse() As Cell
            Get
                Return m_CellUnderMouse
            End Get
        End Property
        ''' <summary>
        ''' Fires MouseLeave on the old cell before MouseEnter on the new one, and nothing at all
        ''' when the cell has not changed.
        ''' </summary>
        Public Sub ChangeCellUnderMouse(ByVal p_Cell As Cell)
            If m_CellUnderMouse IsNot p_Cell Then
                If Not m_CellUnderMouse Is Nothing Then
                    m_CellUnderMouse.InvokeMouseLeave(EventArgs.Empty)
                End If
                m_CellUnderMouse = p_Cell
                If Not p_Cell Is Nothing Then
                    p_Cell.InvokeMouseEnter(EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Overrides should call this base so the next drag does not deselect cells from the
        ''' previous one.
        ''' </summary>
        Protected Overridable Sub OnMouseSelectionFinish(ByVal e As CellArrayEventArgs)
            m_OldMouseSelection = New Cell() {}
        End Sub

        ''' <summary>
        ''' Corners of the drag rectangle; the start is always reset to the focus cell by
        ''' ChangeMouseSelectionCorner, and both are cleared by MouseSelectionFinish.
        ''' </summary>
        Private m_StartMouseSelectionCell As Cell = Nothing
        Private m_EndMouseSelectionCell As Cell = Nothing

        ''' <summary>
        ''' Two passes over the corner rectangle: the first counts non-empty slots so the array can
        ''' be sized exactly, the second fills it row by row. Corners (1,1) and (2,3) with one empty
        ''' slot yield five cells. Without both corners the array is declared with upper bound -1,
        ''' which is an empty array.
        ''' </summary>
        <System.ComponentModel.BrowsableAttribute(False)> _
        Public Overridable ReadOnly Property MouseSelection() As Cell()
            Get
                Dim nNumOfCells As Integer = 0
                Dim nStartRow, nStartCol, nEndRow, nEndCol As Integer
                nStartRow = 0 : nStartCol = 0
                nEndRow = -1 : nEndCol = -1
                Dim nRow, nCol As Integer
                If Not m_StartMouseSelectionCell Is Nothing AndAlso Not m_EndMouseSelectionCell Is Nothing Then
                    nStartRow = Math.Min(m_StartMouseSelectionCell.Row, m_EndMouseSelectionCell.Row)
                    nStartCol = Math.Min(m_StartMouseSelectionCell.Col, m_EndMouseSelectionCell.Col)
                    nEndRow = Math.Max(m_StartMouseSelectionCell.Row, m_EndMouseSelectionCell.Row)
                    nEndCol = Math.Max(m_StartMouseSelectionCell.Col, m_EndMouseSelectionCell.Col)
                    For nRow = nStartRow To nEndRow
                        For nCol = nStartCol To nEndCol
                            If Not _content.m_Cells(nRow, nCol) Is Nothing Then
                                nNumOfCells += 1
                            End If
                        Next
                    Next
                End If
                Dim vCells(nNumOfCells - 1) As Cell
                If Not m_StartMouseSelectionCell Is Nothing AndAlso Not m_EndMouseSelectionCell Is Nothing Then
                    Dim nCurCell As Integer = 0

                    For nRow = nStartRow To nEndRow
                        For nCol = nStartCol To nEndCol
                            If Not _content.m_Cells(nRow, nCol) Is Nothing Then
                                vCells(nCurCell) = _content.m_Cells(nRow, nCol)
                                nCurCell += 1
                            End If
                        Next
                    Next
                End If

                Return vCells
            End Get
        End Property
        ''' <summary>
        ''' The focus cell is never deselected, so the drag anchor stays selected while the
        ''' rectangle shrinks.
        ''' </summary>
        Protected Overridable Sub OnUndoMouseSelection(ByVal e As CellArrayEventArgs)
            Dim aCell As Cell
            For Each aCell In e.Cells
                ' code of the foreach statement to be executed
                If Not aCell Is m_FocusCell Then
                    aCell.Select = False
                End If
            Next
        End Sub
        Protected Overridable Sub OnApplyMouseSelection(ByVal e As CellArrayEventArgs)
            Dim aCell As Cell
            For Each aCell In e.Cells
                ' code of the foreach statement to be executed
                aCell.Select = True
            Next
        End Sub
        ''' <summary>
        ''' The new rectangle is computed before the old one is undone and then applied, so a cell
        ''' in both is briefly deselected and ends selected.
        ''' </summary>
        Protected Overridable Sub OnMouseSelectionChange(ByVal e As System.EventArgs)
            Dim MS() As Cell = MouseSelection
            OnUndoMouseSelection(New CellArrayEventArgs(m_OldMouseSelection))
            OnApplyMouseSelection(New CellArrayEventArgs(MS))
            m_OldMouseSelection = MS
        End Sub

        ''' <summary>
        ''' The finish hook receives the cells applied by the last drag step and is skipped when no
        ''' drag was under way; the corners are cleared afterwards, so MouseSelection then returns
        ''' an empty array.
        ''' </summary>
        Protected Sub MouseSelectionFinish()
            If Not m_StartMouseSelectionCell Is Nothing OrElse Not m_EndMouseSelectionCell Is Nothing Then
                OnMouseSelectionFinish(New CellArrayEventArgs(m_OldMouseSelection))
            End If
            m_StartMouseSelectionCell = Nothing
            m_EndMouseSelectionCell = Nothing
        End Sub
        ''' <summary>
        ''' Selection is redrawn only when a corner actually changes, so mouse moves within the same
        ''' cell do not undo and reapply the rectangle.
        ''' </summary>
        Protected Overridable Sub ChangeMouseSelectionCorner(ByVal p_Corner As Cell)
            Dim bChanged As Boolean = False
            If m_StartMouseSelectionCell IsNot m_FocusCell Then
                m_StartMouseSelectionCell = m_FocusCell
                bChanged = True
            End If
            If m_EndMouseSelectionCell IsNot p_Corner Then
                m_EndMouseSelectionCell = p_Corner
                bChanged = True
            End If

            If bChanged Then
                OnMouseSelectionChange(EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Exposes the content's selection object directly; before binding this is the
        ''' placeholder's selection.
        ''' </summary>
        <System.ComponentModel.BrowsableAttribute(False)> _
        Public ReadOnly Property Selection() As Selection
            Get
                Return _content.m_Selection
            End Get
        End Property

        Public Property EnableMultiSelection() As Boolean
            Get
                Return _content.m_bEnableMultiSelection
            End Get
            Set(ByVal Value As Boolean)
                _content.m_bEnableMultiSelection = Value
            End Set
        End Property
        Public Event SelectionChange As EventHandler
        ''' <summary>
        ''' Re-raises the content's selection change with the GridView as the sender.
        ''' </summary>
        Private Sub Selection_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            RaiseEvent SelectionChange(Me, e)
        End Sub

        ''' <summary>
        ''' With a resize armed by MouseMove, a press starts a splitter drag: the origin is recorded
        ''' and the edge index is derived from the cell under the mouse, moved to the last spanned
        ''' column or row, so a cell in column 2 with ColSpan 3 resizes column 4. Otherwise the
        ''' press is routed to the cell under the point. When no cell was under the mouse, the
        ''' pressed cell becomes both hover and focus cell directly, without selection changes or
        ''' focus events.
        ''' </summary>
        Private Sub BackContainer_MouseDown(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.MouseEventArgs)
            e = UnZoomMouseEvent(e)

            If (_canResize AndAlso _isMoving = False AndAlso m_CellUnderMouse IsNot Nothing) Then
                _isMoving = True

                _splitterOriginalXPosition = e.X
                _splitterOriginalYPosition = e.Y

                If (_resizeDirection And ResizeDirection.Horizontal) > 0 Then
                    Me._activeLevel = If(Me.IsLevel(), m_CellUnderMouse.Col, m_CellUnderMouse.Row)
                    Me._activePosition = If(Me.IsLevel(), m_CellUnderMouse.Row, m_CellUnderMouse.Col)

                    If m_CellUnderMouse.ColSpan > 1 Then
                        If Me.IsLevel() Then
                            Me._activeLevel += m_CellUnderMouse.ColSpan - 1
                        Else
                            Me._activePosition += m_CellUnderMouse.ColSpan - 1
                        End If
                    End If
                Else
                    Me._activeLevel = If(Me.IsLevel(), m_CellUnderMouse.Row, m_CellUnderMouse.Col)
                    Me._activePosition = If(Me.IsLevel(), m_CellUnderMouse.Col, m_CellUnderMouse.Row)

                    If m_CellUnderMouse.RowSpan > 1 Then
                        If Me.IsLevel() Then
                            Me._activeLevel += m_CellUnderMouse.RowSpan - 1
                        Else
                            Me._activePosition += m_CellUnderMouse.RowSpan - 1
                        End If
                    End If
                End If
                backContainer.Invalidate()
            Else
                ' The click timer is restarted only when a timer exists and SingleClick has
                ' subscribers; a second click of a double-click stops it so no single click is
                ' reported.
                If Not _clickTimer Is Nothing AndAlso Not SingleClickEvent Is Nothing Then
                    _clickFired = False
                    _clickTimerFired = False
                    If e.Clicks < 2 Then
                        _clickTimer.Start()
                    Else
                        _clickTimer.Stop()
                        _clickTimerFired = False
                    End If
                End If

                m_MouseDownCell = CellAtPoint(New Point(e.X, e.Y))
                If Not m_MouseDownCell Is Nothing AndAlso Not m_MouseDownCell.Grid Is Nothing Then

                    ' change current selected cell
                    If m_CellUnderMouse Is Nothing Then
                        m_CellUnderMouse = m_MouseDownCell
                        m_FocusCell = m_CellUnderMouse
                    End If

                    m_MouseDownCell.InvokeMouseDown(e)
                End If
            End If
        End Sub
        ''' <summary>
        ''' The cell that received the press, kept until MouseUp so moves, clicks and the release go
        ''' to it.
        ''' </summary>
        Private m_MouseDownCell As Cell = Nothing
        ''' <summary>
        ''' A right release first makes the pressed cell the only selection unless it is already
        ''' selected, then raises RightClick and a single click and returns, skipping the drag,
        ''' release and resize handling below. A left release ends any drag selection, hands MouseUp
        ''' to the pressed cell, and applies a pending splitter drag before resetting its state so
        ''' the next drag starts from an offset of 0.
        ''' </summary>
        Private Sub BackContainer_MouseUp(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                If Not m_MouseDownCell Is Nothing Then
                    If Not Content.Selection.Contains(m_MouseDownCell) Then
                        Content.Selection.Clear()
                        Content.Selection.Add(m_MouseDownCell)
                    End If
                End If
                OnRightClick(e)
                PerformSingleClick()
                Return
            End If

            e = UnZoomMouseEvent(e)

            MouseSelectionFinish()

            If Not m_MouseDownCell Is Nothing AndAlso Not m_MouseDownCell.Grid Is Nothing Then
                m_MouseDownCell.InvokeMouseUp(e)
                m_MouseDownCell = Nothing
            End If
            If Content.HyperLinkCells Then Content.m_Drag_StartCell = Nothing

            If _isMoving Then
                Me.DoResize()

                _isMoving = False
                _resizeDirection = ResizeDirection.None
                _splitterOffSet = 0
                backContainer.Invalidate()
            End If

            ' If the click timer already elapsed, the single click is reported here.
            If Not _clickTimer Is Nothing Then
                If _clickTimerFired Then
                    PerformSingleClick()
                End If
            End If
        End Sub

        ''' <summary>
        ''' True when the resize axis matches the content's primary orientation: a horizontal resize
        ''' in a horizontally oriented content, or a vertical resize in a vertically oriented one.
        ''' </summary>
        Private Function IsLevel() As Boolean
            If ((Me._resizeDirection And ResizeDirection.Horizontal) > 0 AndAlso Me.Content.PrimaryOrientation = Orientation.Horizontal) _
            OrElse ((Me._resizeDirection And ResizeDirection.Vertical) > 0 AndAlso Me.Content.PrimaryOrientation = Orientation.Vertical) Then
                Return True
            End If

            Return False
        End Function

        Public Event LevelPositionResized As LevelPositionResizedDelegate

        ''' <summary>
        ''' Whichever field it reads, MouseDown stored the column there for a horizontal drag and
        ''' the row for a vertical one. The cell under the mouse is still the pressed cell, because
        ''' MouseMove does not update it while a drag is under way. If that cell is selected, the
        ''' column or row of each other selected cell is added once, so a drag resizes them all by
        ''' the same offset.
        ''' </summary>
        Private Sub DoResize()
            Dim curLevelPosition As Integer
            curLevelPosition = If(IsLevel(), Me._activeLevel, Me._activePosition)
            Dim LevelsPositions As New ArrayList
            LevelsPositions.Add(curLevelPosition)

            If Me.Selection.Count = 0 Then
                ' resize only one. Skip.
            ElseIf Me.Selection.Contains(Me.m_CellUnderMouse) Then
                Dim selCell As Cell
                For Each selCell In Me.Selection
                    If selCell IsNot Me.m_CellUnderMouse Then
                        If (Me._resizeDirection And ResizeDirection.Horizontal) > 0 Then
                            If Not LevelsPositions.Contains(selCell.Col) Then
                                LevelsPositions.Add(selCell.Col)
                            End If
                        ElseIf Not LevelsPositions.Contains(selCell.Row) Then
                            LevelsPositions.Add(selCell.Row)
                        End If
                    End If
                Next
            End If

            Me.ActualResize(LevelsPositions)

            RaiseEvent LevelPositionResized(Me, LevelsPositions, Me._splitterOffSet, Me.IsLevel)
        End Sub

        ''' <summary>
        ''' Each entry is a boxed Integer grown by the drag offset, e.g. an offset of -15 takes an
        ''' 80-pixel column to 65. Combined with IsLevel, a horizontal drag always changes column
        ''' widths and a vertical one row heights, whatever the orientation.
        ''' </summary>
        Private Sub ActualResize(ByVal LevelsPositions As ArrayList)

            Dim curLevelPosition As Integer
            For Each curLevelPosition In LevelsPositions
                If Me.IsLevel() Then
                    If Me.Content.PrimaryOrientation = Orientation.Vertical Then
                        Me.Content.SetRowHeight(curLevelPosition, Me.Content.GetRowHeight(curLevelPosition) + Me._splitterOffSet, True)
                    Else
                        Me.Content.SetColWidth(curLevelPosition, Me.Content.GetColWidth(curLevelPosition) + Me._splitterOffSet, True)
                    End If

                ElseIf Me.Content.PrimaryOrientation = Orientation.Vertical Then
                    Me.Content.SetColWidth(curLevelPosition, Me.Content.GetColWidth(curLevelPosition) + Me._splitterOffSet, True)
                Else
                    Me.Content.SetRowHeight(curLevelPosition, Me.Content.GetRowHeight(curLevelPosition) + Me._splitterOffSet, True)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Leaving the container clears the hover cell (firing its MouseLeave), ends any drag
        ''' selection and drops a hyperlink highlight before the GridView's own MouseLeave is
        ''' raised.
        ''' </summary>
        Private Sub BackContainer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
            ChangeCellUnderMouse(Nothing)
            MouseSelectionFinish()
            If Me.Content.HyperLinkCells = True Then If Not Me.Content.m_CellHyperLinked Is Nothing Then Me.Content.CellHyperLinked = Nothing
            Me.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' Empty override without a base call, so wheel input reaching the GridView itself raises
        ''' no MouseWheel event.
        ''' </summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub
        ''' <summary>
        ''' The flag lets the timer handler know a click happened. The cell's Click runs only when
        ''' the release landed on the pressed cell and that cell has focus.
        ''' </summary>
        Private Sub BackContainer_Click(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)
            _clickFired = True
            If Not m_MouseDownCell Is Nothing _
                    AndAlso Not m_MouseDownCell.Grid Is Nothing _
                    AndAlso m_MouseDownCell Is CellUnderMouse _
                    AndAlso m_MouseDownCell.Focused Then
                m_MouseDownCell.InvokeClick()
                Me.OnClick(e)
            End If
        End Sub
        ''' <summary>
        ''' A double-click in the splitter band autosizes to the text before the double-click is
        ''' passed to the pressed cell.
        ''' </summary>
        Private Sub BackContainer_DoubleClick(ByVal sender As Object, _
                                              ByVal e As System.EventArgs)
            If Not m_CellUnderMouse Is Nothing AndAlso _canResize Then
                Me.AdjustToText()
            End If
            If Not m_MouseDownCell Is Nothing AndAlso Not m_MouseDownCell.Grid Is Nothing Then
                m_MouseDownCell.InvokeDoubleClick()
                ' double click into cell grid
                Me.OnDoubleClick(e)

            End If
        End Sub

        ''' <summary>
        ''' Sets the column width to the cell's text width for a horizontal resize, and otherwise
        ''' the row height to its text height, then reports the change; a column of 80 with a text
        ''' width of 110 reports an offset of 30.
        ''' </summary>
        Private Sub AdjustToText()
            Dim oldWidth As Integer

            If (_resizeDirection And ResizeDirection.Horizontal) > 0 Then
                oldWidth = Me.Content.GetColWidth(m_CellUnderMouse.Col)
                Me.Content.SetColWidth(m_CellUnderMouse.Col, m_CellUnderMouse.TextWidth)
                If Not Me.LevelPositionResizedEvent Is Nothing Then
                    Dim LevelsPositions As New ArrayList
                    LevelsPositions.Add(m_CellUnderMouse.Col)
                    RaiseEvent LevelPositionResized(Me, LevelsPositions, m_CellUnderMouse.TextWidth - oldWidth, Me.IsLevel)
                End If
            Else
                Dim oldHeight As Integer = Me.Content.GetRowHeight(m_CellUnderMouse.Row)
                Me.Content.SetRowHeight(m_CellUnderMouse.Row, m_CellUnderMouse.TextHeight)
                If Not Me.LevelPositionResizedEvent Is Nothing Then
                    Dim LevelsPositions As New ArrayList
                    LevelsPositions.Add(m_CellUnderMouse.Row)
                    RaiseEvent LevelPositionResized(Me, LevelsPositions, m_CellUnderMouse.TextHeight - oldHeight, Me.IsLevel)
                End If
            End If
        End Sub

        ''' <summary>
        ''' _canResize is armed by MouseMove over the splitter band, _isMoving holds during a drag,
        ''' and _splitterOffSet is the unzoomed distance dragged so far along the resize axis.
        ''' </summary>
        Private _canResize As Boolean = False
        Private _isMoving As Boolean = False
        Private _resizeDirection As ResizeDirection = ResizeDirection.None
        Private _splitterOffSet As Integer = 0
        Private _splitterOriginalXPosition As Integer = 0
        Private _splitterOriginalYPosition As Integer = 0

        ''' <summary>
        ''' During a splitter drag only the offset along the resize axis changes and the container
        ''' repaints to move the guide line. Otherwise the view claims the content's ActiveGridView,
        ''' forwards the move to the pressed cell, updates the hover cell, and with the left button
        ''' and multi-selection extends the drag rectangle to the cell under the point, unless the
        ''' focus cell is editing or the pressed cell is not selected.
        ''' </summary>
        Private Sub BackContainer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            e = UnZoomMouseEvent(e)

            If _isMoving Then

                If (_resizeDirection And ResizeDirection.Horizontal) > 0 Then
                    _splitterOffSet = e.X - _splitterOriginalXPosition
                ElseIf (_resizeDirection And ResizeDirection.Vertical) > 0 Then
                    _splitterOffSet = e.Y - _splitterOriginalYPosition
                End If
                backContainer.Invalidate()
            Else

                Me.Content.ActiveGridView = Me

                If Not m_MouseDownCell Is Nothing AndAlso Not m_MouseDownCell.Grid Is Nothing Then
                    m_MouseDownCell.InvokeMouseMove(e)
                End If
                Dim c As Cell = CellAtPoint(New Point(e.X, e.Y))

                ChangeCellUnderMouse(c)
                If Not c Is Nothing Then
                    c.InvokeMouseMove(e)
                Else
                    If Me.Content.HyperLinkCells = True Then If Not Me.Content.m_CellHyperLinked Is Nothing Then Me.Content.CellHyperLinked = Nothing
                End If
                If e.Button = Windows.Forms.MouseButtons.Left AndAlso _
                   _content.m_bEnableMultiSelection AndAlso _
                   _isMoving = False Then
                    Dim CurrentIndexCellUnderMouse As Cell
                    ' Fixed cells are excluded here, so a drag does not extend the rectangle into
                    ' frozen headers.
                    CurrentIndexCellUnderMouse = Me.CellAtPoint(New Point(e.X, e.Y), False)

                    If CurrentIndexCellUnderMouse IsNot Nothing Then
                        If (m_MouseDownCell Is Nothing AndAlso _isMoving = False) Then
                            ChangeCellUnderMouse(CurrentIndexCellUnderMouse)
                            CurrentIndexCellUnderMouse.InvokeMouseMove(e)
                        End If
                        If (Not FocusCell Is Nothing AndAlso _
                          Not FocusCell.IsEditing AndAlso _
                          Not m_MouseDownCell Is Nothing AndAlso _
                          Not m_MouseDownCell.Grid Is Nothing AndAlso _
                          m_MouseDownCell.Select) Then
                            ChangeMouseSelectionCorner(CurrentIndexCellUnderMouse)
                            ShowCell(CurrentIndexCellUnderMouse)
                        End If
                        backContainer.Invalidate()
                    End If
                End If

                ' The splitter state is rebuilt on every move. With a display right edge of 160, X
                ' from 156 to 160 arms a horizontal resize; inside the bottom band as well, the
                ' direction becomes Both with the horizontal split cursor.
                If Not m_CellUnderMouse Is Nothing Then

                    If Me.Cursor = Cursors.VSplit OrElse Me.Cursor = Cursors.HSplit Then
                        Me.Cursor = Cursors.Default
                    End If

                    _canResize = False
                    _resizeDirection = ResizeDirection.None

                    If Content.AllowXResize Then
                        If e.X <= m_CellUnderMouse.DisplayRectangle(Me).X + m_CellUnderMouse.DisplayRectangle(Me).Width Then
                            If e.X >= m_CellUnderMouse.DisplayRectangle(Me).X + m_CellUnderMouse.DisplayRectangle(Me).Width - SPLIT_CURSOR_AREA Then
                                Me.Cursor = Cursors.VSplit
                                _resizeDirection = ResizeDirection.Horizontal
                                _canResize = True
                            End If
                        End If
                    End If
                    If Content.AllowYResize Then
                        If e.Y <= m_CellUnderMouse.DisplayRectangle(Me).Y + m_CellUnderMouse.DisplayRectangle(Me).Height Then
                            If e.Y >= m_CellUnderMouse.DisplayRectangle(Me).Y + m_CellUnderMouse.DisplayRectangle(Me).Height - SPLIT_CURSOR_AREA Then
                                Me.Cursor = Cursors.HSplit
                                If ((Me._resizeDirection And ResizeDirection.Horizontal) > 0) Then
                                    _resizeDirection = ResizeDirection.Both
                                Else
                                    _resizeDirection = ResizeDirection.Vertical
                                End If
                                _canResize = True
                            End If
                        End If
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' The line sits at the edge shifted by the drag offset; 2 pixels in from the edge, a
        ''' 4-pixel pen covers the splitter band. Coordinates are unzoomed, so the Graphics is
        ''' scaled by the zoom, and the container height is unzoomed first so the scaled line spans
        ''' it. ResetTransform restores the identity, discarding any transform set earlier in the
        ''' paint.
        ''' </summary>
        Private Sub DrawLine(ByVal g As Graphics, ByVal c As Color)

            If Not m_CellUnderMouse Is Nothing Then
                Dim x1, x2, y1, y2 As Integer
                x1 = 0 : y1 = 0 : x2 = 0 : y2 = 0

                If ((_resizeDirection And ResizeDirection.Horizontal) > 0) Then
                    x1 = Me._splitterOffSet + m_CellUnderMouse.DisplayRectangle(Me).X + m_CellUnderMouse.DisplayRectangle(Me).Width - 2
                    y1 = Me.backContainer.Location.Y
                    x2 = Me._splitterOffSet + m_CellUnderMouse.DisplayRectangle(Me).X + m_CellUnderMouse.DisplayRectangle(Me).Width - 2
                    y2 = Me.backContainer.Location.Y + UnZoom(Me.backContainer.Height)
                    Me.Cursor = Cursors.VSplit
                ElseIf ((_resizeDirection And ResizeDirection.Vertical) > 0) Then
                    x1 = Me.backContainer.Location.X
                    y1 = Me._splitterOffSet + m_CellUnderMouse.DisplayRectangle(Me).Y + m_CellUnderMouse.DisplayRectangle(Me).Height - 2
                    x2 = Me.backContainer.Location.X + UnZoom(Me.backContainer.Width)
                    y2 = Me._splitterOffSet + m_CellUnderMouse.DisplayRectangle(Me).Y + m_CellUnderMouse.DisplayRectangle(Me).Height - 2
                    Me.Cursor = Cursors.HSplit
                End If

                g.ScaleTransform(_zoom, _zoom)
                Using linePen As New Pen(c, 4)
                    g.DrawLine(linePen, x1, y1, x2, y2)
                End Using
                g.ResetTransform()

            End If
        End Sub

        ''' <summary>
        ''' Truncates toward zero, so 301 at zoom 2 gives 150.
        ''' </summary>
        Private Function UnZoom(ByVal val As Integer) As Integer
            Return CInt(Fix(val / Me.Zoom))
        End Function

        ''' <summary>
        ''' Builds new arguments because a MouseEventArgs position cannot be changed; (250,99) at
        ''' zoom 1.5 becomes (166,66).
        ''' </summary>
        Private Function UnZoomMouseEvent(ByVal e As MouseEventArgs) As MouseEventArgs
            Dim x As Integer = e.X
            Dim y As Integer = e.Y
            Return New MouseEventArgs(e.Button, e.Clicks, CInt(Fix(x / _zoom)), CInt(Fix(y / _zoom)), e.Delta)
        End Function

        ''' <summary>
        ''' Clipboard shortcuts run only when something is selected. The focus cell then gets
        ''' KeyDown before any navigation. Arrows scan from the focus cell along its column or row,
        ''' skipping empty slots and falling back to a cell whose span reaches the focus column or
        ''' row. Tab moves row by row to the next non-empty cell, and Shift alone backwards; past
        ''' the grid's end nothing gets focus. Page keys scroll without moving focus.
        ''' </summary>
        Protected Overridable Sub ProcessSpecialGridKey(ByVal e As KeyEventArgs)
            If _content.m_Selection.Count > 0 AndAlso Not e.KeyCode = Keys.Delete Then
                If e.Control AndAlso e.KeyCode = Keys.C Then
                    _content.m_Selection.InvokeClipboardCopy()
                ElseIf e.Control AndAlso e.KeyCode = Keys.V Then
                    _content.m_Selection.InvokeClipboardPaste()
                ElseIf e.Control AndAlso e.KeyCode = Keys.X Then
                    _content.m_Selection.InvokeClipboardCut()
                End If
            End If

            If Not Me.m_FocusCell Is Nothing Then
                m_FocusCell.InvokeKeyDown(e)

                Dim NewCell As Cell = Nothing

                If e.KeyCode = Keys.Down Then
                    Dim rowIndex As Integer = Me.m_FocusCell.Row
                    rowIndex += 1
                    While NewCell Is Nothing AndAlso rowIndex < Me.Rows
                        NewCell = Me.Content.m_Cells(rowIndex, Me.m_FocusCell.Col)
                        If NewCell Is Nothing Then
                            NewCell = CheckColSpan(rowIndex)
                        End If
                        rowIndex += 1
                    End While
                ElseIf e.KeyCode = Keys.Up Then
                    Dim rowIndex As Integer = Me.m_FocusCell.Row
                    rowIndex -= 1
                    While NewCell Is Nothing AndAlso rowIndex >= 0
                        NewCell = Me.Content.m_Cells(rowIndex, Me.m_FocusCell.Col)
                        If NewCell Is Nothing Then
                            NewCell = CheckColSpan(rowIndex)
                        End If
                        rowIndex -= 1
                    End While
                ElseIf e.KeyCode = Keys.Right Then
                    Dim colIndex As Integer = Me.m_FocusCell.Col
                    colIndex += 1
                    While NewCell Is Nothing AndAlso colIndex < Me.Cols
                        NewCell = Me.Content.m_Cells(Me.m_FocusCell.Row, colIndex)
                        If NewCell Is Nothing Then
                            NewCell = CheckRowSpan(colIndex)
                        End If
                        colIndex += 1
                    End While
                ElseIf e.KeyCode = Keys.Left Then
                    Dim colIndex As Integer = Me.m_FocusCell.Col
                    colIndex -= 1
                    While NewCell Is Nothing AndAlso colIndex >= 0
                        NewCell = Me.Content.m_Cells(Me.m_FocusCell.Row, colIndex)
                        If NewCell Is Nothing Then
                            NewCell = CheckRowSpan(colIndex)
                        End If
                        colIndex -= 1
                    End While
                ElseIf e.KeyCode = Keys.Tab Then
                    Dim rowIndex As Integer = Me.m_FocusCell.Row
                    Dim colIndex As Integer = Me.m_FocusCell.Col

                    ' Modifiers must equal Shift exactly, so Ctrl+Shift+Tab moves forward.
                    If e.Modifiers = Keys.Shift Then
                        colIndex -= 1
                        While NewCell Is Nothing AndAlso rowIndex >= 0
                            While NewCell Is Nothing AndAlso colIndex >= 0
                                NewCell = Me.Content.m_Cells(rowIndex, colIndex)
                                colIndex -= 1
                            End While
                            rowIndex -= 1
                            colIndex = Me.Cols - 1
                        End While
                    Else
                        colIndex += 1
                        While NewCell Is Nothing AndAlso rowIndex < Me.Rows
                            While NewCell Is Nothing AndAlso colIndex < Me.Cols
                                NewCell = Me.Content.m_Cells(rowIndex, colIndex)
                                colIndex += 1
                            End While
                            rowIndex += 1
                            colIndex = 0
                        End While
                    End If
                ElseIf e.KeyCode = Keys.PageDown Then
                    CustomScrollPageDown()
                ElseIf e.KeyCode = Keys.PageUp Then
                    CustomScrollPageUp()
                End If

                If Not NewCell Is Nothing Then
                    NewCell.Focus()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Walks up from the focus row in column tmpCol and returns the first non-empty cell with
        ''' Row plus RowSpan at least the focus row; for focus row 5, a cell at row 3 with RowSpan 3
        ''' is returned while one with RowSpan 1 is passed over. Returns Nothing when none
        ''' qualifies.
        ''' </summary>
        Private Function CheckRowSpan(ByVal tmpCol As Integer) As Cell
            Dim aCell As Cell = Nothing
            For r As Integer = Me.m_FocusCell.Row To 0 Step -1
                aCell = Me.Content.m_Cells(r, tmpCol)
                If Not aCell Is Nothing Then
                    If aCell.RowSpan + aCell.Row >= Me.m_FocusCell.Row Then Exit For
                    aCell = Nothing
                End If
            Next
            Return aCell
        End Function

        ''' <summary>
        ''' Same walk leftward along row tmpRow, comparing Col plus ColSpan with the focus column.
        ''' </summary>
        Private Function CheckColSpan(ByVal tmpRow As Integer) As Cell
            Dim aCell As Cell = Nothing
            For c As Integer = Me.m_FocusCell.Col To 0 Step -1
                aCell = Me.Content.m_Cells(tmpRow, c)
                If Not aCell Is Nothing Then
                    If aCell.ColSpan + aCell.Col >= Me.m_FocusCell.Col Then Exit For
                    aCell = Nothing
                End If
            Next
            Return aCell
        End Function

        ''' <summary>
        ''' Overridable, so subclasses can change key handling by overriding ProcessSpecialGridKey.
        ''' </summary>
        Private Sub BackContainer_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ProcessSpecialGridKey(e)
        End Sub
        Public Event KeyUp As KeyEventHandler
        ''' <summary>
        ''' Forwards the key to the focus cell first, then raises this class's KeyUp with the
        ''' GridView as sender.
        ''' </summary>
        Private Sub BackContainer_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            If Not Me.m_FocusCell Is Nothing Then
                m_FocusCell.InvokeKeyUp(e)
            End If
            RaiseEvent KeyUp(Me, e)
        End Sub
        Public Event KeyPress As KeyPressEventHandler
        ''' <summary>
        ''' Tab, Enter and the control characters produced by Ctrl+C, Ctrl+V and Ctrl+X are not
        ''' passed to the focus cell, so navigation and the clipboard shortcuts do not also arrive
        ''' as typed characters; KeyPress is still raised for every key.
        ''' </summary>
        Private Sub BackContainer_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If Not m_FocusCell Is Nothing AndAlso _
                e.KeyChar <> _
                    ControlChars.Tab AndAlso _
                e.KeyChar <> _
                    ControlChars.Cr AndAlso _
                e.KeyChar <> _
                    ChrW(3) AndAlso _
                e.KeyChar <> _
                    ChrW(22) AndAlso _
                e.KeyChar <> _
                    ChrW(24) Then
                m_FocusCell.InvokeKeyPress(e)
            End If
            RaiseEvent KeyPress(Me, e)
        End Sub

        ''' <summary>
        ''' Offsets added to absolute positions to get view positions; ShowCell decreases them to
        ''' scroll toward later rows and columns.
        ''' </summary>
        Public Property GridScrollPosition() As Point
            Get
                Return CustomScrollPosition
            End Get
            Set(ByVal Value As Point)
                CustomScrollPosition = Value
            End Set
        End Property

        ''' <summary>
        ''' Handler for the content's scroll bar event: the scrollable area becomes the content's
        ''' reported maximum extents.
        ''' </summary>
        Protected Sub RecalculateScrollBar(ByVal l_MaxX As Integer, ByVal l_MaxY As Integer)

            CustomScrollArea = New System.Drawing.Size(l_MaxX, l_MaxY)

        End Sub

        Public Property ToolTipActive() As Boolean
            Get
                Return backContainer.ToolTipActive
            End Get
            Set(ByVal Value As Boolean)
                backContainer.ToolTipActive = Value
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)> _
        Public Property CellsContainerCursor() As Cursor
            Get
                Return backContainer.Cursor
            End Get
            Set(ByVal Value As Cursor)
                backContainer.Cursor = Value
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False)> _
        Public Property CellsContainerToolTipText() As String
            Get
                Return backContainer.ToolTipText
            End Get
            Set(ByVal Value As String)
                backContainer.ToolTipText = Value
            End Set
        End Property

        ''' <summary>
        ''' A start that GetRowAtPoint or GetColAtPoint reports as -1 becomes the row or column
        ''' count, so loops from it do not run; an end of -1 or past the grid is clamped to the last
        ''' index. With five rows and no row at the rectangle's top, the range is 5 to 4 and is
        ''' empty.
        ''' </summary>
        Public Sub GetCellRangeFromAbsRect(ByVal p_AbsRect As Rectangle, _
                    <Out()> ByRef p_StartRow As Integer, <Out()> ByRef p_EndRow As Integer, _
                    <Out()> ByRef p_StartCol As Integer, <Out()> ByRef p_EndCol As Integer)
            p_StartRow = _content.m_RowsInfo.GetRowAtPoint(p_AbsRect.Y)
            If p_StartRow = -1 Then p_StartRow = _content.m_Rows
            p_EndRow = _content.m_RowsInfo.GetRowAtPoint(p_AbsRect.Bottom)
            If p_EndRow = -1 Then p_EndRow = _content.m_Rows - 1
            If p_EndRow >= _content.m_Rows Then p_EndRow = _content.m_Rows - 1

            p_StartCol = _content.m_ColsInfo.GetColAtPoint(p_AbsRect.X)
            If p_StartCol = -1 Then p_StartCol = _content.m_Cols
            p_EndCol = _content.m_ColsInfo.GetColAtPoint(p_AbsRect.Right)
            If p_EndCol = -1 Then p_EndCol = _content.m_Cols - 1
            If p_EndCol >= _content.m_Cols Then p_EndCol = _content.m_Cols - 1
        End Sub

        Private Sub BackContainer_Paint(ByVal sender As Object, _
                         ByVal e As System.Windows.Forms.PaintEventArgs)
            ' Any exception while painting is shown in a message box instead of leaving the paint
            ' handler.
            Try
                ' -------------------------------------------------------------
                ' Find related - to redraw rectangle - cell range
                ' -------------------------------------------------------------
                Dim ScrollPosition As Point = CustomScrollPosition

                ' The clip rectangle is unzoomed and shifted into absolute grid coordinates: a
                ' clip of (100,60,200,40) at zoom 2 with scroll (-30,-50) becomes (80,80,100,20).
                Dim r As Rectangle = New Rectangle( _
                                        CInt(Fix(e.ClipRectangle.X / _zoom)) - ScrollPosition.X, _
                                        CInt(Fix(e.ClipRectangle.Y / _zoom)) - ScrollPosition.Y, _
                                        CInt(Fix(e.ClipRectangle.Width / _zoom)), _
                                        CInt(Fix(e.ClipRectangle.Height / _zoom)))


                If Zoom < 1 Then
                    e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                End If

                Dim nStartRow, nEndRow, nStartCol, nEndCol As Integer
                GetCellRangeFromAbsRect(r, nStartRow, nEndRow, nStartCol, nEndCol)

                ' Scrolling cells start after the fixed rows and columns, which are painted
                ' separately below.
                If _content.m_FixedRows > nStartRow Then nStartRow = _content.m_FixedRows
                If _content.m_FixedCols > nStartCol Then nStartCol = _content.m_FixedCols

                ' -------------------------------------------------------------
                ' Draw as usual cells
                ' -------------------------------------------------------------
                Dim pRect As Rectangle = Cell.UnzoomRectangle(e.ClipRectangle, _zoom)

                Dim nRow, nCol As Integer
                Dim ConvertedRow As Integer
                Dim ConvertedCol As Integer

                For nRow = nStartRow To nEndRow
                    ' pRect stays in view coordinates, so adding the scroll position to each Top
                    ' or Left stops the loops once rows or columns begin past the clip.
                    If _content.m_RowsInfo(nRow).Top + ScrollPosition.Y > pRect.Bottom Then Exit For
                    For nCol = nStartCol To nEndCol
                        If _content.m_ColsInfo(nCol).Left + ScrollPosition.X > pRect.Right Then Exit For

                        ConvertedRow = nRow
                        ConvertedCol = nCol

                        If Not PreRenderCellEvent Is Nothing Then
                            ' Empty or out-of-range slots are offered to the callback, and a
                            ' different source position it returns is copied into the slot before
                            ' painting, so that cell reference is then stored at both positions.
                            If nCol >= Cols OrElse nRow >= Rows OrElse _content(nRow, nCol) Is Nothing Then
                                PreRenderCellEvent.Invoke(nRow, nCol, ConvertedRow, ConvertedCol)
                                If nRow <> ConvertedRow OrElse nCol <> ConvertedCol Then
                                    _content(nRow, nCol) = _content(ConvertedRow, ConvertedCol)
                                End If
                            End If
                        End If

                        If nCol < Cols AndAlso nRow < Rows Then
                            If Not _content(nRow, nCol) Is Nothing Then
                                _content(nRow, nCol).InvokePaint(e, r, True, Me)
                            End If
                        End If
                    Next nCol
                Next nRow

                ' -------------------------------------------------------------
                ' Draw Fixed Rows
                ' -------------------------------------------------------------
                Dim nFxRow As Integer = _content.m_FixedRows
                ' Painting order is scrolling cells, fixed rows, fixed columns, then the corner
                ' cells, so later layers draw over earlier ones; the fixed counts are clamped to
                ' the real row and column counts.
                If nFxRow > _content.m_Rows Then
                    nFxRow = _content.m_Rows
                End If
                Dim nFCRow, nFCCol As Integer
                For nFCRow = 0 To nFxRow - 1
                    If _content.m_RowsInfo(nFCRow).Top + ScrollPosition.Y > pRect.Bottom Then Exit For
                    For nFCCol = 0 To _content.m_Cols - 1
                        If Not _content.m_Cells(nFCRow, nFCCol) Is Nothing Then
                            _content.m_Cells(nFCRow, nFCCol).InvokePaint(e, r, False, Me)
                        End If
                    Next nFCCol
                Next nFCRow

                ' -------------------------------------------------------------
                ' Draw Fixed Cols
                ' -------------------------------------------------------------
                Dim nFxCol As Integer = _content.m_FixedCols
                If nFxCol > _content.m_Cols Then
                    nFxCol = _content.m_Cols
                End If
                Dim nFCRow2, nFCCol2 As Integer
                For nFCCol2 = 0 To nFxCol - 1
                    For nFCRow2 = 0 To _content.m_Rows - 1
                        If _content.m_RowsInfo(nFCRow2).Top + ScrollPosition.Y > pRect.Bottom Then Exit For
                        If Not _content.m_Cells(nFCRow2, nFCCol2) Is Nothing Then
                            _content.m_Cells(nFCRow2, nFCCol2).InvokePaint(e, r, False, Me)
                        End If
                    Next nFCRow2
                Next nFCCol2

                ' -------------------------------------------------------------
                ' Draw Fixed Cells
                ' -------------------------------------------------------------
                Dim nFCRow3, nFCCol3 As Integer
                For nFCRow3 = 0 To nFxRow - 1
                    For nFCCol3 = 0 To nFxCol - 1
                        If Not _content.m_Cells(nFCRow3, nFCCol3) Is Nothing Then
                            _content.m_Cells(nFCRow3, nFCCol3).InvokePaint(e, r, False, Me)
                        End If
                    Next nFCCol3
                Next nFCRow3

                ' When no drag is under way the guide line is drawn with a transparent pen.
                If _isMoving Then
                    DrawLine(e.Graphics, Color.Black)
                Else
                    DrawLine(e.Graphics, Color.Transparent)
                End If

            Catch ex As Exception
                Ixnetra.News.Windows.Forms.nMessageBox.Show(ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' GotFocus and DragOver on the container are re-raised through the GridView's own
        ''' handlers.
        ''' </summary>
        Private Sub backContainer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.OnGotFocus(e)
        End Sub

        Private Sub backContainer_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            Me.OnDragOver(e)
        End Sub

        Public Event SingleClick As EventHandler

        ''' <summary>
        ''' Stops a pending click timer so the same click is not reported twice.
        ''' </summary>
        Protected Overridable Sub OnSingleClick(ByVal e As EventArgs)
            If Not _clickTimer Is Nothing Then
                If _clickTimer.Enabled Then
                    _clickTimer.Stop()
                    _clickTimerFired = False
                End If
            End If
            RaiseEvent SingleClick(Me, e)
        End Sub

        ''' <summary>
        ''' _clickFired is set by Click and _clickTimerFired when the timer elapses; whichever of
        ''' Elapsed and MouseUp runs second reports the single click.
        ''' </summary>
        Private _clickTimer As System.Timers.Timer = Nothing
        Private _clickFired As Boolean = False
        Private _clickTimerFired As Boolean = False


        Private Sub _clickTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            If Not _clickTimer Is Nothing Then
                _clickTimer.Stop()
                _clickTimerFired = True
                If _clickFired Then
                    PerformSingleClick()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises SingleClick and then the control's Click; the right-button path of MouseUp calls
        ''' this too.
        ''' </summary>
        Protected Overridable Sub PerformSingleClick()
            Dim ev As New EventArgs

            OnSingleClick(ev)
            OnClick(ev)
        End Sub

        ''' <summary>
        ''' The GridView resizes itself to the width and height the content reports.
        ''' </summary>
        Private Sub _content_SizeChanged(ByVal x As Integer, ByVal y As Integer)
            MyBase.Width = x
            MyBase.Height = y
        End Sub
    End Class

End Namespace
