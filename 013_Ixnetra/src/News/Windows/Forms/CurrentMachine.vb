' Reports how many colors the display can show, using GDI. It creates a device context for the
' display and multiplies bits per pixel by color planes. It returns 2 raised to that product.
' ScreenColors caches the result in a shared field, using -1 to mean not yet computed, so later
' calls skip GDI.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Namespace News.Windows.Forms
Public Class CurrentMachine

    Public Sub New()

    End Sub


    <DllImport("Gdi32", CharSet:=CharSet.Auto, ExactSpelling:=True)> _
    Private Shared Overloads Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
    End Function
    <DllImport("Gdi32", CharSet:=CharSet.Auto)> _
    Private Shared Overloads Function CreateDC(ByVal lpszDriver As String, ByVal lpszDeviceName As String, ByVal lpszOutput As String, ByVal devMode As IntPtr) As IntPtr
    End Function
    <DllImport("Gdi32", CharSet:=CharSet.Auto, ExactSpelling:=True)> _
    Private Shared Overloads Function DeleteDC(ByVal hDC As IntPtr) As Boolean
    End Function

    'Definition GetDeviceCaps consts 
    Private Const BITSPIXEL As Integer = 12 'Number of bits peer pixel 
    Private Const PLANES As Integer = 14 'Planes 

    ''' <summary>
    ''' Example: 32 bits per pixel on 1 plane gives 2^32 = 4294967296 colors; 8 bits on 1 plane
    ''' gives 256.
    ''' </summary>
    Private Shared ReadOnly Property internalScreenColors() As Long
        Get
            Dim hdc As IntPtr = CreateDC("DISPLAY", Nothing, Nothing, IntPtr.Zero)
            Dim bits As Integer = GetDeviceCaps(hdc, BITSPIXEL)
            bits = bits * GetDeviceCaps(hdc, PLANES)
            ' The device context is freed here, so it is not leaked once the capabilities have
            ' been read.
            DeleteDC(hdc)
            Return CLng(System.Math.Pow(2, bits))
        End Get
    End Property

    Private Shared ReadOnly Property CurrentScreenColors() As Long
        Get
            Return internalScreenColors
        End Get
    End Property

    ''' <summary>
    ''' -1 marks the cache as empty, since a real count is always at least 1.
    ''' </summary>
    Private Shared _ScreenColors As Long = -1
    Public Shared ReadOnly Property ScreenColors() As Long
        Get
            If _ScreenColors = -1 Then
                Try
                    _ScreenColors = CurrentScreenColors
                Catch
                    ' If the GDI path throws, 2^32 is assumed and cached, so the failure is not
                    ' retried.
                    _ScreenColors = CLng(System.Math.Pow(2, 32))
                End Try
            End If
            Return _ScreenColors
        End Get
    End Property

End Class
End Namespace
