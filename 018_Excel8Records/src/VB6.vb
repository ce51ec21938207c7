Option Strict Off
Option Explicit On

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' What Row.vb takes from Microsoft.VisualBasic.Compatibility (VB6.TwipsPerPixelY), which Mono
    ''' does not have.
    ''' </summary>
    Friend Module Support

        ''' <summary>
        ''' Twips per screen pixel at the standard 96 dots per inch: 1440 / 96 = 15.
        ''' </summary>
        Friend Function TwipsPerPixelY() As Single
            TwipsPerPixelY = 1440 / 96
        End Function

    End Module

End Namespace
