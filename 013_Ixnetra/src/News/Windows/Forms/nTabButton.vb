' Provides a tab-like button: a label centered on a bordered panel, with the control sized to fit
' the label. Active switches the panel between a WhiteSmoke fill with no bottom border and a
' Gainsboro fill with one. An active tab also gets a rectangle around the label, dotted in
' ForeColor when the tab or its parent has focus and red otherwise. Clicks and right-button
' releases on the panel or label are raised again as this control's Click and RightClick, with Me
' as sender and right-click coordinates converted to this control's client space.
Imports System.ComponentModel
Namespace News.Windows.Forms
    Partial Public Class nTabButton
        Public Event Click As EventHandler
        Public Event RightClick As System.Windows.Forms.MouseEventHandler

        ''' <summary>
        ''' BackColor reads and writes the inner panel, and Active replaces it whenever its value
        ''' changes.
        ''' </summary>
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                Return panelBordered1.BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                panelBordered1.BackColor = Value
            End Set
        End Property

        Public Property Active() As Boolean
            Get
                Return _active
            End Get

            Set(ByVal Value As Boolean)
                ' Colors are applied only on a real change. The constructor relies on _active
                ' starting True, so that Active = False applies the inactive look.
                Dim repaint As Boolean = _active <> Value
                _active = Value
                If repaint Then
                    If _active Then
                        panelBordered1.BackColor = System.Drawing.Color.WhiteSmoke
                        panelBordered1.BottomBorder = False
                    Else
                        panelBordered1.BackColor = System.Drawing.Color.Gainsboro
                        panelBordered1.BottomBorder = True
                    End If
                    lblTexto.BackColor = panelBordered1.BackColor
                    ' Invalidate repaints the control, which draws or clears the active rectangle
                    ' in OnPaint.
                    Me.Invalidate()
                End If
            End Set

        End Property


        Private _text As String
        <BrowsableAttribute(True)> _
        Public Shadows Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal Value As String)
                _text = Value
                lblTexto.Text = Value
                ' The control's size follows the label, so setting Text resizes the tab.
                ResizeLabel()
            End Set
        End Property

        Private _active As Boolean = True

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            Me.TabStop = False

            AddHandler panelBordered1.Click, AddressOf panelBordered1_Click
            AddHandler lblTexto.Click, AddressOf panelBordered1_Click
            AddHandler panelBordered1.MouseUp, AddressOf panelBordered1_MouseUp
            AddHandler lblTexto.MouseUp, AddressOf panelBordered1_MouseUp


            Active = False
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            ' Any requested size is replaced by one derived from the label.
            ResizeLabel()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            If Active Then
                ' The rectangle sits one pixel outside the label on every side.
                Dim rect As New System.Drawing.Rectangle(lblTexto.Left - 1, lblTexto.Top - 1, lblTexto.Width + 2, lblTexto.Height + 2)
                Dim pen As System.Drawing.Pen
                If Me.Focused OrElse (Me.Parent IsNot Nothing AndAlso Me.Parent.Focused) Then
                    pen = New System.Drawing.Pen(Me.ForeColor)
                    pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                Else
                    pen = New System.Drawing.Pen(System.Drawing.Color.Red)
                End If
                e.Graphics.DrawRectangle(pen, rect)
                pen.Dispose()
            End If
        End Sub

        Private Sub ResizeLabel()
            ' A 60 by 13 label gives a 76 by 17 control, and the label is then placed at (8, 3),
            ' one pixel below vertical center.
            Me.Width = lblTexto.Width + 16
            Me.Height = lblTexto.Height + 4
            panelBordered1.Size = Me.Size
            lblTexto.Location = New Point(Me.Width \ 2 - lblTexto.Width \ 2, Me.Height \ 2 - lblTexto.Height \ 2 + 1)
        End Sub

        Private Sub panelBordered1_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Private Sub panelBordered1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' RightClickEvent is the backing delegate of RightClick, so the coordinate work is
            ' skipped when nothing is subscribed.
            If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso RightClickEvent IsNot Nothing Then
                ' The point is mapped to screen coordinates from whichever child raised the event,
                ' then tested against this control's screen rectangle, so a release outside the
                ' tab raises nothing.
                Dim xy As System.Drawing.Point = DirectCast(sender, System.Windows.Forms.Control).PointToScreen(New System.Drawing.Point(e.X, e.Y))
                If Me.RectangleToScreen(Me.ClientRectangle).Contains(xy) Then
                    ' The point is converted back so subscribers get coordinates relative to the
                    ' tab rather than to the label.
                    Dim clickPoint As System.Drawing.Point = Me.PointToClient(xy)
                    Dim mouseEventArgs As New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, clickPoint.X, clickPoint.Y, e.Delta)
                    RaiseEvent RightClick(Me, mouseEventArgs)
                End If
            End If
        End Sub
    End Class
End Namespace
