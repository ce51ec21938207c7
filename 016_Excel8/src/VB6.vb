Option Strict Off
Option Explicit On

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' What Excel8 takes from Microsoft.VisualBasic.Compatibility (VB6.Format), which Mono does not
    ''' have.
    ''' </summary>
    Friend Module Support

        ''' <summary>
        ''' Formats as VB6 did: a string holding a number is formatted as that number, e.g. "65" with
        ''' "0.000000" gives "65.000000".
        ''' </summary>
        Friend Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If TypeOf Expression Is String AndAlso IsNumeric(Expression) Then Expression = CDbl(Expression)
            Format = Strings.Format(Expression, Style)
        End Function

    End Module

End Namespace
