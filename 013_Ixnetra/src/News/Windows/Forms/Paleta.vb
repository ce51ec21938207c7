' Shared colors for the controls. The two properties pick a lighter or a plainer shade depending
' on whether CurrentMachine.ScreenColors exceeds 256, and the fields hold fixed gray tones.
Imports System.Drawing
Imports System.Windows.Forms

Namespace  News.Windows.Forms
Public Class Paleta

    Public Shared Readonly Property BotonPanel() As Color
        Get
            ' The check runs on every read, so the result follows the current
            ' CurrentMachine.ScreenColors; at exactly 256 the second branch is taken.
            If CurrentMachine.ScreenColors > 256 Then
                Return Color.FromArgb(231, 227, 231)
            Else
                Return Color.FromArgb(220, 220, 220)
            End If
        End Get
    End Property

    Public Shared Readonly Property BotonPanelSeleccionado() As Color
        Get
            If CurrentMachine.ScreenColors > 256 Then
                Return Color.FromArgb(222, 222, 222)
            Else
                Return Color.White
            End If
        End Get
    End Property

    Public Shared GrisLinea As Color = Color.FromArgb(&H77, &H77, &H77)
    Public Shared BlancoFondo As Color = Color.FromArgb(&HF6, &HF6, &HF6)
    Public Shared CaraBoton As Color = Color.FromArgb(&HF6, &HF6, &HF6)

    Public Shared GrisPocosColores As Color = Color.FromArgb(&HD4, &HD0, &HC8)

End Class
End Namespace
