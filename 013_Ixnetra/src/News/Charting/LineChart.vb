' Sets a line chart's axis ranges from its data source before drawing. The Y range runs from the
' lowest series minimum to the highest series maximum, and a configured maximum replaces the top
' when one is set. The X range leaves one empty slot past each end of the point count.
Namespace News.Charting

	''' <summary>
	''' Summary description for Charting.
	''' </summary>
	Public Class LineChart
		Inherits CartesianChart

		Public Sub New(ByVal width As Integer, ByVal height As Integer)
			MyBase.New(width, height)
		End Sub

		Protected Overrides Sub init()
			Dim minYValue As Single = Single.MaxValue
			Dim maxYValue As Single = Single.MinValue

			Dim numberDataPoints As Integer = 0

			For Each serie As Series In Me.DataSource.SeriesCollection
				minYValue = If(minYValue < serie.MininumValue, minYValue, serie.MininumValue)
				maxYValue = If(maxYValue < serie.MaximumValue, serie.MaximumValue, maxYValue)
				numberDataPoints = serie.DataPoints.Count

			Next

			If Not Format.MaxValueIsNull Then
				maxYValue = Format.MaxValue
			End If

			Me.YMin = minYValue
			Me.YMax = maxYValue

			Me.XMin = 0
			Me.XMax = numberDataPoints + 1
			' VB array bounds are inclusive, so this holds count plus two slots, one for each X
			' position from 0 to XMax.
			XDataList = New String(numberDataPoints + 1) {}
		End Sub

		''' <summary>
		''' Returns the Format.BarColors entry for the key, or the given color when there is none.
		''' </summary>
		Private Function AddColor(ByVal key As String, ByVal c As Color) As Color
			If Format.BarColors.Contains(key) Then
				Return CType(Format.BarColors(key), Color)
			Else
				Return c
			End If
		End Function
	End Class
End Namespace
