' Lays out and paints the axes, walls, grid and labels of a chart whose values grow upward, then
' draws the series into what is left of the rectangle. Each layout step replaces the local
' rectangle r with a smaller one, reserving bands for the Y title, Y values, X title and X labels.
' The final r is stored in m_rectChart and m_clipRect and passed to the drawing routine for the
' current style. The value caption renderer m_vcc is rebuilt at the start of every call and
' rendered last. In composite mode the stored m_rectChart is reused, and the wall, grid and X
' labels are left out so an earlier chart underneath stays visible.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Resources
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace CrossingChartsLibrary
    Partial Public Class CrossingCharts
        Inherits UserControl
        Implements ICloneable

        ''' <summary>
        ''' Rectangle is a structure passed ByVal, so every reassignment of r inside this method
        ''' changes only the local copy. The order of the trimming steps decides which band each
        ''' piece occupies: Y title first, then Y values, then X title, then X labels.
        ''' </summary>
        Friend Sub m_RefreshGraphVertical(ByVal r As Rectangle)
            Dim intH As Integer
            Dim intVeces As Integer, intScale As Integer
            Dim intAux As Integer
            Dim rect As Rectangle
            Dim szFont As SizeF
            Dim rstr As RectangleF
            Dim dblValor As Double
            ' lngD is the spacing between X divisions or category columns, and lngA is the width
            ' of one category column that labels are centred in. Both are Doubles despite their
            ' prefix, and lngA stays 0 wherever it is not assigned, so labels then sit on division
            ' lines.
            Dim intX As Integer, lngD As Double, lngA As Double
            Dim intaa As Integer

            'Value captions component
            m_vcc = New CrossingChartsLibrary.ValueCaptionRenderer(_g, False, m_dblShowValuesMin, m_dblShowValuesMax)

            'determine y axis width
            If m_blnYAxis And m_YAxisTitle <> "" And Not m_blnIsPie() Then
                ' The Y title is drawn rotated, so its text height becomes the horizontal space it
                ' needs. intH is reused later as the height of the title's drawing box.
                intH = CInt(_g.MeasureString(m_YAxisTitle, m_YAxisTitleFont).Height)
                If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                    ' rect keeps the untrimmed left strip so the title can be drawn there
                    ' afterwards. r moves right by the title height plus a 10 px gap. For example,
                    ' Left 0, Width 500 and intH 16 give a new r with Left 26 and Width 474.
                    rect = New Rectangle(r.Left, r.Top, r.Width, r.Height)
                    r = New Rectangle(r.Left + intH + 10, r.Top, r.Width - intH - 10, r.Height)
                End If
                If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_RIGHT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                    ' For the right side, rect becomes a strip intH wide at the right edge of the
                    ' current r. With BOTH, r has already lost the left band, so this is the right
                    ' edge of the trimmed area.
                    rect = New Rectangle(r.Right - intH, r.Top, intH, r.Height)
                    ' Only the width shrinks here; the left edge stays put, so the title strip is
                    ' cut from the right side.
                    r = New Rectangle(r.Left, r.Top, r.Width - intH - 10, r.Height)
                End If
            End If

            ' Pie styles skip all axis layout and decoration, and the Y title trimming above also
            ' excludes them. A pie therefore reaches the drawing step with r as passed in, unless
            ' clipping replaces it.
            If Not m_blnIsPie() Then
                If m_lngStyle = STYLE2D3D.STYLE3D_STACKED_AREA Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM Or m_lngStyle = STYLE2D3D.STYLE2D_STACKED_AREA Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM_FIXED Or m_lngStyle = STYLE2D3D.STYLE3D_ACUM_BAR Then
                    ' For accumulated and stacked styles the largest label is the accumulated
                    ' maximum, so only that value is measured, with 5 px of padding.
                    intVeces = CInt(_g.MeasureString(m_dblSeriesMaxYAcum.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 5)
                Else
                    ' Both the maximum and the minimum are measured because a negative minimum
                    ' such as -1,250 can be wider than the maximum. The wider of the two, plus 10
                    ' px, decides the band.
                    intVeces = CInt(_g.MeasureString(m_dblSeriesMaxY.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 10)
                    intScale = CInt(_g.MeasureString(m_dblSeriesMinY.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 10)
                    If intScale > intVeces Then intVeces = intScale
                End If


                ' Composite mode discards all the trimming done so far and takes the plot
                ' rectangle stored by an earlier call, so this chart lines up exactly with the one
                ' it overlays.
                If m_blnCompositeMode Then
                    r = m_rectChart
                Else
                    If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                        If m_blnYAxis And m_lngNumDividersY > 0 Then
                            ' A configured left width of zero means automatic, and the measured
                            ' label width is used. With the axis hidden or no Y dividers, no label
                            ' band is reserved at all.
                            If m_YAxisLeftWidth = 0 Then
                                m_YAxisCurrentWidth = intVeces
                            Else
                                m_YAxisCurrentWidth = m_YAxisLeftWidth
                            End If
                        Else
                            m_YAxisCurrentWidth = 0
                        End If
                        ' The configured right width is also removed, so with LEFT only a fixed
                        ' right margin can still be kept free.
                        r = New Rectangle(r.Left + m_YAxisCurrentWidth, r.Top, r.Width - m_YAxisCurrentWidth - m_YAxisRightWidth, r.Height)
                    End If
                    If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_RIGHT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                        If m_blnYAxis Then
                            ' The right band must hold both the value labels and the title strip,
                            ' so the title width is added to the measured label width.
                            intVeces += rect.Width

                            ' The same rule applies: zero means use the measured width. With BOTH,
                            ' this overwrites the left value, so later label boxes on both sides
                            ' use the right-side width.
                            If m_YAxisRightWidth = 0 Then
                                m_YAxisCurrentWidth = intVeces
                            Else
                                m_YAxisCurrentWidth = m_YAxisRightWidth
                            End If
                        End If
                        ' The left offset is the configured m_YAxisLeftWidth, which is zero when
                        ' automatic, and the right band of m_YAxisCurrentWidth is removed.
                        r = New Rectangle(r.Left + m_YAxisLeftWidth, r.Top, r.Width - m_YAxisLeftWidth - m_YAxisCurrentWidth, r.Height)
                    End If

                    If m_XAxisTitle <> "" And Not m_blnIsPie() Then
                        ' The X title is centred horizontally and sits at the bottom of the
                        ' current r, 10 px above its lower edge.
                        Dim stlinea As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        intAux = CInt(_g.MeasureString(m_XAxisTitle, m_XAxisTitleFont).Height)
                        If Not m_blnCompositeMode Then
                            rstr = New RectangleF(r.Left, r.Bottom - intAux - 10, r.Width, intAux)
                            _g.DrawString(m_XAxisTitle, m_XAxisTitleFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                        End If
                        ' The plot loses the title height plus 20 px, so the X labels reserved
                        ' next end up above the title.
                        r = New Rectangle(r.Left, r.Top, r.Width, r.Height - intAux - 20)
                    End If

                    ' From here on, intAux holds the height reserved for X labels; it stays 0 when
                    ' the X axis is off or there are no legend items.
                    intAux = 0
                    'Adjust X and Y rectangles
                    If m_blnXAxis And m_arrItemsLegend.Length > 0 Then
                        ' The starting value is one line of text, which is enough for horizontal
                        ' labels.
                        intAux = CInt(_g.MeasureString(m_arrItemsLegend(0), m_XAxisValuesFont).Height)

                        ' Text rotated 90 degrees needs vertical room equal to its width, so the
                        ' widest likely label is measured. Date styles use the maximum date and a
                        ' fixed date scale uses its maximum. Numeric XY styles use the maximum X,
                        ' and category styles check every legend item.
                        If m_blnXAxisLabelsRotated90 Then
                            Dim lngAncho As Long
                            If m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Then
                                lngAncho = CLng(_g.MeasureString(m_XAxisMaxDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            ElseIf m_XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Then
                                lngAncho = CLng(_g.MeasureString(m_XAxisScaleMaximumDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Then
                                lngAncho = CLng(_g.MeasureString(m_dblSeriesMaxX.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            Else
                                For intX = 0 To UBound(m_arrItemsLegend)
                                    lngAncho = CLng(_g.MeasureString(m_arrItemsLegend(intX), m_XAxisValuesFont).Width)
                                    If lngAncho > intAux Then intAux = CInt(lngAncho)
                                Next
                            End If

                        ElseIf m_blnXAxisLabelsRotated Then
                            ' At 45 degrees the vertical extent of a label is its width divided by
                            ' 1.4142135623731, the square root of 2. For example, a 141 px label
                            ' needs about 100 px.
                            Dim lngAncho As Long
                            If m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Then
                                lngAncho = CLng(_g.MeasureString(m_XAxisMaxDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width / 1.4142135623731)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            ElseIf m_XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Then
                                lngAncho = CLng(_g.MeasureString(m_XAxisScaleMaximumDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width / 1.4142135623731)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Then
                                lngAncho = CLng(_g.MeasureString(m_dblSeriesMaxX.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width / 1.4142135623731)
                                If lngAncho > intAux Then intAux = CInt(lngAncho)
                            Else
                                For intX = 0 To UBound(m_arrItemsLegend)
                                    lngAncho = CLng(_g.MeasureString(m_arrItemsLegend(intX), m_XAxisValuesFont).Width / 1.4142135623731)
                                    If lngAncho > intAux Then intAux = CInt(lngAncho)
                                Next
                            End If
                        End If
                        ' The reserved height is capped at m_intXAxisHeight. For example, a widest
                        ' label of 180 with a cap of 100 reserves 100 px plus a 20 px gap.
                        intAux = CInt(Min(m_intXAxisHeight, intAux))
                        r = New Rectangle(r.Left, r.Top, r.Width, r.Height - intAux - 20)
                    End If
                End If
                If m_blnYAxis And m_YAxisTitle <> "" Then
                    ' intVeces is reused as the Y title width plus 10. The label width it held
                    ' earlier is no longer needed because r is already final.
                    intVeces = CInt(_g.MeasureString(m_YAxisTitle, m_YAxisTitleFont).Width + 10)
                    Dim stvert As New StringFormat With {.FormatFlags = CType(0, StringFormatFlags)}
                    ' The box's top is placed half the title width below the vertical centre of r.
                    ' After the rotation the text runs upward from that point, so it ends up
                    ' centred on the plot height.
                    rstr = New RectangleF(rect.Left, r.Top + r.Height / 2 + intVeces / 2, intVeces, intH)
                    ' Rotation is applied first about the origin, and the Append translation then
                    ' moves the result to the box corner. Drawing at (0,0) therefore lands there
                    ' reading bottom to top, and ResetTransform restores the plain transform for
                    ' later drawing.
                    _g.RotateTransform(270)
                    _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                    _g.DrawString(m_YAxisTitle, m_YAxisTitleFont, New SolidBrush(m_YAxisColor), rstr, stvert)
                    _g.ResetTransform()
                End If

                'Draw Y axis
                If m_blnYAxis And m_lngNumDividersY > 0 And m_lngStyle < 100 Then
                    Dim sval, Pos As Double
                    Dim stl As New StringFormat

                    ' One category column width, used only by the checkerboard wall below.
                    lngD = r.Width / m_lngNumX

                   
                    ' The wall fills r before any gridline, so lines are drawn on top of it. It is
                    ' skipped in composite mode so the underlying chart is not covered.
                    If Not m_blnCompositeMode AndAlso m_WallsBackStyle <> STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_NONE Then
                        'Esta parte la reusaremos para otros graficos con piso
                        If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID Then
                            _g.FillRectangle(New SolidBrush(m_WallsBackColorPrincipal), r)

                        ElseIf m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT Then
                            _g.FillRectangle(New LinearGradientBrush(r, m_WallsBackColorPrincipal, m_WallsBackColorSecondary, LinearGradientMode.Vertical), r)

                        ElseIf m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT_INVERTED Then
                            _g.FillRectangle(New LinearGradientBrush(r, m_WallsBackColorSecondary, m_WallsBackColorPrincipal, LinearGradientMode.Vertical), r)
                        Else
                            ' Band and checkerboard styles split r into m_lngNumDividersY rows
                            ' from the bottom, alternating the principal and secondary colours.
                            Dim rectback As Rectangle
                            Dim c As Color
                            Dim intbili As Integer
                            For intbili = 0 To CInt(m_lngNumDividersY)
                                ' dy is the lower edge of row intbili. The loop runs one step past
                                ' the last row, but the guard below draws nothing on that step
                                ' because there is no row above the top line.
                                Dim dy = CDbl(r.Bottom) - CDbl(intbili * r.Height) / m_lngNumDividersY
                                If intbili < m_lngNumDividersY Then
                                    If intbili Mod 2 = 0 Then
                                        c = m_WallsBackColorPrincipal
                                    Else
                                        c = m_WallsBackColorSecondary
                                    End If

                                    If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS Then
                                        ' Each band spans from the next division up to dy. For
                                        ' example, Bottom 400, Height 300 and 3 dividers give row
                                        ' 0 from 300 to 400 and row 1 from 200 to 300.
                                        rectback = Rectangle.FromLTRB(r.Left, CInt(r.Bottom - CDbl((intbili + 1) * r.Height) / m_lngNumDividersY), r.Right, CInt(dy))
                                        _g.FillRectangle(New SolidBrush(c), rectback)

                                    Else
                                        Dim intVeces2 As Integer
                                        ' The colour for the next cell is chosen after each fill
                                        ' from the parity of column plus row. Row 0 starts
                                        ' principal, secondary, principal; row 1 starts secondary,
                                        ' so adjacent rows form a checkerboard.
                                        For intVeces2 = 0 To CInt(m_lngNumX - 1)
                                            rectback = Rectangle.FromLTRB(CInt(r.Left + intVeces2 * lngD), CInt(r.Bottom - CDbl((intbili + 1) * r.Height) / m_lngNumDividersY), CInt(r.Left + (intVeces2 + 1) * lngD), CInt(dy))
                                            _g.FillRectangle(New SolidBrush(c), rectback)
                                            If (intVeces2 + intbili) Mod 2 = 0 Then
                                                c = m_WallsBackColorSecondary
                                            Else
                                                c = m_WallsBackColorPrincipal
                                            End If
                                        Next

                                    End If
                                End If
                            Next
                        End If

                    End If


                    ' The dotted pen draws the tick marks and the brush draws the value labels;
                    ' both are disposed, with the shared StringFormat, after both sides are done.
                    Dim PenY As New Pen(m_YAxisColor)
                    Dim brushY As New SolidBrush(m_YAxisColor)
                    PenY.DashStyle = DashStyle.Dot
                    If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                        ' Left labels are right-aligned so they end against the ticks. NoWrap
                        ' keeps each value on one line inside its 20 px box.
                        stl.Alignment = StringAlignment.Far
                        stl.FormatFlags = StringFormatFlags.NoWrap

                        ' The loop runs from 0 to m_lngNumDividersY inclusive, giving one line
                        ' more than there are divisions, from bottom to top. For example, Bottom
                        ' 400, Height 300 and 4 dividers give 400, 325, 250, 175 and 100.
                        For intVeces = 0 To CInt(m_lngNumDividersY)
                            Pos = CDbl(r.Bottom) - CDbl(intVeces * r.Height) / m_lngNumDividersY
                            ' With divider lines switched off, only the bottom and top lines and
                            ' ticks are drawn. Value labels are still written at every division.
                            If m_blnShowDividersY Or intVeces = 0 Or intVeces = m_lngNumDividersY Then
                                _g.DrawLine(PenY, CSng(r.Left - m_YAxisTickLength), CSng(Pos), CSng(r.Left), CSng(Pos))
                                ' The gridline is inset 1 px at each end so it stops short of the
                                ' frame drawn around r later.
                                _g.DrawLine(m_GridLineStyle, CSng(r.Left + 1), CSng(Pos), CSng(r.Right - 1), CSng(Pos))
                            End If

                            ' The label box is m_YAxisCurrentWidth wide and 20 px tall, centred on
                            ' the line, and ends where the tick begins.
                            rstr = New RectangleF(r.Left - m_YAxisCurrentWidth - m_YAxisTickLength, CSng(Pos - 10), m_YAxisCurrentWidth, 20)
                            If m_lngStyle = STYLE2D3D.STYLE2D_ACUM Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM_FIXED Then
                                ' The value is interpolated linearly. For example, minimum 0,
                                ' range 200, 4 dividers and step 1 give 50. Only the two
                                ' accumulated styles use the accumulated range and minimum here.
                                sval = intVeces * (m_dblSeriesRangeYAcum) / m_lngNumDividersY + m_dblSeriesMinYAcum
                            Else
                                sval = intVeces * (m_dblSeriesRangeY) / m_lngNumDividersY + m_dblSeriesMinY
                            End If

                            If m_blnYAxisLabelsRotated Then
                                ' Rotated labels are moved to the box corner, shifted 35 px down,
                                ' and turned -45 degrees, so the text slants upward away from the
                                ' axis.
                                _g.TranslateTransform(rstr.Left, rstr.Top + 35)
                                _g.RotateTransform(-45)
                                rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                            End If

                            _g.DrawString(sval.ToString(m_YAxisNumericFormat), m_YAxisValuesFont, brushY, rstr, stl)
                            ' The transform is reset after every label so that the next rotation
                            ' does not add to the previous one.
                            _g.ResetTransform()
                        Next

                    End If

                    If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_RIGHT Or m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_BOTH Then
                        ' Right-hand labels are left-aligned so they start right after the axis.
                        stl.Alignment = StringAlignment.Near
                        stl.FormatFlags = StringFormatFlags.NoWrap

                        For intVeces = 0 To CInt(m_lngNumDividersY)
                            Pos = CDbl(r.Bottom) - CDbl(intVeces * r.Height) / m_lngNumDividersY

                            If m_blnShowDividersY Or intVeces = 0 Or intVeces = m_lngNumDividersY Then
                                ' In composite mode only the ticks are drawn, so no second set of
                                ' gridlines covers the underlying chart.
                                If m_blnCompositeMode Then
                                    _g.DrawLine(PenY, CSng(r.Right), CSng(Pos), CSng(r.Right + m_YAxisTickLength), CSng(Pos))
                                Else
                                    _g.DrawLine(PenY, CSng(r.Right), CSng(Pos), CSng(r.Right + m_YAxisTickLength), CSng(Pos))
                                    _g.DrawLine(m_GridLineStyle, CSng(r.Left + 1), CSng(Pos), CSng(r.Right - 1), CSng(Pos))
                                End If
                            End If

                            ' Right labels start 5 px past the right edge, independent of the tick
                            ' length.
                            rstr = New RectangleF(r.Right + 5, CSng(Pos - 10), m_YAxisCurrentWidth, 20)
                            If m_lngStyle = STYLE2D3D.STYLE2D_ACUM Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM_FIXED Then
                                sval = intVeces * (m_dblSeriesRangeYAcum) / m_lngNumDividersY + m_dblSeriesMinYAcum
                            Else
                                sval = intVeces * (m_dblSeriesRangeY) / m_lngNumDividersY + m_dblSeriesMinY
                            End If

                            If m_blnYAxisLabelsRotated Then
                                _g.TranslateTransform(rstr.Left, rstr.Top + 35)
                                _g.RotateTransform(-45)
                                rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                            End If

                            _g.DrawString(sval.ToString(m_YAxisNumericFormat), m_YAxisValuesFont, brushY, rstr, stl)
                            _g.ResetTransform()
                        Next
                    End If
                    brushY.Dispose()
                    PenY.Dispose()
                    stl.Dispose()
                End If

                ' X ticks, gridlines and labels are drawn for style values below 100, and values
                ' of 100 and above are handled in the later branch; neither runs in composite
                ' mode.
                If CInt(m_lngStyle) < 100 And Not m_blnCompositeMode Then
                    Dim PenX As New Pen(m_XAxisColor)
                    Dim NumDivX As Integer
                    Dim lngValor, lngPosX As Double
                    Dim stline As StringFormat

                    ' For these XY styles, X is a numeric or date scale, so divisions are evenly
                    ' spaced values rather than categories.
                    If m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Or m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE Or
                    m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Or
                    m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Then
                        'Si los ejes X y Y son variables
                        If m_lngNumDividersX <> 0 Then
                            ' An explicit divider count is used as is. Otherwise there is one
                            ' division between each pair of points, at least 1; for example, 6
                            ' points give 5 divisions.
                            NumDivX = CInt(m_lngNumDividersX)
                            lngValor = m_lngNumX / (m_lngNumDividersX)
                        Else
                            NumDivX = CInt(m_lngNumX - 1)
                            If NumDivX < 1 Then NumDivX = 1
                            lngValor = 1
                        End If

                        ' lngA is never set on this path, so it stays 0 and labels sit exactly on
                        ' the division lines.
                        lngD = r.Width / NumDivX
                        For intVeces = 1 To NumDivX - 1
                            lngPosX = r.Left + intVeces * lngD
                            ' Short 4 px marks are drawn at interior division lines only; the
                            ' configurable ticks are drawn separately below.
                            _g.DrawLine(PenX, CSng(lngPosX), r.Bottom, CSng(lngPosX), r.Bottom + 4)
                        Next
                    Else
                        ' With explicit dividers, lngValor is how many category indices one
                        ' division covers. For example, 13 categories and 4 dividers give 3, so
                        ' labels go at indices 0, 3, 6, 9 and 12.
                        If m_lngNumDividersX <> 0 Then
                            lngD = r.Width / m_lngNumDividersX
                            lngA = 0
                            lngValor = (m_lngNumX - 1) / m_lngNumDividersX
                            NumDivX = CInt(m_lngNumDividersX)
                        Else
                            ' Without dividers each category gets its own column (lngA = lngD),
                            ' and labels are centred by adding lngA/2. For example, width 600 and
                            ' 6 categories give 100 px columns with the first label centred at
                            ' Left + 50.
                            lngA = r.Width / m_lngNumX
                            lngD = r.Width / m_lngNumX
                            lngValor = 1
                            NumDivX = CInt(m_lngNumX - 1)
                        End If

                        ' At least one division is kept, so a single category does not lead to a
                        ' division by zero in the label loops.
                        NumDivX = Max(NumDivX, 1)
                    End If

                    If m_blnShowDividersX Then
                        ' Vertical gridlines start at division 1; position 0, the left edge of r,
                        ' is not drawn here.
                        For intVeces = 1 To NumDivX
                            lngPosX = r.Left + intVeces * lngD
                            _g.DrawLine(m_GridLineStyle, CSng(lngPosX), CSng(r.Top + 1), CSng(lngPosX), CSng(r.Bottom - 1))
                        Next
                    End If

                    'XAxisTickLength
                    If m_XAxisTickLength > 0 Then
                        For intVeces = 1 To NumDivX
                            lngPosX = r.Left + intVeces * lngD
                            _g.DrawLine(PenX, CSng(lngPosX), CSng(r.Bottom + 1), CSng(lngPosX), CSng(r.Bottom + m_XAxisTickLength))
                        Next
                    End If

                    ' Far alignment puts the end of a rotated label at the anchor point, so the
                    ' text finishes right under the axis. Unrotated branches switch this to
                    ' Center.
                    stline = New StringFormat With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far}

                    If m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Then
                        Dim sDateTime As String
                        Dim lngValorInicial As Long = m_XAxisMinDateTime.Ticks
                        Dim lngRango As Long
                        ' The date span is held in ticks, and each label interpolates between the
                        ' minimum and maximum. For example, a 10-day span over 5 divisions gives a
                        ' label every 2 days.
                        lngRango = m_XAxisMaxDateTime.Ticks - lngValorInicial
                        If m_blnXAxis Then
                            intVeces = 0
                            If m_blnXAxisLabelsRotated90 Then
                                For intVeces = 0 To NumDivX
                                    ' The product of division index and span is computed in Double
                                    ' before the start ticks are added.
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    intH = CInt(szFont.Height)
                                    intScale = CInt(Min(m_intXAxisHeight, intScale))
                                    ' The width is capped with the same m_intXAxisHeight used when
                                    ' the band was reserved.
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2, r.Bottom + 10, intScale, intH)
                                    _g.RotateTransform(270)
                                    ' After a 270-degree turn the box spans x from -intH to 0...
                                    ' rather, x from 0 to intH and y from -intScale to 0. This
                                    ' translation moves it so it is centred on the division x and
                                    ' hangs down from r.Bottom + 10. With Far alignment, the end
                                    ' of the text lands just under the axis.
                                    _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                    _g.ResetTransform()
                                Next
                            ElseIf m_blnXAxisLabelsRotated Then
                                For intVeces = 0 To NumDivX
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    ' The box is moved left and down by intScale/1.4142 so that
                                    ' after the -45 rotation its far end lands at the division
                                    ' point. For example, with intScale 141 the box starts about
                                    ' 100 px left of and 100 px below r.Bottom + 10. The extra 100
                                    ' px of height only enlarges the layout box.
                                    intH = CInt(szFont.Height + 100)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                    _g.RotateTransform(-45)
                                    _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                    _g.ResetTransform()
                                Next
                            Else
                                ' Unrotated date labels are centred and drawn only on every second
                                ' division (Step 2), which halves the crowding of long date
                                ' strings. The box is at least one column wide and 250 px tall.
                                stline.Alignment = StringAlignment.Center
                                For intVeces = 0 To NumDivX Step 2
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    intScale = CInt(Max(lngA, _g.MeasureString(sDateTime, m_XAxisValuesFont).Width))
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - intScale / 2, r.Bottom + 10, intScale, 250)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                Next
                            End If
                        End If
                    ElseIf XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Then
                        Dim sDateTime As String
                        Dim lngValorInicial As Long = m_XAxisScaleMinimumDateTime.Ticks
                        Dim lngRango As Long
                        ' The interpolation and the three label orientations work exactly as in
                        ' the XY date branch, only with the configured scale bounds.
                        lngRango = m_XAxisScaleMaximumDateTime.Ticks - lngValorInicial
                        If m_blnXAxis Then
                            intVeces = 0
                            If m_blnXAxisLabelsRotated90 Then
                                For intVeces = 0 To NumDivX
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    intH = CInt(szFont.Height)
                                    intScale = CInt(Min(m_intXAxisHeight, intScale))
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2, r.Bottom + 10, intScale, intH)
                                    _g.RotateTransform(270)
                                    _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                    _g.ResetTransform()
                                Next
                            ElseIf m_blnXAxisLabelsRotated Then
                                For intVeces = 0 To NumDivX
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    intH = CInt(szFont.Height + 100)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                    _g.RotateTransform(-45)
                                    _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                    _g.ResetTransform()
                                Next
                            Else
                                stline.Alignment = StringAlignment.Center
                                For intVeces = 0 To NumDivX Step 2
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDivX))).ToString(m_XAxisNumericFormat)
                                    intScale = CInt(Max(lngA, _g.MeasureString(sDateTime, m_XAxisValuesFont).Width))
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - intScale / 2, r.Bottom + 10, intScale, 250)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                Next
                            End If
                        End If
                    Else
                        If m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Or m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE Or
                                m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Then
                            If m_blnXAxis Then
                                Dim sx As String
                                Dim SVal As Double

                                If m_blnXAxisLabelsRotated90 Then
                                    For intVeces = 0 To NumDivX
                                        ' Numeric XY labels interpolate across the X range. For
                                        ' example, minimum 10, range 40 and 4 divisions give 10,
                                        ' 20, 30, 40 and 50.
                                        SVal = m_dblSeriesMinX + intVeces * (m_dblSeriesRangeX) / NumDivX
                                        sx = SVal.ToString(m_XAxisNumericFormat)
                                        szFont = _g.MeasureString(sx, m_XAxisValuesFont)
                                        intScale = CInt(szFont.Width + 10)
                                        intScale = CInt(Min(m_intXAxisHeight, intScale))
                                        intH = CInt(szFont.Height)
                                        rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2, r.Bottom + 10, intScale, intH)
                                        _g.RotateTransform(270)
                                        _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                        rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                        _g.DrawString(sx, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                        _g.ResetTransform()
                                    Next
                                ElseIf m_blnXAxisLabelsRotated Then
                                    For intVeces = 0 To NumDivX
                                        SVal = m_dblSeriesMinX + intVeces * (m_dblSeriesRangeX) / NumDivX
                                        sx = SVal.ToString(m_XAxisNumericFormat)
                                        szFont = _g.MeasureString(sx, m_XAxisValuesFont)
                                        intScale = CInt(szFont.Width + 10)
                                        intScale = CInt(Min(m_intXAxisHeight, intScale))
                                        intH = CInt(szFont.Height + 100)
                                        ' This 45-degree branch places labels without the lngA/2
                                        ' offset, which is 0 on this path anyway.
                                        rstr = New RectangleF(r.Left + intVeces * lngD - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                        _g.RotateTransform(-45)
                                        _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                        rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                        _g.DrawString(sx, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                        _g.ResetTransform()
                                    Next
                                Else
                                    stline.Alignment = StringAlignment.Center
                                    For intVeces = 0 To NumDivX
                                        SVal = m_dblSeriesMinX + intVeces * (m_dblSeriesRangeX) / NumDivX
                                        sx = SVal.ToString(m_XAxisNumericFormat)
                                        ' Each box is one division wide and centred on its
                                        ' division line, so the first and last labels reach half a
                                        ' division beyond the plot edges.
                                        rstr = New RectangleF(CDbl(r.Left) - lngD / 2 + intVeces * lngD, r.Bottom + 10, lngD, 250)
                                        _g.DrawString(sx, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stline)
                                    Next
                                End If
                            End If


                            If m_caption IsNot Nothing And m_blnItemsLegendSet Then
                                ' After the labels are drawn, the hot-spot caption is rebuilt as
                                ' legend text, a colon and the value formatted with
                                ' m_HotSpotNumericFormat. The caption's itemIndex must be a valid
                                ' index into m_arrItemsLegend.
                                m_caption.Caption = m_arrItemsLegend(m_caption.itemIndex) & ": " & m_caption.Value(m_HotSpotNumericFormat)
                            End If
                        Else
                            If m_blnXAxis Then
                                Dim stlinea As New StringFormat With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far}
                                Dim lngPos As Double
                                intVeces = 0
                                If m_blnXAxisLabelsRotated90 Then
                                    ' lngPos walks the category indices in steps of lngValor, and
                                    ' intVeces counts the labels drawn, so label k sits at k *
                                    ' lngD. A fractional step is rounded by CInt: with 2.25,
                                    ' indices 0, 2, 4, 7 and 9 are used, since 4.5 rounds to even.
                                    For lngPos = 0 To m_lngNumX - 1 Step lngValor
                                        intScale = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Width + 10)
                                        intScale = CInt(Min(m_intXAxisHeight, intScale))
                                        intH = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Height)
                                        rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2, r.Bottom + 10, intScale, intH)
                                        _g.RotateTransform(270)
                                        _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                        rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                        _g.DrawString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                        _g.ResetTransform()
                                        intVeces += 1
                                    Next
                                ElseIf m_blnXAxisLabelsRotated Then
                                    For lngPos = 0 To m_lngNumX - 1 Step lngValor
                                        intScale = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Width + 10)
                                        intScale = CInt(Min(m_intXAxisHeight, intScale))
                                        intH = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Height + 100)
                                        rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                        _g.RotateTransform(-45)
                                        _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                        rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                        _g.DrawString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                        _g.ResetTransform()
                                        intVeces += 1
                                    Next
                                Else
                                    stlinea.Alignment = StringAlignment.Center
                                    ' Here the loop runs over divisions and maps each to index
                                    ' Int(lngPos * lngValor), which truncates, unlike the rounding
                                    ' in the rotated branches. The length check skips divisions
                                    ' whose index falls past the last legend item.
                                    For lngPos = 0 To NumDivX
                                        If m_arrItemsLegend.Length > CInt(Int(lngPos * lngValor)) Then
                                            Dim trozar As Double = _g.MeasureString(m_arrItemsLegend(CInt(Int(lngPos * lngValor))), m_XAxisValuesFont).Width
                                            ' The box is the label width, capped at one column.
                                            ' With explicit dividers lngA is 0, so the box
                                            ' collapses to the division line, and NoClip still
                                            ' draws the text centred on that point.
                                            If trozar > lngA Then trozar = lngA
                                            rstr = New RectangleF(r.Left + lngPos * lngD + CDbl(lngA) / 2 - trozar / 2, r.Bottom + 10, trozar, 250)
                                            _g.DrawString(m_arrItemsLegend(CInt(Int(lngPos * lngValor))), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                        End If
                                    Next
                                End If
                            End If


                            ' On this path the caption is refreshed only when the X scale mode is
                            ' SCALEMODE_FIXED.
                            If m_caption IsNot Nothing And m_blnItemsLegendSet And m_XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED Then
                                m_caption.Caption = m_arrItemsLegend(m_caption.itemIndex) & ": " & m_caption.Value(m_HotSpotNumericFormat)
                            End If
                        End If
                    End If

                ElseIf CInt(m_lngStyle) >= 100 And Not m_blnCompositeMode Then
                    ' Styles of 100 and above lose m_sngSlantX from the usable width. With
                    ' dividers, the first and last labels sit at both ends: width 620, slant 20
                    ' and 4 dividers give spacing 200 at offsets 0, 200, 400 and 600.
                    Dim NumDiv As Integer
                    Dim lngValor As Double, lngPos As Double, lngStep As Double
                    If m_lngNumDividersX <> 0 Then
                        lngD = (r.Width - m_sngSlantX) / (m_lngNumDividersX - 1)
                        ' Unlike the lower styles, the step here is the category count divided by
                        ' the dividers, not the count minus one.
                        lngValor = m_lngNumX / (m_lngNumDividersX)
                        NumDiv = CInt(m_lngNumDividersX - 1)
                        lngA = 0
                    Else
                        ' Without dividers each category gets one column of the slant-reduced
                        ' width, and labels are centred in it.
                        lngA = (r.Width - m_sngSlantX) / m_lngNumX
                        lngD = (r.Width - m_sngSlantX) / m_lngNumX
                        lngValor = 1
                        NumDiv = CInt(m_lngNumX - 1)
                    End If

                    ' At least one division is kept, so the date interpolation never divides by
                    ' zero.
                    NumDiv = Max(NumDiv, 1)

                    'Dimensiones de las divisiones
                    If m_blnXAxis Then
                        Dim stlinea As New StringFormat With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far}

                        If XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Then
                            Dim sDateTime As String
                            Dim lngValorInicial As Long = m_XAxisScaleMinimumDateTime.Ticks
                            Dim lngRango As Long
                            lngRango = m_XAxisScaleMaximumDateTime.Ticks - lngValorInicial
                            intVeces = 0

                            If m_blnXAxisLabelsRotated90 Then
                                For intVeces = 0 To NumDiv
                                    ' The date labels follow the same interpolation as before, but
                                    ' read the format through XAxisNumericFormat and space labels
                                    ' by the slant-adjusted lngD.
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDiv))).ToString(XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    intH = CInt(szFont.Height)
                                    intScale = CInt(Min(m_intXAxisHeight, intScale))
                                    rstr = New RectangleF(r.Left + intVeces * lngD + lngA / 2, r.Bottom + 10, intScale, intH)
                                    _g.RotateTransform(270)
                                    _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                    _g.ResetTransform()
                                Next
                            ElseIf m_blnXAxisLabelsRotated Then
                                For intVeces = 0 To NumDiv
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDiv))).ToString(XAxisNumericFormat)
                                    szFont = _g.MeasureString(sDateTime, m_XAxisValuesFont)

                                    intScale = CInt(szFont.Width + 10)
                                    intH = CInt(szFont.Height + 100)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + lngA / 2 - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                    _g.RotateTransform(-45)
                                    _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                    _g.ResetTransform()
                                Next
                            Else
                                stlinea.Alignment = StringAlignment.Center
                                ' As in the lower styles, unrotated date labels appear on every
                                ' second division only.
                                For intVeces = 0 To NumDiv Step 2
                                    sDateTime = New Date(lngValorInicial + (CDbl(intVeces) * lngRango) / (CDbl(NumDiv))).ToString(XAxisNumericFormat)
                                    intScale = CInt(Max(lngA, _g.MeasureString(sDateTime, m_XAxisValuesFont).Width))
                                    rstr = New RectangleF(r.Left + intVeces * lngD + lngA / 2 - intScale / 2, r.Bottom + 10, intScale, 250)
                                    _g.DrawString(sDateTime, m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                Next
                            End If
                        Else
                            intVeces = 0
                            If m_blnXAxisLabelsRotated90 Then
                                ' Categories are stepped by lngValor with CInt rounding; intVeces
                                ' gives the drawing slot.
                                For lngPos = 0 To m_lngNumX - 1 Step lngValor
                                    intScale = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Width + 10)
                                    intScale = CInt(Min(m_intXAxisHeight, intScale))
                                    intH = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Height)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + lngA / 2, r.Bottom + 10, intScale, intH)
                                    _g.RotateTransform(270)
                                    _g.TranslateTransform(CSng(rstr.Left - intH / 2), rstr.Top + intScale, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                    _g.ResetTransform()
                                    intVeces += 1
                                Next
                            ElseIf m_blnXAxisLabelsRotated Then
                                For lngPos = 0 To m_lngNumX - 1 Step lngValor
                                    intScale = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Width + 10)
                                    intScale = CInt(Min(m_intXAxisHeight, intScale))
                                    intH = CInt(_g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Height + 100)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + lngA / 2 - intScale / 1.4142, r.Bottom + 10 + intScale / 1.4142, intScale, intH)
                                    _g.RotateTransform(-45)
                                    _g.TranslateTransform(rstr.Left, rstr.Top, MatrixOrder.Append)
                                    rstr = New RectangleF(0, 0, rstr.Width, rstr.Height)
                                    _g.DrawString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                    _g.ResetTransform()
                                    intVeces += 1
                                Next
                            Else
                                stlinea.Alignment = StringAlignment.Center
                                intVeces = 0
                                For lngPos = 0 To m_lngNumX - 1 Step lngValor
                                    ' Unrotated category boxes are at least one column wide and
                                    ' grow to fit longer text, so a long label can overlap its
                                    ' neighbours.
                                    Dim trozar As Double = Max(lngA, _g.MeasureString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont).Width)
                                    rstr = New RectangleF(r.Left + intVeces * lngD + CDbl(lngA) / 2 - trozar / 2, r.Bottom + 10, trozar, 250)
                                    _g.DrawString(m_arrItemsLegend(CInt(lngPos)), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rstr, stlinea)
                                    intVeces += 1
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            ' With clipping on, the computed layout is discarded and the stored clip rectangle
            ' becomes both the drawing area and the stored chart area. Otherwise the computed r is
            ' saved in both, so composite and clipped calls can reuse it later.
            If m_ClipChartArea Then
                r = m_clipRect
                m_rectChart = m_clipRect
            Else
                m_rectChart = r
                m_clipRect = r
            End If

            ' Axes and labels are drawn even without series; only the background image, frame and
            ' series need the series array.
            If m_arrSeries IsNot Nothing Then
                If m_GridBackgroundImage IsNot Nothing Then
                    If m_GridBackgroundImageTransparency > 0 Then
                        ' Alpha is multiplied by (100 - m_GridBackgroundImageTransparency) / 100.
                        ' Example: 30 draws the image at 70 percent opacity, while 0 takes the
                        ' plain draw at full opacity.
                        Dim imm()() As Single = {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, CSng((100 - m_GridBackgroundImageTransparency) / 100), 0}, New Single() {0, 0, 0, 0, 1}}
                        ' Only the alpha row of the matrix differs from identity, so colours stay
                        ' as they are and only opacity changes.
                        Dim cm As New System.Drawing.Imaging.ColorMatrix(imm)
                        Dim ia As New System.Drawing.Imaging.ImageAttributes()
                        ia.SetColorMatrix(cm, System.Drawing.Imaging.ColorMatrixFlag.[Default], System.Drawing.Imaging.ColorAdjustType.Bitmap)
                        ' The whole source image is stretched to fill r, with the alpha-scaling
                        ' attributes applied.
                        _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, ia)
                    Else
                        _g.g.DrawImage(m_GridBackgroundImage, r)
                    End If
                End If
                'Draw region
                If CInt(m_lngStyle) < 101 And Not m_blnIsPie() And m_lngNumDividersY > 0 Then
                    Dim PenX As New Pen(m_YAxisColor)

                    _g.DrawLine(PenX, r.Left, r.Top, r.Left, r.Bottom)
                    _g.DrawLine(PenX, r.Right, r.Top, r.Right, r.Bottom)

                    PenX = New Pen(m_XAxisColor)
                    _g.DrawLine(PenX, r.Left, r.Top, r.Right, r.Top)
                    _g.DrawLine(PenX, r.Left, r.Bottom, r.Right, r.Bottom)

                    ' The horizontal scroll bar is placed inside the frame along its bottom, 2 px
                    ' narrower than r. Its size is set only when that width is positive.
                    HScrollBar1.Location = New Point(r.Left + 1, r.Bottom - HScrollBar1.Size.Height)
                    If r.Right - r.Left - 2 > 0 Then
                        HScrollBar1.Size = New Size(r.Right - r.Left - 2, 15)
                    End If
                End If

                ' Clipping to r for styles below 100 keeps series drawing inside the plot. The
                ' clip is reset after the dispatch so indicators and captions can draw outside.
                If CInt(m_lngStyle) < 100 Then _g.g.SetClip(r)
                ' With one dimension per point, only the single-value styles are drawn. Otherwise
                ' each multi-value style needs a minimum dimension count: 2 for high-low and the
                ' XY family, 3 for high-low-close and bubble, 4 for candlestick. With too few
                ' dimensions, nothing is drawn.
                Select Case SeriesDimensions
                    Case 1
                        Select Case m_lngStyle
                            Case STYLE2D3D.STYLE2D_BAR
                                m_DrawBarGraph(r)
                            Case STYLE2D3D.STYLE2D_ACUM
                                m_DrawAcumGraph(r)
                            Case STYLE2D3D.STYLE2D_ACUM_FIXED
                                m_DrawAcumFixedGraph(r)
                            Case STYLE2D3D.STYLE2D_LINE
                                m_DrawLineGraph(r)
                            Case STYLE2D3D.STYLE2D_SPLINE
                                m_DrawSplineGraph(r)
                            Case STYLE2D3D.STYLE2D_POINT
                                m_DrawPointGraph(r)
                            Case STYLE2D3D.STYLE2D_STACKED_AREA
                                m_DrawAreaGraph(r)
                            Case STYLE2D3D.STYLE2D_SPLINE_AREA
                                m_DrawSplineAreaGraph(r)
                            Case STYLE2D3D.STYLE2D_PIE
                                m_DrawPieGraph(r)

                            Case STYLE2D3D.STYLE3D_ACUM_BAR
                                m_DrawBarGraph3D(r)
                            Case STYLE2D3D.STYLE3D_STACKED_BAR
                                m_DrawStackedBarGraph3D(r)
                            Case STYLE2D3D.STYLE3D_STACKED_COLUMN
                                m_DrawStackedColumnGraph3D(r)
                            Case STYLE2D3D.STYLE3D_LINE
                                m_DrawLineGraph3d(r)
                            Case STYLE2D3D.STYLE3D_STACKED_AREA
                                m_DrawStackedAreaGraph3d(r)
                            Case STYLE2D3D.STYLE3D_COLUMN
                                m_DrawColumnGraph3D(r)
                            Case STYLE2D3D.STYLE3D_PIE
                                m_DrawPieGraph3d(r)
                            Case STYLE2D3D.STYLE2D_PYRAMID
                                m_DrawPyramidGraph(r)
                            Case STYLE2D3D.STYLE2D_PICTURES
                                m_DrawPictureGraph(r)
                            Case STYLE2D3D.STYLE2D_DOUGHNUT
                                m_DrawDoughnutGraph(r)
                            Case STYLE2D3D.STYLE3D_DOUGHNUT
                                m_DrawDoughnutGraph3d(r)
                            Case STYLE2D3D.STYLE2D_CYLINDER
                                m_DrawCylinderGraph(r)
                            Case STYLE2D3D.STYLE3D_CYLINDER
                                m_DrawCylinderGraph3D(r)
                            Case STYLE2D3D.STYLE3D_SPLINE
                                m_DrawSplineGraph3D(r)
                            Case STYLE2D3D.STYLE3D_SPLINE_AREA
                                m_DrawSplineArea3D(r)
                            Case STYLE2D3D.STYLE2D_ROUNDED_BAR
                                m_DrawRoundedBarGraph(r)
                            Case STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA
                                m_DrawSplineStackedArea3D(r)
                            Case STYLE2D3D.STYLE2D_RADAR
                                m_DrawRadarGraph(r)
                        End Select
                    Case Else
                        Select Case m_lngStyle
                            Case STYLE2D3D.STYLE2D_HIGHLOW
                                If SeriesDimensions >= 2 Then
                                    m_DrawHighLow(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY
                                If SeriesDimensions >= 2 Then
                                    m_DrawScatterGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY_LINE
                                If SeriesDimensions >= 2 Then
                                    m_DrawScatterLines(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY_DATETIME
                                If SeriesDimensions >= 2 Then
                                    m_DrawScatterDateTimeGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY_SPLINE
                                If SeriesDimensions >= 2 Then
                                    m_DrawScatterSplineGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY_SPLINE_DEV
                                If SeriesDimensions >= 2 Then
                                    m_DrawScatterSplineDevGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                                If SeriesDimensions >= 2 Then
                                    m_DrawLineDateTimeGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE
                                If SeriesDimensions >= 3 Then
                                    m_DrawHighLowClose(r)
                                End If
                            Case STYLE2D3D.STYLE2D_BUBBLE
                                If SeriesDimensions >= 3 Then
                                    m_DrawBubbleGraph(r)
                                End If
                            Case STYLE2D3D.STYLE2D_CANDLESTICK
                                If SeriesDimensions >= 4 Then
                                    m_DrawCandleStick(r)
                                End If
                            ' These styles have no drawing call when there is more than one
                            ' dimension, so their series area stays empty.
                            Case STYLE2D3D.STYLE2D_SPLINE
                            Case STYLE2D3D.STYLE2D_GAUGE
                            Case STYLE2D3D.STYLE2D_GANTT
                            Case STYLE2D3D.STYLE2D_RADAR
                        End Select
                End Select
                _g.g.ResetClip()
            End If

            'Draw Y axis indicators lines
            If IsArray(m_YAxisIndicators) Then
                Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                ' intY is the position of the series middle value, and intH2 is the indicator's
                ' offset from it. The middle terms cancel, so y = Bottom - (value - min)/range *
                ' Height. For example, min 0, range 100, Height 300, Bottom 400 and value 25 give
                ' y = 325.
                Dim intY As Integer = CInt(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)
                Dim intH2 As Integer
                For intVeces = 0 To UBound(m_YAxisIndicators)
                    intH2 = CInt(((m_YAxisIndicators(intVeces).Value - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height))
                    _g.DrawLine(m_YAxisIndicators(intVeces).LineStyle, CSng(r.Left), CSng(intY - intH2), CSng(r.Right), CSng(intY - intH2))
                    If m_YAxisIndicators(intVeces).Caption <> "" Then
                        ' With LEFT the caption sits in the left label band; with RIGHT or BOTH it
                        ' goes just past the right edge.
                        If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Then
                            rstr = New RectangleF(r.Left - m_YAxisCurrentWidth - 5, CSng(intY - intH2 - 10), m_YAxisCurrentWidth, 20)
                        Else
                            rstr = New RectangleF(r.Right + 5, CSng(intY - intH2 - 10), m_YAxisCurrentWidth - 10, 20)
                        End If

                        ' The rounded background is drawn before the text so the caption sits on
                        ' top of it.
                        If m_YAxisIndicators(intVeces).CaptionStyle = STYLECAPTION.STYLECAPTION_ROUNDED_SQUARE Then
                            Dim r1 As New RoundedRectangle(_g, rstr, 0.7! / 1)
                            Call r1.Render(m_YAxisIndicators(intVeces).CaptionColor, m_YAxisIndicators(intVeces).CaptionBackColor)
                        End If

                        _g.DrawString(m_YAxisIndicators(intVeces).Caption, m_YAxisIndicators(intVeces).CaptionFont, New SolidBrush(m_YAxisIndicators(intVeces).CaptionColor), rstr, sf)
                    End If
                Next
            End If

            'Draws the surface of the charts
            '****************************************************
            '                   SURFACE FOR 2D STYLES
            '****************************************************
            If Not m_blnIsPie() And CInt(m_lngStyle) < 100 And m_blnSurface Then
                ' The surface is filled only when the data crosses zero. The middle terms cancel
                ' again, giving y = Bottom - (-min)/range * Height. For example, min -50, range
                ' 200, Height 400 and Bottom 500 give 400, so the area below zero is filled and a
                ' black line marks zero.
                If m_dblSeriesMinY < 0 And m_dblSeriesMaxY > 0 Then
                    Dim intAltoSurface As Integer = CInt((CInt(r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height) - ((-m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)))
                    Dim rect3 As New RectangleF(CSng(r.Left), intAltoSurface, CSng(r.Width), r.Bottom - intAltoSurface)

                    _g.FillRectangle(m_SurfaceBrushStyle, rect3)
                    _g.DrawLine(m_penBlack, CSng(r.Left), CSng(intAltoSurface), CSng(r.Right), CSng(intAltoSurface))
                End If
            End If

            If m_CalculationStyle <> CALCULATION.CALCULATION_NONE And _
                (m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Or _
                m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or _
                m_lngStyle = STYLE2D3D.STYLE2D_XY Or _
                 m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or _
                m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Or
                m_lngStyle = STYLE2D3D.STYLE2D_BAR _
                Or m_lngStyle = STYLE2D3D.STYLE2D_POINT _
                Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES _
                Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID _
                Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER _
                Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR) Then

                ' The calculation overlay is drawn after the surface and indicators, so it lies on
                ' top of them. It runs only for the styles listed in the condition.
                m_DrawCalculationVertical(r)

            End If

            ' Value captions are rendered last, over everything else, inside the final r. The
            ' first argument is False for line, point and spline styles and for the listed 3D line
            ' and spline styles, and True for all others.
            If m_blnShowValues Then m_vcc.Render(Not (m_lngStyle = STYLE2D3D.STYLE2D_LINE) And Not (m_lngStyle = STYLE2D3D.STYLE2D_POINT) And Not (m_lngStyle = STYLE2D3D.STYLE2D_SPLINE) And Not (m_lngStyle = STYLE2D3D.STYLE3D_LINE) And Not (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE) And Not (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_AREA) And Not (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA), r, m_ItemsSelected, Me)


        End Sub


    End Class
End Namespace
