' Draws a chart legend: a grey background, a title with a two-line divider, then one color swatch
' and label per entry. With exactly one series the entries are its data points, and otherwise each
' series is one entry. A color in Format.BarColors overrides the item's own color. When the next
' label would not fit, the font size drops by one and the pass continues, down to a floor of 6.
' The ReferenceFormat size is restored at the end. In design mode the control paints only a border
' built from default border data.
Imports System.Drawing.Drawing2D
Imports Ixnetra.News.Charting

Namespace News.UI.Components.Ixnetra.News.Charting

	''' <summary>
	''' Summary description for Legend.
	''' </summary>
	Partial Public Class Legend
		''' <summary>
		''' Floor for sizeSuggested: a smaller starting size draws nothing, and shrinking stops
		''' before going below it.
		''' </summary>
		Private Const LEGEND_MIN_FONT_SIZE As Integer = 6
		''' <summary>
		''' Extra gap required under a label's measured bottom for the label to count as fitting.
		''' </summary>
		Private Const LEGEND_LABEL_SPACING As Integer = 8
		''' <summary>
		''' ReferenceFormat font size taken at the start of a pass and written back at its end.
		''' </summary>
		Private originalSize As Integer

		''' <summary>
		''' Shared format for every label; its FontSize is lowered while the legend shrinks.
		''' </summary>
		Private ReferenceFormat As Global.Ixnetra.UI.Controls.Format
		Private m_datasource As IChartDataSource
		Public Format As Global.Ixnetra.UI.Controls.Format

		Public Property DataSource() As IChartDataSource
			Get
				Return m_datasource
			End Get
			Set(ByVal value As IChartDataSource)
				m_datasource = value
			End Set
		End Property

		Public Sub New()
			' This call is required by the Windows.Forms Form Designer.
			InitializeComponent()
		End Sub

#Region "Dot Net Implementation"

		Private Sub Legend_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
			If Me.DesignMode Then
				Dim border As Global.Ixnetra.UI.Controls.BorderData = New Global.Ixnetra.UI.Controls.BorderData()

				PaintLegendBorder(e.Graphics, border)
			End If
		End Sub

		Private Sub drawLegend(ByVal g As Graphics, ByVal bound As Rectangle)
			' _modifiedSize is cleared at the end of every completed pass, so each new pass
			' restarts from the format's own size.
			If Not _modifiedSize Then
				originalSize = ReferenceFormat.FontSize
				sizeSuggested = originalSize
			End If
			' Returns before any painting, so not even the background is drawn when the format
			' starts below the minimum.
			If sizeSuggested < LEGEND_MIN_FONT_SIZE Then
				Return
			End If
			Dim seriesCount As Integer = m_datasource.SeriesCollection.Count

			Using backBrush As New SolidBrush(Color.FromArgb(246, 246, 246))
				g.FillRectangle(backBrush, bound)
			End Using

			' Title band 22 px tall starting 2 px below the top edge.
			Dim boundRef As New Rectangle(bound.X, bound.Y + 2, bound.Width, 22)
			Dim barColor As System.Drawing.Color
			Dim formatTipo As New StringFormat()
			formatTipo.Alignment = StringAlignment.Far
			formatTipo.LineAlignment = StringAlignment.Center
			' A data source with an empty name gets the fixed "Referencias" title.
			Dim labelTipo As String = If(Not String.Equals(m_datasource.Name, String.Empty), m_datasource.Name, "Referencias")
			Using tipoFont As New Font("Tahoma", 9), tipoBrush As New SolidBrush(Color.Black)
				g.DrawString(labelTipo, tipoFont, tipoBrush, boundRef, formatTipo)
			End Using
			' A grey line under the title band with a white line one pixel below it forms an
			' etched divider.
			Using greyPen As New Pen(Color.FromArgb(197, 197, 197)), whitePen As New Pen(Color.White)
				g.DrawLine(greyPen, bound.X + 2, boundRef.Y + boundRef.Height, bound.X + bound.Width - 2, boundRef.Y + boundRef.Height)
				g.DrawLine(whitePen, bound.X + 2, boundRef.Y + boundRef.Height + 1, bound.X + bound.Width - 2, boundRef.Y + boundRef.Height + 1)
			End Using
			' The first entry starts 5 px from the left and 11 px below the divider.
			Dim position As New Point(bound.X + 5, boundRef.Y + boundRef.Height + 11)
			If seriesCount = 1 Then
				For Each current As Series In m_datasource.SeriesCollection
					For Each data As DataPoint In current.DataPoints
						If Not Format.BarColors.Contains(data.Name) Then
							barColor = data.Color
						Else
							barColor = CType(Format.BarColors(data.Name), Color)
						End If
						'Generar la posible altura de la label
						Dim possibleHeight As Integer = position.Y + CreateLabel(data.Name, ReferenceFormat, sizeSuggested).getHeight(g)
						' Example: bound Y 0, height 200, position.Y 180 and label height 14 give
						' 180 + 14 + 8 = 202, which is not below 200, so the font shrinks.
						If possibleHeight + LEGEND_LABEL_SPACING < bound.Y + bound.Height Then
							ActualDrawing(position, barColor, data.Name, g, bound)
						Else
							' At size 6 the next step would be 5, so the loop ends and the
							' remaining entries are not drawn.
							If sizeSuggested - 1 < LEGEND_MIN_FONT_SIZE Then
								Exit For
							End If

							'Configurar el nuevo tamaño de fuente
							sizeSuggested -= 1
							' The entry that did not fit is not drawn, and the next entry is
							' measured at the smaller size.
							_modifiedSize = True
							ReferenceFormat.FontSize = sizeSuggested
						End If
					Next
				Next
			Else
				' With several series, each series is one entry, colored by its name.
				For Each current As Series In m_datasource.SeriesCollection
					If Not Format.BarColors.Contains(current.Name) Then
						barColor = current.Color
					Else
						barColor = CType(Format.BarColors(current.Name), Color)
					End If
					'Generar la posible altura de la label
					Dim possibleHeight As Integer = position.Y + CreateLabel(current.Name, ReferenceFormat, sizeSuggested).getHeight(g)
					If possibleHeight + LEGEND_LABEL_SPACING < bound.Y + bound.Height Then
						ActualDrawing(position, barColor, current.Name, g, bound)
					Else
						If sizeSuggested - 1 < LEGEND_MIN_FONT_SIZE Then
							Exit For
						End If

						'Configurar el nuevo tamaño de fuente
						sizeSuggested -= 1
						_modifiedSize = True
						ReferenceFormat.FontSize = sizeSuggested
					End If
				Next
			End If
			' Restablecer el tamaño original para escribir las labels de las series
			ReferenceFormat.FontSize = originalSize
			_modifiedSize = False
		End Sub

		''' <summary>
		''' position is ByRef so that the caller's next entry is placed below this one.
		''' </summary>
		Private Sub ActualDrawing(ByRef position As Point, ByVal fillColor As System.Drawing.Color, ByVal text As String, ByVal g As Graphics, ByVal bound As Rectangle)
			Dim legendLabel As Global.Ixnetra.News.Charting.Label
			' Swatch size in pixels; the label starts 13 px past its right edge, at X + 35.
			Dim colorSize As New Size(22, 10)
			Dim spaceToRect As Integer = 13
			Dim spaceToNextLabel As Integer = 8

			Using outlinePen As New Pen(Color.Black)
				g.DrawRectangle(outlinePen, position.X, position.Y, colorSize.Width, colorSize.Height)
			End Using
			Using fillBrush As New SolidBrush(fillColor)
				' The fill is inset by one pixel so the black outline stays visible.
				g.FillRectangle(fillBrush, position.X + 1, position.Y + 1, colorSize.Width - 1, colorSize.Height - 1)
			End Using

			legendLabel = CreateLabel(text, ReferenceFormat, sizeSuggested)
			legendLabel.Position = New PointF(CSng(position.X + spaceToRect + colorSize.Width), CSng(position.Y))
			Dim labelHeight As Integer
			' The right edge of the legend is passed as the label's limit.
			legendLabel.draw(g, bound.X + bound.Width, labelHeight)
			' position moves down by the labelHeight value after draw plus an 8 px gap.
			position.Y = position.Y + labelHeight
			position.Y = position.Y + spaceToNextLabel
		End Sub

		''' <summary>
		''' Measuring and drawing both use this builder, so a label's measured height matches the
		''' height used to draw it.
		''' </summary>
		Private Function CreateLabel(ByVal text As String, ByVal referenceFormat As Global.Ixnetra.UI.Controls.Format, ByVal fontSize As Integer) As Global.Ixnetra.News.Charting.Label
			' Se pide una referencia de formato para cada label
			Dim result As Global.Ixnetra.News.Charting.Label = New Global.Ixnetra.News.Charting.Label(text, referenceFormat, True)
			result.CancelAdditionalFormatting = True
			result.VerticalAlign = Global.Ixnetra.News.Charting.VerticalAlign.Bottom
			result.HorizontalAlign = Global.Ixnetra.News.Charting.HorizontalAlign.Left
			' The font keeps the label's font family and uses the requested size.
			result.Font = New Font(result.Font.FontFamily, fontSize)
			Return result
		End Function

		Private Sub PaintLegendBorder(ByVal g As Graphics, ByVal borderFormat As Global.Ixnetra.UI.Controls.BorderData)
			Dim borderPen As Pen
			Dim borderColor As Color
			' Width and height are reduced by one so the right and bottom edges fall inside the
			' client area.
			Dim borderRect As New Rectangle(0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)

			If borderFormat.ColorIsNull Then
				borderColor = Color.Black
			Else
				borderColor = borderFormat.Color
			End If

			' One rectangle is drawn when all four sides share the same width and style, or when
			' no side is set.
			If (borderFormat.Bottom = borderFormat.Left AndAlso
				borderFormat.Bottom = borderFormat.Top AndAlso
				borderFormat.Bottom = borderFormat.Right AndAlso
				borderFormat.BottomStyle = borderFormat.TopStyle AndAlso
				borderFormat.BottomStyle = borderFormat.LeftStyle AndAlso
				borderFormat.BottomStyle = borderFormat.RightStyle) OrElse
				(borderFormat.BottomIsNull AndAlso borderFormat.TopIsNull AndAlso borderFormat.RightIsNull AndAlso borderFormat.LeftIsNull) Then
				' Generamos un pen con un alto al menos de 1(uno) ( ej. altura = 0 hace que el rectangulo se vea atravesado).

				borderPen = New Pen(borderColor, Math.Max(1, borderFormat.Bottom))

				' BorderStyle = 5 significa Nono
				If borderFormat.BottomStyle <> DashStyle.Custom Then
					borderPen.DashStyle = borderFormat.BottomStyle
				End If

				g.DrawRectangle(borderPen, borderRect)
				borderPen.Dispose()
			Else
				' Dibujamos lineas independientes alrededor del rectangulo

				If borderFormat.Top <> 0 Then
					borderPen = New Pen(borderColor, borderFormat.Top)
					If borderFormat.TopStyle <> DashStyle.Custom Then
						borderPen.DashStyle = borderFormat.TopStyle
					End If

					g.DrawLine(borderPen, borderRect.Left, borderRect.Top, borderRect.Right, borderRect.Top)
					borderPen.Dispose()
				End If

				If borderFormat.Left <> 0 Then
					borderPen = New Pen(borderColor, borderFormat.Left)
					If borderFormat.LeftStyle <> DashStyle.Custom Then
						borderPen.DashStyle = borderFormat.LeftStyle
					End If

					g.DrawLine(borderPen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom)
					borderPen.Dispose()
				End If

				If borderFormat.Right <> 0 Then
					borderPen = New Pen(borderColor, borderFormat.Right)
					If borderFormat.RightStyle <> DashStyle.Custom Then
						borderPen.DashStyle = borderFormat.RightStyle
					End If

					g.DrawLine(borderPen, borderRect.Right, borderRect.Top, borderRect.Right, borderRect.Bottom)
					borderPen.Dispose()
				End If

				If borderFormat.Bottom <> 0 Then
					borderPen = New Pen(borderColor, borderFormat.Bottom)
					If borderFormat.BottomStyle <> DashStyle.Custom Then
						borderPen.DashStyle = borderFormat.BottomStyle
					End If

					g.DrawLine(borderPen, borderRect.Left, borderRect.Bottom, borderRect.Right, borderRect.Bottom)
					borderPen.Dispose()
				End If
			End If
		End Sub

#End Region
		''' <summary>
		''' True while a pass has lowered the font. It stops the next entry's measurement from
		''' resetting sizeSuggested to the format size.
		''' </summary>
		Private _modifiedSize As Boolean = False
		''' <summary>
		''' Current label font size. Its starting value is replaced by the format size at the start
		''' of each pass.
		''' </summary>
		Private sizeSuggested As Integer = 8

	End Class
End Namespace
