' Draws two chart styles onto the shared drawing surface `_g`: a round dial gauge for one series,
' and a Gantt chart with one row per legend entry. The gauge routine lays out a title band, fits a
' square dial and then draws in this order: shadow, gradient face, coloured range bands, ticks and
' labels, needles, and the centre pin. Each layer paints over the one before it. The Gantt routine
' makes two passes over every series item, drawing shadows first and then the bars, progress
' strips and captions on top, and finishes with a "today" marker. Both routines add hot-spot
' entries to `m_vcc`, and the Gantt routine also fills the text of `m_caption` when its point
' falls inside a bar.
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable


#Region "  Global Variables & Properties  "
    ' MAIN PROPERTIES:

    ' Gantt-related

    ' GAUGE-speciic variables

#End Region

    ''' <summary>
    ''' Most per-series settings are read by seriesIndex, so every gauge style array needs an entry
    ''' for it. Any exception stops the rest of this gauge and is swallowed by the empty Catch.
    ''' </summary>
    Private Sub m_DrawGaugeGraph(ByVal r As Rectangle, ByVal seriesIndex As Integer)
        Try
            Dim cBackground, cCenter, cSurrounding, cBackgroundShadow, cRampExtra As Color

            If Not m_GaugeTitles Is Nothing Then
                ' The titles array may be shorter than the series list, and a series without a
                ' title keeps the full rectangle.
                If UBound(m_GaugeTitles) >= seriesIndex Then
                    Dim titleHeight As Integer = CInt(_g.MeasureString(m_GaugeTitles(seriesIndex), m_GaugeTitlesFont).Height)
                    Dim sf As New StringFormat
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center

                    Dim rTitle As Rectangle = New Rectangle(r.Left, r.Top, r.Width, titleHeight)
                    _g.DrawString(m_GaugeTitles(seriesIndex), m_GaugeTitlesFont, m_brushBlack, rTitle, sf)

                    ' Removes the title height plus a 5-pixel gap from the top of the drawing
                    ' area.
                    r = New Rectangle(r.X, r.Y + titleHeight + 5, r.Width, r.Height - titleHeight - 5)
                End If
            End If

            ' Centres the largest square that fits. For example, a 200x100 area at (0,0) becomes a
            ' 100x100 square at (50,0).
            If r.Width > r.Height Then
                r = New Rectangle(CInt(r.Left + r.Width / 2 - r.Height / 2), r.Top, r.Height, r.Height)
            Else
                r = New Rectangle(r.Left, CInt(r.Top + r.Height / 2 - r.Width / 2), r.Width, r.Width)
            End If

            cBackground = m_GaugeBackStyle(seriesIndex).Color
            ' The ramp derived from the dial's back colour supplies the surround, centre and
            ' shadow colours used for the face and its shadow.
            m_CalculateColorRampFromColor(cBackground, cSurrounding, cCenter, cBackgroundShadow, cRampExtra, True)

            If m_blnShadow Then
                ' The shadow is offset 5 pixels down and right and drawn first, so the face covers
                ' all of it except the offset rim.
                Dim rShadow As Rectangle = Rectangle.FromLTRB(r.Left + 5, r.Top + 5, r.Right + 5, r.Bottom + 5)
                Using shadowBrush As New SolidBrush(cBackgroundShadow)
                    _g.FillEllipse(shadowBrush, rShadow)
                End Using
            End If

            Dim grPath As New GraphicsPath
            grPath.AddEllipse(r)
            Dim pthGrBrushBackground As New PathGradientBrush(grPath)
            ' Putting the gradient centre a quarter of the way in from the top-left gives the face
            ' an upper-left highlight.
            pthGrBrushBackground.CenterPoint = New PointF(CSng(r.Left + r.Width / 4), CSng(r.Top + r.Height / 4))
            pthGrBrushBackground.SurroundColors = New Color() {cSurrounding}
            pthGrBrushBackground.CenterColor = cCenter
            _g.FillBubble(pthGrBrushBackground, r)
            _g.DrawEllipse(Me.m_GaugeBorderStyle(seriesIndex), r)
            pthGrBrushBackground.Dispose()
            grPath.Dispose()


            If Not m_GaugeRangeColors Is Nothing Then
                If UBound(m_GaugeRangeColors) >= seriesIndex Then
                    ' Angles follow GDI+, measured clockwise from the positive x axis. A start of
                    ' 135 degrees is the lower-left, and the 270-degree scale ends at the
                    ' lower-right. Bands are placed end to end in list order, so minValue only
                    ' affects a band's width, not where it starts.
                    Dim desplSweep As Single = 135
                    ' The band ring's inner edge uses the same radius fraction as the centre pin.
                    Dim nIR As Integer = CInt(m_GaugeCentralCircleRadius(seriesIndex) * r.Width), nJR As Integer = CInt(m_GaugeCentralCircleRadius(seriesIndex) * r.Height)

                    ' Each range entry is indexed as (0) minimum, (1) maximum and (2) colour.
                    For l As Integer = 1 To m_GaugeRangeColors(seriesIndex).Count
                        Dim minValue As Double = m_GaugeRangeColors(seriesIndex)(l - 1)(0)
                        Dim maxValue As Double = m_GaugeRangeColors(seriesIndex)(l - 1)(1)
                        Dim cCurrentArc As Color = m_GaugeRangeColors(seriesIndex)(l - 1)(2)
                        ' For example, a band from 0 to 25 on a gauge range of 100 sweeps 25 * 270
                        ' / 100 = 67.5 degrees.
                        Dim sweepAngle As Single = CSng(Math.Abs(maxValue - minValue) * 270 / m_GaugesRange(seriesIndex))

                        Dim rOuter As Rectangle = r
                        ' Insets the arc by 2.5% on each side. Because rOuter is restored below,
                        ' every band uses the same inset instead of shrinking cumulatively.
                        r = New Rectangle(CInt(r.X + (r.Width * 0.025)), CInt(r.Y + r.Height * 0.025), CInt(r.Width * 0.95), CInt(r.Height * 0.95))
                        grPath = New GraphicsPath
                        grPath.AddArc(r, desplSweep, sweepAngle)
                        Dim rj As Rectangle = New Rectangle(CInt(r.Left + r.Width / 2 - nIR / 2), CInt(r.Top + r.Height / 2 - nJR / 2), CInt(nIR), CInt(nJR))
                        ' Traces the inner arc backwards so that, with the outer arc, it closes
                        ' one ring segment.
                        grPath.AddArc(rj, desplSweep + sweepAngle, -sweepAngle)
                        grPath.CloseFigure()
                        Using arcBrush As New SolidBrush(cCurrentArc)
                            _g.g.FillPath(arcBrush, grPath)
                        End Using
                        grPath.Dispose()
                        r = rOuter
                        desplSweep += sweepAngle
                    Next
                End If
            End If


            ' Needs at least two dividers because the step divides by the count minus one. Needles
            ' are drawn only inside this block, so a gauge with fewer dividers shows no needles.
            If m_GaugesDividersCount(seriesIndex) > 1 Then
                ' Major ticks start at 135 degrees and step evenly across 270 degrees. With 5
                ' dividers, each step is 67.5 degrees.
                Dim dMarca As Double = Math.PI / 2 + (Math.PI / 4), dMarcaIncremento As Double = (Math.PI * 3 / 2) / (m_GaugesDividersCount(seriesIndex) - 1), i, x1, y1, x2, y2 As Integer, v As Double
                Dim valueString As String, mSS As SizeF

                For i = 0 To m_GaugesDividersCount(seriesIndex) - 1
                    ' Each label is anchored at 80% of the radius, inside the ticks.
                    x1 = CInt(r.Left + r.Width / 2 + Math.Cos(dMarca) * (r.Width / 2) * 0.8)
                    y1 = CInt(r.Top + r.Height / 2 + Math.Sin(dMarca) * (r.Height / 2) * 0.8)

                    ' With a minimum of 0, a range of 100 and 5 dividers, the labels are 0, 25,
                    ' 50, 75 and 100.
                    v = m_GaugesMin(seriesIndex) + m_GaugesRange(seriesIndex) * i / (m_GaugesDividersCount(seriesIndex) - 1)
                    valueString = v.ToString(m_GaugesNumericFormat(seriesIndex))
                    mSS = _g.MeasureString(valueString, m_YAxisValuesFont)

                    ' Labels in the right or lower half are shifted by their measured size so the
                    ' text extends toward the centre instead of over the ticks.
                    If x1 > r.Left + r.Width / 2 Then
                        x1 = CInt(x1 - mSS.Width)
                    End If
                    If y1 > r.Top + r.Height / 2 Then
                        y1 = CInt(y1 - mSS.Height)
                    End If
                    ' Only the numbers depend on the Y-axis flag. The ticks are drawn regardless.
                    If m_blnYAxis Then
                        Using labelBrush As New SolidBrush(m_YAxisColor)
                            _g.DrawString(valueString, m_YAxisValuesFont, labelBrush, x1, y1)
                        End Using
                    End If

                    ' Each major tick runs from 81% to 95% of the radius.
                    x1 = CInt(r.Left + r.Width / 2 + Math.Cos(dMarca) * (r.Width / 2) * 0.81)
                    y1 = CInt(r.Top + r.Height / 2 + Math.Sin(dMarca) * (r.Height / 2) * 0.81)
                    x2 = CInt(r.Left + r.Width / 2 + Math.Cos(dMarca) * (r.Width / 2) * 0.95)
                    y2 = CInt(r.Top + r.Height / 2 + Math.Sin(dMarca) * (r.Height / 2) * 0.95)
                    _g.DrawLine(m_GaugeBigTickStyle(seriesIndex), x1, y1, x2, y2)

                    ' A shorter minor tick sits halfway to the next major tick, so none is drawn
                    ' after the last one.
                    If i < m_GaugesDividersCount(seriesIndex) - 1 Then
                        x1 = CInt(r.Left + r.Width / 2 + Math.Cos(dMarca + dMarcaIncremento / 2) * (r.Width / 2) * 0.85)
                        y1 = CInt(r.Top + r.Height / 2 + Math.Sin(dMarca + dMarcaIncremento / 2) * (r.Height / 2) * 0.85)
                        x2 = CInt(r.Left + r.Width / 2 + Math.Cos(dMarca + dMarcaIncremento / 2) * (r.Width / 2) * 0.95)
                        y2 = CInt(r.Top + r.Height / 2 + Math.Sin(dMarca + dMarcaIncremento / 2) * (r.Height / 2) * 0.95)
                        _g.DrawLine(m_GaugeSmallTickStyle(seriesIndex), x1, y1, x2, y2)
                    End If
                    dMarca += dMarcaIncremento
                Next

                ' manecillas
                Dim d As Double
                Dim enumArr As IEnumerator = m_arrSeries(seriesIndex).GetEnumerator()
                ' A clone of the needle pen, recoloured to the dial colour, draws a 1-pixel-offset
                ' line before each needle. The shared style pen itself is never recoloured.
                Dim newColor As Pen = m_GaugeNeedleStyle(seriesIndex).Clone()
                Dim iItem As Integer = -1 'para contar items
                newColor.Color = cBackground

                While enumArr.MoveNext
                    iItem += 1

                    ' Uses the same value-to-angle mapping as the major ticks, so a value equal to
                    ' the minimum points at 135 degrees.
                    d = Math.PI / 2 + (Math.PI / 4) + ((enumArr.Current - m_GaugesMin(seriesIndex)) * (Math.PI * 3 / 2) / (m_GaugesRange(seriesIndex))) ' se calcula la marca
                    Dim x As Integer
                    Dim y As Integer
                    Dim mx As Integer
                    Dim my As Integer
                    ' A needle runs from the edge of the centre pin out to 80% of the radius,
                    ' ending where the labels begin.
                    x = r.Left + r.Width / 2 + Math.Cos(d) * (r.Width / 2) * m_GaugeCentralCircleRadius(seriesIndex) ' calculo de punta de aguja
                    y = r.Top + r.Height / 2 + Math.Sin(d) * (r.Height / 2) * m_GaugeCentralCircleRadius(seriesIndex) ' calculo de punta de aguja
                    mx = r.Left + r.Width / 2 + Math.Cos(d) * (r.Width / 2) * 0.8
                    my = r.Top + r.Height / 2 + Math.Sin(d) * (r.Height / 2) * 0.8
                    _g.DrawLine(newColor, x + 1, y + 1, mx + 1, my + 1) ' esto para "borrar" una aguja
                    _g.DrawLine(m_GaugeNeedleStyle(seriesIndex), x, y, mx, my)
                    If m_blnHotSpots Then
                        ' The hot spot sits at the needle's outer end and records the series, the
                        ' item's position and its value.
                        Dim vc As New ValueCaption(seriesIndex, iItem, CSng(mx), CSng(my), CDbl(enumArr.Current))
                        m_vcc.AddCaption(vc)
                    End If
                End While
                newColor.Dispose()
            End If

            ' center-pin.
            r = New Rectangle(CInt(r.Left + r.Width / 2 - (r.Width * m_GaugeCentralCircleRadius(seriesIndex)) / 2), CInt(r.Top + r.Height / 2 - (r.Height * m_GaugeCentralCircleRadius(seriesIndex)) / 2), CInt(r.Width * m_GaugeCentralCircleRadius(seriesIndex)), CInt(r.Height * m_GaugeCentralCircleRadius(seriesIndex)))

            ' The pin's square is the dial scaled by the centre radius fraction and kept centred.
            ' A 200-pixel dial with a fraction of 0.2 gets a 40-pixel pin.
            m_CalculateColorRampFromColor(m_GaugeCentralCircleBackStyle(seriesIndex).Color, cSurrounding, cCenter, cBackgroundShadow, cRampExtra, True)

            grPath = New GraphicsPath
            grPath.AddEllipse(r)
            Dim pthGrBrushBackgroundCentralCircle As New PathGradientBrush(grPath)
            pthGrBrushBackgroundCentralCircle.CenterPoint = New PointF(CSng(r.Left + r.Width / 4), CSng(r.Top + r.Height / 4))
            pthGrBrushBackgroundCentralCircle.SurroundColors = New Color() {cSurrounding}
            pthGrBrushBackgroundCentralCircle.CenterColor = cCenter
            ' The pin uses the same upper-left gradient highlight as the face, drawn last so it
            ' covers the needles' inner ends.
            _g.FillBubble(pthGrBrushBackgroundCentralCircle, r)
            _g.DrawEllipse(m_GaugeCentralCircleBorderStyle(seriesIndex), r)
            pthGrBrushBackgroundCentralCircle.Dispose()
            grPath.Dispose()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Each series item is an array of triples: start date, end date and completed fraction. Every
    ''' item gets its own row, counted by iItemError across all series in order, so rows match the
    ''' entries of m_arrItemsLegend.
    ''' </summary>
    Private Sub m_DrawGanttGraph(ByVal r As Rectangle)
        Dim i, j, iChanels As Integer
        Dim enumArr As IEnumerator

        Dim iPosX1, iPosX2, iPosY1 As Double
        ' The X position of any date is its tick offset from the axis minimum divided by this
        ' span, scaled to the width.
        Dim range As Long = m_XAxisMaxDateTime.Ticks - m_XAxisMinDateTime.Ticks
        Dim rItem, rValue As Rectangle
        Dim cRecColor1, cRecColor2, cBackgroundColor1, cBackgroundColor2 As Color

        ' With no X points, nothing is drawn, not even the today marker.
        If m_lngNumX = 0 Then Exit Sub

        iChanels = UBound(m_arrSeries)
        Dim iItems As Long = Me.m_arrItemsLegend.Length
        ' For example, a 300-pixel area with 10 legend items gives 30-pixel rows with 3-pixel
        ' separators, so bars are 24 pixels tall.
        Dim itemHeight As Double = r.Height / iItems ' in pixels
        Dim itemSeparator As Double = itemHeight * 0.1


        ' hemos de calcular nuestro propio colorcita...
        ' creemos que con esto es suficiente:
        Dim iItemError As Integer = 0
        ' The first pass draws only shadows, so no later bar can be overlapped by another bar's
        ' shadow.
        For i = 0 To iChanels ' each series
            Dim iSubItem As Integer = 0
            enumArr = m_arrSeries(i).GetEnumerator
            While enumArr.MoveNext
                Try
                    ' A non-array item ends the whole method, skipping any remaining bars, the
                    ' second pass and the today marker.
                    If Not IsArray(enumArr.Current) Then Exit Sub
                    ' Step 3 walks the array one triple at a time.
                    For j = 0 To UBound(enumArr.Current()) Step 3
                        Dim blnGradiant As Boolean = True
                        Dim fcOffset As Double = 0.2
                        Me.m_CalculateColorRampFromItem(i, iSubItem, cRecColor1, cRecColor2, cBackgroundColor1, cBackgroundColor2, blnGradiant, fcOffset)
                        iPosY1 = r.Top + iItemError * itemHeight

                        ' For example, a start 2 days into a 10-day axis on a 500-pixel-wide area
                        ' lands 100 pixels right of the left edge.
                        iPosX1 = ((enumArr.Current(j).Ticks - m_XAxisMinDateTime.Ticks) / range) * r.Width + r.Left
                        iPosX2 = ((enumArr.Current(j + 1).Ticks - m_XAxisMinDateTime.Ticks) / range) * r.Width + r.Left
                        ' Ensures a visible width. An inverted or zero-length span becomes 1
                        ' pixel, and a span under 1 pixel, such as 10.0 to 10.4, is widened to
                        ' 10.0 to 11.4.
                        If iPosX2 <= iPosX1 Then iPosX2 = iPosX1 + 1 Else If iPosX2 < iPosX1 + 1 Then iPosX2 += 1
                        rItem = New Rectangle(CInt(iPosX1), CInt(iPosY1 + itemSeparator), CInt(iPosX2 - iPosX1), CInt(itemHeight - itemSeparator * 2))
                        Me.m_DrawRectShadow(rItem, cBackgroundColor1, cBackgroundColor2)
                    Next
                Catch ex As Exception
                Finally
                    ' Counters advance in Finally, so an item that throws still uses up its row
                    ' and both passes stay aligned with the legend.
                    iSubItem += 1
                    iItemError += 1
                End Try
            End While
        Next

        ' once we got plain areas, let's get our lovely spotlights.
        iItemError = 0
        ' The second pass recomputes the same geometry and paints the gradient bars over the
        ' shadows.
        For i = 0 To iChanels ' each series
            Dim iSubItem As Integer = 0
            enumArr = m_arrSeries(i).GetEnumerator()
            While enumArr.MoveNext
                Try
                    If Not IsArray(enumArr.Current) Then Exit Sub
                    For j = 0 To UBound(enumArr.Current()) Step 3
                        Dim blnGradiant As Boolean = True
                        Dim fcOffset As Double = 0.2
                        Me.m_CalculateColorRampFromItem(i, iSubItem, cRecColor1, cRecColor2, cBackgroundColor1, cBackgroundColor2, blnGradiant, fcOffset)
                        iPosY1 = r.Top + iItemError * itemHeight

                        iPosX1 = ((enumArr.Current(j).Ticks - m_XAxisMinDateTime.Ticks) / range) * r.Width + r.Left
                        iPosX2 = ((enumArr.Current(j + 1).Ticks - m_XAxisMinDateTime.Ticks) / range) * r.Width + r.Left
                        If iPosX2 <= iPosX1 Then iPosX2 = iPosX1 + 1 Else If iPosX2 < iPosX1 + 1 Then iPosX2 += 1
                        rItem = New Rectangle(CInt(iPosX1), CInt(iPosY1 + itemSeparator), CInt(iPosX2 - iPosX1), CInt(itemHeight - itemSeparator * 2))
                        Using barBrush As New LinearGradientBrush(rItem, cRecColor1, cRecColor2, LinearGradientMode.Horizontal)
                            Me._g.FillRectangle(barBrush, rItem)
                        End Using
                        Me._g.DrawRectangle(Me.m_arrSeriesBorderStyle(i), rItem)

                        ' The fraction is capped at 1, and zero or negative values draw no strip.
                        ' A 100-pixel bar at 0.4 gets a 40-pixel black strip, 2 separators tall,
                        ' centred vertically.
                        Dim fVal As Double = Math.Min(enumArr.Current(j + 2), 1)
                        Dim offsetX2 As Double

                        If fVal > 0 Then
                            offsetX2 = (iPosX2 - iPosX1) * fVal
                            rValue = New Rectangle(CInt(iPosX1), CInt(iPosY1 + itemHeight / 2 - itemSeparator), CInt(offsetX2), CInt(itemSeparator * 2))
                            Me._g.FillRectangle(Me.m_brushBlack, rValue)
                        End If

                        ' The hot spot is placed at the bar centre, and the bar rectangle is
                        ' registered as its zone.
                        If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                            ' first, darw the value (after-hotspot as foreground text
                            Dim vc = New ValueCaption(i, iSubItem, (iPosX1 + iPosX2) / 2, iPosY1 + itemHeight / 2, fVal.ToString(m_strValuesFormat))
                            vc.AddZoneRectangle(rItem)
                            Me.m_vcc.AddCaption(vc)
                        End If

                        ' When the caption point falls inside this bar, its text becomes the
                        ' legend name, the start date, the end date in the hot-spot format and the
                        ' percentage.
                        If Not Me.m_caption Is Nothing Then
                            If rItem.Contains(CInt(Me.m_caption.X), CInt(Me.m_caption.Y)) Then
                                Dim str As String = Me.m_arrItemsLegend(iItemError) & ": " & CDate(enumArr.Current(j)).ToString("d") & "-" & CDate(enumArr.Current(j + 1)).ToString(Me.m_HotSpotDateTimeFormat) & " (" & fVal.ToString("p0") & ")"
                                Me.m_caption.Caption = str
                            End If
                        End If
                    Next
                Catch ex As Exception
                Finally
                    iSubItem += 1
                    iItemError += 1
                End Try
            End While
        Next


        ' The today marker is drawn only when the date lies within the axis range.
        If (m_GanttTodayDate >= Me.m_XAxisMinDateTime) And (m_GanttTodayDate <= m_XAxisMaxDateTime) Then
            iPosX1 = ((m_GanttTodayDate.Ticks - m_XAxisMinDateTime.Ticks) / range) * r.Width + r.Left

            ' With surface enabled, the area from the left edge up to the today line is shaded.
            If m_blnSurface Then Me._g.FillRectangle(m_SurfaceBrushStyle, New RectangleF(r.Left, r.Top, iPosX1 - r.Left, r.Height))

            Using todayPen As New Pen(Color.Black, 2)
                Me._g.DrawLine(todayPen, iPosX1, r.Top, iPosX1, r.Bottom)
            End Using


            Dim sf As New StringFormat
            ' Vertical text runs top to bottom. The 180-degree rotation below turns it so it reads
            ' bottom to top.
            sf.FormatFlags = StringFormatFlags.DirectionVertical 'if you comment this line, text is horizontal
            Dim sizeAxis As SizeF = Me._g.MeasureString(Me.m_GanttTodayLabel, Me.m_YAxisTitleFont)
            ' The label box sits just left of the today line, offset by the text height plus 10
            ' pixels.
            Dim rAxis As New RectangleF(iPosX1 - sizeAxis.Height - 10, r.Top, sizeAxis.Width + 10, sizeAxis.Height + 10)
            Me._g.TranslateTransform(rAxis.Left, rAxis.Top)
            Me._g.RotateTransform(180)
            ' Moving back by the box's height and width after the rotation keeps the label's box
            ' in the same place. The box is then redefined at the origin with its sides swapped.
            Me._g.TranslateTransform(-rAxis.Height, -rAxis.Width)
            rAxis = New RectangleF(0, 0, rAxis.Height, rAxis.Width)

            ' let's draw the string
            Using todayBrush As New SolidBrush(Me.m_YAxisColor)
                Me._g.DrawString(Me.m_GanttTodayLabel, Me.m_YAxisTitleFont, todayBrush, rAxis, sf)
            End Using
            ' Clears the rotation so nothing drawn afterwards is rotated or shifted.
            Me._g.ResetTransform()
        End If
    End Sub
End Class
End Namespace
