' Prepares a bar chart's data and axis ranges, and nudges value labels apart. init walks every
' series and data point, groups recolored copies of the points by category name, and sets the
' category axis and the value range. Orientation decides whether categories lie on X or Y. In
' stack mode the range comes from per-category sums of positive and negative values; otherwise it
' comes from each series' own extremes. ArrangeLabel moves a label away from a value label it
' overlaps, tries the opposite direction on a second overlap, and restores the start position on a
' third.
Namespace News.Charting
    Public Class Barchart
        Inherits BarChartStyle
        ''' <summary>
        ''' Category names in the order first seen; each has a matching list in m_hashTable.
        ''' </summary>
        Private m_categoryNames As ArrayList

        Private Enum Direction
            Up
            Down
            Left
            Right
        End Enum
        ''' <summary>
        ''' Maps each category name to an ArrayList of DataPoint copies carrying their final colors,
        ''' one per series containing that category, in series order.
        ''' </summary>
        Private m_hashTable As Hashtable
        Private m_orientation As Orientation = Orientation.Vertical
        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            MyBase.New(width, height)
        End Sub


        Protected Overrides Sub init()
            ' Start at opposite extremes so the first real value replaces each bound.
            Dim minimum As Single = Single.MaxValue
            Dim maximum As Single = Single.MinValue
            Dim seriesNames As String() = Nothing
            Dim positiveMaxMinTable As New Hashtable()
            Dim negativeMaxMinTable As New Hashtable()
            m_hashTable = New Hashtable()
            m_categoryNames = New ArrayList()
            Dim SeriesCount As Integer = DataSource.SeriesCollection.Count '有多少个Series
            For Each series As Series In DataSource.SeriesCollection

                For Each dp As DataPoint In series.DataPoints

                    Dim color As Color = dp.Color
                    If Me.EnableStackChart Then '判断是否是堆叠图
                        ' Sums are kept per category, split by sign. Example: category A with
                        ' values 3, -2 and 5 across three series gives positive A=8 and negative
                        ' A=-2.
                        If dp.Value >= 0 Then '对于正值，累加
                            If Not positiveMaxMinTable.Contains(dp.Name) Then
                                positiveMaxMinTable.Add(dp.Name, dp.Value)
                            Else
                                positiveMaxMinTable(dp.Name) = CSng(positiveMaxMinTable(dp.Name)) + dp.Value
                            End If
                        Else '对于负值，累加
                            If Not negativeMaxMinTable.Contains(dp.Name) Then
                                negativeMaxMinTable.Add(dp.Name, dp.Value)
                            Else
                                negativeMaxMinTable(dp.Name) = CSng(negativeMaxMinTable(dp.Name)) + dp.Value
                            End If
                        End If
                    End If

                    ' With several series a bar takes its series color, overridden by a BarColors
                    ' entry under the series name. A single series uses the point's own color,
                    ' overridden by an entry under the point name.
                    If SeriesCount > 1 Then
                        color = series.Color
                        If Format.BarColors.Contains(series.Name) Then
                            color = CType(Format.BarColors(series.Name), Color)
                        End If
                    Else
                        If Format.BarColors.Contains(dp.Name) Then
                            color = CType(Format.BarColors(dp.Name), Color)
                        End If
                    End If
                    ' The first sighting of a category creates its list and records its name,
                    ' which fixes the category order.
                    Dim l As ArrayList = CType(m_hashTable(dp.Name), ArrayList)
                    If l Is Nothing Then
                        l = New ArrayList()
                        l.Add(New DataPoint(dp.Name, dp.Value, color))
                        m_categoryNames.Add(dp.Name) '添加Label
                        m_hashTable(dp.Name) = l
                    Else
                        l.Add(New DataPoint(dp.Name, dp.Value, color))
                    End If
                Next

                If Not Me.EnableStackChart Then '如果不是堆叠图，得到Maxvalue 和 minvalue
                    ' The series extremes are read through MininumValue and MaximumValue and
                    ' folded into the running bounds.
                    minimum = If(minimum < (series.MininumValue), minimum, series.MininumValue)
                    maximum = If(maximum < (series.MaximumValue), series.MaximumValue, maximum)
                End If
            Next

            If Me.EnableStackChart Then '如果是堆叠图求出MinValue , maxValue
                ' An empty table yields its start value (MaxValue for "Min", MinValue for "Max"),
                ' so it never wins. Example: positive sums 8 and 4 with no negatives give minimum
                ' 4 and maximum 8, so the range does not start at 0.
                minimum = Math.Min(GetMaxMin(negativeMaxMinTable, "Min"), GetMaxMin(positiveMaxMinTable, "Min"))
                maximum = Math.Max(GetMaxMin(negativeMaxMinTable, "Max"), GetMaxMin(positiveMaxMinTable, "Max"))
            End If

            ' New String(n + 1) makes n + 2 slots, with categories in 1..n and empty slots at both
            ' ends. Example: 3 categories give 5 entries and an axis maximum of 4.
            seriesNames = New String(m_categoryNames.Count + 1) {}


            For i As Integer = 0 To m_categoryNames.Count - 1
                seriesNames((i + 1)) = CStr(m_categoryNames(i))
            Next


            ' Only the maximum can be overridden from Format; the minimum always comes from the
            ' data.
            If Not Format.MaxValueIsNull Then
                maximum = Format.MaxValue
            End If
            ' Vertical bars put categories on X and values on Y; horizontal swaps them.
            If m_orientation = Orientation.Vertical Then
                XDataList = seriesNames
                XMin = 0
                XMax = seriesNames.Length - 1
                YMin = minimum
                YMax = maximum
            Else
                YDataList = seriesNames

                YMin = 0
                YMax = seriesNames.Length - 1
                XMin = minimum
                XMax = maximum
            End If
        End Sub

        ''' <summary>
        ''' Any value of which other than "Max" means minimum.
        ''' </summary>
        Private Function GetMaxMin(ByVal h As Hashtable, ByVal which As String) As Single
            Dim maxmin As Single
            If which = "Max" Then
                maxmin = Single.MinValue
            Else
                maxmin = Single.MaxValue
            End If
            Dim d As DictionaryEntry
            For Each d In h
                If (which = "Max" AndAlso CType(d.Value, Single) > maxmin) OrElse (which <> "Max" AndAlso CType(d.Value, Single) < maxmin) Then
                    maxmin = CType(d.Value, Single)
                End If
            Next
            Return maxmin
        End Function
        Public Property Orientation() As Orientation
            Get
                Return m_orientation
            End Get
            Set(ByVal value As Orientation)
                m_orientation = value
            End Set
        End Property
#Region "Arrange label"

        Private Function GetOppositeDirection(ByVal dir As Direction) As Direction
            Select Case dir
                Case Direction.Up
                    Return Direction.Down

                Case Direction.Down
                    Return Direction.Up

                Case Direction.Left
                    Return Direction.Right

                Case Direction.Right
                    Return Direction.Left

                ' Reached only for a value outside the four named directions.
                Case Else
                    Return Direction.Up
            End Select
        End Function
        Private Sub ArrangeLabel(ByVal label As Label, ByVal valuesLabels As Label(), ByVal bound As Rectangle, ByVal dir As Direction, ByVal g As Graphics)
            Dim r As New RectangleF(label.Position.X, label.Position.Y, label.getWidth(g), label.getHeight(g))
            Dim newR As RectangleF = r
            Dim overlap As Integer = 0
            Dim vr As RectangleF
            ' The overlap count is never reset, so at most two moves are tried. The third overlap
            ' restores the start position and leaves the loop, because restart stays False.
            Dim restart As Boolean = True
            Do While restart
                restart = False
                For Each vl As Label In valuesLabels
                    If vl IsNot Nothing Then
                        vr = New RectangleF(vl.Position.X, vl.Position.Y, vl.getWidth(g), vl.getHeight(g))
                        If vr.IntersectsWith(newR) Then
                            overlap += 1

                            If overlap = 1 Then
                                ' Each attempt starts from the original rectangle r, not the
                                ' already moved one, and is measured against the label it hit.
                                newR = ArrangeRect(vr, r, bound, dir)
                                restart = True
                                Exit For
                            ElseIf overlap = 2 Then
                                newR = ArrangeRect(vr, r, bound, GetOppositeDirection(dir))
                                restart = True
                                Exit For
                            Else
                                newR = r
                                Exit For
                            End If
                        End If
                    End If
                Next
            Loop
            ' Only the position changes; width and height are recomputed from the label when
            ' needed.
            label.Position = newR.Location

        End Sub

        ''' <summary>
        ''' Clamps a rectangle to one side of the bound. For example, Up with Y above the bound's
        ''' top moves Y down to the top; other sides are left untouched.
        ''' </summary>
        Private Function ArrangeRect(ByVal lRect As RectangleF, ByVal bound As Rectangle, ByVal dir As Direction) As RectangleF
            Select Case dir
                Case Direction.Up
                    If lRect.Y < bound.Y Then
                        lRect.Y = bound.Y
                    End If

                Case Direction.Down
                    If lRect.Bottom > bound.Bottom Then
                        lRect.Y = bound.Bottom - lRect.Height
                    End If

                Case Direction.Left
                    If lRect.X < bound.X Then
                        lRect.X = bound.X
                    End If

                Case Direction.Right
                    If lRect.Right > bound.Right Then
                        lRect.X = bound.Right - lRect.Width
                    End If
            End Select
            Return lRect
        End Function
        ''' <summary>
        ''' r is the label being overlapped and lRect the one being moved. Up and Down shift by r's
        ''' height; Left and Right place lRect flush against r's edge. Example: r.Left=50, lRect
        ''' spanning 60 to 80, bound.Left=0 → offset -30, so lRect spans 20 to 50. A move that would
        ''' leave the bound is skipped, and lRect is returned unchanged.
        ''' </summary>
        Private Function ArrangeRect(ByVal r As RectangleF, ByVal lRect As RectangleF, ByVal bound As Rectangle, ByVal dir As Direction) As RectangleF
            Select Case dir
                Case Direction.Up
                    If lRect.Top - r.Height > bound.Top Then
                        lRect.Offset(0, -1 * r.Height)
                    End If

                Case Direction.Down
                    If lRect.Bottom + r.Height < bound.Bottom Then
                        lRect.Offset(0, r.Height)
                    End If

                Case Direction.Left
                    If r.Left - lRect.Width > bound.Left Then
                        lRect.Offset(r.Left - lRect.Right, 0)
                    End If

                Case Direction.Right
                    If (r.Right + lRect.Width) < bound.Right Then
                        lRect.Offset(r.Right - lRect.Left, 0)
                    End If
            End Select
            Return lRect
        End Function
#End Region


    End Class
End Namespace
