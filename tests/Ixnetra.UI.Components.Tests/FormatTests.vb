Imports System.Globalization
Imports System.Threading
Imports Ixnetra.UI.Controls
Imports Ixnetra.UI.Controls.Grid
Imports Xunit

Public Class FormatTests

    Public Sub New()
        ' Setting en-US gives "." as the decimal mark and "," as the group separator, which the
        ' expected strings use.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    <Fact()> _
    Public Sub DecimalsRoundAndPadAndThousandsAreGrouped()
        ' Digits beyond the count are rounded away ("3.14159" to "3.14") and missing ones are
        ' padded with zeros, and the sign of "-0.5" is kept.
        Assert.Equal("3.14", Format.FormatDecimalPositions("3.14159", 2))
        Assert.Equal("2.500", Format.FormatDecimalPositions("2.5", 3))
        Assert.Equal("-0.50", Format.FormatDecimalPositions("-0.5", 2))
        Assert.Equal("1,234,567.5", Format.SetThousandSeparator("1234567.5"))
        ' Only the integer digits are grouped, and a leading minus sign is not counted as a digit.
        Assert.Equal("-123", Format.SetThousandSeparator("-123"))
    End Sub

    <Fact()> _
    Public Sub CellsShowNumbersThroughTheirFormat()
        Dim gc As New GridContent()
        gc.Redim(1, 1)
        Dim cell As New Cell(gc, -1234.567)
        cell.VisualProperties = New CellVisualProperties()
        Dim f As Format = cell.VisualProperties.Format
        f.Decimals = 2
        f.ThousandSeparator = True
        ' DisplayText reads the format each time, so later changes to f show without reassigning
        ' it.
        Assert.Equal("-1,234.57", cell.DisplayText)

        f.Negatives.Prefix = "("
        f.Negatives.Suffix = ")"
        ' Once the negative prefix and suffix are set, they take the place of the minus sign.
        Assert.Equal("(1,234.57)", cell.DisplayText)

        cell.Value = 0.1234
        f.Multiplier = 100
        f.Decimals = 1
        f.Suffix = " %"
        ' Multiplier 100 turns 0.1234 into 12.34, which one decimal shows as 12.3.
        Assert.Equal("12.3 %", cell.DisplayText)

        f.Multiplier = 1
        f.ScalingFactor = 1000
        f.Suffix = String.Empty
        cell.Value = 2500000.0
        ' ScalingFactor divides: 2,500,000 / 1000 = 2,500, shown with the single decimal still
        ' set.
        Assert.Equal("2,500.0", cell.DisplayText)
    End Sub

End Class
