Imports System.Drawing.Drawing2D

Namespace UI.Controls.Grid

    ''' <summary>
    ''' When a cell starts editing: never, or as soon as it takes the focus.
    ''' </summary>
    <Flags()> _
    Public Enum EditableMode
        None = 0
        ''' <summary>
        ''' StartEditIfEditable checks only for a value other than None, so Focus is what lets a
        ''' double click, F2 or a typed character start editing.
        ''' </summary>
        Focus = 1
    End Enum

    ''' <summary>
    ''' Carries the one cell an event is about.
    ''' </summary>
    Public Class CellEventArgs
        Inherits EventArgs

        Private m_Cell As Cell

        Public Sub New(ByVal p_Cell As Cell)
            m_Cell = p_Cell
        End Sub

        Public ReadOnly Property Cell() As Cell
            Get
                Return m_Cell
            End Get
        End Property
    End Class

    Public Delegate Sub CellEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)

    Public Class CellArrayEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The array passed in is kept and returned as is.
        ''' </summary>
        Private m_Cells() As Cell

        Public Sub New(ByVal p_Cells() As Cell)
            m_Cells = p_Cells
        End Sub

        Public ReadOnly Property Cells() As Cell()
            Get
                Return m_Cells
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One cell of a GridContent. A cell placed with RowSpan or ColSpan above 1 fills every slot it
    ''' covers, so the grid's indexer answers the covering cell for each of them. The cell paints
    ''' itself (background, border, formatted text, selection, focus) in the views of its grid.
    ''' </summary>
    <Serializable()> _
    Public Class Cell
        ''' <summary>
        ''' The inset, in content units, between each cell edge and its text. TextWidth and
        ''' TextHeight add it twice, and InvokePaint shrinks the text box by it.
        ''' </summary>
        Private Const TEXT_MARGIN As Integer = 2

        Private m_Grid As GridContent
        ''' <summary>
        ''' Row and column stay -1 until the grid assigns a slot. IsPlaced and Invalidate use this
        ''' to tell whether the cell is placed, and Friend access lets the grid set them.
        ''' </summary>
        Friend m_Row As Integer = -1
        Friend m_Col As Integer = -1
        ''' <summary>
        ''' Both spans are always at least 1, because their setters clamp smaller values.
        ''' </summary>
        Friend m_RowSpan As Integer = 1
        Friend m_ColSpan As Integer = 1
        Private m_Value As Object
        Private m_VisualProperties As CellVisualProperties
        Private m_EditableMode As EditableMode = EditableMode.None
        ''' <summary>
        ''' Not serialized, so a deserialized cell starts out not editing and with no drag pending.
        ''' </summary>
        <NonSerialized()> Private m_IsEditing As Boolean = False
        <NonSerialized()> Private m_MouseDownPoint As Point = Point.Empty

        Public Tag As Object
        Public Parent As Cell
        Public ToolTipText As String = String.Empty
        Public GenerationId As Integer
        ''' <summary>
        ''' Set on a placeholder whose data has been asked for and has not arrived yet.
        ''' </summary>
        Public bWaiting As Boolean = False
        ''' <summary>
        ''' When set, InvokePaint draws a sort arrow and narrows the text box by 10; Ascending
        ''' chooses whether the arrow points up or down.
        ''' </summary>
        Public IsHeaderOfSortedColumn As Boolean = False
        Public Ascending As Boolean = True

#Region "Constructors"
        Public Sub New(ByVal p_Grid As GridContent)
            ' A cell made this way starts with no value.
            Me.New(p_Grid, Nothing)
        End Sub

        ''' <summary>
        ''' The cell belongs to p_Grid but takes a place only when it is assigned to a slot of it.
        ''' </summary>
        Public Sub New(ByVal p_Grid As GridContent, ByVal p_Value As Object)
            m_Grid = p_Grid
            m_Value = p_Value
        End Sub
#End Region

#Region "Position"
        ''' <summary>
        ''' The grid the cell is in; Nothing once it has been removed from it.
        ''' </summary>
        Public ReadOnly Property Grid() As GridContent
            Get
                Return m_Grid
            End Get
        End Property

        ''' <summary>
        ''' Friend, so only this assembly attaches or detaches the cell. With Nothing, Select does
        ''' nothing and reads False, Focus returns False, and Invalidate skips the cell.
        ''' </summary>
        Friend Sub SetGrid(ByVal p_Grid As GridContent)
            m_Grid = p_Grid
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return m_Row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return m_Col
            End Get
        End Property

        Public Property RowSpan() As Integer
            Get
                Return m_RowSpan
            End Get
            Set(ByVal Value As Integer)
                ' Zero or negative spans become 1. An unchanged span returns early, so the grid is
                ' not asked to respan.
                If Value < 1 Then Value = 1
                If Value = m_RowSpan Then Return
                Dim oldRowSpan As Integer = m_RowSpan
                m_RowSpan = Value
                ' The new row span is stored before Respan, which receives the previous row span
                ' with the current column span, so the grid sees both the old and the new extent.
                If IsPlaced() Then m_Grid.Respan(Me, oldRowSpan, m_ColSpan)
            End Set
        End Property

        Public Property ColSpan() As Integer
            Get
                Return m_ColSpan
            End Get
            Set(ByVal Value As Integer)
                If Value < 1 Then Value = 1
                If Value = m_ColSpan Then Return
                Dim oldColSpan As Integer = m_ColSpan
                m_ColSpan = Value
                ' As with RowSpan, the new column span is stored first and Respan receives the old
                ' column span with the current row span.
                If IsPlaced() Then m_Grid.Respan(Me, m_RowSpan, oldColSpan)
            End Set
        End Property

        Private Function IsPlaced() As Boolean
            ' A cell is placed only when it is attached to a grid and has been given a row and a
            ' column.
            Return Not m_Grid Is Nothing AndAlso m_Row >= 0 AndAlso m_Col >= 0
        End Function

        ''' <summary>
        ''' The cell's place in content coordinates, before scrolling and zoom.
        ''' </summary>
        Public ReadOnly Property AbsoluteRectangle() As Rectangle
            Get
                ' Needs the cell to be in a grid; the grid computes the rectangle from its slot
                ' and spans.
                Return m_Grid.GetCellAbsoluteRectangle(m_Row, m_Col, m_RowSpan, m_ColSpan)
            End Get
        End Property

        ''' <summary>
        ''' The cell's place in the view, scrolled but not zoomed.
        ''' </summary>
        Public Function DisplayRectangle(ByVal p_View As GridView) As Rectangle
            ' The view works out the rectangle, applying its own scrolling.
            Return p_View.GetCellDisplayRectangle(Me)
        End Function

        ''' <summary>
        ''' True when the whole cell lies inside p_Region (view coordinates, not zoomed).
        ''' </summary>
        Public Function IsInDisplayRegion(ByVal p_Region As Rectangle, ByVal p_View As GridView) As Boolean
            ' A cell that is only partly inside p_Region gives False.
            Return p_Region.Contains(DisplayRectangle(p_View))
        End Function

        Public Shared Function ZoomRectangle(ByVal r As Rectangle, ByVal p_Zoom As Single) As Rectangle
            ' Left and top round down and right and bottom round up, so the zoomed rectangle
            ' covers every pixel the cell touches. For example, (10,10,15,15) at zoom 1.5 gives
            ' left 15 and right 37.5, rounded up to 38, for a width of 23.
            Dim left As Integer = CInt(Math.Floor(r.Left * p_Zoom))
            Dim top As Integer = CInt(Math.Floor(r.Top * p_Zoom))
            Dim right As Integer = CInt(Math.Ceiling(r.Right * p_Zoom))
            Dim bottom As Integer = CInt(Math.Ceiling(r.Bottom * p_Zoom))
            Return Rectangle.FromLTRB(left, top, right, bottom)
        End Function

        Public Shared Function UnzoomRectangle(ByVal r As Rectangle, ByVal p_Zoom As Single) As Rectangle
            ' Rounds the same way in reverse, so the unzoomed rectangle still covers the whole
            ' zoomed area.
            Dim left As Integer = CInt(Math.Floor(r.Left / p_Zoom))
            Dim top As Integer = CInt(Math.Floor(r.Top / p_Zoom))
            Dim right As Integer = CInt(Math.Ceiling(r.Right / p_Zoom))
            Dim bottom As Integer = CInt(Math.Ceiling(r.Bottom / p_Zoom))
            Return Rectangle.FromLTRB(left, top, right, bottom)
        End Function
#End Region

#Region "Value"
        Public Property Value() As Object
            Get
                Return m_Value
            End Get
            Set(ByVal Value As Object)
                m_Value = Value
                ' Any new value repaints the cell, whatever its type.
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The value as text, without formatting; an empty value reads as "".
        ''' </summary>
        Public Property ValueText() As String
            Get
                If m_Value Is Nothing Then Return String.Empty
                Return m_Value.ToString()
            End Get
            Set(ByVal Value As String)
                ' Stores a String, so isNumeric becomes False. Text typed as "12" is then shown as
                ' it is, without number formatting or number colours.
                Me.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' True for numbers (integers, decimals, floating point), not for numeric text.
        ''' </summary>
        Public ReadOnly Property isNumeric() As Boolean
            Get
                ' Other numeric types, such as UInteger or SByte, and numeric strings all count as
                ' not numeric.
                Return TypeOf m_Value Is Double OrElse TypeOf m_Value Is Single OrElse TypeOf m_Value Is Decimal _
                    OrElse TypeOf m_Value Is Integer OrElse TypeOf m_Value Is Long OrElse TypeOf m_Value Is Short _
                    OrElse TypeOf m_Value Is Byte
            End Get
        End Property

        ''' <summary>
        ''' The value as a number; a value that is not a number reads as 0.
        ''' </summary>
        Public Property ValueNumeric() As Double
            Get
                If isNumeric Then Return Convert.ToDouble(m_Value)
                Return 0
            End Get
            Set(ByVal Value As Double)
                ' Stores a Double, so the cell becomes numeric and is formatted as a number.
                Me.Value = Value
            End Set
        End Property

        Public Property VisualProperties() As CellVisualProperties
            Get
                Return m_VisualProperties
            End Get
            Set(ByVal Value As CellVisualProperties)
                m_VisualProperties = Value
                ' Replacing the visual properties repaints the cell, since format, font and
                ' colours may change.
                Invalidate()
            End Set
        End Property

        Private Function CurrentFormat() As Format
            If m_VisualProperties Is Nothing Then Return Nothing
            Return m_VisualProperties.Format
        End Function

        ''' <summary>
        ''' The text the cell shows: a number as its format shows it (NumberFormat.FormatValue),
        ''' anything else as it is.
        ''' </summary>
        Public ReadOnly Property DisplayText() As String
            Get
                Dim f As Format = CurrentFormat()
                ' For example, the Double 1234.5 with a format goes through
                ' NumberFormat.FormatValue, while the String "1234.5" is shown as typed.
                If Not isNumeric OrElse f Is Nothing Then Return ValueText
                Return NumberFormat.FormatValue(ValueNumeric, f)
            End Get
        End Property

        ''' <summary>
        ''' The width the text needs, with its margins, in content units.
        ''' </summary>
        Public ReadOnly Property TextWidth() As Integer
            Get
                ' For example, a measured width of 40.2 rounds up to 41, then adds 4 for the
                ' margins and 2 more, giving 47.
                Return CInt(Math.Ceiling(MeasureText().Width)) + 2 * TEXT_MARGIN + 2
            End Get
        End Property

        Public ReadOnly Property TextHeight() As Integer
            Get
                ' For example, a measured height of 15.3 becomes 16 + 4 = 20.
                Return CInt(Math.Ceiling(MeasureText().Height)) + 2 * TEXT_MARGIN
            End Get
        End Property

        Private Function MeasureText() As SizeF
            ' A 1 by 1 bitmap gives a Graphics to measure with when no control is at hand; both
            ' are disposed afterwards.
            Using bmp As New Bitmap(1, 1)
                Using g As Graphics = Graphics.FromImage(bmp)
                    Dim font As Font = GetFont()
                    Dim text As String = DisplayText
                    ' Empty text is measured as a space, so an empty cell still gets one line's
                    ' height.
                    If text.Length = 0 Then text = " "
                    Return g.MeasureString(text, font)
                End Using
            End Using
        End Function
#End Region

#Region "Selection, focus and editing"
        ''' <summary>
        ''' Selecting adds the cell to its grid's selection; a grid whose AllowSelect is off takes
        ''' no cell this way.
        ''' </summary>
        Public Property [Select]() As Boolean
            Get
                If m_Grid Is Nothing Then Return False
                ' Selection lives only in the grid's m_Selection list; the cell keeps no flag of
                ' its own.
                Return m_Grid.m_Selection.Contains(Me)
            End Get
            Set(ByVal Value As Boolean)
                If m_Grid Is Nothing Then Return
                If Value Then
                    ' Contains guards against adding the cell twice. Deselecting works even when
                    ' AllowSelect is off.
                    If m_Grid.AllowSelect AndAlso Not m_Grid.m_Selection.Contains(Me) Then
                        m_Grid.m_Selection.Add(Me)
                    End If
                ElseIf m_Grid.m_Selection.Contains(Me) Then
                    m_Grid.m_Selection.Remove(Me)
                End If
            End Set
        End Property

        Public ReadOnly Property Focused() As Boolean
            Get
                Dim view As GridView = ActiveView()
                ' Focus is judged against the grid's active view only.
                Return Not view Is Nothing AndAlso view.FocusCell Is Me
            End Get
        End Property

        Public Function Focus() As Boolean
            Dim view As GridView = ActiveView()
            If view Is Nothing Then Return False
            ' The view decides whether the cell takes the focus, and its answer is returned.
            Return view.SetFocusCell(Me)
        End Function

        Private Function ActiveView() As GridView
            If m_Grid Is Nothing Then Return Nothing
            Return m_Grid.ActiveGridView
        End Function

        Public Property EditableMode() As EditableMode
            Get
                Return m_EditableMode
            End Get
            Set(ByVal Value As EditableMode)
                m_EditableMode = Value
            End Set
        End Property

        Public ReadOnly Property IsEditing() As Boolean
            Get
                Return m_IsEditing
            End Get
        End Property

        ''' <summary>
        ''' Shows the view's text editor over the cell, holding the value's text.
        ''' </summary>
        Public Sub StartEdit()
            Dim view As GridView = ActiveView()
            ' Returns without doing anything when an edit is already open, when there is no active
            ' view, or when the cell is not editable.
            If m_IsEditing OrElse view Is Nothing OrElse m_EditableMode = EditableMode.None Then Return
            ' The flag is set before the editor is shown, so a second StartEdit made meanwhile
            ' stops at the guard.
            m_IsEditing = True
            view.ControlsRepository.ShowEditor(Me, ValueText)
        End Sub

        ''' <summary>
        ''' Ends editing; unless p_Cancel, the edited text becomes the value. Always True.
        ''' </summary>
        Public Function EndEdit(ByVal p_Cancel As Boolean) As Boolean
            If Not m_IsEditing Then Return True
            ' The flag is cleared first. With no active view, editing ends without reading the
            ' editor and the value stays as it was.
            m_IsEditing = False
            Dim view As GridView = ActiveView()
            If Not view Is Nothing Then
                Dim text As String = view.ControlsRepository.HideEditor()
                ' The edited text is stored as a String, so a number that was edited becomes text.
                If Not p_Cancel Then Me.Value = text
            End If
            Return True
        End Function
#End Region

#Region "Events"
        Public Sub InvokeEnter(ByVal e As EventArgs)
            ' Entering or leaving only repaints the cell, so its focus rectangle appears or
            ' disappears.
            Invalidate()
        End Sub

        Public Sub InvokeLeave(ByVal e As EventArgs)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Shows the cell's tooltip and, in a grid of hyperlinks, marks the cell as the link under
        ''' the mouse.
        ''' </summary>
        Public Sub InvokeMouseEnter(ByVal e As EventArgs)
            Dim view As GridView = ActiveView()
            If Not view Is Nothing Then view.CellsContainerToolTipText = ToolTipText
            ' InvokeMouseLeave clears the link only while this cell is still the current one, so
            ' it does not undo a link another cell has since taken.
            If m_Grid IsNot Nothing AndAlso m_Grid.HyperLinkCells Then m_Grid.CellHyperLinked = Me
        End Sub

        Public Sub InvokeMouseLeave(ByVal e As EventArgs)
            Dim view As GridView = ActiveView()
            If Not view Is Nothing Then view.CellsContainerToolTipText = String.Empty
            If m_Grid IsNot Nothing AndAlso m_Grid.HyperLinkCells AndAlso m_Grid.m_CellHyperLinked Is Me Then m_Grid.CellHyperLinked = Nothing
        End Sub

        ''' <summary>
        ''' The left button focuses (and so selects) the cell and remembers where a drag starts.
        ''' </summary>
        Public Sub InvokeMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                ' Records where a drag would start; Point.Empty means no drag is pending.
                m_MouseDownPoint = New Point(e.X, e.Y)
                Focus()
                If m_Grid.HyperLinkCells Then m_Grid.m_Drag_StartCell = Me
            End If
        End Sub

        Public Sub InvokeMouseUp(ByVal e As MouseEventArgs)
            ' Clearing on release stops a later move without a press from starting a drag.
            m_MouseDownPoint = Point.Empty
        End Sub

        ''' <summary>
        ''' With the left button held past the system drag distance on a view that allows dragging,
        ''' the pressed cells start a drag and drop; the view's GetDragDropData handlers may replace
        ''' the data.
        ''' </summary>
        Public Sub InvokeMouseMove(ByVal e As MouseEventArgs)
            Dim view As GridView = ActiveView()
            If view Is Nothing OrElse Not view.AllowDrag OrElse e.Button <> MouseButtons.Left Then Return
            If m_MouseDownPoint.IsEmpty Then Return
            Dim drag As Size = SystemInformation.DragSize
            ' A drag starts once either axis reaches the drag size. For example, with a 4 by 4
            ' drag size, a move of 3 across and 5 down starts one.
            If Math.Abs(e.X - m_MouseDownPoint.X) < drag.Width AndAlso Math.Abs(e.Y - m_MouseDownPoint.Y) < drag.Height Then Return
            ' Cleared before DoDragDrop, so each press starts at most one drag.
            m_MouseDownPoint = Point.Empty
            Dim data As Object = Me
            view.OnGetDragDropData(data)
            view.DoDragDrop(data, DragDropEffects.Copy Or DragDropEffects.Move)
        End Sub

        ''' <summary>
        ''' A click on a hyperlinked cell reports the link to the view.
        ''' </summary>
        Public Sub InvokeClick()
            Dim view As GridView = ActiveView()
            ' A click counts as a link click only on the cell that InvokeMouseEnter made the
            ' grid's current hyperlinked cell.
            If Not view Is Nothing AndAlso m_Grid.HyperLinkCells AndAlso m_Grid.m_CellHyperLinked Is Me Then
                view.OnCellLinkClicked()
            End If
        End Sub

        Public Sub InvokeDoubleClick()
            StartEditIfEditable()
        End Sub

        ''' <summary>
        ''' Escape cancels an edit, Enter ends it, F2 starts it.
        ''' </summary>
        Public Sub InvokeKeyDown(ByVal e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Escape
                    ' With no edit open, EndEdit returns at once, so Escape and Enter are
                    ' harmless.
                    EndEdit(True)
                Case Keys.Enter
                    EndEdit(False)
                Case Keys.F2
                    StartEditIfEditable()
            End Select
        End Sub

        Public Sub InvokeKeyUp(ByVal e As KeyEventArgs)
        End Sub

        Public Sub InvokeKeyPress(ByVal e As KeyPressEventArgs)
            ' A printable character opens the editor on the current value text; the key itself is
            ' not passed to the editor here.
            If Not m_IsEditing AndAlso Not Char.IsControl(e.KeyChar) Then StartEditIfEditable()
        End Sub

        Private Sub StartEditIfEditable()
            If m_EditableMode <> EditableMode.None Then StartEdit()
        End Sub

        Private Sub Invalidate()
            ' Cells that are detached or not yet given a row are not repainted.
            If Not m_Grid Is Nothing AndAlso m_Row >= 0 Then m_Grid.InvalidateCell(Me)
        End Sub
#End Region

#Region "Paint"
        Private Function GetFont() As Font
            Dim baseFont As Font = If(m_Grid Is Nothing, Control.DefaultFont, m_Grid.Font)
            Dim f As Format = CurrentFormat()
            If f Is Nothing Then Return baseFont
            ' An unset family or size keeps the base font's. The style, however, is built from
            ' Regular, so a bold grid font is drawn regular when a format is present without Bold.
            Dim family As String = If(f.FontFamilyIsNull OrElse f.FontFamily = String.Empty, baseFont.FontFamily.Name, f.FontFamily)
            Dim size As Single = If(f.FontSizeIsNull OrElse f.FontSize <= 0, baseFont.Size, CSng(f.FontSize))
            Dim style As FontStyle = FontStyle.Regular
            If f.Bold = TriState.True Then style = style Or FontStyle.Bold
            If f.Italic = TriState.True Then style = style Or FontStyle.Italic
            If f.Underlined = TriState.True Then style = style Or FontStyle.Underline
            ' Returns a new Font on each call whenever a format is set.
            Return New Font(family, size, style)
        End Function

        ''' <summary>
        ''' Text and back colours: the format's, then for numbers the Negatives or Zeros ones, then
        ''' the traffic light band the value falls in.
        ''' </summary>
        Private Sub GetColors(ByRef p_ForeColor As Color, ByRef p_BackColor As Color)
            ' Black on white is used when there is no format.
            p_ForeColor = Color.Black
            p_BackColor = Color.White
            Dim f As Format = CurrentFormat()
            If f Is Nothing Then Return
            If Not f.FontColorIsNull AndAlso Not f.FontColor.IsEmpty Then p_ForeColor = f.FontColor
            If Not f.BackColorIsNull AndAlso Not f.BackColor.IsEmpty Then p_BackColor = f.BackColor
            ' Text and other non-numbers take only the format's own colours.
            If Not isNumeric Then Return

            Dim v As Double = ValueNumeric
            Dim nf As NumberFormat = Nothing
            ' For example, -5 takes the Negatives colours, 0 the Zeros colours, and positive
            ' values neither.
            If v < 0 Then
                nf = f.Negatives
            ElseIf v = 0 Then
                nf = f.Zeros
            End If
            If Not nf Is Nothing Then
                ' The Negatives or Zeros colours override the format's colours when they are set.
                If Not nf.FontColorIsNull Then p_ForeColor = nf.FontColor
                If Not nf.BackColorIsNull Then p_BackColor = nf.BackColor
            End If

            Dim t As Traffic = f.Traffic
            ' With neither limit set, no traffic light band applies.
            If t.BelowValueIsNull AndAlso t.AboveValueIsNull Then Return
            ' For example, with BelowValue 10 under IncludeValue and AboveValue 100 under
            ' ExcludeValue, 10 is below, 100 is between and 150 is above. A selection of -1
            ' matches neither option, so the limit itself is excluded.
            Dim below As Boolean = Not t.BelowValueIsNull AndAlso _
                (v < t.BelowValue OrElse (v = t.BelowValue AndAlso t.BelowSelection = TrafficSelectionOptions.IncludeValue))
            Dim above As Boolean = Not t.AboveValueIsNull AndAlso _
                (v > t.AboveValue OrElse (v = t.AboveValue AndAlso t.AboveSelection = TrafficSelectionOptions.IncludeValue))
            ' When a value is both below and above, the below colours win. Text colours must also
            ' be non-empty to apply, while back colours apply once they are set.
            If below Then
                If Not t.BelowTextColorIsNull AndAlso Not t.BelowTextColor.IsEmpty Then p_ForeColor = t.BelowTextColor
                If Not t.BelowBackColorIsNull Then p_BackColor = t.BelowBackColor
            ElseIf above Then
                If Not t.AboveTextColorIsNull AndAlso Not t.AboveTextColor.IsEmpty Then p_ForeColor = t.AboveTextColor
                If Not t.AboveBackColorIsNull Then p_BackColor = t.AboveBackColor
            Else
                If Not t.BetweenTextColorIsNull AndAlso Not t.BetweenTextColor.IsEmpty Then p_ForeColor = t.BetweenTextColor
                If Not t.BetweenBackColorIsNull Then p_BackColor = t.BetweenBackColor
            End If
        End Sub

        Private Function GetAlignment() As ContentAlignment
            Dim f As Format = CurrentFormat()
            If f Is Nothing OrElse f.AlignmentIsNull Then
                ' Without a set alignment, numbers sit middle right and everything else middle
                ' left.
                Return If(isNumeric, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft)
            End If
            Return f.Alignment
        End Function

        ''' <summary>
        ''' Paints the cell in p_View. p_ClipRectangle is the area being repainted in content
        ''' coordinates; a scrolled cell (p_Scrollable) is kept out of the fixed rows and columns,
        ''' which are painted over it afterwards. Drawing is done in view units and scaled by the
        ''' view's zoom.
        ''' </summary>
        Public Sub InvokePaint(ByVal e As PaintEventArgs, ByVal p_ClipRectangle As Rectangle, ByVal p_Scrollable As Boolean, ByVal p_View As GridView)
            Dim r As Rectangle = DisplayRectangle(p_View)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim zoom As Single = p_View.Zoom
            ' The visibility test uses the zoomed rectangle against the paint event's clip.
            If Not ZoomRectangle(r, zoom).IntersectsWith(e.ClipRectangle) Then Return

            Dim g As Graphics = e.Graphics
            ' The saved state restores the zoom transform and clip at the end; everything in
            ' between is drawn in unzoomed view units.
            Dim state As GraphicsState = g.Save()
            g.ScaleTransform(zoom, zoom)
            If p_Scrollable Then
                Dim fixedLeft As Integer = m_Grid.GetColLeft(m_Grid.m_FixedCols)
                Dim fixedTop As Integer = m_Grid.GetRowTop(m_Grid.m_FixedRows)
                ' Clipped to start at the left of column m_FixedCols and the top of row
                ' m_FixedRows, with right and bottom edges far out of reach.
                g.IntersectClip(Rectangle.FromLTRB(fixedLeft, fixedTop, Integer.MaxValue \ 2, Integer.MaxValue \ 2))
            End If

            Dim foreColor, backColor As Color
            GetColors(foreColor, backColor)
            Using b As New SolidBrush(backColor)
                ' Painting order: background, selection tint, border, sort arrow, text, then focus
                ' rectangle, each drawn over the one before.
                g.FillRectangle(b, r)
            End Using
            If Me.Select Then
                ' A highlight at alpha 70 over the background keeps the cell's own colour visible
                ' beneath it.
                Using b As New SolidBrush(Color.FromArgb(70, SystemColors.Highlight))
                    g.FillRectangle(b, r)
                End Using
            End If

            PaintBorder(g, r)

            Dim textRect As New Rectangle(r.X + TEXT_MARGIN, r.Y + TEXT_MARGIN, r.Width - 2 * TEXT_MARGIN, r.Height - 2 * TEXT_MARGIN)
            If IsHeaderOfSortedColumn Then
                PaintSortArrow(g, r, foreColor)
                ' Keeps the text clear of the arrow, which PaintSortArrow draws from r.Right - 10.
                textRect.Width -= 10
            End If
            Dim font As Font = GetFont()
            If m_Grid.HyperLinkCells AndAlso m_Grid.m_CellHyperLinked Is Me Then
                ' The cell under the mouse in a hyperlink grid is drawn underlined.
                font = New Font(font, font.Style Or FontStyle.Underline)
            End If
            Using sf As StringFormat = CreateStringFormat(GetAlignment())
                ' A cell whose data has not arrived yet is drawn in gray.
                Using b As New SolidBrush(If(bWaiting, Color.Gray, foreColor))
                    g.DrawString(DisplayText, font, b, textRect, sf)
                End Using
            End Using

            ' The focus rectangle shows only while the view holds the focus, inset 1 pixel from
            ' the cell's edges.
            If Focused AndAlso p_View.ContainsFocus Then
                ControlPaint.DrawFocusRectangle(g, New Rectangle(r.X + 1, r.Y + 1, r.Width - 3, r.Height - 3))
            End If
            g.Restore(state)
        End Sub

        ''' <summary>
        ''' The format's border when it has one; otherwise a light grid line on the right and bottom
        ''' edges.
        ''' </summary>
        Private Sub PaintBorder(ByVal g As Graphics, ByVal r As Rectangle)
            Dim f As Format = CurrentFormat()
            Dim bd As BorderData = Nothing
            If Not f Is Nothing Then bd = f.Border
            ' A border whose four widths are all 0 counts as no border. The default line on the
            ' right and bottom edges means neighbouring cells share a single line.
            If bd Is Nothing OrElse (bd.Top = 0 AndAlso bd.Bottom = 0 AndAlso bd.Left = 0 AndAlso bd.Right = 0) Then
                Using p As New Pen(Color.FromArgb(212, 208, 200))
                    g.DrawLine(p, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
                    g.DrawLine(p, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
                End Using
                Return
            End If
            ' An unset border colour draws in black.
            Dim c As Color = If(bd.ColorIsNull, Color.Black, bd.Color)
            If bd.Top > 0 Then DrawEdge(g, c, bd.Top, bd.TopStyle, r.Left, r.Top, r.Right - 1, r.Top)
            If bd.Bottom > 0 Then DrawEdge(g, c, bd.Bottom, bd.BottomStyle, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
            If bd.Left > 0 Then DrawEdge(g, c, bd.Left, bd.LeftStyle, r.Left, r.Top, r.Left, r.Bottom - 1)
            If bd.Right > 0 Then DrawEdge(g, c, bd.Right, bd.RightStyle, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
        End Sub

        Private Shared Sub DrawEdge(ByVal g As Graphics, ByVal c As Color, ByVal width As Integer, ByVal style As DashStyle, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            Using p As New Pen(c, width)
                ' Custom is never applied, because no dash pattern is set here, so the pen keeps
                ' its default solid style.
                If style <> DashStyle.Custom Then p.DashStyle = style
                g.DrawLine(p, x1, y1, x2, y2)
            End Using
        End Sub

        Private Sub PaintSortArrow(ByVal g As Graphics, ByVal r As Rectangle, ByVal c As Color)
            ' The arrow is 6 wide and 4 high, from r.Right - 10 to r.Right - 4, centred
            ' vertically; an ascending arrow has its point at the top.
            Dim x As Integer = r.Right - 10
            Dim y As Integer = r.Top + r.Height \ 2
            Dim pts() As Point
            If Ascending Then
                pts = New Point() {New Point(x, y + 2), New Point(x + 6, y + 2), New Point(x + 3, y - 2)}
            Else
                pts = New Point() {New Point(x, y - 2), New Point(x + 6, y - 2), New Point(x + 3, y + 2)}
            End If
            Using b As New SolidBrush(c)
                g.FillPolygon(b, pts)
            End Using
        End Sub

        Private Shared Function CreateStringFormat(ByVal a As ContentAlignment) As StringFormat
            ' No wrapping: a long text stays on one line and is trimmed with an ellipsis.
            Dim sf As New StringFormat(StringFormatFlags.NoWrap)
            sf.Trimming = StringTrimming.EllipsisCharacter
            ' For example, MiddleRight gives Far horizontally and Center vertically.
            Select Case a
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    sf.Alignment = StringAlignment.Near
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    sf.Alignment = StringAlignment.Center
                Case Else
                    sf.Alignment = StringAlignment.Far
            End Select
            Select Case a
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    sf.LineAlignment = StringAlignment.Near
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    sf.LineAlignment = StringAlignment.Far
                Case Else
                    sf.LineAlignment = StringAlignment.Center
            End Select
            Return sf
        End Function
#End Region

    End Class

End Namespace
