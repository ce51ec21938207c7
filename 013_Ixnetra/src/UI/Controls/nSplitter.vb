' Keeps a thin strip glued to one side of ControlToResize and lets the user drag it.
' PositionThyself recomputes the strip's bounds from the target's bounds, Position and ActionArea
' on Load and whenever the target raises Resize or Move. A mouse press starts a drag. Each mouse
' move shifts the strip along one axis by the pointer's offset from the press point. Mouse-up or
' leaving the strip ends the drag, and only the strip itself moves. While dragging, the strip
' paints black; otherwise it takes the target's parent colour.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Namespace UI.Controls
Public Class nSplitter

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Thickness of the strip in pixels, measured along its drag axis.
    ''' </summary>
    Private _actionArea As Integer = 3
    Private _controlToResize As Control

    Public Shadows Property ActionArea() As Integer
        Get
            Return _actionArea
        End Get
        Set(ByVal Value As Integer)
            _actionArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Detaching from the old target first stops it from repositioning this splitter after it is
    ''' replaced. Assigning Nothing only detaches.
    ''' </summary>
    Public Property ControlToResize() As Control
        Get
            Return _controlToResize
        End Get
        Set(ByVal Value As Control)
            If _controlToResize IsNot Nothing Then
                RemoveHandler _controlToResize.Resize, AddressOf Me._controlToResize_Resize
                RemoveHandler _controlToResize.Move, AddressOf Me._controlToResize_Move
            End If
            _controlToResize = Value
            If _controlToResize IsNot Nothing Then
                AddHandler _controlToResize.Resize, AddressOf Me._controlToResize_Resize
                AddHandler _controlToResize.Move, AddressOf Me._controlToResize_Move
            End If
        End Set
    End Property

    ''' <summary>
    ''' Requires a non-null target, and both callers reach it only when one is set. Bottom example:
    ''' target Top 10, Height 50 and ActionArea 3 give a strip at Top 61, 3 high, leaving a
    ''' one-pixel gap. Top and Left strips instead end flush against the target's edge.
    ''' </summary>
    Private Sub PositionThyself()
        Select Case _position
            Case SplitterPosition.Top
                Me.Top = _controlToResize.Top - _actionArea
                Me.Left = _controlToResize.Left
                Me.Width = _controlToResize.Width
                Me.Height = _actionArea
            Case SplitterPosition.Bottom
                Me.Top = _controlToResize.Top + _controlToResize.Height + 1
                Me.Left = _controlToResize.Left
                Me.Width = _controlToResize.Width
                Me.Height = _actionArea
            Case SplitterPosition.Left
                Me.Top = _controlToResize.Top
                Me.Left = _controlToResize.Left - _actionArea
                Me.Width = _actionArea
                Me.Height = _controlToResize.Height
            Case SplitterPosition.Right
                Me.Top = _controlToResize.Top
                Me.Left = _controlToResize.Left + _controlToResize.Width + 1
                Me.Width = _actionArea
                Me.Height = _controlToResize.Height
        End Select
    End Sub

    Private _position As SplitterPosition = SplitterPosition.Right
    ''' <summary>
    ''' Changing Position does not move the strip; the new side applies at the next PositionThyself
    ''' call.
    ''' </summary>
    Public Shadows Property Position() As SplitterPosition
        Get
            Return _position
        End Get
        Set(ByVal Value As SplitterPosition)
            _position = Value
        End Set
    End Property

    Private Sub nSplitter_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If _controlToResize Is Nothing Then Return
        PositionThyself()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        Select Case _position
            Case SplitterPosition.Bottom
                ' Top and bottom strips drag vertically and get the horizontal-split cursor; left
                ' and right strips get the vertical-split cursor.
                Cursor = Cursors.HSplit
            Case SplitterPosition.Top
                Cursor = Cursors.HSplit
            Case SplitterPosition.Right
                Cursor = Cursors.VSplit
            Case SplitterPosition.Left
                Cursor = Cursors.VSplit
        End Select
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Cursor = Cursors.Arrow
        ' Leaving the strip ends any drag.
        _isMoving = False
        MyBase.OnMouseLeave(e)
    End Sub


    Private _isMoving As Boolean = False
    Private _splitterOffSet As Integer = 0
    Private _splitterOriginalPosition As Integer = 0

    ''' <summary>
    ''' Records the press point in the strip's own client coordinates: Y for top and bottom strips,
    ''' X for left and right ones.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Select Case _position
            Case SplitterPosition.Top
                _splitterOriginalPosition = e.Y
            Case SplitterPosition.Bottom
                _splitterOriginalPosition = e.Y
            Case SplitterPosition.Left
                _splitterOriginalPosition = e.X
            Case SplitterPosition.Right
                _splitterOriginalPosition = e.X
        End Select
        _isMoving = True
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _isMoving = False
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If _isMoving Then
            Select Case _position
                Case SplitterPosition.Top
                    ' e.Y is measured from the strip, which moves with each step, so the offset is
                    ' the movement since the last event. Pressing at Y = 1 and moving to Y = 5
                    ' moves Top by 4, after which the pointer is back at Y = 1 relative to the
                    ' strip.
                    _splitterOffSet = e.Y - _splitterOriginalPosition
                    Me.Top += _splitterOffSet
                Case SplitterPosition.Bottom
                    _splitterOffSet = e.Y - _splitterOriginalPosition
                    Me.Top += _splitterOffSet
                Case SplitterPosition.Left
                    _splitterOffSet = e.X - _splitterOriginalPosition
                    Me.Left += _splitterOffSet
                Case SplitterPosition.Right
                    _splitterOffSet = e.X - _splitterOriginalPosition
                    Me.Left += _splitterOffSet
            End Select
            Invalidate()
        End If
        MyBase.OnMouseMove(e)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If _controlToResize IsNot Nothing Then
            ' Reads the target's Parent, so the target must be inside a container by the time the
            ' strip paints.
            Me.BackColor = Me._controlToResize.Parent.BackColor
        End If
        If _isMoving Then
            ' Black overrides the parent colour while dragging, and OnMouseMove invalidates on
            ' each step so the colour shows.
            Me.BackColor = Color.Black
        End If
        MyBase.OnPaint(e)
    End Sub

    Private Sub _controlToResize_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.PositionThyself()
    End Sub

    Private Sub _controlToResize_Move(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.PositionThyself()
    End Sub

End Class
End Namespace
