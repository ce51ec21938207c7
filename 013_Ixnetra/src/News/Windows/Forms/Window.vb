Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Collections

Namespace  News.Windows.Forms
Public Class Window


#Region " Friend Functions from user32 "


    '' The following functions exist in the Windows API and have been adapted for .NET
    Private Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr

#End Region


#Region " Gobal Constants "


    ''' <summary>
    ''' WM_SETREDRAW with wParam 0 stops painting and with 1 restores it.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11
    Private Const WM_USER As Integer = &H400
    Private Const EM_GETEVENTMASK As Integer = (WM_USER + 59)
    Private Const EM_SETEVENTMASK As Integer = (WM_USER + 69)


#End Region


#Region " Local Variables "


    ''' <summary>
    ''' Keyed by window handle, this table keeps a control's event mask from DisableRedraw until
    ''' EnableRedraw.
    ''' </summary>
    Private Shared eventMasks As Hashtable = New Hashtable()


#End Region


#Region " DisableRedraw() "


    '' Disables Redraw for the Control - c
    Public Shared Sub DisableRedraw(ByVal c As Control)
        ' Reading Handle creates the window if it does not exist yet.
        If Not c.IsDisposed Then

            '' Disable Redraw
            SendMessage(c.Handle, WM_SETREDRAW, 0, IntPtr.Zero)

            '' Disable drawing events.
            eventMasks(c.Handle) = SendMessage(c.Handle, EM_GETEVENTMASK, 0, IntPtr.Zero)
        End If
    End Sub


#End Region


#Region " EnableRedraw() "


    '' Enables Redraw for the control - c
    Public Shared Sub EnableRedraw(ByVal c As Control)
        ' If the handle was recreated since DisableRedraw, no mask is found and only redraw is
        ' restored.
        If Not c.IsDisposed Then

            '' Re-Enable Events.
            If (eventMasks.Contains(c.Handle)) Then
                ' The entry is removed once it is restored, so the table does not keep growing.
                SendMessage(c.Handle, EM_SETEVENTMASK, 0, CType(eventMasks(c.Handle), IntPtr))
                eventMasks.Remove(c.Handle)
            End If

            '' Re-enable Redraw.
            SendMessage(c.Handle, WM_SETREDRAW, 1, IntPtr.Zero)

            '' Force Redraw.
            If c.Visible Then c.Refresh()
        End If
    End Sub


#End Region


End Class
End Namespace
