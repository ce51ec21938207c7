' Copies active border colors onto a control from its ancestors. Every ancestor that implements
' IActiveBorderColor overwrites both colors, so the outermost one wins. A control without the
' interface is left untouched.
Imports System.Windows.Forms

Namespace News.Windows.Forms
Public Class ActiveBorder
    Public Shared Sub UpdateColors(ByVal c As Control)
        If Not TypeOf c Is IActiveBorderColor Then Return
        Dim x As IActiveBorderColor = CType(c, IActiveBorderColor)

        While c.Parent IsNot Nothing
            c = c.Parent

            If TypeOf c Is IActiveBorderColor Then
                x.ActiveBorderColor = CType(c, IActiveBorderColor).ActiveBorderColor
                x.ActiveBorderColorLight = CType(c, IActiveBorderColor).ActiveBorderColorLight
            End If
        End While
    End Sub
End Class
End Namespace
