' Renders the Gantt layout of the CrossingCharts control: one routine lays out and paints the
' chart frame and hands the remaining plot rectangle to m_DrawGanttGraph, and another paints a
' table of each item's start, end and completion. The frame routine carves reserved strips off the
' incoming rectangle in a fixed order (Y title, Y label column, X title, X value labels), then
' draws backgrounds, item labels, date dividers and date labels into what is left. It stores the
' final plot rectangle in m_rectChart and m_clipRect, or takes it from m_clipRect when clipping is
' on, before drawing series and value captions. Both routines walk the same item list
' m_arrItemsLegend, and the table reads each item's values from the first series in m_arrSeries.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text


Namespace CrossingChartsLibrary
    Partial Public Class CrossingCharts
        Inherits UserControl
        Implements ICloneable

#Region " 'Variables for properties' "

#End Region

        ''' <summary>
        ''' Each step narrows r, so the order of the reservation blocks matters: moving one changes
        ''' where every later element lands. The final r is the plot area used for backgrounds,
        ''' series and captions.
        ''' </summary>
        Private Sub m_RefreshGraphGantt(ByVal r As Rectangle)
            Dim intCounter As Integer
            Dim intHeightAxisTitleY As Integer
            Dim intWidthAxisTitleY As Integer
            Dim intHeightAxisTitleX As Integer
            Dim rectText As RectangleF
            Dim rectAxisTitleY As Rectangle
            Dim dblNextX As Double
            Dim dblNextY As Double
            Dim dblDateMargin As Double
            Dim m_penAxisY As Pen
            ' One Gantt row per legend item; this count sets the number of horizontal bands and
            ' label rows.
            Dim lngNumItems As Integer = m_arrItemsLegend.Length
            Dim sfStringFormat As StringFormat

            ' The caption renderer is created before any layout so that the Render call at the end
            ' uses the same drawing surface and the configured min/max value limits.
            m_vcc = New ValueCaptionRenderer(_g, True, m_dblShowValuesMin, m_dblShowValuesMax)
            If m_YAxisTitle <> "" Then
                intHeightAxisTitleY = _g.MeasureString(m_YAxisTitle, m_YAxisTitleFont).Height
                ' On the left, rectAxisTitleY keeps the full original rectangle because only its
                ' Left is used later; the plot shifts right by the title height plus a 10 px gap.
                ' On the right, the title strip sits at the right edge and the plot only narrows.
                If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Then
                    rectAxisTitleY = New Rectangle(r.Left, r.Top, r.Width, r.Height)
                    r = New Rectangle(r.Left + intHeightAxisTitleY + 10, r.Top, r.Width - intHeightAxisTitleY - 10, r.Height)
                Else
                    rectAxisTitleY = New Rectangle(r.Right - intHeightAxisTitleY, r.Top, intHeightAxisTitleY, r.Height)
                    r = New Rectangle(r.Left, r.Top, r.Width - intHeightAxisTitleY - 10, r.Height)
                End If
            End If
            m_YAxisLeftWidth = m_intDataTableItemsMaxWidth
            ' Both branches narrow the plot by the left and right label widths alike; they differ
            ' only in which width the Y label text rectangles later use. The left width applies
            ' only when the axis is on the left and there is at least one item.
            If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT And lngNumItems > 0 Then
                m_YAxisCurrentWidth = m_YAxisLeftWidth
                r = New Rectangle(r.Left + m_YAxisLeftWidth, r.Top, r.Width - m_YAxisLeftWidth - m_YAxisRightWidth, r.Height)
            Else
                m_YAxisCurrentWidth = m_YAxisRightWidth
                r = New Rectangle(r.Left + m_YAxisLeftWidth, r.Top, r.Width - m_YAxisLeftWidth - m_YAxisRightWidth, r.Height)
            End If

            If m_XAxisTitle <> "" Then
                sfStringFormat = New StringFormat
                sfStringFormat.Alignment = StringAlignment.Center
                sfStringFormat.LineAlignment = StringAlignment.Near
                intHeightAxisTitleX = _g.MeasureString(m_XAxisTitle, m_XAxisTitleFont).Height
                ' In composite mode the X title is not painted, but its height plus 20 px is still
                ' removed below so the plot keeps the same size.
                If m_blnCompositeMode = False Then
                    rectText = New RectangleF(r.Left, r.Bottom - intHeightAxisTitleX - 10, r.Width, intHeightAxisTitleX)
                    _g.DrawString(m_XAxisTitle, m_XAxisTitleFont, New SolidBrush(m_XAxisColor), rectText, sfStringFormat)
                End If
                r = New Rectangle(r.Left, r.Top, r.Width, r.Height - intHeightAxisTitleX - 20)
            End If
            Dim intHeightValues As Integer = 0
            ' Space for X value labels is reserved only when the X axis is shown and the legend
            ' has at least two entries (UBound greater than 0). The base height is one line of the
            ' X values font.
            If (m_blnXAxis And UBound(m_arrItemsLegend) > 0) Then
                intHeightValues = _g.MeasureString(m_arrItemsLegend(0), m_XAxisValuesFont).Height
                If (m_blnXAxisLabelsRotated90) Then
                    ' A label rotated 90 degrees stands upright, so its vertical extent is the
                    ' text width of the widest expected date, taken here as the maximum axis date.
                    Dim tempHeight As Long = _g.MeasureString(m_XAxisMaxDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width
                    If (tempHeight > intHeightValues) Then
                        intHeightValues = tempHeight
                    End If
                Else
                    If (m_blnXAxisLabelsRotated) Then
                        ' A label rotated 45 degrees rises by its width divided by the square root
                        ' of 2; for example a 141 px wide date needs about 100 px.
                        Dim tempHeight As Long = _g.MeasureString(m_XAxisMaxDateTime.ToString(m_XAxisNumericFormat), m_XAxisValuesFont).Width / 1.4142135623731
                        If (tempHeight > intHeightValues) Then
                            intHeightValues = tempHeight
                        End If
                    End If
                End If
                ' The reserved strip never exceeds m_intXAxisHeight, even when the measured label
                ' is taller.
                intHeightValues = Math.Min(m_intXAxisHeight, intHeightValues)
                r = New Rectangle(r.Left, r.Top, r.Width, r.Height - intHeightValues - 20)
            End If

            Dim sfAxisY As New StringFormat
            If m_YAxisTitle <> "" Then
                ' The Y title is drawn vertically and centred on the plot height that remains
                ' after the X reservations, which is why it is drawn only now and not where its
                ' strip was reserved.
                sfAxisY.FormatFlags = StringFormatFlags.DirectionVertical
                intWidthAxisTitleY = _g.MeasureString(m_YAxisTitle, m_YAxisTitleFont).Width + 10
                rectText = New RectangleF(rectAxisTitleY.Left, r.Top + (r.Height / 2) - (intWidthAxisTitleY / 2), intWidthAxisTitleY, intHeightAxisTitleY)

                ' Move the origin to the title box, turn it by 180 degrees and shift back by the
                ' box's swapped size, so the vertical text fills the same box but reads from
                ' bottom to top.
                _g.TranslateTransform(rectText.Left, rectText.Top)
                _g.RotateTransform(180)
                _g.TranslateTransform(-rectText.Height, -rectText.Width)
                rectText = New RectangleF(0, 0, rectText.Height, rectText.Width)
                _g.DrawString(m_YAxisTitle, m_YAxisTitleFont, New SolidBrush(m_YAxisColor), rectText, sfAxisY)
                ' The transform is reset so the rotation does not carry over into the background
                ' and label drawing that follows.
                _g.ResetTransform()
            End If

            If (lngNumItems > 0) Then
                Dim sf As New StringFormat

                m_penAxisY = New Pen(m_YAxisColor)
                m_penAxisY.DashStyle = DashStyle.Dot

                '*****************************************' 

                dblNextX = r.Width / m_lngNumX

                ' Background filling: 
                Dim rectBar As Rectangle
                Dim clrCurrent As Color
                Dim intCounterX As Integer
                ' Three background modes: a vertical gradient, the same gradient with colours
                ' swapped, or per-row fills that are either full-width bands or a checkerboard of
                ' row by column cells.
                If m_WallsBackStyle <> STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_NONE Then
                    If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT Then
                        _g.FillRectangle(New LinearGradientBrush(r, m_WallsBackColorPrincipal, m_WallsBackColorSecondary, LinearGradientMode.Vertical), r)
                    ElseIf m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT_INVERTED Then
                        _g.FillRectangle(New LinearGradientBrush(r, m_WallsBackColorSecondary, m_WallsBackColorPrincipal, LinearGradientMode.Vertical), r)
                    Else
                        For intCounter = 0 To CInt(lngNumItems) - 1
                            ' Rows are counted from the bottom here: row 0 ends at r.Bottom and
                            ' row k spans k/n to (k+1)/n of the height from the bottom.
                            dblNextY = r.Bottom - (intCounter * r.Height / CDbl(lngNumItems))
                            If intCounter < lngNumItems Then
                                ' Rows alternate between the principal and secondary colours,
                                ' starting with principal on row 0.
                                If intCounter Mod 2 = 0 Then
                                    clrCurrent = m_WallsBackColorPrincipal
                                Else
                                    clrCurrent = m_WallsBackColorSecondary
                                End If
                                If (m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS) Then
                                    rectBar = Rectangle.FromLTRB(r.Left, r.Bottom - (((intCounter + 1) * r.Height) / CDbl(lngNumItems)), r.Right, dblNextY)
                                    _g.FillRectangle(New SolidBrush(clrCurrent), rectBar)
                                Else
                                    ' Checkerboard mode: after each cell the colour flips
                                    ' depending on the parity of row plus column, so row 0 goes
                                    ' principal, secondary, principal…, while row 1 starts
                                    ' secondary, giving alternating cells in both directions.
                                    For intCounterX = 0 To CInt(m_lngNumX) - 1
                                        dblDateMargin = (r.Left + (intCounterX * dblNextX))
                                        rectBar = Rectangle.FromLTRB(dblDateMargin, (r.Bottom - (((intCounter + 1) * r.Height) / CDbl(lngNumItems))), r.Left + ((intCounterX + 1) * dblNextX), dblNextY)
                                        _g.FillRectangle(New SolidBrush(clrCurrent), rectBar)
                                        If (intCounterX + intCounter) Mod 2 = 0 Then
                                            clrCurrent = m_WallsBackColorSecondary
                                        Else
                                            clrCurrent = m_WallsBackColorPrincipal
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If


                ' Labels are right-aligned against a left axis and left-aligned against a right
                ' axis so the text sits next to the plot; NoWrap keeps each item on one line.
                If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Then
                    sf.Alignment = StringAlignment.Far
                Else
                    sf.Alignment = StringAlignment.Near
                End If
                sf.FormatFlags = StringFormatFlags.NoWrap

                ' Runs to lngNumItems inclusive so there are n+1 horizontal lines. Example: height
                ' 300 with 3 items gives lines at Top+0, 100, 200 and 300. The outer two lines are
                ' always drawn, the inner ones only with Y dividers enabled.
                For intCounter = 0 To lngNumItems
                    dblNextY = r.Top + (intCounter * r.Height / CDbl(lngNumItems))

                    If m_YAxisLocation = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT Then
                        If (m_blnShowDividersY Or intCounter = 0 Or intCounter = lngNumItems) Then
                            _g.DrawLine(m_penAxisY, r.Left - m_YAxisTickLength, dblNextY, r.Right, dblNextY)
                        End If
                        ' The label box is 20 px high, centred on the divider line, and placed
                        ' past the tick length on the outer side of the plot.
                        rectText = New RectangleF(r.Left - m_YAxisCurrentWidth - m_YAxisTickLength, dblNextY - 10, m_YAxisCurrentWidth, 20)
                    Else
                        If (m_blnShowDividersY Or intCounter = 0 Or intCounter = lngNumItems) Then
                            _g.DrawLine(m_penAxisY, r.Left, dblNextY, r.Right + m_YAxisTickLength, dblNextY)
                        End If
                        rectText = New RectangleF(r.Right + 5, dblNextY - 10, m_YAxisCurrentWidth - 10, 20)
                    End If

                    ' Only n labels exist, so the last line gets none; each label is moved down by
                    ' half a row to sit in the middle of its band, 50 px in the 300/3 example.
                    If intCounter < lngNumItems Then
                        rectText.Offset(0, (r.Height) / CDbl(2 * lngNumItems))
                        If Me.m_blnYAxisLabelsRotated Then
                            ' For rotated labels the origin moves to the label's left edge, 35 px
                            ' down, and turns by -45 degrees; the box is then rebuilt at the new
                            ' origin.
                            _g.TranslateTransform(rectText.Left, rectText.Top + 35) ' This is the center point of rotation
                            _g.RotateTransform(-45)
                            rectText = New RectangleF(0, 0, rectText.Width, rectText.Height) ' The zero's mean put the rectangle start on the rotation center
                        End If
                        _g.DrawString(m_arrItemsLegend(intCounter), m_YAxisValuesFont, New SolidBrush(m_YAxisColor), rectText, sf)
                        ' Resetting after every label stops the rotation from accumulating across
                        ' items.
                        _g.ResetTransform()
                    End If
                Next

            End If

            '*****************************************' 

            Dim intNumDividersX As Integer
            Dim dblIncX As Double
            Dim penAxisX As New Pen(m_XAxisColor)
            ' With no divider count set, the date axis falls back to 10 equal divisions; for
            ' example a 500 px wide plot gives one divider every 50 px.
            If Not (m_lngNumDividersX = 0) Then
                intNumDividersX = m_lngNumDividersX
                dblIncX = m_lngNumX / m_lngNumDividersX
            Else
                intNumDividersX = 10
            End If
            dblNextX = r.Width / intNumDividersX

            ' Interior dividers only (1 to n-1): short 4 px marks below the plot, optional dotted
            ' full-height grid lines, and solid ticks of m_XAxisTickLength that start 1 px under
            ' the bottom edge.
            For intCounter = 1 To intNumDividersX - 1
                dblDateMargin = (r.Left + (intCounter * dblNextX))
                _g.DrawLine(penAxisX, dblDateMargin, r.Bottom, dblDateMargin, r.Bottom + 4)
            Next
            If (m_blnShowDividersX) Then
                penAxisX.DashStyle = Drawing2D.DashStyle.Dot
                For intCounter = 1 To intNumDividersX - 1
                    dblDateMargin = (r.Left + (intCounter * dblNextX))
                    _g.DrawLine(penAxisX, dblDateMargin, r.Top, dblDateMargin, r.Bottom)
                Next
            End If
            If (m_XAxisTickLength > 0) Then
                penAxisX.DashStyle = Drawing2D.DashStyle.Solid
                For intCounter = 1 To intNumDividersX - 1
                    dblDateMargin = (r.Left + (intCounter * dblNextX))
                    _g.DrawLine(penAxisX, dblDateMargin, r.Bottom + 1, dblDateMargin, r.Bottom + m_XAxisTickLength)
                Next
            End If

            If (m_blnXAxis) Then
                Dim sfXAxis As New StringFormat
                sfXAxis.FormatFlags = StringFormatFlags.NoClip
                sfXAxis.Alignment = StringAlignment.Far
                Dim dtCurrentValue As DateTime
                Dim dblStartDateMargin As Long
                Dim dblEndDateMargin As Long
                Dim dblDistributingX As Double ' indicates the distance between the drawing of the data series
                ' Date positions are interpolated in ticks: divider i shows the minimum date plus
                ' i/n of the span between the minimum and maximum axis dates.
                dblStartDateMargin = m_XAxisMinDateTime.Ticks
                dblEndDateMargin = m_XAxisMaxDateTime.Ticks - dblStartDateMargin
                intCounter = 0


                Dim sz As SizeF
                If m_blnXAxisLabelsRotated90 Then
                    For intCounter = 0 To intNumDividersX
                        ' The interpolated date is formatted with the axis format and parsed back
                        ' by CDate, so parts the format leaves out are dropped before CStr
                        ' produces the drawn text.
                        dtCurrentValue = CDate(New DateTime(CLng(dblStartDateMargin + ((intCounter * dblEndDateMargin) / CDbl(intNumDividersX)))).ToString(XAxisNumericFormat))
                        sz = _g.MeasureString(CStr(dtCurrentValue), m_XAxisValuesFont)
                        ' The label's length along the rotated direction is its width plus 10,
                        ' capped at m_intXAxisHeight like the reserved strip.
                        Dim intCurrentWidthX As Integer = sz.Width + 10
                        Dim intCurrentHeightX As Integer = sz.Height
                        intCurrentWidthX = Math.Min(m_intXAxisHeight, intCurrentWidthX)
                        rectText = New RectangleF(r.Left + (intCounter * dblNextX) + (dblDistributingX / 2), r.Bottom + 10, intCurrentWidthX, intCurrentHeightX)
                        ' A 270-degree turn makes the text run upward; the appended translation
                        ' puts the box end, where Far alignment places the text end, 10 px under
                        ' the plot, and the half-height shift centres the line on the divider.
                        _g.RotateTransform(270)
                        _g.TranslateTransform(rectText.Left - (intCurrentHeightX / 2), rectText.Top + intCurrentWidthX, MatrixOrder.Append)
                        rectText = New RectangleF(0, 0, rectText.Width, rectText.Height) ' The zero's mean put the rectangle start on the rotation center
                        _g.DrawString(CStr(dtCurrentValue), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rectText, sfXAxis)
                        _g.ResetTransform()
                    Next
                Else
                    If (m_blnXAxisLabelsRotated) Then
                        For intCounter = 0 To intNumDividersX
                            dtCurrentValue = CDate(New DateTime(CLng(dblStartDateMargin + ((intCounter * dblEndDateMargin) / CDbl(intNumDividersX)))).ToString(XAxisNumericFormat))
                            sz = _g.MeasureString(CStr(dtCurrentValue), m_XAxisValuesFont)
                            Dim intCurrentWidthX As Integer = sz.Width + 10
                            ' The 100 px extra height keeps the rotated text from being clipped by
                            ' its box.
                            Dim intCurrentHeightX As Integer = sz.Height + 100
                            ' The box is moved left and down by width divided by 1.4142 so that
                            ' after the -45 degree turn the far end of the text lands near the
                            ' divider below the plot.
                            rectText = New RectangleF(r.Left + (intCounter * dblNextX) + (dblDistributingX / 2) - (intCurrentWidthX / 1.4142), r.Bottom + 10 + (intCurrentWidthX / 1.4142), intCurrentWidthX, intCurrentHeightX)
                            _g.RotateTransform(-45)
                            _g.TranslateTransform(rectText.Left, rectText.Top, MatrixOrder.Append)
                            rectText = New RectangleF(0, 0, rectText.Width, rectText.Height) ' The zero's mean put the rectangle start on the rotation center
                            _g.DrawString(CStr(dtCurrentValue), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rectText, sfXAxis)
                            _g.ResetTransform()
                        Next
                    Else
                        sfXAxis.Alignment = StringAlignment.Center
                        intCounter = 0
                        ' Unrotated labels are drawn on every second divider to limit overlap;
                        ' with 10 divisions that is dividers 0, 2, 4, 6, 8 and 10.
                        For intCounter = 0 To intNumDividersX Step 2
                            dtCurrentValue = CDate(New DateTime(CLng(dblStartDateMargin + ((intCounter * dblEndDateMargin) / CDbl(intNumDividersX)))).ToString(m_XAxisNumericFormat))
                            sz = _g.MeasureString(CStr(dtCurrentValue), m_XAxisValuesFont)
                            Dim dblTextWidth As Double = Math.Max(dblDistributingX, sz.Width)
                            ' The box is centred on its divider and is at least as wide as the
                            ' measured text; the 250 px height leaves room for multi-line text.
                            rectText = New RectangleF(r.Left + (intCounter * dblNextX) + (dblDistributingX / 2) - (dblTextWidth / 2), r.Bottom + 10, dblTextWidth, 250)
                            _g.DrawString(CStr(dtCurrentValue), m_XAxisValuesFont, New SolidBrush(m_XAxisColor), rectText, sfXAxis)
                        Next
                    End If
                End If

            End If

            '*****************************************' 

            If m_ClipChartArea Then
                r = m_clipRect
                m_rectChart = m_clipRect
            Else
                m_rectChart = r
                m_clipRect = r
            End If

            '*****************************************' 

            If Not m_arrSeries Is Nothing Then

                Dim penAxisY As Pen
                If Not (m_GridBackgroundImage Is Nothing) Then
                    If m_GridBackgroundImageTransparency > 0 Then
                        ' Identity colour matrix except the alpha factor, so the image's alpha is
                        ' multiplied by the setting divided by 100; for example 30 draws it at 0.3
                        ' of its alpha. A value of 0 or less draws the image unchanged.
                        Dim ptsColor As Single()() = New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, m_GridBackgroundImageTransparency / 100, 0}, New Single() {0, 0, 0, 0, 1}}
                        Dim objMat As New System.Drawing.Imaging.ColorMatrix(ptsColor)
                        Dim attr As New System.Drawing.Imaging.ImageAttributes
                        attr.SetColorMatrix(objMat, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
                        _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, attr)
                    Else
                        _g.g.DrawImage(m_GridBackgroundImage, r)
                    End If
                End If

                ' Solid borders on the left and right of the plot; the top and bottom come from
                ' the Y divider loop.
                penAxisY = New Pen(m_YAxisColor)
                _g.DrawLine(penAxisY, r.Left, r.Top, r.Left, r.Bottom)
                _g.DrawLine(penAxisY, r.Right, r.Top, r.Right, r.Bottom)

                ' Series are drawn after the backgrounds and grid so the bars cover them.
                m_DrawGanttGraph(r)

            End If

            If (m_blnShowValues) Then
                Dim _valuesLocationStyle As STYLECAPTIONLOCATION = m_ValuesLocationStyle
                If m_lngStyle = STYLE2D3D.STYLE2D_PIE And _valuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
                    _valuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                End If
                ' The first argument is False for line, point and spline styles, 2D or 3D, and
                ' True for all other styles.
                m_vcc.Render((Not m_lngStyle = STYLE2D3D.STYLE2D_LINE) And (Not m_lngStyle = STYLE2D3D.STYLE2D_POINT) And (Not m_lngStyle = STYLE2D3D.STYLE2D_SPLINE) And (Not m_lngStyle = STYLE2D3D.STYLE3D_LINE) And (Not m_lngStyle = STYLE2D3D.STYLE3D_SPLINE), r, Me.m_ItemsSelected, Me)
            End If
        End Sub

        ''' <summary>
        ''' Draws a centred table with one header row and one row per legend item, with columns for
        ''' the item name, start date, end date and completed fraction.
        ''' </summary>
        Private Sub m_DrawDataTableGantt(ByVal r As System.Drawing.Rectangle)
            ' Without any X points there is nothing to tabulate, so nothing is drawn.
            If m_lngNumX = 0 Then Exit Sub

            Dim Items() As String = New String() {"Start", "End", "Completed"}
            Dim lngItemWidth As Long
            Dim rectText As RectangleF
            Dim sf As StringFormat
            Dim currentY As Double
            Dim lngRowHeight As Long
            Dim sfTitle As StringFormat
            Dim dblX As Double
            Dim dblWidthTotalForItem As Double
            Dim rect As Rectangle
            Dim rectBack As Rectangle
            Dim strValue As String
            Dim cont As Long
            Dim lngColumnWidth As Long
            Dim lngNumItems As Integer

            ' The name column uses the same width as the Y label column of the chart.
            lngItemWidth = m_intDataTableItemsMaxWidth
            currentY = r.Top
            sfTitle = New StringFormat

            Try


                ' A caption is drawn bold and centred in a box padded by 10 px in width and 6 px
                ' in height, and it takes 30 px from the top; with no caption only 10 px is
                ' skipped.
                If Trim(m_strDataTableCaption) <> "" Then
                    sfTitle.Alignment = StringAlignment.Center
                    sfTitle.LineAlignment = StringAlignment.Center
                    rectText = New RectangleF(r.Left, r.Top + 5, r.Width, r.Height)
                    Dim fontTitle As New Font(m_DataTableFont, FontStyle.Bold)
                    Dim szTitle As SizeF = _g.MeasureString(m_strDataTableCaption, fontTitle)
                    szTitle.Width = szTitle.Width + 10
                    szTitle.Height = szTitle.Height + 6
                    Dim rr As New RoundedRectangle(_g, New RectangleF(rectText.Left + rectText.Width / 2 - szTitle.Width / 2, rectText.Top - 3, szTitle.Width, szTitle.Height), 0.5)
                    rr.Render(Color.Black, m_DataTableBackColor)
                    _g.DrawString(m_strDataTableCaption, fontTitle, New SolidBrush(m_DataTableColor), rr.RECT, sfTitle)
                    currentY += 30
                Else
                    currentY += 10
                End If

                sf = New StringFormat
                sf.Alignment = m_ValuesAlignment
                sf.LineAlignment = StringAlignment.Center
                sfTitle.Alignment = StringAlignment.Center
                sfTitle.LineAlignment = StringAlignment.Center
                lngColumnWidth = 100
                lngNumItems = m_arrItemsLegend.Length
                ' Remaining height is shared by the header row and the item rows. Example: height
                ' 400 with a 30 px caption and 3 items gives 370 / 4 = 92.5, stored as 92 in the
                ' Long.
                lngRowHeight = (r.Height - (currentY - r.Top)) / (lngNumItems + 1)

                dblWidthTotalForItem = lngColumnWidth * 3
                ' Total width is three 100 px value columns plus a 15 px gap, the name column and
                ' one row height. Example: name width 120 and row height 92 give 527 px.
                dblWidthTotalForItem = dblWidthTotalForItem + 15 + lngItemWidth + lngRowHeight
                ' The table is centred in r but never starts left of the left margin.
                dblX = r.Left + r.Width / 2 - dblWidthTotalForItem / 2
                If dblX < m_intMarginLeft Then
                    dblX = m_intMarginLeft
                End If

                Dim dblXIterat As Double = dblX
                ' A translucent brown copy offset by 3 px right and down is filled first to act as
                ' a shadow behind the table.
                rect = Rectangle.FromLTRB(dblXIterat + 3, currentY + 3, dblXIterat + dblWidthTotalForItem + 3, currentY + lngRowHeight * (lngNumItems + 1) + 3)
                _g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Brown)), rect)

                rectBack = Rectangle.FromLTRB(dblXIterat, currentY, dblXIterat + dblWidthTotalForItem, currentY + lngRowHeight * (lngNumItems + 1))
                _g.FillRectangle(New SolidBrush(m_DataTableBackColor), rectBack)
                dblX = dblXIterat

                ' Vertical separators go at the left edge of each of the three value columns: at
                ' the name area's end and then 100 and 200 px further.
                If (m_blnShowDividersX) Then
                    dblX += 15 + lngItemWidth + lngRowHeight
                    For cont = 1 To 3
                        _g.DrawLine(m_penBlack, CSng(dblX), currentY, CSng(dblX), currentY + lngRowHeight * (lngNumItems + 1))
                        dblX += lngColumnWidth
                    Next cont
                End If

                ' First line item containing captions:
                dblX = dblXIterat
                ' Value columns begin after the gap, the name width and one row height; the header
                ' row writes the three fixed headings there.
                dblX += 15 + lngItemWidth + lngRowHeight
                rect = New Rectangle(dblXIterat, currentY, dblWidthTotalForItem, lngRowHeight)
                _g.DrawRectangle(m_penBlack, rect)
                For cont = 0 To Items.Length - 1
                    rectText = New RectangleF(dblX, currentY, lngColumnWidth, lngRowHeight)
                    _g.DrawString(Items(cont), m_DataTableFont, New SolidBrush(m_DataTableColor), rectText, sfTitle)
                    dblX += lngColumnWidth
                Next cont


                ' Rest of items:

                sfTitle.Alignment = StringAlignment.Near

                Dim newY As Double = currentY

                ' Item row k sits k rows below the header, so row 0 stays the header row.
                For cont = 1 To m_arrItemsLegend.Length
                    currentY = newY + cont * lngRowHeight

                    rect = New Rectangle(dblXIterat, currentY + 1, dblWidthTotalForItem, lngRowHeight)
                    _g.DrawRectangle(m_penBlack, rect)

                    ' First column: item # and caption
                    rectText = New RectangleF(rect.Left + 5, currentY, r.Width, lngRowHeight)
                    ' Names are left-aligned in a box as wide as the whole area, so a long name is
                    ' not cut at the column edge.
                    _g.DrawString(m_arrItemsLegend(cont - 1), m_DataTableFont, New SolidBrush(m_DataTableColor), rectText, sfTitle)
                    dblX = dblXIterat + 15 + lngItemWidth + lngRowHeight

                    ' Rest of the columns:
                    rectText = New RectangleF(dblX, currentY, lngColumnWidth, lngRowHeight)
                    ' Each item's values come from the first series: index 0 is the start date and
                    ' index 1 the end date, both as short dates, and index 2 is the completed
                    ' fraction shown as a whole percent, so 0.75 shows as 75 percent.
                    strValue = CDate(m_arrSeries(0)(cont - 1)(0)).ToString("d")
                    _g.DrawString(strValue, m_DataTableFont, New SolidBrush(m_DataTableColor), rectText, sf)
                    dblX += lngColumnWidth

                    rectText = New RectangleF(dblX, currentY, lngColumnWidth, lngRowHeight)
                    strValue = CDate(m_arrSeries(0)(cont - 1)(1)).ToString("d")
                    _g.DrawString(strValue, m_DataTableFont, New SolidBrush(m_DataTableColor), rectText, sf)
                    dblX += lngColumnWidth

                    rectText = New RectangleF(dblX, currentY, lngColumnWidth, lngRowHeight)
                    strValue = CDbl(m_arrSeries(0)(cont - 1)(2)).ToString("p0")
                    _g.DrawString(strValue, m_DataTableFont, New SolidBrush(m_DataTableColor), rectText, sf)

                Next cont

            Catch ex As Exception

            End Try

        End Sub

    End Class
End Namespace
