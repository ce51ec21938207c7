' Radio button that, after the normal paint, draws its Text a second time at the top-left corner
' in ForeColor.
Namespace News.Windows.Forms
    Public Class nRadio
        Inherits RadioButton

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Refresh(e.Graphics)

        End Sub

        ''' <summary>
        ''' Reuses the name of the inherited Refresh with a Graphics parameter, and only draws text.
        ''' </summary>
        Private Sub Refresh(ByVal g As System.Drawing.Graphics)
            Using theBrush As New System.Drawing.SolidBrush(Me.ForeColor)
                g.DrawString(Me.Text, Me.Font, theBrush, New Point(0, 0))
            End Using
        End Sub


        Public Sub New()
            MyBase.New()

        End Sub
    End Class
End Namespace
