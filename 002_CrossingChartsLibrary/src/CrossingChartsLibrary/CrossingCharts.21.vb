' Draws the control's values data table and its calculation overlay lines onto the shared Graphics
' object _g, inside a rectangle passed in by the caller. m_DrawDataTable lays out a grid with an
' optional caption, an optional item-label header row, one row per series of every chart in
' m_Charts, and an optional extra row. m_DrawCalculationVertical picks one of the overlay drawers
' from the chart style and m_CalculationStyle. All drawers read scale fields (series minimum,
' range and middle on each axis, and the date-time axis bounds) that they never set, so those
' fields must be current before these methods run.
Imports System
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Collections
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Imports System.IO
Imports System.Data.OleDb

Namespace CrossingChartsLibrary

    Partial Public Class CrossingCharts
        Inherits System.Windows.Forms.UserControl

        Implements ICloneable

        'Draw the values Datatable
        Private Sub m_DrawDataTable(ByVal r As Rectangle)


            ' With no x points there are no columns, so nothing is drawn at all.
            If m_lngNumX = 0 Then Exit Sub

            'Get first and last indexes
            If m_DataTableStartIndex > 0 Then
                m_DataTableStartIndex_CurrentValue = Math.Min(m_DataTableStartIndex - 1, m_arrSeries(0).Count - 1)
            Else
                m_DataTableStartIndex_CurrentValue = 0
            End If

            ' DataTableLastIndex is also 1-based, and 0 or less means through the last point of
            ' the first series. The result is never allowed below the start index, so there is
            ' always at least one column.
            If m_DataTableLastIndex > 0 Then
                m_DataTableLastIndex_CurrentValue = Math.Min(m_arrSeries(0).Count - 1, m_DataTableLastIndex - 1)
                m_DataTableLastIndex_CurrentValue = Math.Max(m_DataTableLastIndex_CurrentValue, m_DataTableStartIndex_CurrentValue)
            Else
                m_DataTableLastIndex_CurrentValue = m_arrSeries(0).Count - 1
            End If

            ' Number of value columns. For example, start 2 and last 5 gives 4.
            Dim intNumItemsInRowTitle As Integer = m_DataTableLastIndex_CurrentValue - m_DataTableStartIndex_CurrentValue + 1
            Dim intRowTitlesMaxWidth As Long = m_intDataTableItemsMaxWidth()
            Dim intLegendMaxWidth As Long = m_intDatatableLegendMaxWidth()
            ' The item-label header row is drawn only when labels exist and either the items
            ' legend is switched on or the chart is a pie.
            Dim blnDrawItemsLegend As Boolean = m_arrItemsLegend.Length > 0 And (m_blnItemsLegend Or m_blnIsPie)

            Dim x As Double, y As Long
            Dim y1 As Long = r.Top

            Dim strFormat As New StringFormat

            ' The caption sits in a rounded box centred at the top, sized to the bold text plus 10
            ' px of width and 6 px of height. Rows then start 30 px below the top, or 10 px when
            ' there is no caption.
            If CStr(Trim(m_strDataTableCaption)) <> "" Then
                strFormat.Alignment = StringAlignment.Center
                strFormat.LineAlignment = StringAlignment.Center
                Dim RectCaption As New RectangleF(r.Left, r.Top + 5, r.Width, r.Height)
                Dim DatatableFont As New Font(m_DataTableFont, FontStyle.Bold)
                Dim S As SizeF = _g.MeasureString(m_strDataTableCaption, DatatableFont)
                S.Width += 10
                S.Height += 6

                Dim roundedRectangle As New RoundedRectangle(_g, New RectangleF(RectCaption.Left + RectCaption.Width / 2 - S.Width / 2, RectCaption.Top - 3, S.Width, S.Height), 0.5)
                roundedRectangle.Render(Color.Black, m_DataTableBackColor)


                _g.DrawString(m_strDataTableCaption, DatatableFont, New SolidBrush(m_DataTableColor), roundedRectangle.RECT, strFormat)
                y1 += 30
            Else
                y1 += 10
            End If

            Dim ValuesFormat As New StringFormat
            ValuesFormat.Alignment = m_ValuesAlignment
            ValuesFormat.LineAlignment = StringAlignment.Center

            strFormat.Alignment = StringAlignment.Near
            strFormat.LineAlignment = StringAlignment.Center


            'Item Width
            Dim w1 As Double = intRowTitlesMaxWidth + 10


            ' The extra row titled m_DataTableAdditionalRowTitle takes one more row of height.
            Dim intNumRows As Integer = m_intNumSeries()
            If m_DataTableAdditionalRowTitle <> "" Then
                intNumRows += 1
            End If


            If blnDrawItemsLegend Then
                ' Row height is the height left after the caption, shared equally by all rows plus
                ' the header row when one is shown. For example, height 200 with a caption leaves
                ' 170, and 4 rows plus a header gives 34 px per row.
                y = CLng((r.Height - (y1 - r.Top)) / (intNumRows + 1))
            Else
                y = CLng((r.Height - (y1 - r.Top)) / intNumRows)
            End If

            ' In a pie table each header cell also holds a square colour swatch of side y-10, so
            ' every column is widened by that amount.
            If m_blnIsPie Then w1 += y - 10

            'Total Width
            Dim w As Double = w1 * intNumItemsInRowTitle
            ' The leading legend column is 15 px, plus the widest legend text, plus one row height
            ' for the swatch square.
            If m_blnShowLegendInDatatable Then
                w += 15 + intLegendMaxWidth + y
            End If

            'Starting X
            Dim x0 As Double = r.Left + r.Width / 2 - w / 2
            If x0 < m_intMarginLeft Then
                x0 = m_intMarginLeft
            End If
            x = x0

            'Draw shadow
            Dim rtshadow As Rectangle = Rectangle.FromLTRB(x + 3, y1 + 3, x + w + 3, r.Bottom + 3)
            _g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Brown)), rtshadow)

            'Draw background
            Dim rt As Rectangle = Rectangle.FromLTRB(x, y1, x + w, r.Bottom)
            _g.FillRectangle(New SolidBrush(m_DataTableBackColor), rt)

            'Draw Dividers
            x = x0
            ' One vertical line is drawn at the left edge of each value column, starting after the
            ' legend column when that column is shown.
            If m_blnShowDividersX Then
                If m_blnShowLegendInDatatable Then
                    x += 15 + intLegendMaxWidth + y
                End If
                For iCol As Long = 1 To intNumItemsInRowTitle
                    _g.DrawLine(m_penBlack, CSng(x), CSng(y1), CSng(x), CSng(r.Bottom))
                    x += w1
                Next
            End If

            If blnDrawItemsLegend Then
                x = x0
                If m_blnShowLegendInDatatable Then
                    x += 15 + intLegendMaxWidth + y
                End If

                ' The header row outline spans the full table width, including the legend column.
                rt = New Rectangle(x0, y1, w, y)
                _g.DrawRectangle(m_penBlack, rt)
                ' Header labels follow the same visible column range, but stop early when there
                ' are fewer labels than columns.
                For intItem As Long = m_DataTableStartIndex_CurrentValue To Math.Min(UBound(m_arrItemsLegend), m_DataTableLastIndex_CurrentValue)

                    If m_blnIsPie Then
                        rt = New Rectangle(x + 5, y1 + 5, y - 10, y - 10)
                        ' The pie swatch is filled with the fill style at the item's own index,
                        ' and only when that index is within the series colour array. The label is
                        ' placed one row height to the right of the swatch.
                        If intItem <= UBound(m_arrSeriesColor) Then
                            _g.FillRectangle(m_arrSeriesFillStyle(intItem), rt)
                        End If
                        _g.DrawRectangle(m_penBlack, rt)
                        Dim R2 As New RectangleF(x + y, y1, w1, y)
                        _g.DrawString(m_arrItemsLegend(intItem), m_DataTableFont, New SolidBrush(m_DataTableColor), R2, strFormat)

                    Else
                        strFormat.Alignment = StringAlignment.Center
                        Dim R2 As New RectangleF(x, y1, w1, y)
                        _g.DrawString(m_arrItemsLegend(intItem), m_DataTableFont, New SolidBrush(m_DataTableColor), R2, strFormat)
                    End If

                    x += w1
                Next
                y1 += y
                strFormat.Alignment = StringAlignment.Near
            End If

            ' Every chart contributes one row per series, stacked downward by y1 in chart order,
            ' then series order.
            For intChart As Integer = 1 To m_Charts.Count
                Dim Chart As CrossingCharts = m_Charts(intChart)
                'Get number of series and number of points insude each series
                For intIndexSeries As Long = 0 To UBound(Chart.Series)
                    'Draw ewach series as a row

                    x = x0
                    rt = New Rectangle(x, y1, w, y)
                    _g.DrawRectangle(m_penBlack, rt)

                    'Draw the series legend
                    If m_blnShowLegendInDatatable Then
                        ' The swatch uses the chart's own fill style but is outlined with this
                        ' control's SeriesColor at the same series index. The legend text is drawn
                        ' only when the chart has a label for that series.
                        rt = New Rectangle(x + 5, y1 + 5, y - 10, y - 10)
                        _g.FillRectangle(Chart.SeriesFillStyle(intIndexSeries), rt)
                        _g.DrawRectangle(New Pen(SeriesColor(intIndexSeries), 2), rt)
                        Dim R2 As New RectangleF(rt.Left + y, y1, r.Width, y)
                        If intIndexSeries < Chart.SeriesLegend.Length Then
                            _g.DrawString(Chart.SeriesLegend(intIndexSeries), m_DataTableFont, New SolidBrush(m_DataTableColor), R2, strFormat)
                        End If
                        ' Values begin right after the legend column, at the same x used for the
                        ' dividers and header labels, so the cells line up.
                        x = x0 + 15 + intLegendMaxWidth + y
                    Else
                        x = x0
                    End If


                    For iCol As Integer = m_DataTableStartIndex_CurrentValue To m_DataTableLastIndex_CurrentValue
                        ' Points past the end of a shorter series leave an empty cell, but x still
                        ' advances so later columns stay aligned.
                        If iCol < Chart.Series(intIndexSeries).Count Then
                            Dim oVal As Object = Chart.Series(intIndexSeries)(iCol)
                            If Not oVal Is Nothing Then
                                Dim yTemp1 As Double
                                ' For array points a single number is shown: candlestick shows
                                ' element 3 minus element 2, high-low-close shows element 2, and
                                ' high-low shows element 1 minus element 0. Any other style shows
                                ' the last element. For example, a high-low point {10, 14} shows
                                ' 4.
                                If IsArray(oVal) Then
                                    Select Case Chart.Style
                                        Case STYLE2D3D.STYLE2D_CANDLESTICK
                                            yTemp1 = oVal(3) - oVal(2)
                                        Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE
                                            yTemp1 = oVal(2)
                                        Case STYLE2D3D.STYLE2D_HIGHLOW
                                            yTemp1 = oVal(1) - oVal(0)

                                        Case Else
                                            yTemp1 = oVal(UBound(oVal))
                                    End Select
                                Else
                                    yTemp1 = oVal
                                End If

                                Dim name As String
                                Dim r2 As New RectangleF(x, y1, w1, y)
                                Dim font As Font
                                Dim value1 As String = yTemp1.ToString(m_strValuesFormat)
                                ' A value at or above the chart's SeriesMaxY, with MarkHighest on,
                                ' gets a yellow cell, blue bold text and a 2 px black border. The
                                ' lowest-value check runs only when the highest-value marking did
                                ' not apply.
                                If yTemp1 >= Chart.SeriesMaxY And Chart.MarkHighest Then
                                    Dim r1 As New Rectangle(r2.Left, r2.Top, r2.Width, r2.Height)
                                    name = value1
                                    _g.FillRectangle(New SolidBrush(Color.Yellow), r2)
                                    font = New Font(m_DataTableFont, FontStyle.Bold)
                                    _g.DrawString(name, font, New SolidBrush(Color.Blue), r2, ValuesFormat)
                                    _g.DrawRectangle(New Pen(Color.Black, 2), r1)
                                ElseIf yTemp1 <= Chart.SeriesMinY And Chart.MarkLowest Then
                                    Dim r1 As New Rectangle(r2.Left, r2.Top, r2.Width, r2.Height)
                                    name = value1
                                    _g.FillRectangle(New SolidBrush(Color.Red), r2)
                                    font = New Font(m_DataTableFont, FontStyle.Bold)
                                    _g.DrawString(name, font, New SolidBrush(Color.Yellow), r2, ValuesFormat)
                                    _g.DrawRectangle(New Pen(Color.Black, 2), r1)
                                Else
                                    ' Ordinary values use ValuesFormat, so their horizontal
                                    ' alignment comes from m_ValuesAlignment.
                                    _g.DrawString(value1, m_DataTableFont, New SolidBrush(m_DataTableColor), r2, ValuesFormat)
                                End If
                            End If
                        End If
                        x += w1
                    Next

                    ' Moving y1 down one row height after each series keeps the rows stacked
                    ' without overlap.
                    y1 += y

                Next intIndexSeries
            Next
            'Draw the additional row
            If m_DataTableAdditionalRowTitle <> "" Then
                x = x0
                rt = New Rectangle(x, y1, w, y)
                _g.DrawRectangle(m_penBlack, rt)
                ' The extra row shows its title in the legend column only. No swatch is drawn,
                ' though the same rectangle sets the title's position.
                If m_blnShowLegendInDatatable Then
                    rt = New Rectangle(x + 5, y1 + 5, y - 10, y - 10)
                    Dim R2 As New RectangleF(rt.Left + y, y1, r.Width, y)
                    _g.DrawString(m_DataTableAdditionalRowTitle, m_DataTableFont, New SolidBrush(m_DataTableColor), R2, strFormat)
                    x = x0 + 15 + intLegendMaxWidth + y
                Else
                    x = x0
                End If
                ' The extra row's values are plain strings indexed by point position, and they are
                ' left out while m_blnAnimating is set.
                If Not m_DataTableAdditionalRowValues Is Nothing And Not m_blnAnimating Then
                    For iCol As Integer = m_DataTableStartIndex_CurrentValue To m_DataTableLastIndex_CurrentValue
                        If iCol < m_DataTableAdditionalRowValues.Length Then
                            Dim name As String = m_DataTableAdditionalRowValues(iCol)
                            Dim r2 As New RectangleF(x, y1, w1, y)
                            _g.DrawString(name, m_DataTableFont, New SolidBrush(m_DataTableColor), r2, ValuesFormat)
                        End If
                        x += w1
                    Next
                    y1 += y
                End If
            End If
        End Sub

        'Vertically
        Private Sub m_DrawCalculationVertical(ByVal r As Rectangle)

            ' Date-time XY styles, other XY-type styles, and all remaining styles each have their
            ' own drawers. A calculation style not listed in a branch draws nothing.
            If m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or _
            m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Then
                Select Case m_CalculationStyle
                    Case CALCULATION.CALCULATION_AVERAGE
                        m_DrawCalculationAverageScatterDateTime(r)
                    Case CALCULATION.CALCULATION_AVERAGE_SPLINE
                        m_DrawCalculationAverageSplineScatterDateTime(r)
                End Select
            ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY Or _
            m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Or _
            m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or _
            m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Then
                Select Case m_CalculationStyle
                    Case CALCULATION.CALCULATION_AVERAGE
                        m_DrawCalculationAverage2D(r)
                    Case CALCULATION.CALCULATION_AVERAGE_SPLINE
                        m_DrawCalculationAverageSpline2D(r)
                End Select
            Else
                Select Case m_CalculationStyle
                    ' Top-line and Pareto calculations reuse the straight-segment drawer, and the
                    ' top spline reuses the spline drawer; both read the values already held in
                    ' m_arrCalculation.
                    Case CALCULATION.CALCULATION_AVERAGE, CALCULATION.CALCULATION_TOP_LINE, CALCULATION.CALCULATION_PARETO
                        m_DrawCalculationAverageVertical(r)
                    Case CALCULATION.CALCULATION_AVERAGE_SPLINE, CALCULATION.CALCULATION_TOP_SPLINE
                        m_DrawCalculationAverageSplineVertical(r)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Joins the values in m_arrCalculation with straight segments, one per x slot.
        ''' </summary>
        Private Sub m_DrawCalculationAverageVertical(ByVal r As Rectangle)

            If m_lngNumX = 0 Then Exit Sub

            Dim intmax As Integer = UBound(m_arrSeries)

            Dim intIndex As Integer
            ' y0 and yValue both subtract the middle term, so it cancels and the point lands at
            ' r.Bottom - (value - minY)/rangeY*height. For example, with minY 0, range 100, height
            ' 200 and bottom 300, a value of 25 plots at 250.
            Dim y0 As Long = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            Dim x As Double
            Dim dblWidthItem As Double

            ' Bar-like styles put each value at the centre of its slot. For example, a width of
            ' 400 with 8 items gives 50 px slots, and the first centre is at left + 25.
            If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or _
                m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or _
                m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or _
                m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or _
                m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Then
                dblWidthItem = CDbl(r.Width) / CDbl(m_lngNumX)
                x = r.Left + dblWidthItem / 2
            ElseIf m_lngStyle = STYLE2D3D.STYLE2D_POINT Then
                dblWidthItem = CDbl(r.Width) / CDbl(m_lngNumX)
                x = r.Left + 15
            End If

            ' -1 means no earlier valid point yet, so the first valid value only sets the
            ' segment's start.
            Dim yValue0 As Long = -1
            Dim yValue As Long

            Dim xLastnew As Double = x - dblWidthItem
            For intIndex = 0 To UBound(m_arrCalculation)
                Try
                    ' Entries equal to Double.MinValue count as missing. x still advances past
                    ' them, and the next valid point is joined straight back to the last valid
                    ' one, bridging the gap.
                    If m_arrCalculation(intIndex) > Double.MinValue Then

                        yValue = CLng((m_arrCalculation(intIndex) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height _
                                - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)
                        If yValue0 <> -1 Then
                            _g.DrawLine(m_CalculationLineStyle, CSng(xLastnew), CSng(y0 - yValue0), CSng(x), CSng(y0 - yValue))
                        End If
                        yValue0 = yValue
                        xLastnew = x
                    End If
                    x += dblWidthItem
                Catch ex As Exception

                End Try
            Next

        End Sub

        ''' <summary>
        ''' Draws a cardinal spline through the valid values in m_arrCalculation, using the same
        ''' vertical mapping as the straight-line version.
        ''' </summary>
        Private Sub m_DrawCalculationAverageSplineVertical(ByVal r As Rectangle)

            If m_lngNumX = 0 Then Exit Sub

            Dim intmax As Integer = UBound(m_arrSeries)

            Dim intIndex As Integer
            Dim y0 As Long = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            Dim x As Double
            Dim dblWidthItem As Double

            If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or _
            m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or _
            m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or _
            m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or _
            m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Then
                ' Bar-like styles place points at slot centres. Other styles spread the points
                ' from the left edge to the right edge. For example, 5 points over 400 px are 100
                ' px apart.
                dblWidthItem = CDbl(r.Width) / CDbl(m_lngNumX)
                x = r.Left + dblWidthItem / 2
            Else
                dblWidthItem = CDbl(r.Width) / CDbl(m_lngNumX - 1)
                x = r.Left
            End If

            Dim yValue As Long

            ' The first pass counts valid entries so the point array is sized exactly; iCount ends
            ' as the last index, not the count.
            Dim iCount As Integer = -1
            For intIndex = 0 To UBound(m_arrCalculation)
                If m_arrCalculation(intIndex) > Double.MinValue Then
                    iCount += 1
                End If
            Next

            ' Only valid entries are packed into ptsFreeHand, but x still steps for skipped ones,
            ' keeping every point on its own slot.
            Dim ptsFreeHand(iCount) As Point
            Dim i As Integer = -1
            For intIndex = 0 To UBound(m_arrCalculation)
                Try
                    If m_arrCalculation(intIndex) > Double.MinValue Then

                        yValue = CLng((m_arrCalculation(intIndex) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height _
                                - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)


                        i += 1
                        ptsFreeHand(i) = New Point(CInt(x), CInt(y0 - yValue))

                    End If
                    x += dblWidthItem
                Catch ex As Exception
                End Try
            Next

            ' iCount > 0 means at least two points, which DrawCurve needs.
            If iCount > 0 Then _g.DrawCurve(m_CalculationLineStyle, ptsFreeHand)

        End Sub

        ''' <summary>
        ''' Draws a spline through the raw (x, y) points of the first series only, in their stored
        ''' order.
        ''' </summary>
        Private Sub m_DrawCalculationAverageSpline2D(ByVal r As Rectangle)
            Dim ItemCount As Integer = 0
            If m_lngNumX = 0 Then Exit Sub


            Dim dblX As Double
            Dim dblY As Double
            Dim intmax As Long

            intmax = m_lngNumX - 1

            ' Sized to m_lngNumX points; slots that are never filled keep the default Point.
            Dim ptsFreeHand(intmax) As Point

            Dim x, y As Integer

            x = CInt(r.Left + (m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width))
            y = CInt(r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

            For Each objPoint As Object In m_arrSeries(0)
                Try
                    ' The first non-array point ends the method without drawing anything.
                    If Not IsArray(objPoint) Then Exit Sub

                    ' The middle-X terms cancel, leaving r.Left + (x - minX)/rangeX*width; the y
                    ' value is mapped as in the vertical drawers.
                    dblX = ((objPoint(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width) - (m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width) + x
                    dblY = y - (((objPoint(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                    'Draw The ideal point
                    ptsFreeHand(ItemCount) = New Point(CInt(dblX), CInt(dblY))

                    ItemCount += 1

                Catch ex As Exception
                End Try
            Next

            _g.DrawCurve(m_CalculationLineStyle, ptsFreeHand)

        End Sub

        ''' <summary>
        ''' Draws one straight trend line per series, from the two endpoints returned by
        ''' Statistics.CalculateLinearRegression2D.
        ''' </summary>
        Private Sub m_DrawCalculationAverage2D(ByVal r As Rectangle)
            Dim ItemCount As Integer = 0
            If m_lngNumX = 0 Then Exit Sub

            Dim x As Double
            Dim y As Double

            x = r.Left + (m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width)
            y = r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            For Each objArray As ArrayList In Me.Series
                Dim T As Trendline = Statistics.CalculateLinearRegression2D(objArray)

                ' Both regression endpoints are mapped to pixels with the same cancelling offsets
                ' as the scatter points, so each line matches the plotted data.
                Dim X1 As Double = ((T.x1 - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width) - (m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width) + x
                Dim Y1 As Double = y - (((T.y1 - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                Dim X2 As Double = ((T.x2 - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width) - (m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width) + x
                Dim Y2 As Double = y - (((T.y2 - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                _g.DrawLine(Me.CalculationLineStyle, CSng(X1), CSng(Y1), CSng(X2), CSng(Y2))
                ItemCount += 1
            Next

        End Sub

        ''' <summary>
        ''' Date-time variant of the spline: x comes from the point's DateTime ticks instead of a
        ''' numeric value.
        ''' </summary>
        Private Sub m_DrawCalculationAverageSplineScatterDateTime(ByVal r As Rectangle)
            Dim ItemCount As Integer = 0
            If m_lngNumX = 0 Then Exit Sub

            Dim dblX As Double
            Dim dblY As Double

            Dim ptsFreeHand(m_lngNumX - 1) As Point
            Dim span As Long
            ' span is the tick width of the date-time axis. For example, with min 0, max 1000 and
            ' a point at 250 on a 400 px plot, x = left + 100.
            span = m_XAxisMaxDateTime.Ticks - m_XAxisMinDateTime.Ticks

            If m_lngNumX <> 0 Then
                Dim intmax As Integer = UBound(m_arrSeries)

                Dim y As Integer
                y = CInt(r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                ' Only the first series is traced, and a non-array point ends the method with
                ' nothing drawn.
                For Each objPoint As Object In m_arrSeries(0)
                    Try
                        If Not IsArray(objPoint) Then Exit Sub

                        dblX = ((objPoint(0).Ticks - m_XAxisMinDateTime.Ticks) / span * r.Width) + r.Left
                        dblY = y - (((objPoint(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                        'Draw The ideal point
                        ptsFreeHand(ItemCount) = New Point(CInt(dblX), CInt(dblY))

                        ItemCount += 1
                    Catch ex As Exception
                    End Try
                Next

                Dim Path As New GraphicsPath

                ' DrawCurve gives a smooth cardinal spline through the points, where the sibling
                ' method joins them with straight lines.
                _g.DrawCurve(m_CalculationLineStyle, ptsFreeHand)
            End If

        End Sub

        ''' <summary>
        ''' Date-time variant of the straight average line: the points are mapped as in the spline
        ''' version, then joined as one polyline.
        ''' </summary>
        Private Sub m_DrawCalculationAverageScatterDateTime(ByVal r As Rectangle)
            Dim ItemCount As Integer = 0
            If m_lngNumX = 0 Then Exit Sub

            Dim dblX As Double
            Dim dblY As Double

            Dim ptsFreeHand(m_lngNumX - 1) As Point
            Dim span As Long
            span = m_XAxisMaxDateTime.Ticks - m_XAxisMinDateTime.Ticks

            If m_lngNumX <> 0 Then
                Dim intmax As Integer = UBound(m_arrSeries)

                Dim y As Integer
                y = CInt(r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                For Each objPoint As Object In m_arrSeries(0)
                    Try
                        If Not IsArray(objPoint) Then Exit Sub

                        dblX = ((objPoint(0).Ticks - m_XAxisMinDateTime.Ticks) / span * r.Width) + r.Left
                        dblY = y - (((objPoint(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                        'Draw The ideal point
                        ptsFreeHand(ItemCount) = New Point(CInt(dblX), CInt(dblY))

                        ItemCount += 1
                    Catch ex As Exception
                    End Try
                Next

                Dim Path As New GraphicsPath
                ' AddLines joins consecutive points with straight segments in series order, and
                ' DrawPath strokes them as one path with the calculation pen.
                Path.AddLines(ptsFreeHand)
                _g.DrawPath(m_CalculationLineStyle, Path)
            End If

        End Sub

    End Class

End Namespace
