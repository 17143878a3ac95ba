' Draws parts of a chart onto the shared graphics object _g. One part is a horizontal tornado
' chart, with bars growing left and right from a centre line. The rest is the frame of a slanted
' pseudo-3D chart: walls, grid, axis labels, a zero plane and the top and right faces.
' m_DrawTornadoGraph paints background bands, grid lines and axis labels, then optional shadows
' and then gradient bars, and registers each bar as a ValueCaption in m_vcc. The three
' m_DrawGrid3d methods share the slant offsets m_sngSlantX/m_sngSlantY, the series range fields
' and the GraphicsPath field gp, which each of them rebuilds before use.
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable
    'Main object

    'VARIABLES--------------------------------------------------


    '---------------------------
    'PRIVATE VARIABLES----------
    '---------------------------

#Region "Tornado Graphs"
    ''' <summary>
    ''' Rows are categories, each dblLocalYStep tall. Series 0 is always negated, so its bars grow
    ''' left of intXMidPos; series 1 and 2 grow right and share the same rows. Background, grid and
    ''' labels are drawn before the bars, so the bars cover them.
    ''' </summary>
    Private Sub m_DrawTornadoGraph(ByVal r As Rectangle)
        Dim intSeries As Long
        Dim x As Long
        Dim intLenghtTickBar As Double
        Dim dblLocalYStep As Double
        Dim dblLocalYPos As Double
        Dim dblLocalXStep As Double
        Dim cStart As Color
        Dim cEnd As Color
        Dim co As Color, cp As Color
        Dim cm As Color
        Dim stBar As Rectangle
        Dim col As System.Collections.ICollection
        Dim en As System.Collections.IEnumerator
        Dim strLabelStyle As New StringFormat()

        ' With no rows there is nothing to draw, and the row height below would divide by zero.
        If m_lngNumX = 0 Then Exit Sub
        ' At most series 0, 1 and 2 are drawn, whatever UBound(m_arrSeries) is.
        intSeries = Math.Min(UBound(m_arrSeries), 2)
        dblLocalYStep = r.Height / m_lngNumX
        intLenghtTickBar = m_sngCalcThickness(dblLocalYStep)

        Dim intXMidPos As Long
        ' Pixel x of the centre line: (middle + range/2) / range of the width. Example: middle 0,
        ' range 200, width 400 gives r.Left + 200.
        intXMidPos = CInt(r.Left + CDbl(m_dblSeriesMiddleY + m_dblSeriesRangeY / 2) / CDbl(m_dblSeriesRangeY) * r.Width)
        ' Far alignment makes rotated labels end at their anchor point instead of centring on it.
        If m_blnYAxisLabelsRotated Then
            strLabelStyle.Alignment = StringAlignment.Far
        Else
            strLabelStyle.Alignment = StringAlignment.Center
        End If

        Dim i As Long
        Dim intXPos As Long
        Dim j As Long
        Dim colorBackground As Color

        Dim penDot As Pen
        penDot = New Pen(m_YAxisColor)
        penDot.DashStyle = Drawing2D.DashStyle.Dot
        If m_lngNumDividersY > 0 Then
            ' Loops from 0 to m_lngNumDividersY inclusive, so N dividers give N+1 lines. Example:
            ' N=4 and width 400 puts lines at r.Left + 0, 100, 200, 300 and 400.
            For i = 0 To m_lngNumDividersY
                intXPos = CInt(r.Left + i * r.Width / m_lngNumDividersY)

                ' Bands fill only the gaps between lines, hence i < N. Columns alternate principal
                ' and secondary colour by parity.
                If CBool(m_WallsBackStyle) And i < m_lngNumDividersY Then
                    If i Mod 2 = 0 Then
                        colorBackground = m_WallsBackColorPrincipal
                    Else
                        colorBackground = m_WallsBackColorSecondary
                    End If
                    If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS Then
                        Using brBand As New SolidBrush(colorBackground)
                            _g.FillRectangle(brBand, Rectangle.FromLTRB(intXPos, r.Top, CInt(r.Left + (i + 1) * r.Width / m_lngNumDividersY), r.Bottom))
                        End Using
                    Else
                        ' Checkerboard mode fills one cell per row, shifted up by an eighth of a
                        ' row. After each cell the colour is set from (i+j) parity for the next
                        ' cell. Trace: column 0 starts principal, then secondary, principal, and
                        ' so on; column 1 starts secondary.
                        For j = 0 To m_lngNumX - 1
                            dblLocalYPos = r.Top + j * dblLocalYStep - (dblLocalYStep * 0.125)
                            Using brCell As New SolidBrush(colorBackground)
                                _g.FillRectangle(brCell, Rectangle.FromLTRB(intXPos, CInt(dblLocalYPos), CInt(r.Left + (i + 1) * r.Width / m_lngNumDividersY), CInt(r.Top + (j + 1) * dblLocalYStep - (dblLocalYStep * 0.125))))
                            End Using
                            If (i + j) Mod 2 = 0 Then
                                colorBackground = m_WallsBackColorSecondary
                            Else
                                colorBackground = m_WallsBackColorPrincipal
                            End If
                        Next j
                    End If
                End If
                ' Full-height grid line, then a short dotted tick of m_YAxisTickLength below the
                ' plot.
                _g.DrawLine(m_GridLineStyle, CSng(intXPos), CSng(r.Top), CSng(intXPos), CSng(r.Bottom))
                _g.DrawLine(penDot, CSng(intXPos), CSng(r.Bottom), CSng(intXPos), CSng(r.Bottom + m_YAxisTickLength))

                Dim dblCaption As Double
                Dim rectCaption As RectangleF
                Dim sF As SizeF
                ' Labels mirror around the centre because both sides show magnitudes. Example: max
                ' 100 and N=4 give 100, 50, 0, 50, 100.
                dblCaption = Math.Abs(CDbl(CDbl(i) * m_dblSeriesMaxY * 2 / CDbl(m_lngNumDividersY) - m_dblSeriesMaxY))
                If m_blnYAxisLabelsRotated Then
                    sF = _g.MeasureString(dblCaption.ToString(m_YAxisNumericFormat), m_YAxisValuesFont)
                    ' The origin moves left and down by width/√2 so that the text, turned -45°
                    ' about its top-left, ends near the divider. The box is then reset to the new
                    ' origin.
                    rectCaption = New RectangleF(CSng(intXPos - sF.Width / 1.4142), CSng(r.Bottom + 10 + sF.Width / 1.4142), CSng(sF.Width), CSng(sF.Height))
                    _g.TranslateTransform(rectCaption.Left, rectCaption.Top)
                    _g.RotateTransform(-45.0!)
                    rectCaption = New RectangleF(0, 0, rectCaption.Width, rectCaption.Height)
                Else
                    ' Unrotated label box is one divider-gap wide, centred on the line, 10 px
                    ' below the plot and 20 px tall.
                    rectCaption = New RectangleF(CSng(intXPos - CDbl(r.Width / m_lngNumDividersY / 2)), CSng(r.Bottom + 10), CSng(CDbl(r.Width / m_lngNumDividersY)), 20)
                End If
                Using brCaption As New SolidBrush(m_YAxisColor)
                    _g.DrawString(dblCaption.ToString(m_YAxisNumericFormat), m_YAxisValuesFont, brCaption, rectCaption, strLabelStyle)
                End Using

                ' Clears the translate and rotate from the rotated branch so the next divider
                ' starts from untransformed coordinates.
                _g.ResetTransform()
            Next i
        End If
        penDot.Dispose()
        strLabelStyle.Alignment = StringAlignment.Center

        If m_blnShowDividersX Then
            For x = 1 To m_lngNumX - 1
                ' Horizontal separators go only between rows (1 to N-1) and are rounded to whole
                ' pixels.
                dblLocalYPos = CInt(r.Top + x * dblLocalYStep)
                _g.DrawLine(m_GridLineStyle, r.Left, CSng(dblLocalYPos), r.Right, CSng(dblLocalYPos))
            Next x
        End If
        If m_blnXAxis Then
            '*'*** X-AXIS *'*
            strLabelStyle.FormatFlags = StringFormatFlags.NoClip
            ' Category labels sit left of the plot. This mode draws them unrotated, right-aligned
            ' and vertically centred on their row, with the box ending 10 px before r.Left.
            If m_blnXAxisLabelsRotated90 Then
                strLabelStyle.Alignment = StringAlignment.Far

                Dim intW As Integer, intH As Integer
                Dim rectLabel As RectangleF
                Dim sF As SizeF
                ' The bound is the smaller of the legend's last index and the last row, so a
                ' shorter or longer legend never indexes past either.
                For x = 0 To Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                    sF = _g.MeasureString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont)
                    intW = CInt(sF.Width + 10)
                    sF = _g.MeasureString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont)
                    intH = CInt(sF.Height)
                    rectLabel = New RectangleF(CSng(r.Left - intW - 10), CSng(r.Top + x * dblLocalYStep + dblLocalYStep / 2 - intH / 2), CSng(intW), CSng(intH))
                    Using brLabel As New SolidBrush(m_XAxisColor)
                        _g.DrawString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont, brLabel, rectLabel, strLabelStyle)
                    End Using
                Next x

            ElseIf m_blnXAxisLabelsRotated Then
                strLabelStyle.Alignment = StringAlignment.Far


                Dim intW As Integer, intH As Integer
                Dim rectLabel As RectangleF
                Dim sF As SizeF
                For x = 0 To Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                    sF = _g.MeasureString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont)
                    intW = CInt(sF.Width + 10)
                    ' The layout box width is capped at m_intXAxisHeight. NoClip is set above, so
                    ' the text itself is not cut at the box edge.
                    intW = Math.Min(m_intXAxisHeight, intW)
                    sF = _g.MeasureString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont)
                    intH = CInt(sF.Height)
                    rectLabel = New RectangleF(CSng(r.Left - intW / 1.4142), CSng(r.Top + x * dblLocalYStep + dblLocalYStep / 2 - intW / 1.4142), CSng(intW), CSng(intH))
                    ' Rotate first, then append the translation, so the label turns 45° about its
                    ' own top-left corner before moving to its row.
                    _g.RotateTransform(45.0!)
                    _g.TranslateTransform(rectLabel.Left, rectLabel.Top, Drawing2D.MatrixOrder.Append)
                    rectLabel = New RectangleF(0, 0, rectLabel.Width, rectLabel.Height)
                    Using brLabel As New SolidBrush(m_XAxisColor)
                        _g.DrawString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont, brLabel, rectLabel, strLabelStyle)
                    End Using
                    _g.ResetTransform()
                Next x
            Else
                strLabelStyle.Alignment = StringAlignment.Center
                Dim rectLabel As RectangleF

                For x = 0 To Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                    ' 90° mode: a box one row high (its width before rotation) and 250 px long,
                    ' starting 10 px left of the plot and an eighth of a row above the row top.
                    rectLabel = New RectangleF(CSng(r.Left - 10), CSng(r.Top + x * dblLocalYStep - dblLocalYStep * 0.125), CSng(dblLocalYStep), 250)
                    _g.RotateTransform(90.0!)
                    _g.TranslateTransform(rectLabel.Left, rectLabel.Top, Drawing2D.MatrixOrder.Append)
                    rectLabel = New RectangleF(0, 0, rectLabel.Width, rectLabel.Height)
                    Using brLabel As New SolidBrush(m_XAxisColor)
                        _g.DrawString(CStr(m_arrItemsLegend(CInt(x))), m_XAxisValuesFont, brLabel, rectLabel, strLabelStyle)
                    End Using
                    _g.ResetTransform()
                Next x
            End If
        End If


        strLabelStyle.LineAlignment = StringAlignment.Center
        strLabelStyle.FormatFlags = StringFormatFlags.NoWrap






        Dim intColorCounter As Integer
        Dim dblLenght As Double
        Dim intLenghtBar As Integer
        Dim blnSkipColor As Boolean
        Dim dblSkipPercentage As Double

        ' Shadows are a separate pass over the same geometry, done first so the bars drawn
        ' afterwards sit on top of them.
        If m_blnShadow Then
            For i = 0 To intSeries
                ' The first bar is centred vertically in the first row. Each later item moves down
                ' one row, and an item that is Nothing still takes a row.
                dblLocalYPos = r.Top + (dblLocalYStep * 0.5) - (intLenghtTickBar / 2)
                intColorCounter = 0
                col = m_arrSeries(CInt(i))
                en = col.GetEnumerator
                Do While en.MoveNext
                    ' A value that fails conversion jumps to the empty Catch before the counters
                    ' advance, so the next item lands in the same row and takes the same colour
                    ' index.
                    Try
                        If Not en.Current Is Nothing Then
                            ' The sign of the data is dropped; only the series index decides the
                            ' side.
                            dblLenght = CDbl(Math.Abs(CDbl(en.Current)))
                            If i = 0 Then
                                dblLenght = -dblLenght
                            End If
                            blnSkipColor = True : dblSkipPercentage = 0.2
                            m_CalculateColorRampFromItem(CInt(i), intColorCounter, cStart, cEnd, co, cp, blnSkipColor, dblSkipPercentage)
                            x = i
                            ' Bar length is value / m_dblSeriesMaxY of half the width. Example: 50
                            ' of 100 on a 400 px plot gives 100 px, or -100 for series 0.
                            intLenghtBar = CInt(dblLenght / CDbl(m_dblSeriesMaxY) * (r.Width / 2))

                            If intLenghtBar < 0 Then
                                cm = cEnd
                                ' For a negative length the rectangle starts at centre + length
                                ' and has width -length, so it ends exactly at the centre line.
                                stBar = New Rectangle(CInt(intXMidPos + intLenghtBar), CInt(dblLocalYPos), -CInt(intLenghtBar), CInt(intLenghtTickBar))
                                m_DrawRectShadow(stBar, cm, cStart)
                            Else
                                cm = cStart
                                If intLenghtBar = 0 Then
                                    intLenghtBar = 1
                                End If
                                stBar = New Rectangle(CInt(intXMidPos), CInt(dblLocalYPos), CInt(intLenghtBar), CInt(intLenghtTickBar))
                                m_DrawRectShadow(stBar, cm, cEnd)
                            End If

                        End If
                        intColorCounter += 1
                        dblLocalYPos = dblLocalYPos + dblLocalYStep
                    Catch ex As Exception

                    End Try
                Loop
            Next i

        End If

        For i = 0 To intSeries
            ' Main pass repeats the shadow pass's row and length logic, then fills, outlines and
            ' registers each bar.
            dblLocalYPos = r.Top + (dblLocalYStep * 0.5) - (intLenghtTickBar / 2)
            intColorCounter = 0
            col = m_arrSeries(CInt(i))
            en = col.GetEnumerator
            Do While en.MoveNext
                Try
                    If Not en.Current Is Nothing Then
                        dblLenght = CDbl(Math.Abs(CDbl(en.Current)))

                        If i = 0 Then
                            dblLenght = -dblLenght
                        End If
                        blnSkipColor = True : dblSkipPercentage = 0.2
                        m_CalculateColorRampFromItem(CInt(i), intColorCounter, cStart, cEnd, co, cp, blnSkipColor, dblSkipPercentage)

                        x = i
                        intLenghtBar = CInt(dblLenght / CDbl(m_dblSeriesMaxY) * (r.Width / 2))

                        If intLenghtBar < 0 Then
                            cm = cEnd
                            stBar = New Rectangle(CInt(intXMidPos + intLenghtBar), CInt(dblLocalYPos), -CInt(intLenghtBar), CInt(intLenghtTickBar))
                            ' The left bar shades from cEnd at its outer end to cStart at the
                            ' centre. The right bar goes from cStart to cEnd, so both sides shade
                            ' outward from the centre.
                            Using brBar As New LinearGradientBrush(stBar, cm, cStart, LinearGradientMode.Horizontal)
                                _g.FillRectangle(brBar, stBar)
                            End Using
                        Else
                            cm = cEnd
                            ' A zero value, including one in series 0, becomes a 1 px bar right of
                            ' centre. This keeps the gradient brush from getting a zero-width
                            ' rectangle, which it rejects.
                            If intLenghtBar = 0 Then
                                intLenghtBar = 1
                            End If
                            stBar = New Rectangle(CInt(intXMidPos), CInt(dblLocalYPos), CInt(intLenghtBar), CInt(intLenghtTickBar))
                            Using brBar As New LinearGradientBrush(stBar, cStart, cm, LinearGradientMode.Horizontal)
                                _g.FillRectangle(brBar, stBar)
                            End Using
                        End If


                        ' Each series has its own border pen, indexed like m_arrSeries.
                        _g.DrawRectangle(m_arrSeriesBorderStyle(CInt(i)), stBar)
                        If m_blnShowValues Or m_blnHotSpots Then
                            Dim objVcc As ValueCaption
                            If intLenghtBar < 0 Then
                                ' A left caption sits 10 px beyond the bar's outer edge. Its
                                ' second point, Left - length, works out to the centre line. A
                                ' right caption sits 25 px past the outer end, and its second
                                ' point is that end. The text is the raw value, before the sign is
                                ' dropped.
                                objVcc = New ValueCaption(CInt(i), intColorCounter, stBar.Left - 10, stBar.Top + (stBar.Height / 2), CStr(en.Current), stBar.Left - intLenghtBar, stBar.Top + (stBar.Height / 2))
                            Else
                                objVcc = New ValueCaption(CInt(i), intColorCounter, stBar.Right + 25, stBar.Top + (stBar.Height / 2), CStr(en.Current), stBar.Right, stBar.Top + (stBar.Height / 2))
                            End If
                            ' The bar rectangle is stored as the caption's zone, so it is
                            ' registered whether values are shown or only hot spots are wanted.
                            objVcc.AddZoneRectangle(stBar)
                            m_vcc.AddCaption(objVcc)
                        End If


                    End If
                    intColorCounter += 1
                    dblLocalYPos = dblLocalYPos + dblLocalYStep
                Catch ex As Exception

                End Try
            Loop
        Next i


    End Sub
#End Region

#Region "GRID"
    ''' <summary>
    ''' Draws the back and left walls, frame, Y grid, labels and ticks of the slanted box. r is the
    ''' full box, and the back wall is the front face shifted right by m_sngSlantX and up by
    ''' m_sngSlantY. stepX is the width of one category. blnAcum switches the labels to the
    ''' accumulated min and range.
    ''' </summary>
    Private Sub m_DrawGrid3d_Start(ByVal r As Rectangle, ByVal stepX As Double, ByVal blnAcum As Boolean)
        Dim intX As Integer
        Dim i As Integer
        Dim strCaption As RectangleF
        Dim dblIncrement As Double
        Dim dblXPos As Double, dblYPos As Double, dblLocalYPos As Double
        Dim cp As Color
        Dim pointsAround(3) As PointF
        Dim strLabelStyle As New StringFormat()

        Dim pn As Pen

        ' pn is the same object as m_penBlack. The Dot style set below therefore stays on
        ' m_penBlack for every later use of it.
        pn = m_penBlack

        If m_lngNumDividersY > 0 And CBool(m_WallsBackStyle) Then
            For i = 0 To m_lngNumDividersY - 1
                If i Mod 2 = 0 Then
                    cp = m_WallsBackColorPrincipal
                Else
                    cp = m_WallsBackColorSecondary
                End If

                ' Band i runs from dblYPos up to dblLocalYPos on the front-left edge, splitting
                ' the height minus the slant. Example: bottom 300, height 200, slant 20 and N=4
                ' give 45 px bands, band 0 spanning 300 to 255.
                dblYPos = r.Bottom - i * (r.Height - m_sngSlantY) / m_lngNumDividersY
                dblLocalYPos = r.Bottom - (i + 1) * (r.Height - m_sngSlantY) / m_lngNumDividersY

                ' Parallelogram on the left wall, from the front edge to the back edge of the same
                ' band.
                pointsAround(0) = New PointF(CSng(r.Left), CSng(dblYPos))
                pointsAround(1) = New PointF(CSng(r.Left), CSng(dblLocalYPos))

                pointsAround(2) = New PointF(CSng(r.Left + m_sngSlantX), CSng(dblLocalYPos - m_sngSlantY))
                pointsAround(3) = New PointF(CSng(r.Left + m_sngSlantX), CSng(dblYPos - m_sngSlantY))
                _g.FillPolygon(New SolidBrush(cp), pointsAround)

                If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS Then
                    _g.FillRectangle(New SolidBrush(cp), Rectangle.FromLTRB(CInt(r.Left + m_sngSlantX), CInt(dblLocalYPos - m_sngSlantY), r.Right, CInt(dblYPos - m_sngSlantY)))
                Else
                    ' Back-wall cells alternate colour with the same (column+band) parity rule as
                    ' the tornado checkerboard.
                    For intX = 0 To m_lngNumX - 1
                        dblXPos = r.Left + intX * stepX + m_sngSlantX
                        _g.FillRectangle(New SolidBrush(cp), Rectangle.FromLTRB(CInt(dblXPos), CInt(dblLocalYPos - m_sngSlantY), CInt(r.Left + (intX + 1) * stepX + m_sngSlantX), CInt(dblYPos - m_sngSlantY)))
                        If (intX + i) Mod 2 = 0 Then
                            cp = m_WallsBackColorSecondary
                        Else
                            cp = m_WallsBackColorPrincipal
                        End If
                    Next
                End If
            Next
        End If

        ' Outline of the back wall.
        _g.DrawRectangle(pn, New Rectangle(CInt(r.Left + m_sngSlantX), r.Top, CInt(r.Width - m_sngSlantX), CInt(r.Height - m_sngSlantY)))


        ' Left front edge, the two left diagonals, the front floor edge and the right floor
        ' diagonal complete the visible box edges.
        _g.DrawLine(pn, r.Left, CLng(r.Top + m_sngSlantY), r.Left, r.Bottom)
        _g.DrawLine(pn, r.Left, CLng(r.Top + m_sngSlantY), CLng(r.Left + m_sngSlantX), r.Top)
        _g.DrawLine(pn, r.Left, r.Bottom, CLng(r.Left + m_sngSlantX), CLng(r.Bottom - m_sngSlantY))
        _g.DrawLine(pn, r.Left, r.Bottom, CLng(r.Right - m_sngSlantX), r.Bottom)
        _g.DrawLine(pn, CLng(r.Right - m_sngSlantX), r.Bottom, r.Right, CLng(r.Bottom - m_sngSlantY))


        strLabelStyle.Alignment = StringAlignment.Far
        strLabelStyle.LineAlignment = StringAlignment.Center

        pn.DashStyle = Drawing2D.DashStyle.Dot
        If m_lngNumDividersY > 0 Then
            For i = 0 To m_lngNumDividersY
                ' The divider's y on the front-left edge. The grid line goes up the left wall
                ' diagonally, then across the back wall.
                dblIncrement = r.Bottom - i * (r.Height - m_sngSlantY) / m_lngNumDividersY
                _g.DrawLine(m_GridLineStyle, r.Left, CSng(dblIncrement), r.Left + m_sngSlantX, CSng(dblIncrement - m_sngSlantY))
                _g.DrawLine(m_GridLineStyle, r.Left + m_sngSlantX, CSng(dblIncrement - m_sngSlantY), r.Right, CSng(dblIncrement - m_sngSlantY))
                ' Label box is m_YAxisCurrentWidth wide and ends 5 px left of the box, 20 px tall
                ' and centred on the divider.
                strCaption = New RectangleF(CSng(r.Left - m_YAxisCurrentWidth - 5), CSng(dblIncrement - 10), CSng(m_YAxisCurrentWidth), 20)
                If m_blnYAxisLabelsRotated Then
                    _g.TranslateTransform(strCaption.Left, strCaption.Top + 35)
                    _g.RotateTransform(-45.0!)
                    strCaption = New RectangleF(0, 0, strCaption.Width, strCaption.Height)
                End If
                If blnAcum Then
                    ' Label value is i/N of the range above the minimum. Example: min -50, range
                    ' 200 and N=4 give -50, 0, 50, 100, 150.
                    _g.DrawString((i * m_dblSeriesRangeYAcum / m_lngNumDividersY + m_dblSeriesMinYAcum).ToString(m_YAxisNumericFormat), m_YAxisValuesFont, m_brushBlack, strCaption, strLabelStyle)
                Else
                    _g.DrawString((i * m_dblSeriesRangeY / m_lngNumDividersY + m_dblSeriesMinY).ToString(m_YAxisNumericFormat), m_YAxisValuesFont, m_brushBlack, strCaption, strLabelStyle)
                End If

                _g.ResetTransform()

                ' Any nonzero tick length draws a tick leftward from the front edge.
                If CBool(m_YAxisTickLength) Then
                    _g.DrawLine(m_penBlack, r.Left, CSng(dblIncrement), CSng(r.Left - m_YAxisTickLength), CSng(dblIncrement))
                End If
            Next i
        End If


        If m_blnShowDividersX Then
            For intX = 1 To m_lngNumX - 1
                dblXPos = r.Left + intX * stepX
                ' Each category divider runs diagonally across the floor from front to back, then
                ' straight up the back wall.
                _g.DrawLine(m_GridLineStyle, CSng(dblXPos + m_sngSlantX), r.Bottom - m_sngSlantY, CSng(dblXPos), r.Bottom)
                _g.DrawLine(m_GridLineStyle, CSng(dblXPos + m_sngSlantX), CSng(r.Bottom - m_sngSlantY), CSng(dblXPos + m_sngSlantX), r.Top)
            Next intX
        End If

        If m_XAxisTickLength > 0 Then
            Dim penXAXisLine As Pen
            penXAXisLine = New Pen(XAxisColor)
            ' X ticks mark only the inner category boundaries (1 to N-1), below the front bottom
            ' edge.
            For intX = 1 To m_lngNumX - 1
                dblXPos = r.Left + intX * stepX
                _g.DrawLine(penXAXisLine, CSng(dblXPos), CSng(r.Bottom + 1), CSng(dblXPos), CSng(r.Bottom + m_XAxisTickLength))
            Next intX
            penXAXisLine.Dispose()
        End If

        ' When data goes below zero in surface mode, outline the plane at the level derived from
        ' m_dblSeriesMiddleY. Example: bottom 300, height 220, slant 20, middle 50, range 200 give
        ' base = 300 - 20 - 0.25·200 = 230.
        If m_dblSeriesMinY < 0 And m_blnSurface Then
            If gp IsNot Nothing Then gp.Dispose()
            gp = New System.Drawing.Drawing2D.GraphicsPath
            Dim base As Integer = CInt(r.Bottom - m_sngSlantY - (m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY))

            gp.StartFigure()
            ' GraphicsPath joins consecutive AddLine calls. The jump from (r.Right, base) to the
            ' third line's start therefore becomes the plane's right diagonal edge.
            gp.AddLine(CSng(r.Left), CSng(base) + m_sngSlantY, CSng(r.Left) + m_sngSlantX, CSng(base))
            gp.AddLine(CSng(r.Left) + m_sngSlantX, CSng(base), CSng(r.Right), CSng(base))
            gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY, CSng(r.Left), CSng(base) + m_sngSlantY)

            gp.CloseFigure()
            _g.DrawPath(m_penBlack, gp)
        End If


    End Sub

    ''' <summary>
    ''' Overlays translucent faces at the zero plane: the plane's top, the front face below it and
    ''' the right face. Alpha 64 of 255 leaves the chart behind them visible.
    ''' </summary>
    Private Sub m_DrawGrid3d_End(ByVal r As Rectangle)
        Try
            ' A degenerate box is skipped. Any exception in the body is dropped by the empty
            ' Catch, leaving whatever was already drawn.
            If r.Height < 1 Or r.Width < 1 Then Exit Sub

            If m_dblSeriesMinY < 0 And m_blnSurface Then
                gp = New System.Drawing.Drawing2D.GraphicsPath()
                ' Same base as in m_DrawGrid3d_Start, so the fill lines up with the outline drawn
                ' there.
                Dim base As Integer = CInt(r.Bottom - m_sngSlantY - (m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY))

                gp.StartFigure()
                gp.AddLine(CSng(r.Left), CSng(base) + m_sngSlantY, CSng(r.Left) + m_sngSlantX, CSng(base))
                gp.AddLine(CSng(r.Left) + m_sngSlantX, CSng(base), CSng(r.Right), CSng(base))
                gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY, CSng(r.Left), CSng(base) + m_sngSlantY)
                gp.CloseFigure()

                _g.FillPath(New SolidBrush(Color.FromArgb(64, 148, 232, 255)), gp)

                ' Redraws the plane's front edge solid so it stays sharp over the translucent
                ' fill.
                _g.DrawLine(New Pen(Color.Black, 1), CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY, CSng(r.Left), CSng(base) + m_sngSlantY)

                gp.Reset()
                gp.StartFigure()
                ' Front face from the zero level down to the floor, shaded vertically between two
                ' blues.
                gp.AddLine(CSng(r.Left), CSng(base) + m_sngSlantY, CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY)
                gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY, CSng(r.Right) - m_sngSlantX, CSng(r.Bottom))

                gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(r.Bottom), CSng(r.Left), CSng(r.Bottom))
                gp.CloseFigure()
                _g.FillPath(New LinearGradientBrush(gp.GetBounds, Color.FromArgb(64, 148, 232, 255), Color.FromArgb(64, 128, 192, 255), LinearGradientMode.Vertical), gp)
                gp.Reset()
                gp.StartFigure()
                ' Right side face from the zero level at the back down to the floor.
                gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(base) + m_sngSlantY, CSng(r.Right), CSng(base))
                gp.AddLine(CSng(r.Right), CSng(base), CSng(r.Right), CSng(r.Bottom) - m_sngSlantY)
                gp.AddLine(CSng(r.Right), CSng(r.Bottom) - m_sngSlantY, CSng(r.Right) - m_sngSlantX, CSng(r.Bottom))
                gp.CloseFigure()
                _g.FillPath(New SolidBrush(Color.FromArgb(64, 88, 152, 255)), gp)
                _g.DrawPath(m_penBlack, gp)

            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Adds the top lid and right face of the box. m_WallsStyle is tested as a Boolean, so any
    ''' nonzero style outlines them, and only STYLEWALLS_VISIBLE also fills them translucently.
    ''' </summary>
    Private Sub m_DrawGrid3d_Box(ByVal r As Rectangle)
        If m_WallsStyle Then
            gp = New System.Drawing.Drawing2D.GraphicsPath
            gp.StartFigure()
            gp.AddLine(CSng(r.Left), CSng(r.Top) + m_sngSlantY, CSng(r.Left) + m_sngSlantX, CSng(r.Top))
            gp.AddLine(CSng(r.Left) + m_sngSlantX, CSng(r.Top), CSng(r.Right), CSng(r.Top))

            ' The lid's back edge closes from the top-right corner down the slant to the front
            ' top-right point.
            gp.AddLine(CSng(r.Right), CSng(r.Top), CSng(r.Right) - m_sngSlantX, CSng(r.Top) + m_sngSlantY)
            gp.CloseFigure()
            If m_WallsStyle = STYLEWALLS.STYLEWALLS_VISIBLE Then
                _g.FillPath(New SolidBrush(Color.FromArgb(64, 148, 232, 255)), gp)
            End If
            _g.DrawPath(m_penBlack, gp)

            gp.Reset()
            gp.StartFigure()
            ' Right face, from the front top-right point to the back top-right corner and down to
            ' the floor.
            gp.AddLine(CSng(r.Right) - m_sngSlantX, CSng(r.Top) + m_sngSlantY, CSng(r.Right), CSng(r.Top))
            gp.AddLine(CSng(r.Right), CSng(r.Top), CSng(r.Right), CSng(r.Bottom) - m_sngSlantY)

            gp.AddLine(CSng(r.Right), CSng(r.Bottom) - m_sngSlantY, CSng(r.Right) - m_sngSlantX, CSng(r.Bottom))

            gp.CloseFigure()
            If m_WallsStyle = STYLEWALLS.STYLEWALLS_VISIBLE Then
                _g.FillPath(New SolidBrush(Color.FromArgb(64, 88, 152, 255)), gp)
            End If
            _g.DrawPath(m_penBlack, gp)
        End If
    End Sub

End Class
End Namespace
