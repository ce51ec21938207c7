Namespace UI.Controls
Partial Public Class NumberFormat

    ''' <summary>
    ''' A number as format f shows it: multiplied by Multiplier, divided by ScalingFactor, rounded
    ''' and padded to Decimals, grouped by thousands; a negative number takes the Negatives prefix
    ''' and suffix in place of its sign, a zero the Zeros ones; the format's own Prefix and Suffix
    ''' then wrap the result. For example, -1234.567 with 2 decimals and the thousand separator
    ''' gives "-1,234.57" under a culture whose decimal separator is ".".
    ''' </summary>
    Public Shared Function FormatValue(ByVal value As Double, ByVal f As Format) As String
        Dim v As Decimal = Convert.ToDecimal(value)
        If Not f.MultiplierIsNull Then v = v * f.Multiplier
        If Not f.ScalingFactorIsNull AndAlso f.ScalingFactor <> 0 Then v = v / f.ScalingFactor

        Dim text As String = v.ToString()
        If Not f.DecimalsIsNull Then text = Format.FormatDecimalPositions(text, f.Decimals)
        If f.ThousandSeparator Then text = Format.SetThousandSeparator(text)

        If v < 0 Then
            text = f.Negatives.Prefix & Format.RemoveSign(text) & f.Negatives.Suffix
        ElseIf v = 0 Then
            text = f.Zeros.Prefix & text & f.Zeros.Suffix
        End If
        Return f.Prefix & text & f.Suffix
    End Function

End Class
End Namespace
