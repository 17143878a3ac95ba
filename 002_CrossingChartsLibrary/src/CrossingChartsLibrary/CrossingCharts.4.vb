' Draws grouped bar, candlestick and high-low-close charts onto the shared graphics object _g,
' inside a plot rectangle passed in by the caller. Each routine gives every X position a slot of
' r.Width / m_lngNumX pixels and places the series side by side inside that slot. Values become
' pixel offsets through m_dblSeriesMinY, m_dblSeriesRangeY and m_dblSeriesMiddleY, measured from a
' shared baseline. When values or hot spots are enabled, each drawn item adds a ValueCaption with
' its zone rectangle to m_vcc. Shadows are painted in a separate earlier pass, so the main shapes
' cover them.
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl

    'custom properties:

#Region "Line/Bar/Block Charts"
    ''' <summary>
    ''' Draws one bar per non-Nothing item for every series in m_arrSeries. Bars above the baseline
    ''' grow up from it, and bars below it grow down. Nothing is drawn when m_lngNumX is zero.
    ''' </summary>
    Private Sub m_DrawBarGraph(ByVal r As Rectangle)
        Dim a, b, c, d, width, e As Long
        Dim x, y As Double
        Dim bar As Rectangle
        Dim zcStart, zcEnd, zcFront, zcBack As Color
        Dim sng As Double
        Dim o As System.Collections.IEnumerator
        Dim sf As New StringFormat

        ' Half the series gap is left empty on each side of a slot, so the bar group is centred in
        ' it.
        sng = m_sngSeriesGap / 2

        If m_lngNumX Then
            c = UBound(m_arrSeries)

            ' Slot width per X position. For example, r.Width 400 and m_lngNumX 4 give x = 100.
            x = CDbl(r.Width) / CDbl(m_lngNumX)

            ' With x = 100, a gap of 0.2 and two series (c = 1), each bar is CLng(100 * 0.8 / 2) =
            ' 40 pixels wide. The result is clamped to 1 so very narrow slots still show a bar.
            width = CLng(x * ((1.0 - m_sngSeriesGap) / (c + 1)))
            If width < 1 Then width = 1

            ' Pixel row of the baseline, which every bar starts from. When m_dblSeriesMiddleY is
            ' 0, this is simply r.Bottom.
            e = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            sf.LineAlignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap


            ' Shadow pass. It uses the same geometry as the main pass below, so each shadow lines
            ' up with its bar.
            If m_blnShadow Then
                For a = 0 To c
                    b = 0

                    o = m_arrSeries(a).GetEnumerator

                    Do While o.MoveNext
                        Try
                            If Not o.Current Is Nothing Then
                                Me.m_CalculateColorRampFromItem(a, b, zcStart, zcEnd, zcFront, zcBack, True, 0.2)


                                ' The left edge is the slot start plus the half gap plus one bar
                                ' width per earlier series. With the numbers above, series 1 at
                                ' item 2 lands at r.Left + 40 + 10 + 200.
                                y = CDbl(r.Left + width * a) + (x * sng) + (b * x)

                                ' Signed bar height in pixels relative to the middle value. For
                                ' example, r.Height 200, min 0, range 100, middle 0 and value 30
                                ' give d = 60.
                                d = CLng(((o.Current - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                                ' Negative bars hang below the baseline, so the shadow colours are
                                ' swapped to match the reversed gradient.
                                If d < 0 Then
                                    bar = New Rectangle(CInt(y), e, width, -d)
                                    Me.m_DrawRectShadow(bar, zcBack, zcFront)
                                Else
                                    ' A zero value is raised to 1 pixel so the bar stays visible
                                    ' and gets a hot-spot zone.
                                    If d = 0 Then d = 1
                                    bar = New Rectangle(CInt(y), e - d, width, d)
                                    Me.m_DrawRectShadow(bar, zcFront, zcBack)
                                End If

                            End If
                        Catch ex As Exception
                        End Try
                        ' b is advanced even for Nothing items or failed items, so later values
                        ' keep their own X slot.
                        b += 1
                    Loop
                Next
            End If

            For a = 0 To c
                b = 0
                o = m_arrSeries(a).GetEnumerator
                Do While o.MoveNext
                    Try
                        If Not o.Current Is Nothing Then
                            Me.m_CalculateColorRampFromItem(a, b, zcStart, zcEnd, zcFront, zcBack, True, 0.2)

                            y = CDbl(r.Left + width * a) + (x * sng) + (b * x)

                            d = CLng(((o.Current - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            If d < 0 Then
                                bar = New Rectangle(CInt(y), e, width, -d)
                                ' A downward bar uses the gradient with end and start colours
                                ' swapped, which mirrors the upward bars.
                                Using lgb As New LinearGradientBrush(bar, zcEnd, zcStart, LinearGradientMode.Vertical)
                                    _g.FillRectangle(lgb, bar)
                                End Using
                            Else
                                If d = 0 Then d = 1
                                bar = New Rectangle(CInt(y), e - d, width, d)
                                ' When a fill style has been set, a series without an entry in
                                ' m_arrSeriesFillStyle gets no fill at all, only the border drawn
                                ' below.
                                If Me.m_blnSeriesFillStyleSet Then
                                    If (IsArray(Me.m_arrSeriesFillStyle) AndAlso (UBound(Me.m_arrSeriesFillStyle) >= a)) Then

                                        _g.FillRectangle(Me.m_arrSeriesFillStyle(a), bar)
                                    End If
                                Else
                                    Using lgb As New LinearGradientBrush(bar, zcStart, zcEnd, LinearGradientMode.Vertical)
                                        _g.FillRectangle(lgb, bar)
                                    End Using
                                End If
                            End If


                            ' The border is drawn after the fill so it stays on top.
                            _g.DrawRectangle(Me.m_arrSeriesBorderStyle(a), bar)


                            ' The caption text sits 10 pixels beyond the bar's free end: below a
                            ' downward bar, where bar.Top - d equals e - d, or above an upward
                            ' one. The second point anchors at that same free end.
                            If (Me.m_blnShowValues Or Me.m_blnHotSpots) Then
                                Dim v As ValueCaption
                                If d < 0 Then
                                    v = New ValueCaption(a, b, bar.Left + bar.Width / 2, bar.Top - d + 10, CStr(o.Current), bar.Left + bar.Width / 2, bar.Top - d)
                                Else
                                    v = New ValueCaption(a, b, bar.Left + bar.Width / 2, bar.Top - 10, CStr(o.Current), bar.Left + bar.Width / 2, bar.Top)
                                End If
                                v.AddZoneRectangle(bar)
                                Me.m_vcc.AddCaption(v)
                            End If


                        End If

                    Catch ex As Exception

                    End Try
                    b += 1

                Loop
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each item must be an array of four values. Indexes 0 and 1 are the wick ends, and indexes 2
    ''' and 3 are the body ends. A body where item(3) is greater than item(2) is drawn lighter, and
    ''' any other body is drawn darker.
    ''' </summary>
    Private Sub m_DrawCandleStick(ByVal r As Rectangle)
        Dim a As Integer
        Dim b, c, d, y, z As Long
        Dim x, width, block As Double
        Dim bar As Rectangle
        Dim zcStart, zcEnd, zcFront, zcBack As Color
        Dim o As System.Collections.IEnumerator
        Dim sf As New StringFormat

        If m_lngNumX Then
            a = UBound(m_arrSeries)

            x = CDbl(r.Width) / CDbl(m_lngNumX)

            ' Three quarters of each slot is shared among the series, with at least 1 pixel each.
            ' The remaining quarter is split so that one eighth pads the left side of the slot.
            width = Math.Max(CDbl(x * (0.75 / (a + 1))), 1.0)

            ' Baseline pixel row that the wick and body offsets are subtracted from.
            y = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap


            If Me.m_blnShadow Then
                For a = 0 To UBound(m_arrSeries)
                    ' Start of this series' column in the first slot. It then moves by x for each
                    ' item.
                    block = r.Left + (width * a) + (x * 0.125)

                    o = m_arrSeries(a).GetEnumerator
                    Do While o.MoveNext
                        Try
                            ' A non-array item ends the whole routine, not just this series. In
                            ' this shadow pass, that also means the main pass never runs.
                            If Not IsArray(o.Current) Then
                                Exit Sub
                            Else
                                'color:
                                If o.Current(3) > o.Current(2) Then
                                    Call Me.m_CalculateColorRampFromColor(ControlPaint.Light(Me.m_arrSeriesColor(a), 0.2F), zcStart, zcEnd, zcFront, zcBack, True)
                                Else
                                    Call Me.m_CalculateColorRampFromColor(ControlPaint.Dark(Me.m_arrSeriesColor(a), 0.2F), zcStart, zcEnd, zcFront, zcBack, True)
                                End If

                                'graph points:
                                c = CLng(((o.Current(0) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                                d = CLng(((o.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                                b = CLng(((o.Current(2) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                                z = CLng(((o.Current(3) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))


                                ' The body spans from the larger of the two offsets down to the
                                ' smaller one. Its top is at y minus the larger offset, which
                                ' works whichever end is higher.
                                If b > z Then
                                    bar = New Rectangle(CInt(block), CInt(y - b), CInt(width), CInt(b - z))
                                Else
                                    ' An equal open and close gets a 1-pixel body so it can still
                                    ' be seen and hit-tested.
                                    If b = z Then z += 1
                                    bar = New Rectangle(CInt(block), CInt(y - z), CInt(width), CInt(z - b))
                                End If

                                Me.m_DrawRectShadow(bar, zcStart, zcEnd)

                            End If
                        Catch ex As Exception

                        End Try
                        ' The column always moves to the next slot, even when an item failed.
                        block += x

                    Loop
                Next
            End If

            ' Main pass. It repeats the shadow geometry and adds the wick, the fill, the border
            ' and the captions.
            For a = 0 To UBound(m_arrSeries)
                block = r.Left + (width * a) + (x * 0.125)

                ' cnt is the caption index. It counts only items that reached the end of
                ' processing, unlike block, which advances for every item.
                Dim cnt As Integer = 0
                o = m_arrSeries(a).GetEnumerator
                Do While o.MoveNext
                    Try

                        If Not IsArray(o.Current) Then
                            Exit Sub
                        Else
                            'color:
                            If o.Current(3) > o.Current(2) Then
                                Call Me.m_CalculateColorRampFromColor(ControlPaint.Light(Me.m_arrSeriesColor(a), 0.2F), zcStart, zcEnd, zcFront, zcBack, True)
                            Else
                                Call Me.m_CalculateColorRampFromColor(ControlPaint.Dark(Me.m_arrSeriesColor(a), 0.2F), zcStart, zcEnd, zcFront, zcBack, True)
                            End If

                            'graph points:
                            c = CLng(((o.Current(0) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            d = CLng(((o.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            b = CLng(((o.Current(2) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            z = CLng(((o.Current(3) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))


                            If b > z Then
                                bar = New Rectangle(CInt(block), CInt(y - b), CInt(width), CInt(b - z))
                            Else
                                If b = z Then z += 1
                                bar = New Rectangle(CInt(block), CInt(y - z), CInt(width), CInt(z - b))
                            End If


                            ' The wick is drawn before the body, so the body fill covers the part
                            ' of the line that lies inside it.
                            Using pn As New Pen(Color.Black, 2.0F)
                                _g.DrawLine(pn, CSng(bar.Left + bar.Width / 2), CSng(y - c), CSng(bar.Left + bar.Width / 2), CSng(y - d))
                            End Using
                            Using lgb As New LinearGradientBrush(bar, zcEnd, zcStart, LinearGradientMode.Vertical)
                                _g.FillRectangle(lgb, bar)
                            End Using
                            _g.DrawRectangle(Me.m_arrSeriesBorderStyle(a), bar)

                            If (Me.m_blnShowValues Or Me.m_blnHotSpots) Then
                                Dim v As ValueCaption
                                ' Inside placement centres the numeric difference item(3) minus
                                ' item(2) on the body. The outside placements put the text 10
                                ' pixels beyond a wick end and anchor it at y - z.
                                If Me.m_ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
                                    v = New ValueCaption(a, cnt, CSng(bar.Left + bar.Width / 2), CSng(bar.Top + bar.Height / 2), CSng(o.Current(3) - o.Current(2)))
                                Else
                                    ' A falling candle puts its label below the index 0 wick end,
                                    ' and a rising one puts it above the index 1 end.
                                    If o.Current(3) < o.Current(2) Then
                                        v = New ValueCaption(a, cnt, bar.Left + bar.Width / 2, y - c + 10, CStr(o.Current(3) - o.Current(2)), bar.Left + bar.Width / 2, y - z)
                                    Else
                                        v = New ValueCaption(a, cnt, bar.Left + bar.Width / 2, y - d - 10, CStr(o.Current(3) - o.Current(2)), bar.Left + bar.Width / 2, y - z)
                                    End If
                                End If

                                v.AddZoneRectangle(bar)
                                Me.m_vcc.AddCaption(v)
                            End If

                            cnt += 1
                        End If
                    Catch ex As Exception

                    End Try
                    block += x

                Loop
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws each item of every series as a vertical line between values 0 and 1. A tick runs right
    ''' from the centre of that line at value 2.
    ''' </summary>
    Private Sub m_DrawHighLowClose(ByVal r As Rectangle)
        Dim a, b, c, d, e As Long
        Dim x, y, z As Double
        Dim o As System.Collections.IEnumerator
        Dim sf As New StringFormat

        If m_lngNumX Then
            ' b first holds the last series index and is reused inside the loop for the value 2
            ' offset. This is safe because a VB For loop reads its limit once, when the loop
            ' starts.
            b = UBound(m_arrSeries)

            x = CDbl(r.Width) / CDbl(m_lngNumX)

            ' The per-series width uses the same three-quarter share as the candlesticks. Unlike
            ' there, it is not clamped to 1 pixel.
            y = x * (0.75 / (b + 1))
            e = CLng(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap


            For a = 0 To b
                ' Left edge of this series inside the first slot, after the one-eighth padding. It
                ' then moves by x for each item.
                z = r.Left + (y * a) + (x * 0.125)
                Dim i As Integer = 0
                o = m_arrSeries(a).GetEnumerator
                Do While o.MoveNext
                    Try
                        If Not IsArray(o.Current) Then
                            Exit Sub
                        Else
                            ' d and c are the offsets for values 0 and 1, and b is the offset for
                            ' value 2. All are measured from the baseline e.
                            d = CLng(((o.Current(0) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            c = CLng(((o.Current(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                            b = CLng(((o.Current(2) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))

                            Using pn As New Pen(Me.m_arrSeriesColor(a), 2.0F)
                                ' The vertical line sits at the centre of the series' column.
                                _g.DrawLine(pn, CSng(z + y / 2), CSng(e - d), CSng(z + y / 2), CSng(e - c))
                                ' The tick runs from the column centre to z + y / 1.5. That is one
                                ' sixth of the column width to the right of centre.
                                _g.DrawLine(pn, CSng(z + y / 2), CSng(e - b), CSng(z + (y / 1.5)), CSng(e - b))
                            End Using


                            If (Me.m_blnShowValues Or Me.m_blnHotSpots) Then
                                ' The label shows value 2 and is placed 10 pixels below the value
                                ' 0 end of the line. It is anchored at the value 2 tick.
                                m_vcc.AddCaption(New ValueCaption(a, i, z + y / 2, e - d + 10, CStr(o.Current(2)), z + y / 2, e - b))
                            End If

                            i += 1
                        End If
                    Catch ex As Exception
                        ' Unlike the other charts, a failing item writes the exception text to the
                        ' debug output, then the loop goes on.
                        System.Diagnostics.Debug.WriteLine(ex.ToString)
                    End Try
                    ' z advances for every item, including failed ones, so each value stays in its
                    ' own X slot.
                    z += x

                Loop
            Next
        End If

    End Sub
#End Region 'CHARTS:
End Class
End Namespace
