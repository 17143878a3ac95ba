' Draws four chart styles inside a given plot rectangle: a date-time line chart, a bubble chart,
' and two stacked bar charts. Each method walks every series in m_arrSeries with an enumerator,
' turns each item into pixel positions, and paints it. When values or hot spots are on, each drawn
' item also adds a ValueCaption to m_vcc, keyed by series index and item index. Each method
' returns at once when m_lngNumX is zero. Each method also swallows any exception raised while
' handling a single item.
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements System.ICloneable

    '######################
    '######################
    '######################
    '######################
#Region "Addings"
#End Region

#Region "Graphic types & Vertical Data"

    ''' <summary>
    ''' Draws each series as a polyline over a time axis. X is the item's DateTime placed between
    ''' m_XAxisMinDateTime and m_XAxisMaxDateTime, and Y is its value scaled by m_dblSeriesMinY and
    ''' m_dblSeriesRangeY. Items are arrays with the date at index 0 and the value at index 1. A
    ''' Nothing value breaks the line, so the next point starts a new segment. Lines for all series
    ''' are drawn first and markers afterwards, so markers sit on top of every line.
    ''' </summary>
    Private Sub m_DrawLineDateTimeGraph(ByVal r As Rectangle)
        Dim oSF As New StringFormat
        Dim iY, iSerie As Long
        Dim enums As IEnumerator

        Dim xPos1, yPos1, xPos2, yPos2, x1, y1 As Double  'Mod 8/12/2003
        Dim dblAxisXRange As Long, yBottom As Integer

        ' Span of the X axis in ticks; each X position is the item's tick offset from the minimum,
        ' divided by this span, times the plot width.
        dblAxisXRange = m_XAxisMaxDateTime.Ticks - m_XAxisMinDateTime.Ticks
        If Me.m_lngNumX = 0 Then Exit Sub

        iSerie = UBound(m_arrSeries)

        '#### Modified 8/12/2003 ######
        yBottom = r.Bottom - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)
        '#############################
        For iY = 0 To iSerie
            ' -1 means there is no previous point, so the first point of a series, and the first
            ' point after a gap, is not joined to anything.
            y1 = -1

            ' Index of the item within its series, passed to ValueCaption; it advances only when
            ' the item is handled without an exception.
            Dim intPtrNum As Integer = 0
            enums = CType(m_arrSeries(CInt(iY)), System.Collections.IEnumerable).GetEnumerator
            Do While enums.MoveNext

                Try
                    ' Items that are not arrays draw nothing and leave the previous point as it
                    ' was, so the line joins across them.
                    If IsArray(enums.Current) Then
                        If enums.Current(1) IsNot Nothing Then
                            ' Example: with the minimum at tick 0, a span of 1000 ticks, a width
                            ' of 400 and r.Left of 20, an item at tick 250 lands at
                            ' 250/1000*400+20 = 120.
                            xPos2 = (((enums.Current(0).Ticks - m_XAxisMinDateTime.Ticks) / dblAxisXRange * r.Width) + r.Left)

                            '#### Modified 8/12/2003 ######
                            yPos2 = yBottom - (((enums.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height))
                            '###############################

                            If y1 = -1 Then
                                ' The Y formula above reduces to r.Bottom minus (value - min) /
                                ' range * height, because the middle terms cancel; e.g. bottom
                                ' 200, height 100, min 0, range 50 and value 25 give 150. On the
                                ' first point of a segment the previous point is set to the
                                ' current one, so the DrawLine below draws a zero-length segment.
                                y1 = yPos2
                                x1 = xPos2
                            End If
                            ' A new pen per segment takes the series color, dash style and width,
                            ' and is disposed right after drawing.
                            Dim p As New Pen(m_arrSeriesColor(CInt(iY)))
                            p.DashStyle = m_arrSeriesLineStyle(CInt(iY)).DashStyle
                            p.Width = m_arrSeriesLineStyle(CInt(iY)).Width
                            _g.DrawLine(p, x1, y1, xPos2, yPos2) 'Mod 2/11/2003
                            p.Dispose()

                            If m_blnShowValues Or m_blnHotSpots Then
                                Dim vc As ValueCaption

                                ' A smaller y1 means the previous point sits higher on screen, so
                                ' the line falls into this point and the caption goes 10 pixels
                                ' above it. Otherwise, including a segment's first point where y1
                                ' equals yPos2, the caption goes 15 pixels below.
                                If y1 < yPos2 Then
                                    vc = New ValueCaption(iY, intPtrNum, xPos2, yPos2 - 10, enums.Current(1), xPos2, yPos2)
                                Else
                                    vc = New ValueCaption(iY, intPtrNum, xPos2, yPos2 + 15, enums.Current(1), xPos2, yPos2)
                                End If

                                ' Caption text is the date in m_HotSpotDateTimeFormat and the
                                ' value in m_HotSpotNumericFormat, joined by a colon.
                                vc.Caption = CDate(enums.Current(0)).ToString(m_HotSpotDateTimeFormat) & ":" & (CDbl(enums.Current(1))).ToString(m_HotSpotNumericFormat) 'Value field
                                m_vcc.AddCaption(vc)
                            End If

                            ' The current point becomes the start of the next segment.
                            x1 = xPos2
                            y1 = yPos2
                        Else
                            'no point drawn...
                            y1 = -1

                        End If
                    End If

                    intPtrNum += 1
                Catch ex As Exception

                End Try
            Loop
        Next
        ' The marker pass runs after every line is drawn, re-enumerating each series and
        ' recomputing the same positions; items with a Nothing value get no marker.
        If m_blnShowPoints Then
            For iY = 0 To iSerie
                enums = CType(Me.m_arrSeries(CInt(iY)), System.Collections.IEnumerable).GetEnumerator
                Do While enums.MoveNext
                    Try
                        xPos2 = (((enums.Current(0).Ticks - m_XAxisMinDateTime.Ticks) / dblAxisXRange * r.Width) + r.Left)

                        '#### Modified 8/12/2003 ######
                        yPos2 = yBottom - (((enums.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height))
                        '###############################             

                        If enums.Current(1) IsNot Nothing Then DrawPoint(xPos2, yPos2, CInt(iY))
                    Catch ex As Exception

                    End Try
                Loop
            Next

        End If
    End Sub

    ''' <summary>
    ''' Draws each item as a bubble centered at its X and Y values and sized by the absolute value
    ''' of its Z value. Positive Z gets a gradient fill; zero or negative Z gets a plain white fill.
    ''' Each item must be an array of X, Y and Z. The first item that is not an array ends the whole
    ''' method, leaving later items and series undrawn.
    ''' </summary>
    Private Sub m_DrawBubbleGraph(ByVal r As Rectangle)
        Dim iY, iSerie As Integer
        Dim xPos1, yPos1 As Double
        Dim dblBubbleRadius As Double
        Dim rect, rectShadow As Rectangle
        Dim dblAxisXRange, yBottom, dblBubbleMaxSizeShow As Double
        Dim Color1, Color2, ColorShadow1, ColorShadow2 As Color
        Dim enums As IEnumerator
        Dim oSF As New StringFormat

        ' Width of the largest Z value as text in the values font. A bubble wider than this holds
        ' its caption inside; a smaller one gets its caption above it.
        dblBubbleMaxSizeShow = _g.MeasureString(m_dblSeriesMaxZ.ToString("N"), m_ValuesFont).Width
        If Me.m_lngNumX = 0 Then Exit Sub

        iSerie = UBound(Me.m_arrSeries)

        dblAxisXRange = CDbl(r.Width / CDbl(m_lngNumX))
        Dim dblCalcThickness As Double = CDbl(0.75 / CDbl(iSerie + 1)) 'Baseline of thickness of bars...


        ' Pixel X of the middle value; X positions are offset from it, which reduces to r.Left +
        ' (x - min) / range * width, and Y works the same way from yBottom.
        xPos1 = CLng(r.Left + m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width)
        yBottom = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)
        oSF.Alignment = System.Drawing.StringAlignment.Far
        oSF.Alignment = System.Drawing.StringAlignment.Center
        oSF.LineAlignment = System.Drawing.StringAlignment.Center
        oSF.FormatFlags = StringFormatFlags.NoWrap

        For iY = 0 To iSerie
            Dim xPos2, yPos2 As Double
            Dim intPtrNum As Integer = 0
            enums = CType(m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator
            Do While enums.MoveNext
                Try
                    If Not IsArray(enums.Current) Then Exit Sub


                    m_CalculateColorRampFromItem(iY, intPtrNum, Color1, Color2, ColorShadow1, ColorShadow2, True, 0.2)
                    xPos2 = (((enums.Current(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width) - ((m_dblSeriesMiddleX / m_dblSeriesRangeX) * r.Width)) + xPos1


                    yPos2 = yBottom - (((enums.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height))

                    ' Size scales linearly with |Z| against m_dblSeriesRangeZ; e.g.
                    ' m_BubbleMaxRadius 40, Z of 5 and a Z range of 20 give 10 pixels. Sizes under
                    ' 1 are raised to 3 so tiny bubbles stay visible.
                    dblBubbleRadius = (m_BubbleMaxRadius * System.Math.Abs(enums.Current(2))) / m_dblSeriesRangeZ
                    If dblBubbleRadius < 1.0 Then dblBubbleRadius = 3


                    ' Square of side dblBubbleRadius centered on the point, so the value serves as
                    ' the bubble's diameter.
                    rect = New Rectangle(CLng(xPos2 - (dblBubbleRadius / 2)), CLng(yPos2 - (dblBubbleRadius / 2)), CLng(dblBubbleRadius), CLng(dblBubbleRadius))

                    If enums.Current(2) > 0 Then
                        ' The shadow is the same ellipse moved 5 pixels right and down, filled
                        ' with the shadow colors and painted first so the bubble covers most of
                        ' it.
                        If m_blnShadow Then
                            Dim path1 As New GraphicsPath()
                            rectShadow = Rectangle.FromLTRB(rect.X, rect.Y, rect.Right, rect.Bottom)
                            rectShadow.Offset(5, 5)
                            path1.AddEllipse(rectShadow)
                            Dim psb1 As New PathGradientBrush(path1)
                            psb1.SurroundColors = New Color() {ColorShadow2}
                            psb1.CenterColor = ColorShadow1

                            'Draw here
                            _g.FillBubble(psb1, rectShadow)
                            psb1.Dispose()
                            path1.Dispose()
                        End If
                        Dim path As New GraphicsPath()
                        path.AddEllipse(rect)

                        Dim psb As New PathGradientBrush(path)

                        ' Moving the gradient center a quarter of the size up and left places the
                        ' center color toward the top-left instead of the middle.
                        psb.CenterPoint = New PointF(xPos2 - (dblBubbleRadius / 4), yPos2 - (dblBubbleRadius / 4))
                        psb.SurroundColors = New Color() {Color1}
                        psb.CenterColor = Color2

                        'Draw here
                        _g.FillBubble(psb, rect)
                        psb.Dispose()
                        path.Dispose()
                    Else

                        'Can't fill a bubble with negative values... so let's draw an empty one to indicate which are the negative values.
                        Using sbWhite As New SolidBrush(Color.White)
                            _g.FillBubble(sbWhite, rect)
                        End Using
                    End If
                    ' Every bubble, filled or white, gets a faint black outline with alpha 32.
                    Using penEdge As New Pen(Color.FromArgb(32, 0, 0, 0), 1)
                        _g.DrawEllipse(penEdge, rect)
                    End Using

                    If m_blnShowValues Or m_blnHotSpots Then
                        Dim vc As ValueCaption

                        ' The caption is centered on the bubble when the bubble is larger than the
                        ' widest Z text. Otherwise it sits 15 pixels above the bubble's top edge,
                        ' with the point as anchor.
                        If dblBubbleRadius > dblBubbleMaxSizeShow Then

                            vc = New ValueCaption(iY, intPtrNum, xPos2, yPos2, enums.Current(2))

                        Else
                            vc = New ValueCaption(iY, intPtrNum, xPos2, (yPos2 - 15) - (dblBubbleRadius / 2), enums.Current(2), xPos2, yPos2)
                        End If
                        ' The bubble's square is registered as a circular hot-spot zone for the
                        ' caption.
                        vc.AddZoneCircle(rect)
                        m_vcc.AddCaption(vc)
                    End If

                Catch ex As Exception

                End Try
                ' Outside the Try, so the item index counts every item, even one that threw.
                intPtrNum += 1
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Draws the series as stacked bars, one column per X index. Each bar's height is its absolute
    ''' value divided by m_arrSeriesSum for that column, times r.Height. Three passes share the
    ''' per-column stack height yp: one sums the bar heights, one draws shadows from a copy, and one
    ''' draws the bars. Series 0 ends up on top of each stack and the last series at the bottom.
    ''' </summary>
    Private Sub m_DrawAcumGraph(ByVal r As Rectangle)
        Dim oSF As New StringFormat
        Dim iY, iSerie As Integer
        Dim yPos1, yPos2 As Double
        Dim dblBarHeight, dblAxisXRange, dblBarXThickness, xPos1 As Double
        Dim rect, rectShadow As Rectangle
        Dim Color1, Color2, ColorShadow1, ColorShadow2 As Color
        Dim enums As IEnumerator

        If Me.m_lngNumX = 0 Then Exit Sub

        iSerie = UBound(Me.m_arrSeries)
        ' Slot width per X index; e.g. a width of 400 with 8 columns gives 50, and each bar starts
        ' at r.Left + 25 minus half its thickness, centered in its slot.
        dblAxisXRange = CDbl(r.Width / CDbl(m_lngNumX))
        dblBarXThickness = Me.m_sngCalcThickness(dblAxisXRange)

        oSF.Alignment = StringAlignment.Center
        oSF.LineAlignment = System.Drawing.StringAlignment.Center

        Dim ti As Integer
        ' Holds m_lngNumX + 1 entries, since the bound is inclusive. An item whose index goes past
        ' it throws, and the Catch skips that item.
        Dim yp(CInt(m_lngNumX)) As Double

        For iY = 0 To iSerie
            ti = -1
            enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator

            Do While enums.MoveNext
                Try
                    ti += 1

                    ' A zero column sum gives a height of 0 instead of dividing by zero.
                    If m_arrSeriesSum(ti) <> 0 Then
                        dblBarHeight = (Math.Abs(enums.Current) / m_arrSeriesSum(ti)) * r.Height
                        If dblBarHeight <= 0 Then dblBarHeight = 0

                    Else
                        dblBarHeight = 0
                    End If

                    ' After this pass yp(ti) is the full stack height of column ti. Example:
                    ' values 4 and 6 with a column sum of 10 and a height of 200 give 80 and 120,
                    ' so yp is 200.
                    yp(ti) += dblBarHeight
                Catch ex As Exception

                End Try
            Loop
        Next
        If Me.m_blnShadow Then
            '----------------------------------------------------------------------- 'Shadows
            Dim typ As Double()
            ' The shadow pass works on a copy because yp must still hold the full stack heights
            ' for the bar pass.
            typ = CType(yp.Clone(), Double())
            For iY = 0 To iSerie
                xPos1 = r.Left + (dblAxisXRange / 2) - (dblBarXThickness / 2) 'Mod 8/9/2003
                ti = -1
                enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator
                Do While enums.MoveNext
                    Try
                        ti += 1

                        '###########  Modified 7/9/2003
                        m_CalculateColorRampFromItem(iY, ti, Color1, Color2, ColorShadow1, ColorShadow2)
                        ' ###############################

                        If m_arrSeriesSum(ti) <> 0 Then

                            dblBarHeight = (Math.Abs(enums.Current) / m_arrSeriesSum(ti)) * r.Height
                            If dblBarHeight <= 0 Then dblBarHeight = 0

                        Else
                            dblBarHeight = 0
                        End If

                        If CInt(dblBarHeight) > 0 Then
                            ' The top of this bar is the remaining stack height. Continuing the
                            ' example, series 0 starts 200 above the bottom with height 80, then
                            ' series 1 starts 120 above with height 120.
                            rect = New Rectangle(CLng(xPos1), r.Bottom - CInt(typ(ti)), CLng(dblBarXThickness), CLng(dblBarHeight))
                            m_DrawRectShadow(rect, Color1, Color2)
                        End If

                        ' Lowering the remaining height by this bar puts the next series directly
                        ' beneath it; this happens even when the shadow was skipped for rounding
                        ' under one pixel.
                        typ(ti) -= dblBarHeight
                    Catch ex As Exception

                    End Try
                    ' Advances outside the Try, so columns stay aligned even when an item throws.
                    xPos1 += dblAxisXRange
                Loop
            Next
        End If
        '-------------------------------------------------------------------------

        For iY = 0 To iSerie
            xPos1 = r.Left + (dblAxisXRange / 2) - (dblBarXThickness / 2) 'Mod 8/9/2003
            ti = -1
            enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator
            Do While enums.MoveNext
                Try
                    ti += 1

                    '###########  Modified 7/9/2003
                    m_CalculateColorRampFromItem(iY, ti, Color1, Color2, ColorShadow1, ColorShadow2)
                    ' ###############################

                    If m_arrSeriesSum(ti) <> 0 Then

                        dblBarHeight = (Math.Abs(enums.Current) / m_arrSeriesSum(ti)) * r.Height
                        If dblBarHeight <= 0 Then dblBarHeight = 0

                    Else
                        dblBarHeight = 0
                    End If

                    If CInt(dblBarHeight) > 0 Then

                        ' Same stacking as the shadow pass, now reading and lowering yp itself.
                        rect = New Rectangle(CLng(xPos1), CLng(r.Bottom - yp(ti)), CLng(dblBarXThickness), CLng(dblBarHeight))
                        Using lgb As New LinearGradientBrush(rect, Color1, Color2, LinearGradientMode.Vertical)
                            _g.FillRectangle(lgb, rect)
                        End Using
                        _g.DrawRectangle(m_arrSeriesBorderStyle(iY), rect)

                        If m_blnShowValues Or m_blnHotSpots Then
                            ' The caption sits at the bar's center and shows the absolute value;
                            ' the bar rectangle becomes its hot-spot zone.
                            Dim vc As New ValueCaption(CInt(iY), ti, xPos1 + (dblBarXThickness / 2), CInt(r.Bottom - yp(ti) + (dblBarHeight / 2)), Math.Abs(CDbl(enums.Current)))

                            'Modified 9/1/2004
                            vc.AddZoneRectangle(rect)
                            m_vcc.AddCaption(vc)
                        End If
                    End If

                    yp(ti) -= dblBarHeight
                Catch ex As Exception

                End Try
                xPos1 += dblAxisXRange
            Loop
        Next

    End Sub

    ''' <summary>
    ''' Draws the same three-pass stacked bars as m_DrawAcumGraph. Here every bar is scaled by the
    ''' single m_dblSeriesMaxYAcum instead of its column's sum, so column heights differ and share
    ''' one scale. When that maximum is zero, nothing is stacked or drawn.
    ''' </summary>
    Private Sub m_DrawAcumFixedGraph(ByVal r As Rectangle)

        Dim oSF As New StringFormat
        Dim iY, iSerie As Integer
        Dim yPos1, yPos2 As Double
        Dim dblBarHeight, dblAxisXRange, dblBarXThickness, xPos1 As Double
        Dim rect, rectShadow As Rectangle
        Dim Color1, Color2, ColorShadow1, ColorShadow2 As Color
        Dim enums As IEnumerator
        Dim ti As Integer

        If Me.m_lngNumX = 0 Then Exit Sub
        iSerie = UBound(Me.m_arrSeries)
        ' Slot width per X index; each bar is centered in its slot as in m_DrawAcumGraph.
        dblAxisXRange = r.Width / m_lngNumX
        dblBarXThickness = Me.m_sngCalcThickness(dblAxisXRange)
        oSF.Alignment = StringAlignment.Center
        oSF.LineAlignment = System.Drawing.StringAlignment.Center

        Dim yp(CInt(m_lngNumX)) As Double

        '------------------------------------------------------------------------- 'Accum
        For iY = 0 To iSerie
            ti = -1
            enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator
            Do While enums.MoveNext
                Try
                    ti += 1

                    If m_dblSeriesMaxYAcum <> 0 Then
                        ' Example: a maximum of 20, a value of 5 and a height of 200 give a
                        ' 50-pixel bar; only positive heights are added to the stack.
                        dblBarHeight = (Math.Abs(enums.Current) / m_dblSeriesMaxYAcum) * r.Height
                        If dblBarHeight > 0 Then yp(ti) += dblBarHeight
                    End If
                Catch ex As Exception

                End Try
            Loop
        Next

        If Me.m_blnShadow Then
            '----------------------------------------------------------------------- 'Shadows
            Dim typ As Double()
            ' The copy keeps yp intact for the bar pass.
            typ = CType(yp.Clone(), Double())

            For iY = 0 To iSerie
                xPos1 = r.Left + (dblAxisXRange / 2) - (dblBarXThickness / 2) 'Mod 4/21/2004
                ti = -1
                enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator

                Do While enums.MoveNext
                    Try
                        ti += 1

                        '###########  Modified 7/9/2003
                        m_CalculateColorRampFromItem(iY, ti, Color1, Color2, ColorShadow1, ColorShadow2)
                        ' ###############################

                        If m_dblSeriesMaxYAcum <> 0 Then
                            dblBarHeight = CDbl((Math.Abs(enums.Current) / m_dblSeriesMaxYAcum) * r.Height)
                            ' Only bars with a positive height draw a shadow and lower the
                            ' remaining height, matching what the summing pass added.
                            If dblBarHeight > 0 Then
                                rect = New Rectangle(CLng(xPos1), CLng(r.Bottom - typ(ti)), CLng(dblBarXThickness), CLng(dblBarHeight))
                                m_DrawRectShadow(rect, Color1, Color2)
                                typ(ti) -= dblBarHeight
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    xPos1 += dblAxisXRange
                Loop
            Next
        End If
        '-------------------------------------------------------------------------

        For iY = 0 To iSerie
            xPos1 = r.Left + (dblAxisXRange / 2) - (dblBarXThickness / 2) 'Mod 8/9/2003
            ti = -1
            enums = CType(Me.m_arrSeries(iY), System.Collections.IEnumerable).GetEnumerator
            Do While enums.MoveNext
                Try
                    ti += 1
                    '###########  Modified 7/9/2003
                    m_CalculateColorRampFromItem(iY, ti, Color1, Color2, ColorShadow1, ColorShadow2)
                    ' ###############################

                    If m_dblSeriesMaxYAcum <> 0 Then
                        dblBarHeight = CDbl((Math.Abs(enums.Current) / m_dblSeriesMaxYAcum) * r.Height)
                        If dblBarHeight > 0 Then

                            ' The top is the remaining stack height, so series 0 lands on top and
                            ' later series stack below it.
                            rect = New Rectangle(CLng(xPos1), CLng(r.Bottom - yp(ti)), CLng(dblBarXThickness), CLng(dblBarHeight))
                            Using lgb As New LinearGradientBrush(rect, Color1, Color2, LinearGradientMode.Vertical)
                                _g.FillRectangle(lgb, rect)
                            End Using
                            _g.DrawRectangle(m_arrSeriesBorderStyle(iY), rect)

                            If m_blnShowValues Or m_blnHotSpots Then
                                Dim vc As New ValueCaption(CInt(iY), ti, (xPos1 + (dblBarXThickness / 2)), (r.Bottom - yp(ti) + (dblBarHeight / 2)), Math.Abs(CDbl(enums.Current)))

                                'Modified 9/1/2004
                                vc.AddZoneRectangle(rect)

                                m_vcc.AddCaption(vc)
                            End If
                            ' Lowered only for drawn bars, mirroring the summing pass, so the next
                            ' series starts right under this one.
                            yp(ti) -= dblBarHeight
                        End If
                    End If
                Catch ex As Exception

                End Try
                ' Advances outside the Try, so every item moves one slot to the right whether or
                ' not it was drawn.
                xPos1 += dblAxisXRange
            Loop
        Next
    End Sub

#End Region

#Region "test"

#End Region
End Class
End Namespace
