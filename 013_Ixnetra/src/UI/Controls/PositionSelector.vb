' Lets the user choose one of four layout positions with four radio buttons, or none, and reports
' each choice through PositionChanged. The current choice lives in _position. SetPosition updates
' the buttons, then the field and the event. The mouse-up handlers update only the field and the
' event, leaving the buttons as the click left them. Clicking the button that matches the current
' position clears the selection, so a second click toggles back to None.
Namespace UI.Controls
Public Class PositionSelector

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Delegate Sub PositionChangedHandler(ByVal sender As Object, ByVal p As Ixnetra.UI.Controls.LayoutPosition)

    Public Event PositionChanged As PositionChangedHandler

    Public Sub EnableAll()
        ' DisablePositions first enables all four buttons, so this leaves every button enabled
        ' unless the array's single default element matches one of its Cases.
        Me.DisablePositions(New LayoutPosition(0) {})
    End Sub


    ''' <summary>
    ''' Any value outside the four Cases, such as None, disables nothing.
    ''' </summary>
    Public Sub DisablePositions(ByVal ParamArray p() As LayoutPosition)
        rdoTop.Enabled = True
        rdoBottom.Enabled = True
        rdoLeft.Enabled = True
        rdoRight.Enabled = True
        Dim n As Integer
        For n = 0 To p.Length - 1
            Select Case p(n)
                Case LayoutPosition.Top
                    Me.rdoTop.Enabled = False
                Case LayoutPosition.Bottom
                    Me.rdoBottom.Enabled = False
                Case LayoutPosition.Left
                    Me.rdoLeft.Enabled = False
                Case LayoutPosition.Right
                    Me.rdoRight.Enabled = False
            End Select
        Next
    End Sub

    Private _position As LayoutPosition = LayoutPosition.None
    ''' <summary>
    ''' Assigning here changes only the stored value. Unlike SetPosition, it checks no button and
    ''' raises no PositionChanged.
    ''' </summary>
    Public Shadows Property LayoutPosition() As LayoutPosition
        Get
            Return _position
        End Get
        Set(ByVal Value As LayoutPosition)
            _position = Value
        End Set
    End Property

    Private Sub internalSetPosition(ByVal p As LayoutPosition)
        _position = p
        RaiseEvent PositionChanged(Me, p)
    End Sub
    Public Sub SetPosition(ByVal p As LayoutPosition)
        Select Case p
            Case LayoutPosition.None
                ' For None, whichever button is checked, if any, is unchecked so no position stays
                ' selected.
                Dim r As RadioButton = GetSelected()
                If Not (r Is Nothing) Then
                    r.Checked = False
                End If
            Case LayoutPosition.Top
                Me.rdoTop.Checked = True
            Case LayoutPosition.Bottom
                Me.rdoBottom.Checked = True
            Case LayoutPosition.Left
                Me.rdoLeft.Checked = True
            Case LayoutPosition.Right
                Me.rdoRight.Checked = True
        End Select
        ' The event is raised even when p equals the current position.
        Me.internalSetPosition(p)
    End Sub

    Private Function GetSelected() As RadioButton
        If Me.rdoTop.Checked Then Return Me.rdoTop
        If Me.rdoBottom.Checked Then Return Me.rdoBottom
        If Me.rdoLeft.Checked Then Return Me.rdoLeft
        If Me.rdoRight.Checked Then Return Me.rdoRight
        Return Nothing
    End Function

    Private Sub rdoTop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdoTop.MouseUp
        ' The comparison runs before any update. With Top selected, a second click on rdoTop finds
        ' _position = Top and calls SetPosition(None), which unchecks rdoTop and raises
        ' PositionChanged with None.
        If _position <> LayoutPosition.Top Then
            Me.internalSetPosition(LayoutPosition.Top)
        Else
            Me.SetPosition(LayoutPosition.None)
        End If
    End Sub

    Private Sub rdoRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdoRight.MouseUp
        If _position <> LayoutPosition.Right Then
            Me.internalSetPosition(LayoutPosition.Right)
        Else
            Me.SetPosition(LayoutPosition.None)
        End If
    End Sub

    Private Sub rdoBottom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdoBottom.MouseUp
        If _position <> LayoutPosition.Bottom Then
            Me.internalSetPosition(LayoutPosition.Bottom)
        Else
            Me.SetPosition(LayoutPosition.None)
        End If
    End Sub

    Private Sub rdoLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rdoLeft.MouseUp
        If _position <> LayoutPosition.Left Then
            Me.internalSetPosition(LayoutPosition.Left)
        Else
            Me.SetPosition(LayoutPosition.None)
        End If
    End Sub
End Class
End Namespace
