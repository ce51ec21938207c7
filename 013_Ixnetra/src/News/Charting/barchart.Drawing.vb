Namespace News.Charting
    Partial Public Class Barchart

        ''' <summary>
        ''' Draws the bars of each category around its position on the category axis (1 to the
        ''' number of categories), over 70% of the space between positions: side by side, one per
        ''' data point, or stacked, positive values upwards from zero and negative ones downwards.
        ''' With IsShowLabel each value is written past the end of its bar, moved off the labels
        ''' already written when they would overlap.
        ''' </summary>
        Protected Overrides Sub drawData(ByVal g As Graphics, ByVal plot As Rectangle)
            ' The fraction of the unit between two category positions that a category's bars
            ' cover. For example, category 2 spans 1.65 to 2.35, which leaves a gap of 0.3 between
            ' neighbouring categories.
            Const GROUP_WIDTH As Single = 0.7F
            Dim vertical As Boolean = m_orientation = Orientation.Vertical
            Dim labels As New ArrayList
            ' Clipping to plot cuts off any bar or label that would fall outside the plot area.
            g.SetClip(plot)
            For i As Integer = 0 To m_categoryNames.Count - 1
                ' m_hashTable maps each category name to its ArrayList of DataPoints; the index in
                ' m_categoryNames sets the category's position.
                Dim points As ArrayList = CType(m_hashTable(m_categoryNames(i)), ArrayList)
                Dim slot As Single = i + 1
                ' Separate running totals for positive and negative values. For example, the
                ' values 3, -2 and 4 stack as 0 to 3, 0 to -2 and 3 to 7.
                Dim positiveBase As Single = 0
                Dim negativeBase As Single = 0
                For j As Integer = 0 To points.Count - 1
                    Dim dp As DataPoint = CType(points(j), DataPoint)
                    Dim fromValue, toValue, c0, c1 As Single
                    If Me.EnableStackChart Then
                        If dp.Value >= 0 Then
                            fromValue = positiveBase
                            positiveBase += dp.Value
                            toValue = positiveBase
                        Else
                            fromValue = negativeBase
                            negativeBase += dp.Value
                            toValue = negativeBase
                        End If
                        c0 = slot - GROUP_WIDTH / 2
                        c1 = slot + GROUP_WIDTH / 2
                    Else
                        fromValue = 0
                        toValue = dp.Value
                        ' The group width is split evenly among the points. For example, with 2
                        ' points at slot 1, point 0 spans 0.65 to 1.0 and point 1 spans 1.0 to
                        ' 1.35.
                        c0 = slot - GROUP_WIDTH / 2 + j * GROUP_WIDTH / points.Count
                        c1 = c0 + GROUP_WIDTH / points.Count
                    End If

                    Dim r As RectangleF
                    If vertical Then
                        ' The larger value gives the rectangle's top and the smaller its bottom,
                        ' so negative bars hang below zero.
                        Dim top As Single = ScaleY(Math.Max(fromValue, toValue))
                        r = New RectangleF(ScaleX(c0), top, ScaleX(c1) - ScaleX(c0), ScaleY(Math.Min(fromValue, toValue)) - top)
                    Else
                        Dim left As Single = ScaleX(Math.Min(fromValue, toValue))
                        ' Horizontal bars put categories on the y axis, so c1 maps to the top edge
                        ' and values run along x from the smaller value.
                        r = New RectangleF(left, ScaleY(c1), ScaleX(Math.Max(fromValue, toValue)) - left, ScaleY(c0) - ScaleY(c1))
                    End If
                    DrawBar(g, r, dp.Color)

                    If Me.IsShowLabel Then
                        ' The raw value text goes in; Label.Text then reformats it through
                        ' ReferenceFormat, whose font and colour the label also takes.
                        Dim l As New Label(dp.Value.ToString(), ReferenceFormat, True)
                        Dim w As Integer = l.getWidth(g)
                        Dim h As Integer = l.getHeight(g)
                        Dim dir As Direction
                        If vertical Then
                            dir = If(dp.Value >= 0, Direction.Up, Direction.Down)
                            ' Centred on the bar, 2 pixels beyond its end; the horizontal case
                            ' below uses 3 pixels.
                            l.Position = New PointF(r.Left + (r.Width - w) / 2, If(dp.Value >= 0, r.Top - h - 2, r.Bottom + 2))
                        Else
                            dir = If(dp.Value >= 0, Direction.Right, Direction.Left)
                            l.Position = New PointF(If(dp.Value >= 0, r.Right + 3, r.Left - w - 3), r.Top + (r.Height - h) / 2)
                        End If
                        ' The label is first moved into the plot, then moved in direction dir away
                        ' from each label drawn earlier in this call, across all categories.
                        l.Position = ArrangeRect(New RectangleF(l.Position.X, l.Position.Y, w, h), plot, dir).Location
                        ArrangeLabel(l, CType(labels.ToArray(GetType(Label)), Label()), plot, dir, g)
                        Dim drawn As Integer
                        ' A maxRight just past the measured width keeps draw from wrapping the
                        ' label.
                        l.draw(g, CInt(l.Position.X) + w + 1, drawn)
                        labels.Add(l)
                    End If
                Next
            Next
        End Sub

    End Class
End Namespace
