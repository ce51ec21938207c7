' A LinkLabel that can own a ToolTip, which is disposed with the control. Mouse movement is passed
' straight to the base behavior.
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class eLinkLabel
    Inherits System.Windows.Forms.LinkLabel

    Private m_tooltip As ToolTip = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The tooltip is released only on explicit disposal, and before the base tears down the label.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If Not (m_tooltip Is Nothing) Then
                m_tooltip.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

    End Sub

End Class
End Namespace
