Namespace UI.Controls.Grid

    ''' <summary>
    ''' Height and place of one row. Top is the sum of the heights of the visible rows above it.
    ''' </summary>
    <Serializable()> _
    Public Class RowInfo
        Friend m_Top As Integer
        Friend m_Height As Integer
        Public Visible As Boolean = True

        Friend Sub New(ByVal p_Height As Integer)
            m_Height = p_Height
        End Sub

        Public ReadOnly Property Top() As Integer
            Get
                Return m_Top
            End Get
        End Property

        ''' <summary>
        ''' The row's own height, kept while the row is hidden.
        ''' </summary>
        Public ReadOnly Property TheHeight() As Integer
            Get
                Return m_Height
            End Get
        End Property
    End Class

    <Serializable()> _
    Public Class ColInfo
        Friend m_Left As Integer
        Friend m_Width As Integer
        Public Visible As Boolean = True

        Friend Sub New(ByVal p_Width As Integer)
            m_Width = p_Width
        End Sub

        Public ReadOnly Property Left() As Integer
            Get
                Return m_Left
            End Get
        End Property

        Public ReadOnly Property TheWidth() As Integer
            Get
                Return m_Width
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The rows of a grid in order. Tops are worked out again lazily, from the first row whose
    ''' height changed, the next time a row or a point is asked for.
    ''' </summary>
    <Serializable()> _
    Public Class RowInfoCollection
        Private m_List As ArrayList = New ArrayList
        Private m_DirtyFrom As Integer = 0

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal p_Row As Integer) As RowInfo
            Get
                Update()
                Return CType(m_List(p_Row), RowInfo)
            End Get
        End Property

        Friend Sub Insert(ByVal p_Row As Integer, ByVal p_Height As Integer)
            m_List.Insert(p_Row, New RowInfo(p_Height))
            SetDirty(p_Row)
        End Sub

        Friend Sub RemoveAt(ByVal p_Row As Integer)
            m_List.RemoveAt(p_Row)
            SetDirty(p_Row)
        End Sub

        Friend Sub SetHeight(ByVal p_Row As Integer, ByVal p_Height As Integer)
            CType(m_List(p_Row), RowInfo).m_Height = p_Height
            SetDirty(p_Row)
        End Sub

        Friend Sub SetDirty(ByVal p_Row As Integer)
            If p_Row < m_DirtyFrom Then m_DirtyFrom = p_Row
        End Sub

        ''' <summary>
        ''' Total height of the visible rows.
        ''' </summary>
        Friend ReadOnly Property Extent() As Integer
            Get
                Update()
                If m_List.Count = 0 Then Return 0
                Dim last As RowInfo = CType(m_List(m_List.Count - 1), RowInfo)
                Return last.m_Top + If(last.Visible, last.m_Height, 0)
            End Get
        End Property

        Private Sub Update()
            If m_DirtyFrom >= m_List.Count Then
                m_DirtyFrom = Integer.MaxValue
                Return
            End If
            Dim top As Integer = 0
            If m_DirtyFrom > 0 Then
                Dim prev As RowInfo = CType(m_List(m_DirtyFrom - 1), RowInfo)
                top = prev.m_Top + If(prev.Visible, prev.m_Height, 0)
            End If
            For i As Integer = m_DirtyFrom To m_List.Count - 1
                Dim ri As RowInfo = CType(m_List(i), RowInfo)
                ri.m_Top = top
                If ri.Visible Then top += ri.m_Height
            Next
            m_DirtyFrom = Integer.MaxValue
        End Sub

        ''' <summary>
        ''' The row at content height y: the first row whose bottom lies below y. A point above the
        ''' first row gives row 0; a point below the last row gives -1.
        ''' </summary>
        Public Function GetRowAtPoint(ByVal y As Integer) As Integer
            Update()
            Dim lo As Integer = 0
            Dim hi As Integer = m_List.Count - 1
            Dim found As Integer = -1
            While lo <= hi
                Dim m As Integer = (lo + hi) \ 2
                Dim ri As RowInfo = CType(m_List(m), RowInfo)
                If ri.m_Top + If(ri.Visible, ri.m_Height, 0) > y Then
                    found = m
                    hi = m - 1
                Else
                    lo = m + 1
                End If
            End While
            Return found
        End Function
    End Class

    <Serializable()> _
    Public Class ColInfoCollection
        Private m_List As ArrayList = New ArrayList
        Private m_DirtyFrom As Integer = 0

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal p_Col As Integer) As ColInfo
            Get
                Update()
                Return CType(m_List(p_Col), ColInfo)
            End Get
        End Property

        Friend Sub Insert(ByVal p_Col As Integer, ByVal p_Width As Integer)
            m_List.Insert(p_Col, New ColInfo(p_Width))
            SetDirty(p_Col)
        End Sub

        Friend Sub RemoveAt(ByVal p_Col As Integer)
            m_List.RemoveAt(p_Col)
            SetDirty(p_Col)
        End Sub

        Friend Sub SetWidth(ByVal p_Col As Integer, ByVal p_Width As Integer)
            CType(m_List(p_Col), ColInfo).m_Width = p_Width
            SetDirty(p_Col)
        End Sub

        Friend Sub SetDirty(ByVal p_Col As Integer)
            If p_Col < m_DirtyFrom Then m_DirtyFrom = p_Col
        End Sub

        Friend ReadOnly Property Extent() As Integer
            Get
                Update()
                If m_List.Count = 0 Then Return 0
                Dim last As ColInfo = CType(m_List(m_List.Count - 1), ColInfo)
                Return last.m_Left + If(last.Visible, last.m_Width, 0)
            End Get
        End Property

        Private Sub Update()
            If m_DirtyFrom >= m_List.Count Then
                m_DirtyFrom = Integer.MaxValue
                Return
            End If
            Dim left As Integer = 0
            If m_DirtyFrom > 0 Then
                Dim prev As ColInfo = CType(m_List(m_DirtyFrom - 1), ColInfo)
                left = prev.m_Left + If(prev.Visible, prev.m_Width, 0)
            End If
            For i As Integer = m_DirtyFrom To m_List.Count - 1
                Dim ci As ColInfo = CType(m_List(i), ColInfo)
                ci.m_Left = left
                If ci.Visible Then left += ci.m_Width
            Next
            m_DirtyFrom = Integer.MaxValue
        End Sub

        ''' <summary>
        ''' The column at content position x: the first column whose right edge lies past x; -1
        ''' past the last column.
        ''' </summary>
        Public Function GetColAtPoint(ByVal x As Integer) As Integer
            Update()
            Dim lo As Integer = 0
            Dim hi As Integer = m_List.Count - 1
            Dim found As Integer = -1
            While lo <= hi
                Dim m As Integer = (lo + hi) \ 2
                Dim ci As ColInfo = CType(m_List(m), ColInfo)
                If ci.m_Left + If(ci.Visible, ci.m_Width, 0) > x Then
                    found = m
                    hi = m - 1
                Else
                    lo = m + 1
                End If
            End While
            Return found
        End Function
    End Class

    ''' <summary>
    ''' The slots of a grid. A slot outside the grid reads as Nothing. Enumerating gives each cell
    ''' once (at the slot it starts in) and skips empty slots.
    ''' </summary>
    <Serializable()> _
    Public Class CellMatrix
        Implements IEnumerable

        Private m_Cells(,) As Cell = New Cell(-1, -1) {}
        Private m_Rows As Integer = 0
        Private m_Cols As Integer = 0

        Default Public Property Item(ByVal p_Row As Integer, ByVal p_Col As Integer) As Cell
            Get
                If p_Row < 0 OrElse p_Col < 0 OrElse p_Row >= m_Rows OrElse p_Col >= m_Cols Then Return Nothing
                Return m_Cells(p_Row, p_Col)
            End Get
            Set(ByVal Value As Cell)
                m_Cells(p_Row, p_Col) = Value
            End Set
        End Property

        ''' <summary>
        ''' Gives the matrix new dimensions with every slot empty.
        ''' </summary>
        Friend Sub Reset(ByVal p_Rows As Integer, ByVal p_Cols As Integer)
            m_Cells = New Cell(p_Rows - 1, p_Cols - 1) {}
            m_Rows = p_Rows
            m_Cols = p_Cols
        End Sub

        ''' <summary>
        ''' Empties the slots of row p_Row, so its cells are built again when next needed. The row
        ''' itself stays.
        ''' </summary>
        Public Sub DropRow(ByVal p_Row As Integer)
            If p_Row < 0 OrElse p_Row >= m_Rows Then Return
            For c As Integer = 0 To m_Cols - 1
                m_Cells(p_Row, c) = Nothing
            Next
        End Sub

        Public Sub DropCol(ByVal p_Col As Integer)
            If p_Col < 0 OrElse p_Col >= m_Cols Then Return
            For r As Integer = 0 To m_Rows - 1
                m_Cells(r, p_Col) = Nothing
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New ArrayList
            For r As Integer = 0 To m_Rows - 1
                For c As Integer = 0 To m_Cols - 1
                    Dim cell As Cell = m_Cells(r, c)
                    If Not cell Is Nothing AndAlso cell.m_Row = r AndAlso cell.m_Col = c Then list.Add(cell)
                Next
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The selected cells of a grid, in the order they were selected. Every change raises the
    ''' grid's SelectionChange and repaints the cells concerned.
    ''' </summary>
    <Serializable()> _
    Public Class Selection
        Implements IEnumerable

        Private m_Grid As GridContent
        Private m_List As ArrayList = New ArrayList

        Friend Sub New(ByVal p_Grid As GridContent)
            m_Grid = p_Grid
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal p_Index As Integer) As Cell
            Get
                Return CType(m_List(p_Index), Cell)
            End Get
        End Property

        Public Function Contains(ByVal p_Cell As Cell) As Boolean
            Return m_List.Contains(p_Cell)
        End Function

        Public Sub Add(ByVal p_Cell As Cell)
            If p_Cell Is Nothing OrElse m_List.Contains(p_Cell) Then Return
            m_List.Add(p_Cell)
            m_Grid.InvalidateCell(p_Cell)
            m_Grid.OnSelectionChange()
        End Sub

        Public Sub Remove(ByVal p_Cell As Cell)
            If Not m_List.Contains(p_Cell) Then Return
            m_List.Remove(p_Cell)
            m_Grid.InvalidateCell(p_Cell)
            m_Grid.OnSelectionChange()
        End Sub

        Public Sub Clear()
            Clear(Nothing)
        End Sub

        ''' <summary>
        ''' Deselects every cell except p_CellToKeep.
        ''' </summary>
        Public Sub Clear(ByVal p_CellToKeep As Cell)
            Dim changed As Boolean = False
            For i As Integer = m_List.Count - 1 To 0 Step -1
                Dim c As Cell = CType(m_List(i), Cell)
                If c IsNot p_CellToKeep Then
                    m_List.RemoveAt(i)
                    m_Grid.InvalidateCell(c)
                    changed = True
                End If
            Next
            If changed Then m_Grid.OnSelectionChange()
        End Sub

        ''' <summary>
        ''' Makes p_Cell the only selected cell, with one SelectionChange.
        ''' </summary>
        Public Sub Update(ByVal p_Cell As Cell)
            For Each c As Cell In m_List
                m_Grid.InvalidateCell(c)
            Next
            m_List.Clear()
            If Not p_Cell Is Nothing Then
                m_List.Add(p_Cell)
                m_Grid.InvalidateCell(p_Cell)
            End If
            m_Grid.OnSelectionChange()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New ArrayList(m_List).GetEnumerator()
        End Function

        ''' <summary>
        ''' A copy holding the same cells, to be given back to the grid later.
        ''' </summary>
        Public Function Clone() As Selection
            Dim s As New Selection(m_Grid)
            s.m_List = New ArrayList(m_List)
            Return s
        End Function

        ''' <summary>
        ''' The rows and columns the selected cells cover, spans included: top row, left column,
        ''' bottom row, right column. With nothing selected: 0, 0, -1, -1.
        ''' </summary>
        Public Sub GetSelectionCorner(<System.Runtime.InteropServices.Out()> ByRef p_TopRow As Integer, <System.Runtime.InteropServices.Out()> ByRef p_LeftCol As Integer, _
                                      <System.Runtime.InteropServices.Out()> ByRef p_BottomRow As Integer, <System.Runtime.InteropServices.Out()> ByRef p_RightCol As Integer)
            If m_List.Count = 0 Then
                p_TopRow = 0
                p_LeftCol = 0
                p_BottomRow = -1
                p_RightCol = -1
                Return
            End If
            p_TopRow = Integer.MaxValue
            p_LeftCol = Integer.MaxValue
            p_BottomRow = Integer.MinValue
            p_RightCol = Integer.MinValue
            For Each c As Cell In m_List
                p_TopRow = Math.Min(p_TopRow, c.Row)
                p_LeftCol = Math.Min(p_LeftCol, c.Col)
                p_BottomRow = Math.Max(p_BottomRow, c.Row + c.RowSpan - 1)
                p_RightCol = Math.Max(p_RightCol, c.Col + c.ColSpan - 1)
            Next
        End Sub

        ''' <summary>
        ''' The selected cells as text, one line per row and a tab between columns, in row and
        ''' column order.
        ''' </summary>
        Private Function SelectionAsText() As String
            Dim cells As New ArrayList(m_List)
            cells.Sort(New CellPositionComparer)
            Dim sb As New System.Text.StringBuilder
            Dim lastRow As Integer = -1
            For Each c As Cell In cells
                If lastRow <> -1 Then sb.Append(If(c.Row <> lastRow, ControlChars.CrLf, ControlChars.Tab))
                sb.Append(c.DisplayText)
                lastRow = c.Row
            Next
            Return sb.ToString()
        End Function

        Public Sub InvokeClipboardCopy()
            If m_List.Count = 0 Then Return
            Clipboard.SetDataObject(SelectionAsText(), True)
        End Sub

        ''' <summary>
        ''' Copies, then empties the selected cells that can be edited.
        ''' </summary>
        Public Sub InvokeClipboardCut()
            InvokeClipboardCopy()
            For Each c As Cell In m_List
                If c.EditableMode <> EditableMode.None Then c.Value = String.Empty
            Next
        End Sub

        ''' <summary>
        ''' Pastes the clipboard text into the first selected cell, if it can be edited.
        ''' </summary>
        Public Sub InvokeClipboardPaste()
            If m_List.Count = 0 Then Return
            Dim c As Cell = CType(m_List(0), Cell)
            If c.EditableMode = EditableMode.None Then Return
            Dim data As IDataObject = Clipboard.GetDataObject()
            If Not data Is Nothing AndAlso data.GetDataPresent(DataFormats.Text) Then
                c.Value = CStr(data.GetData(DataFormats.Text))
            End If
        End Sub

        <Serializable()> _
        Private Class CellPositionComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim a As Cell = CType(x, Cell)
                Dim b As Cell = CType(y, Cell)
                If a.Row <> b.Row Then Return a.Row.CompareTo(b.Row)
                Return a.Col.CompareTo(b.Col)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The data of a grid: its cells, row heights, column widths, fixed rows and columns and
    ''' selection. One content can be shown by several GridViews; it tells them when to repaint and
    ''' how large the scrollable area is.
    ''' </summary>
    <Serializable()> _
    Public Class GridContent
        ''' <summary>
        ''' The active view of a content no view has been bound to yet.
        ''' </summary>
        Friend Shared _dummy As GridView = Nothing

        Public Const DEFAULT_ROW_HEIGHT As Integer = 20
        Public Const DEFAULT_COL_WIDTH As Integer = 80

        Public m_Cells As CellMatrix = New CellMatrix
        Public m_RowsInfo As RowInfoCollection = New RowInfoCollection
        Public m_ColsInfo As ColInfoCollection = New ColInfoCollection
        Friend m_Rows As Integer = 0
        Friend m_Cols As Integer = 0
        Friend m_FixedRows As Integer = 0
        Friend m_FixedCols As Integer = 0
        Friend m_Selection As Selection
        Friend m_bEnableMultiSelection As Boolean = True
        Friend m_AutoSizeMinWidth As Integer = 20
        Friend m_AutoSizeMinHeight As Integer = 10
        Friend m_CellHyperLinked As Cell = Nothing
        Friend m_Drag_StartCell As Cell = Nothing

        Private m_Font As Font = New Font("Tahoma", 8.25F)
        Private m_Redraw As Boolean = True
        Private m_PrimaryOrientation As Orientation = Orientation.Vertical
        <NonSerialized()> Private m_ActiveGridView As GridView = _dummy

        Public AllowSelect As Boolean = True
        Public AllowXResize As Boolean = False
        Public AllowYResize As Boolean = False
        Public HyperLinkCells As Boolean = False
        ''' <summary>
        ''' The id of the query whose results the content is being filled with.
        ''' </summary>
        Public GenerationId As Integer

        <NonSerialized()> Public Event SelectionChange As EventHandler
        <NonSerialized()> Public Event InvalidateCellEvent(ByVal p_Cell As Cell)
        <NonSerialized()> Public Event InvalidateCellsEvent()
        Public Delegate Sub RecalculateScrollBarHandler(ByVal p_MaxX As Integer, ByVal p_MaxY As Integer)
        <NonSerialized()> Private m_RecalculateScrollBar As RecalculateScrollBarHandler

        ''' <summary>
        ''' Tells the views the size of the whole content. A view that subscribes is told the
        ''' current size at once, so a view bound to a filled content scrolls over all of it.
        ''' </summary>
        Public Custom Event RecalculateScrollBarEvent As RecalculateScrollBarHandler
            AddHandler(ByVal value As RecalculateScrollBarHandler)
                m_RecalculateScrollBar = CType([Delegate].Combine(m_RecalculateScrollBar, value), RecalculateScrollBarHandler)
                value.Invoke(m_ColsInfo.Extent, m_RowsInfo.Extent)
            End AddHandler
            RemoveHandler(ByVal value As RecalculateScrollBarHandler)
                m_RecalculateScrollBar = CType([Delegate].Remove(m_RecalculateScrollBar, value), RecalculateScrollBarHandler)
            End RemoveHandler
            RaiseEvent(ByVal p_MaxX As Integer, ByVal p_MaxY As Integer)
                If Not m_RecalculateScrollBar Is Nothing Then m_RecalculateScrollBar.Invoke(p_MaxX, p_MaxY)
            End RaiseEvent
        End Event
        <NonSerialized()> Public Event SizeChanged(ByVal p_Width As Integer, ByVal p_Height As Integer)

        Public Sub New()
            m_Selection = New Selection(Me)
        End Sub

#Region "Properties"
        Public Property ActiveGridView() As GridView
            Get
                Return m_ActiveGridView
            End Get
            Set(ByVal Value As GridView)
                m_ActiveGridView = Value
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal Value As Font)
                m_Font = Value
                InvalidateCells()
            End Set
        End Property

        ''' <summary>
        ''' Setting it (to a selection saved with Clone) brings those cells back as the selection.
        ''' </summary>
        Public Property Selection() As Selection
            Get
                Return m_Selection
            End Get
            Set(ByVal Value As Selection)
                For Each c As Cell In m_Selection
                    InvalidateCell(c)
                Next
                m_Selection = Value
                For Each c As Cell In m_Selection
                    InvalidateCell(c)
                Next
                OnSelectionChange()
            End Set
        End Property

        ''' <summary>
        ''' Vertical: the levels of the content run down its rows; Horizontal: across its columns.
        ''' A resize drag along the primary orientation changes the level sizes.
        ''' </summary>
        Public Property PrimaryOrientation() As Orientation
            Get
                Return m_PrimaryOrientation
            End Get
            Set(ByVal Value As Orientation)
                m_PrimaryOrientation = Value
            End Set
        End Property

        ''' <summary>
        ''' While False, no view is told to repaint; setting it back to True refreshes the scroll
        ''' area and repaints everything.
        ''' </summary>
        Public Property Redraw() As Boolean
            Get
                Return m_Redraw
            End Get
            Set(ByVal Value As Boolean)
                m_Redraw = Value
                If m_Redraw Then
                    RecalculateScrollBar()
                    InvalidateCells()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setting a count adds empty rows at the end or drops the last ones.
        ''' </summary>
        Public Property Rows() As Integer
            Get
                Return m_Rows
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = 0
                If Value < m_Rows Then Reshape(True, Value, Value - m_Rows)
                If Value > m_Rows Then AddRow(m_Rows, Value - m_Rows)
            End Set
        End Property

        Public Property Cols() As Integer
            Get
                Return m_Cols
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = 0
                If Value < m_Cols Then Reshape(False, Value, Value - m_Cols)
                If Value > m_Cols Then Reshape(False, m_Cols, Value - m_Cols)
            End Set
        End Property

        Public Property FixedRows() As Integer
            Get
                Return m_FixedRows
            End Get
            Set(ByVal Value As Integer)
                m_FixedRows = Value
                InvalidateCells()
            End Set
        End Property

        Public Property FixedCols() As Integer
            Get
                Return m_FixedCols
            End Get
            Set(ByVal Value As Integer)
                m_FixedCols = Value
                InvalidateCells()
            End Set
        End Property

        ''' <summary>
        ''' The hyperlinked cell under the mouse; it is painted underlined.
        ''' </summary>
        Public Property CellHyperLinked() As Cell
            Get
                Return m_CellHyperLinked
            End Get
            Set(ByVal Value As Cell)
                Dim old As Cell = m_CellHyperLinked
                m_CellHyperLinked = Value
                If Not old Is Nothing Then InvalidateCell(old)
                If Not Value Is Nothing Then InvalidateCell(Value)
                If Not m_ActiveGridView Is Nothing Then
                    m_ActiveGridView.CellsContainerCursor = If(Value Is Nothing, Cursors.Default, Cursors.Hand)
                End If
            End Set
        End Property
#End Region

#Region "Cells"
        ''' <summary>
        ''' The cell at a slot; a slot covered by a spanning cell answers that cell. Assigning a
        ''' cell places it (with its spans) at the slot; Nothing empties the slot.
        ''' </summary>
        Default Public Property Item(ByVal p_Row As Integer, ByVal p_Col As Integer) As Cell
            Get
                Return m_Cells(p_Row, p_Col)
            End Get
            Set(ByVal Value As Cell)
                If p_Row < 0 OrElse p_Col < 0 OrElse p_Row >= m_Rows OrElse p_Col >= m_Cols Then
                    Throw New ArgumentOutOfRangeException("p_Row, p_Col", "Cell position outside the grid")
                End If
                Dim old As Cell = m_Cells(p_Row, p_Col)
                If old Is Value Then Return
                If Not old Is Nothing AndAlso old.m_Row = p_Row AndAlso old.m_Col = p_Col Then
                    DetachCell(old)
                Else
                    m_Cells(p_Row, p_Col) = Nothing
                End If
                If Not Value Is Nothing Then
                    ' A cell shown elsewhere (as a PreRenderCell redirection does) is only
                    ' referenced here; a new one takes this slot as its place.
                    If Value.Grid Is Me AndAlso Value.m_Row >= 0 Then
                        m_Cells(p_Row, p_Col) = Value
                    Else
                        Value.SetGrid(Me)
                        Value.m_Row = p_Row
                        Value.m_Col = p_Col
                        FillSpan(Value, Value.RowSpan, Value.ColSpan)
                    End If
                    InvalidateCell(Value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Puts the cell in every slot it covers, clipped to the grid.
        ''' </summary>
        Private Sub FillSpan(ByVal p_Cell As Cell, ByVal p_RowSpan As Integer, ByVal p_ColSpan As Integer)
            For r As Integer = p_Cell.m_Row To Math.Min(p_Cell.m_Row + p_RowSpan, m_Rows) - 1
                For c As Integer = p_Cell.m_Col To Math.Min(p_Cell.m_Col + p_ColSpan, m_Cols) - 1
                    m_Cells(r, c) = p_Cell
                Next
            Next
        End Sub

        Private Sub ClearSpan(ByVal p_Cell As Cell, ByVal p_RowSpan As Integer, ByVal p_ColSpan As Integer)
            For r As Integer = p_Cell.m_Row To Math.Min(p_Cell.m_Row + p_RowSpan, m_Rows) - 1
                For c As Integer = p_Cell.m_Col To Math.Min(p_Cell.m_Col + p_ColSpan, m_Cols) - 1
                    If m_Cells(r, c) Is p_Cell Then m_Cells(r, c) = Nothing
                Next
            Next
        End Sub

        Friend Sub Respan(ByVal p_Cell As Cell, ByVal p_OldRowSpan As Integer, ByVal p_OldColSpan As Integer)
            If p_Cell.m_Row >= m_Rows OrElse p_Cell.m_Col >= m_Cols Then Return
            ClearSpan(p_Cell, p_OldRowSpan, p_OldColSpan)
            FillSpan(p_Cell, p_Cell.RowSpan, p_Cell.ColSpan)
            InvalidateCells()
        End Sub

        Private Sub DetachCell(ByVal p_Cell As Cell)
            ClearSpan(p_Cell, p_Cell.RowSpan, p_Cell.ColSpan)
            If m_Selection.Contains(p_Cell) Then m_Selection.Remove(p_Cell)
            If m_CellHyperLinked Is p_Cell Then m_CellHyperLinked = Nothing
            p_Cell.SetGrid(Nothing)
            p_Cell.m_Row = -1
            p_Cell.m_Col = -1
        End Sub

        Public Sub RemoveCell(ByVal p_Row As Integer, ByVal p_Col As Integer)
            Dim c As Cell = m_Cells(p_Row, p_Col)
            If c Is Nothing Then Return
            If c.m_Row = p_Row AndAlso c.m_Col = p_Col Then
                DetachCell(c)
            Else
                m_Cells(p_Row, p_Col) = Nothing
            End If
            InvalidateCells()
        End Sub

        ''' <summary>
        ''' The first cell of a visible row and column, scanning row by row; Nothing when there is
        ''' none.
        ''' </summary>
        Public Function GetFirstVisibleCell() As Cell
            For r As Integer = 0 To m_Rows - 1
                If m_RowsInfo(r).Visible Then
                    For c As Integer = 0 To m_Cols - 1
                        If m_ColsInfo(c).Visible AndAlso Not m_Cells(r, c) Is Nothing Then Return m_Cells(r, c)
                    Next
                End If
            Next
            Return Nothing
        End Function
#End Region

#Region "Rows and columns"
        Public Sub AddRow(ByVal p_Row As Integer)
            AddRow(p_Row, 1)
        End Sub

        ''' <summary>
        ''' Inserts p_Count empty rows at p_Row; a position past the end appends them. A cell
        ''' spanning across the position grows by the rows inserted.
        ''' </summary>
        Public Sub AddRow(ByVal p_Row As Integer, ByVal p_Count As Integer)
            If p_Count <= 0 Then Return
            If p_Row > m_Rows Then p_Row = m_Rows
            Reshape(True, p_Row, p_Count)
        End Sub

        ''' <summary>
        ''' Inserts a row at p_Row holding the given cells in its first columns, adding columns when
        ''' there are more cells than columns.
        ''' </summary>
        Public Sub AddRow(ByVal p_Row As Integer, ByVal ParamArray p_Cells() As Cell)
            If p_Row > m_Rows Then p_Row = m_Rows
            AddRow(p_Row, 1)
            If p_Cells.Length > m_Cols Then Me.Cols = p_Cells.Length
            For c As Integer = 0 To p_Cells.Length - 1
                Me(p_Row, c) = p_Cells(c)
            Next
        End Sub

        Public Sub AddColumn(ByVal p_Col As Integer)
            If p_Col > m_Cols Then p_Col = m_Cols
            Reshape(False, p_Col, 1)
        End Sub

        ''' <summary>
        ''' Opens an empty row at p_Row. With p_CreateData each slot of it gets an empty cell.
        ''' </summary>
        Public Sub InsertRow(ByVal p_Row As Integer, ByVal p_CreateData As Boolean)
            AddRow(p_Row, 1)
            If p_CreateData Then
                For c As Integer = 0 To m_Cols - 1
                    If m_Cells(p_Row, c) Is Nothing Then Me(p_Row, c) = New Cell(Me, String.Empty)
                Next
            End If
        End Sub

        Public Sub InsertCol(ByVal p_Col As Integer, ByVal p_CreateData As Boolean)
            AddColumn(p_Col)
            If p_CreateData Then
                For r As Integer = 0 To m_Rows - 1
                    If m_Cells(r, p_Col) Is Nothing Then Me(r, p_Col) = New Cell(Me, String.Empty)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Removes a row with its cells; a cell spanning over it loses one row of span.
        ''' </summary>
        Public Sub RemoveRow(ByVal p_Row As Integer)
            If p_Row < 0 OrElse p_Row >= m_Rows Then Return
            Reshape(True, p_Row, -1)
        End Sub

        Public Sub RemoveColumn(ByVal p_Col As Integer)
            If p_Col < 0 OrElse p_Col >= m_Cols Then Return
            Reshape(False, p_Col, -1)
        End Sub

        ''' <summary>
        ''' The cells placed in the grid, each once.
        ''' </summary>
        Private Function PlacedCells() As ArrayList
            Dim list As New ArrayList
            For Each c As Cell In m_Cells
                list.Add(c)
            Next
            Return list
        End Function

        ''' <summary>
        ''' Inserts (p_Delta &gt; 0) or removes (p_Delta &lt; 0) rows or columns at p_At and places
        ''' every cell again: cells after the change move with it, cells spanning across it grow or
        ''' shrink, cells wholly inside removed rows or columns leave the grid.
        ''' </summary>
        Private Sub Reshape(ByVal p_Rows As Boolean, ByVal p_At As Integer, ByVal p_Delta As Integer)
            Dim cells As ArrayList = PlacedCells()
            For Each c As Cell In cells
                Dim first As Integer = If(p_Rows, c.m_Row, c.m_Col)
                Dim last As Integer = first + If(p_Rows, c.m_RowSpan, c.m_ColSpan)
                If p_Delta > 0 Then
                    If first >= p_At Then
                        first += p_Delta
                        last += p_Delta
                    ElseIf last > p_At Then
                        last += p_Delta
                    End If
                Else
                    Dim removedEnd As Integer = p_At - p_Delta
                    first = If(first < p_At, first, If(first < removedEnd, p_At, first + p_Delta))
                    last = If(last <= p_At, last, If(last <= removedEnd, p_At, last + p_Delta))
                End If
                If last <= first Then
                    DetachCell(c)
                ElseIf p_Rows Then
                    c.m_Row = first
                    c.m_RowSpan = last - first
                Else
                    c.m_Col = first
                    c.m_ColSpan = last - first
                End If
            Next

            If p_Rows Then
                For i As Integer = 1 To Math.Abs(p_Delta)
                    If p_Delta > 0 Then m_RowsInfo.Insert(p_At, DEFAULT_ROW_HEIGHT) Else m_RowsInfo.RemoveAt(p_At)
                Next
                m_Rows += p_Delta
                If m_FixedRows > m_Rows Then m_FixedRows = m_Rows
            Else
                For i As Integer = 1 To Math.Abs(p_Delta)
                    If p_Delta > 0 Then m_ColsInfo.Insert(p_At, DEFAULT_COL_WIDTH) Else m_ColsInfo.RemoveAt(p_At)
                Next
                m_Cols += p_Delta
                If m_FixedCols > m_Cols Then m_FixedCols = m_Cols
            End If

            m_Cells.Reset(m_Rows, m_Cols)
            For Each c As Cell In cells
                If c.Grid Is Me Then FillSpan(c, c.m_RowSpan, c.m_ColSpan)
            Next
            Changed()
        End Sub

        ''' <summary>
        ''' Removes every cell and every row and column.
        ''' </summary>
        Public Sub Clear()
            For Each c As Cell In m_Cells
                c.SetGrid(Nothing)
                c.m_Row = -1
                c.m_Col = -1
            Next
            m_Selection.Clear()
            m_CellHyperLinked = Nothing
            m_Cells = New CellMatrix
            m_RowsInfo = New RowInfoCollection
            m_ColsInfo = New ColInfoCollection
            m_Rows = 0
            m_Cols = 0
            m_FixedRows = 0
            m_FixedCols = 0
            Changed()
        End Sub

        ''' <summary>
        ''' Empties the grid and gives it p_Rows rows and p_Cols columns of default size.
        ''' </summary>
        Public Sub [Redim](ByVal p_Rows As Integer, ByVal p_Cols As Integer)
            Dim redraw As Boolean = m_Redraw
            m_Redraw = False
            Clear()
            m_Cells.Reset(p_Rows, p_Cols)
            For r As Integer = 0 To p_Rows - 1
                m_RowsInfo.Insert(r, DEFAULT_ROW_HEIGHT)
            Next
            For c As Integer = 0 To p_Cols - 1
                m_ColsInfo.Insert(c, DEFAULT_COL_WIDTH)
            Next
            m_Rows = p_Rows
            m_Cols = p_Cols
            m_Redraw = redraw
            Changed()
        End Sub

        Public Function GetRowVisibility(ByVal p_Row As Integer) As Boolean
            Return m_RowsInfo(p_Row).Visible
        End Function

        Public Function GetColVisibility(ByVal p_Col As Integer) As Boolean
            Return m_ColsInfo(p_Col).Visible
        End Function

        Public Function GetRowHeight(ByVal p_Row As Integer) As Integer
            Return m_RowsInfo(p_Row).TheHeight
        End Function

        Public Function GetColWidth(ByVal p_Col As Integer) As Integer
            Return m_ColsInfo(p_Col).TheWidth
        End Function

        Public Sub SetRowHeight(ByVal p_Row As Integer, ByVal p_Height As Integer)
            SetRowHeight(p_Row, p_Height, False)
        End Sub

        ''' <summary>
        ''' A height below 1 becomes 1. p_ByUser marks a change made by a resize drag.
        ''' </summary>
        Public Sub SetRowHeight(ByVal p_Row As Integer, ByVal p_Height As Integer, ByVal p_ByUser As Boolean)
            If p_Row < 0 OrElse p_Row >= m_Rows Then Return
            m_RowsInfo.SetHeight(p_Row, Math.Max(1, p_Height))
            Changed()
        End Sub

        Public Sub SetColWidth(ByVal p_Col As Integer, ByVal p_Width As Integer)
            SetColWidth(p_Col, p_Width, False)
        End Sub

        Public Sub SetColWidth(ByVal p_Col As Integer, ByVal p_Width As Integer, ByVal p_ByUser As Boolean)
            If p_Col < 0 OrElse p_Col >= m_Cols Then Return
            m_ColsInfo.SetWidth(p_Col, Math.Max(1, p_Width))
            Changed()
        End Sub

        Public Function GetRowTop(ByVal p_Row As Integer) As Integer
            If p_Row >= m_Rows Then Return m_RowsInfo.Extent
            Return m_RowsInfo(p_Row).Top
        End Function

        Public Function GetColLeft(ByVal p_Col As Integer) As Integer
            If p_Col >= m_Cols Then Return m_ColsInfo.Extent
            Return m_ColsInfo(p_Col).Left
        End Function

        ''' <summary>
        ''' The rectangle of a cell in content coordinates. Hidden rows and columns add nothing, so
        ''' a cell made only of them is empty. For example, with rows of 20 and columns of 80, the
        ''' cell at row 2, column 1 spanning 2 columns is (80, 40, 160, 20).
        ''' </summary>
        Public Function GetCellAbsoluteRectangle(ByVal p_Row As Integer, ByVal p_Col As Integer, ByVal p_RowSpan As Integer, ByVal p_ColSpan As Integer) As Rectangle
            Dim lastRow As Integer = Math.Min(p_Row + p_RowSpan, m_Rows)
            Dim lastCol As Integer = Math.Min(p_Col + p_ColSpan, m_Cols)
            Dim top As Integer = GetRowTop(p_Row)
            Dim left As Integer = GetColLeft(p_Col)
            Return New Rectangle(left, top, GetColLeft(lastCol) - left, GetRowTop(lastRow) - top)
        End Function
#End Region

#Region "Auto size"
        ''' <summary>
        ''' Fits a column to the widest text of its cells that span only it, at least p_MinWidth.
        ''' </summary>
        Public Sub AutoSizeColumn(ByVal p_Col As Integer, ByVal p_MinWidth As Integer)
            Dim w As Integer = p_MinWidth
            For r As Integer = 0 To m_Rows - 1
                Dim c As Cell = m_Cells(r, p_Col)
                If Not c Is Nothing AndAlso c.m_Row = r AndAlso c.ColSpan = 1 Then w = Math.Max(w, c.TextWidth)
            Next
            SetColWidth(p_Col, w)
        End Sub

        Public Sub AutoSizeRow(ByVal p_Row As Integer, ByVal p_MinHeight As Integer)
            Dim h As Integer = p_MinHeight
            For c As Integer = 0 To m_Cols - 1
                Dim cell As Cell = m_Cells(p_Row, c)
                If Not cell Is Nothing AndAlso cell.m_Col = c AndAlso cell.RowSpan = 1 Then h = Math.Max(h, cell.TextHeight)
            Next
            SetRowHeight(p_Row, h)
        End Sub

        Public Sub AutoSizeColumns(ByVal p_MinWidth As Integer)
            Dim redraw As Boolean = m_Redraw
            m_Redraw = False
            For c As Integer = 0 To m_Cols - 1
                AutoSizeColumn(c, p_MinWidth)
            Next
            m_Redraw = redraw
            Changed()
        End Sub

        Public Sub AutoSizeRows(ByVal p_MinHeight As Integer)
            Dim redraw As Boolean = m_Redraw
            m_Redraw = False
            For r As Integer = 0 To m_Rows - 1
                AutoSizeRow(r, p_MinHeight)
            Next
            m_Redraw = redraw
            Changed()
        End Sub

        Public Sub AutoSizeAll(ByVal p_MinHeight As Integer, ByVal p_MinWidth As Integer)
            Dim redraw As Boolean = m_Redraw
            m_Redraw = False
            AutoSizeColumns(p_MinWidth)
            AutoSizeRows(p_MinHeight)
            m_Redraw = redraw
            Changed()
        End Sub
#End Region

#Region "Sort"
        ''' <summary>
        ''' Sorts the rows p_StartRow to p_EndRow (columns p_StartCol to p_EndCol move with them) by
        ''' the values in column p_KeyCol. Numbers sort before text and by value, text by its
        ''' culture order, empty slots last; p_Comparer, when given, compares the key cells instead.
        ''' </summary>
        Public Sub SortRangeRows(ByVal p_StartRow As Integer, ByVal p_StartCol As Integer, ByVal p_EndRow As Integer, ByVal p_EndCol As Integer, ByVal p_KeyCol As Integer, ByVal p_Ascending As Boolean, ByVal p_Comparer As IComparer)
            If p_EndRow <= p_StartRow Then Return
            Dim rows As New ArrayList
            For r As Integer = p_StartRow To p_EndRow
                Dim line(p_EndCol - p_StartCol) As Cell
                For c As Integer = p_StartCol To p_EndCol
                    line(c - p_StartCol) = m_Cells(r, c)
                Next
                rows.Add(line)
            Next
            rows.Sort(New RowComparer(p_KeyCol - p_StartCol, p_Ascending, p_Comparer))
            For i As Integer = 0 To rows.Count - 1
                Dim line() As Cell = CType(rows(i), Cell())
                For c As Integer = 0 To line.Length - 1
                    m_Cells(p_StartRow + i, p_StartCol + c) = line(c)
                    If Not line(c) Is Nothing Then
                        line(c).m_Row = p_StartRow + i
                        line(c).m_Col = p_StartCol + c
                    End If
                Next
            Next
            InvalidateCells()
        End Sub

        Private Class RowComparer
            Implements IComparer

            Private m_Key As Integer
            Private m_Ascending As Boolean
            Private m_Comparer As IComparer

            Public Sub New(ByVal p_Key As Integer, ByVal p_Ascending As Boolean, ByVal p_Comparer As IComparer)
                m_Key = p_Key
                m_Ascending = p_Ascending
                m_Comparer = p_Comparer
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim a As Cell = CType(x, Cell())(m_Key)
                Dim b As Cell = CType(y, Cell())(m_Key)
                Dim result As Integer
                If a Is Nothing OrElse b Is Nothing Then
                    ' Empty slots go last in both directions.
                    If a Is Nothing AndAlso b Is Nothing Then Return 0
                    Return If(a Is Nothing, 1, -1)
                ElseIf Not m_Comparer Is Nothing Then
                    result = m_Comparer.Compare(a, b)
                ElseIf a.isNumeric AndAlso b.isNumeric Then
                    result = a.ValueNumeric.CompareTo(b.ValueNumeric)
                ElseIf a.isNumeric <> b.isNumeric Then
                    result = If(a.isNumeric, -1, 1)
                Else
                    result = String.Compare(a.ValueText, b.ValueText, StringComparison.CurrentCulture)
                End If
                Return If(m_Ascending, result, -result)
            End Function
        End Class
#End Region

#Region "Notifications"
        Friend Sub OnSelectionChange()
            RaiseEvent SelectionChange(Me, EventArgs.Empty)
        End Sub

        Friend Sub InvalidateCell(ByVal p_Cell As Cell)
            If m_Redraw Then RaiseEvent InvalidateCellEvent(p_Cell)
        End Sub

        Public Sub InvalidateCells()
            If m_Redraw Then RaiseEvent InvalidateCellsEvent()
        End Sub

        ''' <summary>
        ''' Tells the views the size of the whole content, so they can size their scroll bars.
        ''' Nothing is sent while Redraw is off.
        ''' </summary>
        Public Sub RecalculateScrollBar()
            If m_Redraw Then RaiseEvent RecalculateScrollBarEvent(m_ColsInfo.Extent, m_RowsInfo.Extent)
        End Sub

        Private Sub Changed()
            RecalculateScrollBar()
            InvalidateCells()
        End Sub
#End Region

    End Class

End Namespace
