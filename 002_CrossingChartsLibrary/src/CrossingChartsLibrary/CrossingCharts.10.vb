' Draws the radar and horizontal chart types of the control onto the shared Graphics _g, using the
' series, range and style fields set elsewhere in the class. The radar routine works alone: it
' fits a square into the given rectangle and paints a shadow, banded rings, grid, category labels,
' series polygons, value labels and optional points, in that order. The horizontal bar and line
' routines each call m_DrawHorizontalGraphCommonStuff first, so background, grid, value scale and
' category labels lie beneath the data they then paint. Every routine maps a value v in proportion
' to (v - m_dblSeriesMinY) / m_dblSeriesRangeY of the available length, and each can queue
' ValueCaption objects into m_vcc when values or hot spots are enabled.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable


    ''' <summary>
    ''' Paints a radar chart with one spoke per category, m_lngNumX of them. The order of the passes
    ''' decides what covers what: shadow first, then rings, grid, labels, series, value scale and
    ''' markers last.
    ''' </summary>
    Private Sub m_DrawRadarGraph(ByVal r As Rectangle)
        ' Returning here also keeps the angle formula below from dividing by zero.
        If m_lngNumX = 0 Then Exit Sub

        Dim r2 As Rectangle
        Dim rMax, rStepSize As Double
        Dim angle As Double
        Dim dx, dy As Double
        Dim dxPrev, dyPrev As Double
        Dim cx, cy As Double
        Dim currentRadius As Double
        Dim ptPrev(), ptShadow() As PointF
        Dim i, j As Integer
        Dim intBand As Integer
        Dim sf As StringFormat
        Dim intYAxisHalfHeight As Integer
        Dim clrStart, clrStartShadow, clrEndShadow As Color
        Dim intLabelHalfH As Integer

        ' Fits the largest centred square into r so the chart stays circular; for r of 400 by 300
        ' at the origin, r2 becomes (50, 0, 300, 300), giving rMax 150 and centre (200, 150).
        If r.Width > r.Height Then
            r2 _
                = New Rectangle(CInt(r.Left + r.Width / 2 - r.Height / 2), _
                                 r.Top, _
                                 r.Height, _
                                 r.Height)
        Else
            r2 _
                = New Rectangle(r.Left, _
                                 CInt(r.Top + r.Height / 2 - r.Width / 2), _
                                 r.Width, _
                                 r.Width)
        End If

        rMax = r2.Width / 2
        cx = r2.Left + rMax
        cy = r2.Top + rMax

        ' With no dividers a single ring at rMax is used; otherwise the radius is split evenly, so
        ' rMax 100 and four dividers give rings every 25 pixels.
        If m_lngNumDividersY = 0 Then
            rStepSize = rMax
        Else
            rStepSize = rMax / m_lngNumDividersY
        End If

        ' ReDim n yields indices 0 to n, so there is one slot more than there are categories; the
        ' extra vertex at i = m_lngNumX lands on vertex 0 and closes the outline.
        ReDim ptPrev(m_lngNumX)
        ReDim ptShadow(m_lngNumX)

        For i = 0 To CInt(m_lngNumX)
            ' The angle starts at minus half pi, so category 0 points straight up; with four
            ' categories the spokes sit at -90, 0, 90 and 180 degrees, which is top, right, bottom
            ' and left because screen y grows downward.
            angle _
                = i * 2 _
                  * Math.PI _
                  / m_lngNumX _
                  - 0.25 * Math.PI _
                  * 2
            dx = _
                cx + rMax * _
                Math.Cos(angle)
            dy _
                = cy + rMax * _
                  Math.Sin(angle)
            ptPrev(i) _
                = New System.Drawing.PointF( _
                      dx, _
                      dy)
            ' Shadow vertices are the outer ring moved right and down by m_intShadowOffset pixels.
            ptShadow(i) _
                = New System.Drawing.PointF( _
                      dx + m_intShadowOffset, _
                      dy + m_intShadowOffset)
        Next

        ' The shadow is filled before anything else, so every later layer covers it except the
        ' offset rim; its colour is whatever clrEndShadow holds after
        ' m_CalculateColorRampFromColor runs on the principal wall colour.
        If m_blnShadow Then
            m_CalculateColorRampFromColor( _
                m_WallsBackColorPrincipal, _
                clrStart, _
                clrStart, _
                clrEndShadow, _
                clrStartShadow, _
                True)
            Using brShadow As New System.Drawing.SolidBrush(clrEndShadow)
                _g.FillPolygon( _
                    brShadow, _
                    ptShadow)
            End Using
        End If

        intBand = 0
        ' Rings are filled from the outside in, each smaller polygon painting over the middle of
        ' the one before, which leaves concentric bands; the lower bound rStepSize / 2 stops the
        ' loop before a zero or negative radius despite rounding in the Double steps.
        For currentRadius = rMax To rStepSize / 2 Step -rStepSize
            For i = 0 To CInt(m_lngNumX)
                angle _
                    = i * 2 _
                      * Math.PI _
                      / m_lngNumX _
                      - 0.25 * Math.PI _
                      * 2
                dx = cx + currentRadius * _
                     Math.Cos(angle)
                dy = cy + currentRadius * _
                     Math.Sin(angle)
                ptPrev(i) _
                    = New System.Drawing.PointF( _
                          dx, _
                          dy)
            Next

            ' The counter gives the outermost band the secondary colour and alternates inward;
            ' with rings at 100, 75, 50 and 25 the bands are secondary, principal, secondary,
            ' principal.
            intBand = intBand + 1
            If intBand Mod 2 = 0 Then
                _g.FillPolygon( _
                    New System.Drawing.SolidBrush(m_WallsBackColorPrincipal), _
                    ptPrev)
            Else
                _g.FillPolygon( _
                    New System.Drawing.SolidBrush(m_WallsBackColorSecondary), _
                    ptPrev)
            End If
        Next

        ' Ring outlines are stroked from the inside out; the upper bound rMax + rStepSize / 2
        ' keeps the outer ring from being lost to floating point drift in the accumulated steps.
        For currentRadius = rStepSize To rMax + rStepSize / 2 Step rStepSize
            For i = 0 To CInt(m_lngNumX)
                angle _
                    = i * 2 _
                      * Math.PI _
                      / m_lngNumX _
                      - 0.25 * Math.PI _
                      * 2
                dx = cx + currentRadius * _
                     Math.Cos(angle)
                dy = cy + currentRadius * _
                     Math.Sin(angle)
                ' No segment is drawn at i = 0, because dxPrev and dyPrev still hold the last
                ' vertex of the previous ring.
                If i > 0 Then _
                    _g.DrawLine( _
                        m_GridLineStyle, _
                        CSng(dxPrev), _
                        CSng(dyPrev), _
                        CSng(dx), _
                        CSng(dy))
                dxPrev = dx
                dyPrev = dy

                ' Spokes from the centre are drawn only while tracing the outermost ring, the one
                ' whose radius is within half a step of rMax.
                If currentRadius > rMax - rStepSize / 2 Then _
                    _g.DrawLine( _
                        m_GridLineStyle, _
                        CSng(cx), _
                        CSng(cy), _
                        CSng(dx), _
                        CSng(dy))
            Next
        Next

        sf = New StringFormat
        ' Half the height of a sample glyph, subtracted below so each label is centred vertically
        ' on its anchor.
        intLabelHalfH _
            = CInt(CLng(_g.MeasureString("A", m_XAxisValuesFont).Height) \ 2)
        ' Category labels sit at 105 percent of rMax; the Length check skips any category without
        ' legend text.
        For i = 0 To CInt(m_lngNumX)
            If i < m_arrItemsLegend.Length Then
                angle _
                    = i * 2 _
                      * Math.PI _
                      / m_lngNumX _
                      - 0.25 * Math.PI _
                      * 2
                dx _
                    = cx + rMax * 1.05 * _
                      Math.Cos(angle)
                dy _
                    = cy + rMax * 1.05 * _
                      Math.Sin(angle) _
                      - intLabelHalfH
                ' Labels left of centre are right-aligned, so their text ends at the anchor and
                ' grows away from the chart; labels on the right start at the anchor; only an
                ' anchor exactly below the centre is centred.
                If dx = cx And dy > cy Then
                    sf.Alignment _
                        = StringAlignment.Center
                ElseIf dx < cx Then
                    sf.Alignment _
                        = StringAlignment.Far
                Else
                    sf.Alignment _
                        = StringAlignment.Near
                End If
                _g.DrawString( _
                    m_arrItemsLegend(i), _
                    m_XAxisValuesFont, _
                    New SolidBrush(m_XAxisColor), _
                    CInt(dx), _
                    CInt(dy), _
                    sf)
            End If
        Next

        ' Each series becomes a polygon whose vertex count equals its item count; FillPolygon and
        ' DrawPolygon close the shape themselves, so no duplicate vertex is needed here.
        For j = 0 To m_arrSeries.Length - 1
            Dim MyEnum As IEnumerator = _
                m_arrSeries(j).GetEnumerator()
            ReDim ptPrev(m_arrSeries(j).Count - 1)
            Dim val As Double
            i = -1
            Do While (MyEnum.MoveNext())
                ' Radius is linear in the value: with m_dblSeriesMinY 0, m_dblSeriesRangeY 80 and
                ' rMax 100, a value of 40 lands at radius 50 and 80 on the outer ring.
                val _
                    = (CDbl(MyEnum.Current) - m_dblSeriesMinY) * rMax / m_dblSeriesRangeY
                i = i + 1
                angle _
                    = i * 2 _
                      * Math.PI _
                      / m_lngNumX _
                      - 0.25 * Math.PI _
                      * 2
                dx = _
                    cx + val * _
                    Math.Cos(angle)
                dy _
                    = cy + val * _
                      Math.Sin(angle)
                ptPrev(i) _
                    = New System.Drawing.PointF( _
                          dx, _
                          dy)
            Loop
            _g.FillPolygon( _
                m_arrSeriesFillStyle(j), _
                ptPrev)
            _g.DrawPolygon( _
                m_arrSeriesLineStyle(j), _
                ptPrev)
        Next

        ' Half the height of a digit, used to centre each scale label on its ring.
        intYAxisHalfHeight _
            = CInt(_g.MeasureString("0", m_YAxisValuesFont).Height / 2)

        Dim currentValue As Double
        For currentValue = 0 To rMax + rStepSize / 2 Step rStepSize

            ' With the index fixed at 0 the angle is minus half pi, so the sine is -1 and dy
            ' climbs up the top spoke, one label per ring.
            angle _
                = 0 _
                  * Math.PI _
                  / m_lngNumX _
                  - 0.25 * Math.PI _
                  * 2
            dy = _
                cy + currentValue * _
                Math.Sin(angle)
            ' With rMax 100, a step of 25, a minimum of 0 and a range of 80, the labels read 0, 20,
            ' 40, 60 and 80.
            ' The loop starts at 0, so the center gets a label too.
            Dim value = currentValue / rMax * m_dblSeriesRangeY + m_dblSeriesMinY
            ' Left placement right-aligns the text so it ends 5 pixels left of the spoke;
            ' otherwise it starts 5 pixels right of the spoke with default alignment.
            If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Then
                sf.Alignment = StringAlignment.Far
                _g.DrawString( _
                    value.ToString(m_YAxisNumericFormat), _
                    m_YAxisValuesFont, _
                    New SolidBrush(m_YAxisColor), _
                    CInt(cx - 5), _
                    CInt(dy - intYAxisHalfHeight), _
                    sf)
            Else
                _g.DrawString( _
                    value.ToString(m_YAxisNumericFormat), _
                    m_YAxisValuesFont, _
                    New SolidBrush(m_YAxisColor), _
                    CInt(cx + 5), _
                    CInt(dy - intYAxisHalfHeight))
            End If
        Next

        ' Markers use the same value-to-radius mapping as the polygons and come last so they sit
        ' above them; captions are only queued inside this block, so with points hidden the radar
        ' adds nothing to m_vcc.
        If m_blnShowPoints Then
            For j = 0 To m_arrSeries.Length - 1
                Dim MyEnum As IEnumerator _
                    = m_arrSeries(j).GetEnumerator()
                Dim val As Double
                Dim valRaw As Double
                i = -1
                Do While (MyEnum.MoveNext())
                    valRaw = CDbl(MyEnum.Current)
                    val _
                        = (valRaw - m_dblSeriesMinY) _
                          * rMax _
                          / m_dblSeriesRangeY
                    i = i + 1
                    angle = i * 2 _
                            * Math.PI _
                            / m_lngNumX _
                            - 0.25 * Math.PI _
                            * 2
                    dx = cx + val * _
                         Math.Cos(angle)
                    dy = cy + val * _
                         Math.Sin(angle)

                    DrawPoint(dx, dy, j)

                    'If the properties are such that point-valued captions should appear, 
                    'add the values to the valueCaptions collection, which will hold them 
                    'until control passes to the hotSpots property (at which point the 
                    'hot spots are detected and the captions are painted
                    If m_blnShowValues Or m_blnHotSpots Then
                        ' The caption keeps the raw value rather than the scaled radius.
                        Dim vc As New ValueCaption( _
                            j, _
                            i, _
                            dx, _
                            dy, _
                            valRaw)
                        ' When m_vcc is Nothing the caption is simply dropped.
                        If Not m_vcc Is Nothing Then
                            m_vcc.AddCaption(vc)
                        End If
                    End If
                Loop
            Next
        End If

    End Sub


    ''' <summary>
    ''' Draws the frame shared by the horizontal charts: categories are stacked as rows of height
    ''' r.Height / m_lngNumX from the top, and the value scale runs left to right across r.Width,
    ''' with divider lines, ticks and value labels along the bottom and category labels left of r.
    ''' </summary>
    Private Sub m_DrawHorizontalGraphCommonStuff(ByVal r As Rectangle)
        Dim i As Long
        Dim maxIndex As Long
        Dim dy As Double
        Dim sf As New StringFormat

        maxIndex = UBound(m_arrSeries)
        dy = r.Height / m_lngNumX
        Dim _x0 As Long
        _x0 _
            = CLng( _
                  r.Left + m_dblSeriesMiddleY _
                  / m_dblSeriesRangeY _
                  * r.Width)

        ' Rotated value labels are right-aligned within their rotated box; straight ones are
        ' centred under their divider.
        If m_blnYAxisLabelsRotated Then
            sf.Alignment _
                = StringAlignment.Far
        Else
            sf.Alignment _
                = StringAlignment.Center
        End If

        Dim layoutRect As RectangleF
        Dim x As Long
        Dim clrBand As System.Drawing.Color
        Dim j As Long
        Dim _ym As Double
        ' Dotted pen in the Y axis colour for the tick marks, disposed once the divider loop ends.
        Dim pn As New Pen(m_YAxisColor)
        pn.DashStyle = Drawing2D.DashStyle.Dot

        If m_lngNumDividersY > 0 Then
            Dim value As Double

            ' Runs over m_lngNumDividersY + 1 positions so both edges of r get a line; with r.Left
            ' 0, width 400 and four dividers the lines fall at x 0, 100, 200, 300 and 400.
            For i = 0 To m_lngNumDividersY
                x _
                    = CLng( _
                          r.Left _
                          + i * r.Width _
                          / m_lngNumDividersY)

                ' Background is filled only for a nonzero wall style and only for the columns
                ' between dividers, which is why the last position, i = m_lngNumDividersY, is
                ' excluded.
                If CBool(m_WallsBackStyle) And i < m_lngNumDividersY Then
                    If (i Mod 2) = 0 Then
                        clrBand = m_WallsBackColorPrincipal
                    Else
                        clrBand = m_WallsBackColorSecondary
                    End If

                    ' Band style gives each whole column one colour, alternating principal and
                    ' secondary from the left.
                    If m_WallsBackStyle _
                       = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS Then
                        _g.FillRectangle( _
                            New SolidBrush(clrBand), _
                            Rectangle.FromLTRB( _
                                          x, _
                                          r.Top, _
                                          CInt( _
                                              r.Left + ((i + 1) * r.Width) _
                                              / m_lngNumDividersY), _
                                          r.Bottom))
                    Else
                        ' Any other nonzero style fills one cell per category row, each shifted up
                        ' by an eighth of a row; the colour flips after each cell by (j + i)
                        ' parity, giving a checkerboard: column 0 runs principal, secondary,
                        ' principal, while column 1 starts with secondary.
                        For j = 0 To (m_lngNumX - 1)
                            _ym = r.Top + j * dy - dy * 0.125
                            _g.FillRectangle( _
                                New SolidBrush(clrBand), _
                                Rectangle.FromLTRB( _
                                              x, _
                                              CInt(_ym), _
                                              CInt( _
                                                  r.Left + ((i + 1) * r.Width) _
                                                  / m_lngNumDividersY), _
                                              CInt( _
                                                  r.Top + ((j + 1) * dy) - dy * 0.125)))
                            If ((j + i) Mod 2) = 0 Then
                                clrBand = m_WallsBackColorSecondary
                            Else
                                clrBand = m_WallsBackColorPrincipal
                            End If
                        Next
                    End If
                End If

                _g.DrawLine( _
                    m_GridLineStyle, _
                    x, _
                    r.Top, _
                    x, _
                    r.Bottom)
                ' Tick mark below the plot, m_YAxisTickLength pixels long.
                _g.DrawLine( _
                    pn, _
                    x, _
                    r.Bottom, _
                    x, _
                    r.Bottom + m_YAxisTickLength)

                ' Divider i shows the value at that fraction of the range; with min -50, range 100
                ' and four dividers the labels read -50, -25, 0, 25 and 50.
                value = (i * m_dblSeriesRangeY / m_lngNumDividersY) + m_dblSeriesMinY
                If m_blnYAxisLabelsRotated Then
                    Dim s As SizeF = _g.MeasureString( _
                         value.ToString(m_YAxisNumericFormat), _
                         m_YAxisValuesFont)
                    ' The box is pulled left and down by the text width over the square root of
                    ' two, the horizontal and vertical extent of the text once turned by 45
                    ' degrees; the origin is then moved to that corner and rotated, so the string
                    ' is drawn at (0, 0) in the rotated frame.
                    layoutRect _
                        = New RectangleF( _
                              x - s.Width / 1.4142, _
                              r.Bottom + 10 + s.Width / 1.4142, _
                              s.Width, _
                              s.Height)
                    _g.TranslateTransform(layoutRect.Left, layoutRect.Top)
                    _g.RotateTransform(-45)
                    layoutRect _
                        = New RectangleF( _
                              0.0, _
                              0, _
                              layoutRect.Width, _
                              layoutRect.Height)
                Else
                    ' Unrotated labels get a box one column wide centred on the divider, 10 pixels
                    ' below the plot and 20 pixels tall.
                    layoutRect _
                        = New RectangleF( _
                              x - r.Width / m_lngNumDividersY / 2.0F, _
                              r.Bottom + 10, _
                              r.Width / m_lngNumDividersY, _
                              20)
                End If

                _g.DrawString( _
                    value.ToString(m_YAxisNumericFormat), _
                    m_YAxisValuesFont, _
                    New SolidBrush(m_YAxisColor), _
                    layoutRect, _
                    sf)
                ' ResetTransform returns _g to the identity after every label so the next rotation
                ' starts fresh; any transform set on _g before this method is cleared as well.
                _g.ResetTransform()
            Next
        End If
        pn.Dispose()

        ' Category labels default to centred alignment unless a rotation mode below overrides it.
        sf.Alignment = StringAlignment.Center

        'If m_blnShowDividersX = true then draw the horizontal dividers
        If m_blnShowDividersX Then
            ' Lines go only between rows, at r.Top + i * dy for i from 1 to m_lngNumX - 1.
            For i = 1 To (m_lngNumX - 1)
                _ym = r.Top + i * _
                      dy
                _g.DrawLine( _
                    m_GridLineStyle, _
                    r.Left, _
                    _ym, _
                    r.Right, _
                    _ym)
            Next i
        End If

        If m_blnXAxis Then
            ' NoClip lets label text spill past its layout box instead of being cut off.
            sf.FormatFlags _
                = StringFormatFlags.NoClip


            If m_blnXAxisLabelsRotated90 Then

                sf.Alignment _
                    = StringAlignment.Far
                ' The bound stops at whichever runs out first, legend entries or category rows, so
                ' neither index goes past its end.
                Dim max = Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                For i = 0 To max
                    Dim w, h As Integer
                    w _
                        = CInt( _
                              _g.MeasureString( _
                                  m_arrItemsLegend(CInt(i)), _
                                  m_XAxisValuesFont).Width + 10)
                    h _
                        = CInt( _
                              _g.MeasureString( _
                                  m_arrItemsLegend(CInt(i)), _
                                  m_XAxisValuesFont).Height)
                    ' The box ends 10 pixels left of r and is centred on row i, its width the text
                    ' width plus 10; right alignment places the text against the plot.
                    layoutRect _
                        = New RectangleF( _
                              r.Left - w - 10, _
                              r.Top + i * _
                              dy + dy / 2 - _
                              h / 2, _
                              w, _
                              h)
                    _g.DrawString( _
                        m_arrItemsLegend(CInt(i)), _
                        m_XAxisValuesFont, _
                        New SolidBrush(m_XAxisColor), _
                        layoutRect, _
                        sf)
                Next

            Else
                If m_blnXAxisLabelsRotated Then

                    'for the axis label, set the text to be centered at the right highest point of 
                    'the layoutRect, draw it, and restore the 
                    'coordinate system once processed. 
                    sf.Alignment _
                        = StringAlignment.Far

                    'this code block does the rotation and places the text more or less lined up with 
                    'its coordinates, with the far right top point of layoutRect at center right.
                    Dim max = Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                    For i = 0 To max
                        Dim w, h As Integer
                        w _
                            = CInt( _
                                  _g.MeasureString( _
                                      m_arrItemsLegend(CInt(i)), _
                                      m_XAxisValuesFont).Width + 10)
                        ' The width is capped at m_intXAxisHeight, which also limits how far the
                        ' rotated box is pulled up and left below.
                        w = Math.Min(m_intXAxisHeight, w)
                        h _
                            = CInt( _
                                  _g.MeasureString( _
                                      m_arrItemsLegend(CInt(i)), _
                                      m_XAxisValuesFont).Height)

                        layoutRect _
                            = New RectangleF( _
                                  r.Left - w / 1.4142, _
                                  r.Top + i * _
                                  dy + dy / 2 - _
                                  w / 1.4142, _
                                  w, _
                                  h)

                        ' With Append the rotation is applied first and the translation after it,
                        ' so the text turns about its own box corner and is then moved into place;
                        ' the other order would rotate the offset too.
                        _g.RotateTransform(45)
                        _g.TranslateTransform(layoutRect.Left, layoutRect.Top, System.Drawing.Drawing2D.MatrixOrder.Append)
                        layoutRect _
                            = New RectangleF( _
                                  0.0, _
                                  0, _
                                  layoutRect.Width, _
                                  layoutRect.Height)
                        _g.DrawString( _
                            m_arrItemsLegend(CInt(i)), _
                            m_XAxisValuesFont, _
                            New SolidBrush(m_XAxisColor), _
                            layoutRect, _
                            sf)

                        _g.ResetTransform()
                    Next

                Else
                    ' Default mode turns the text by 90 degrees inside a box as long as a row (dy)
                    ' and 250 pixels deep, starting 10 pixels left of r and an eighth of a row
                    ' above row i.
                    sf.Alignment = StringAlignment.Center
                    Dim max = Math.Min(UBound(m_arrItemsLegend), m_lngNumX - 1)
                    For i = 0 To max
                        layoutRect _
                            = New RectangleF( _
                                  r.Left - 10, _
                                  r.Top + i * _
                                  dy - dy * 0.125, _
                                  dy, _
                                  250)
                        ' Same rotate-then-translate order as the 45 degree case, here turning the
                        ' string so it reads downward along its row.
                        _g.RotateTransform(90)
                        _g.TranslateTransform(layoutRect.Left, layoutRect.Top, System.Drawing.Drawing2D.MatrixOrder.Append)
                        layoutRect _
                            = New RectangleF( _
                                  0.0, _
                                  0, _
                                  layoutRect.Width, _
                                  layoutRect.Height)

                        _g.DrawString( _
                            m_arrItemsLegend(CInt(i)), _
                            m_XAxisValuesFont, _
                            New SolidBrush(m_XAxisColor), _
                            layoutRect, _
                            sf)
                        _g.ResetTransform()
                    Next
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Draws one horizontal bar per item, grouped by category row and growing left or right from a
    ''' baseline at _x0; shadows for all bars are painted in a pass of their own first, so no shadow
    ''' falls over another bar.
    ''' </summary>
    Private Sub m_DrawHorizontalBarGraph(ByVal r As Rectangle)
        Dim i, maxIndex As Long
        Dim dy, y0, val, _dy As Double
        Dim _x0 As Long
        Dim clr1, clr2, clrStartShadow, clrEndShadow As System.Drawing.Color
        Dim currentRectangle As Rectangle
        Dim MyEnum As IEnumerator
        Dim sf As New StringFormat

        If m_lngNumX = 0 Then Exit Sub

        maxIndex = UBound(m_arrSeries)
        dy = r.Height / m_lngNumX

        ' Bar thickness shares three quarters of a row among all series; with a row 40 pixels high
        ' and two series each bar is 15 high, series 0 at row top + 5 and series 1 at row top +
        ' 20, leaving 5 pixels below.
        _dy = dy * (0.75 / (maxIndex + 1))

        ' x of the baseline; with r.Left 0, width 500, m_dblSeriesMiddleY 20 and range 100 it is
        ' 100.
        _x0 _
            = CLng( _
                  r.Left + m_dblSeriesMiddleY _
                  / m_dblSeriesRangeY _
                  * r.Width)

        ' The common frame is painted first so the bars lie over the bands and grid.
        m_DrawHorizontalGraphCommonStuff(r)

        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoWrap

        If m_blnShadow Then
            For i = 0 To maxIndex
                y0 = r.Top + dy * 0.125 + _dy * i
                Dim j As Integer = 0
                MyEnum = m_arrSeries(i).GetEnumerator()
                Do While (MyEnum.MoveNext())
                    Try
                        If Not MyEnum.Current Is Nothing Then
                            m_CalculateColorRampFromItem(i, j, clr1, clr2, clrEndShadow, clrStartShadow, True, 0.2)
                            ' The offset from _x0 is (value - min - middle) / range * width;
                            ' continuing the example with min -20, a value of 50 gives 250, a bar
                            ' from x 100 to 350, and a value of -20 gives -100, a bar from x 0 to
                            ' 100.
                            val = _
                                (MyEnum.Current - m_dblSeriesMinY) _
                                / m_dblSeriesRangeY _
                                * r.Width _
                                - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width
                            ' Negative offsets start the rectangle at _x0 + val with width -val so
                            ' the width stays positive; the two colours go in reverse order, as
                            ' they do in the fill below.
                            If val < 0 Then
                                currentRectangle _
                                    = New Rectangle( _
                                          _x0 + val, _
                                          y0, _
                                          -val, _
                                          _dy)
                                m_DrawRectShadow(currentRectangle, clr1, clr2)
                            Else
                                ' A zero offset is widened to 1 pixel so a value exactly on the
                                ' baseline still shows.
                                If val = 0 Then val = 1
                                currentRectangle _
                                    = New Rectangle( _
                                          _x0, _
                                          y0, _
                                          val, _
                                          _dy)
                                m_DrawRectShadow(currentRectangle, clr2, clr1)
                            End If
                        End If
                        ' j and y0 advance for Nothing items too, so a missing value leaves an
                        ' empty slot in its row.
                        j += 1
                        y0 = y0 + dy
                    Catch e As Exception
                    End Try
                Loop
            Next
        End If

        'draw the bars themselves and place captions if need be
        For i = 0 To maxIndex
            ' Each series sits one bar thickness lower within the row, and y0 then steps a full
            ' row per item.
            y0 = r.Top + dy * 0.125 + _dy * i
            Dim j As Integer = 0
            MyEnum = m_arrSeries(i).GetEnumerator()
            Do While (MyEnum.MoveNext())
                Try
                    If Not MyEnum.Current Is Nothing Then
                        m_CalculateColorRampFromItem(i, j, clr1, clr2, clrEndShadow, clrStartShadow, True, 0.2)
                        val _
                            = _
                            (MyEnum.Current - m_dblSeriesMinY) _
                            / m_dblSeriesRangeY _
                            * r.Width _
                            - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width
                        If val < 0 Then
                            currentRectangle _
                                = New Rectangle( _
                                      _x0 + val, _
                                      y0, _
                                      -val, _
                                      _dy)
                            ' The gradient runs clr2 to clr1 across a negative bar and clr1 to
                            ' clr2 across a positive one, so clr1 always meets the baseline.
                            _g.FillRectangle( _
                                New Drawing2D.LinearGradientBrush( _
                                    currentRectangle, _
                                    clr2, _
                                    clr1, _
                                    Drawing2D.LinearGradientMode.Horizontal), _
                                currentRectangle)
                        Else
                            If val = 0 Then val = 1
                            currentRectangle _
                                = New Rectangle( _
                                      _x0, _
                                      y0, _
                                      val, _
                                      _dy)
                            _g.FillRectangle( _
                                New Drawing2D.LinearGradientBrush( _
                                    currentRectangle, _
                                    clr1, _
                                    clr2, _
                                    Drawing2D.LinearGradientMode.Horizontal), _
                                currentRectangle)
                        End If
                        _g.DrawRectangle( _
                            m_arrSeriesBorderStyle(i), _
                            currentRectangle)

                        'If the properties are such that point-valued captions should appear, 
                        'add the values to the valueCaptions collection, which will hold them 
                        'until control passes to the hotSpots property (at which point the 
                        'hot spots are detected and the captions are painted

                        If m_blnShowValues Or m_blnHotSpots Then
                            Dim vcc As ValueCaption
                            If val < 0 Then
                                ' Captions of negative bars go 10 pixels left of the bar and
                                ' positive ones 25 pixels right of it; for a negative bar Left -
                                ' val equals its right edge, the baseline, while a positive bar
                                ' passes its Right edge, its outer end.
                                vcc = New ValueCaption(i, j, currentRectangle.Left - 10, currentRectangle.Top + currentRectangle.Height / 2, CStr(MyEnum.Current), currentRectangle.Left - val, currentRectangle.Top + currentRectangle.Height / 2)
                            Else
                                vcc = New ValueCaption(i, j, currentRectangle.Right + 25, currentRectangle.Top + currentRectangle.Height / 2, CStr(MyEnum.Current), currentRectangle.Right, currentRectangle.Top + currentRectangle.Height / 2)
                            End If

                            ' The bar rectangle is also registered as the caption's zone.
                            vcc.AddZoneRectangle(currentRectangle)

                            m_vcc.AddCaption(vcc)
                        End If
                    End If
                    j += 1
                    y0 = y0 + dy
                Catch e As Exception
                    ' The Catch advances j and y0 too, so an item that throws still uses up its
                    ' row and later bars stay aligned.
                    j += 1
                    y0 = y0 + dy
                End Try
            Loop
        Next
    End Sub


    ''' <summary>
    ''' Draws each series as a polyline running down the category rows, one vertex per item at the
    ''' centre of its row and offset horizontally from the baseline _x0, then optional markers over
    ''' all lines.
    ''' </summary>
    Private Sub m_DrawHorizontalLinesGraph(ByVal r As Rectangle)
        Dim sf As New StringFormat

        If m_lngNumX = 0 Then Exit Sub

        m_DrawHorizontalGraphCommonStuff(r)

        Dim i, j, imax, xi1, xi2, _x0 As Long
        Dim y0, yj As Double
        Dim deltaY As Double
        Dim MyEnum As IEnumerator

        imax = UBound(m_arrSeries)
        Dim heightY0 As Integer
        ' Height of a sample digit in the values font, used to keep captions clear of the point.
        heightY0 = _g.MeasureString("0", m_ValuesFont).Height

        If m_lngNumX > 0 Then deltaY = r.Height / m_lngNumX
        _x0 _
            = CLng( _
                  r.Left + m_dblSeriesMiddleY _
                  / m_dblSeriesRangeY _
                  * r.Width)

        For j = 0 To imax _
            Step 1
            y0 = r.Top + deltaY / 2
            yj = y0
            ' Long.MinValue marks that this series has no placed point yet, so its first point
            ' draws no segment.
            xi1 = Long.MinValue
            i = 0
            MyEnum = m_arrSeries(j).GetEnumerator()
            Do While (MyEnum.MoveNext())
                Try
                    If Not MyEnum.Current Is Nothing Then
                        ' Centre of row i, counting from the top.
                        y0 = r.Top + deltaY / 2 + i _
                             * (r.Height / m_lngNumX)

                        ' Same offset mapping as the bars, stored in a Long and so rounded to
                        ' whole pixels.
                        xi2 _
                            = (MyEnum.Current - m_dblSeriesMinY) _
                              / m_dblSeriesRangeY _
                              * r.Width _
                              - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width
                        'if a first point had already been plotted, draw a line
                        'from it until here
                        If xi1 <> Long.MinValue Then _
                            _g.DrawLine( _
                                m_arrSeriesLineStyle(j), _
                                CSng( _
                                    _x0 _
                                    + xi1), _
                                CSng(yj), _
                                CSng( _
                                    _x0 _
                                    + xi2), _
                                CSng(y0))
                        ' yj and xi1 are only updated for present items, so a Nothing item is
                        ' bridged by one segment from the last present value to the next.
                        yj = y0
                        'If the properties are such that point-valued captions should appear, 
                        'add the values to the valueCaptions collection, which will hold them 
                        'until control passes to the hotSpots property (at which point the 
                        'hot spots are detected and the captions are painted
                        If m_blnShowValues Or m_blnHotSpots Then
                            ' A caption goes above the point when the value rose since the
                            ' previous point, or for the first point while xi1 is still
                            ' Long.MinValue, and below otherwise; the gap is m_PointSize +
                            ' heightY0 / 2 + 5, e.g. 4 + 7 + 5 = 16 pixels for point size 4 and a
                            ' digit 14 pixels high.
                            If xi1 < xi2 Then
                                m_vcc.AddCaption( _
                                    New ValueCaption( _
                                        j, _
                                        i, _
                                        _x0 + xi2, _
                                        y0 - m_PointSize _
                                        - heightY0 / 2 - 5, _
                                        CStr(MyEnum.Current), _
                                        _x0 + xi2, _
                                        y0))
                            Else
                                m_vcc.AddCaption( _
                                    New ValueCaption( _
                                        j, _
                                        i, _
                                        _x0 + xi2, _
                                        y0 + m_PointSize _
                                        + heightY0 / 2 + 5, _
                                        CStr(MyEnum.Current), _
                                        _x0 + xi2, _
                                        y0))
                            End If
                        End If
                        xi1 = xi2
                    End If
                    i = i + 1
                Catch e As Exception
                    ' On an exception i still advances so later items keep their rows, while xi1
                    ' and yj keep the last good point.
                    i = i + 1
                End Try
            Loop
        Next

        ' Markers are drawn after every line so they sit on top.
        If m_blnShowPoints Then
            For j = 0 To imax _
                Step 1
                ' y0 steps by deltaY per item, Nothing included, matching the row centres used for
                ' the lines.
                y0 = r.Top + deltaY / 2
                MyEnum = m_arrSeries(j).GetEnumerator()
                Do While (MyEnum.MoveNext())
                    Try
                        If Not MyEnum.Current Is Nothing Then
                            xi2 _
                                = (MyEnum.Current - m_dblSeriesMinY) _
                                  / m_dblSeriesRangeY _
                                  * r.Width _
                                  - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width
                            DrawPoint(_x0 + xi2, y0, j)
                        End If
                        y0 = y0 + deltaY
                    Catch e As Exception
                    End Try
                Loop
            Next
        End If
    End Sub
End Class
End Namespace
