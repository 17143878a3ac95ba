' Renders the whole chart onto a bitmap and then overlays the interactive marks. m_RefreshGraph
' lays out the drawing area by cutting title, legend and data-table space from a rectangle and
' passes what is left to the renderer for the current style. It then draws the legend, data table,
' border, extra markers and hot-spot tooltip. When zoom is active, the axis bounds are saved,
' replaced by the zoomed ones, and restored with a recalculation afterwards. m_blnCompositing is
' raised while a multi-chart composite is drawn, and it switches off border, tooltip, front layer
' and Invalidate. The XYZ-surface highlight routines outline cells through midpoints between
' neighbouring hot spots in m_vcc, so a renderer must fill m_vcc before they run.
#Region "Imports"

Option Explicit On
Option Strict On
Imports System
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Data
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
#End Region

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

#Region "Refresh Chart"
    ''' <summary>
    ''' Takes the bitmap ByRef and stores it in m_surface. It then works down a fixed order: zoom or
    ''' recalculation, background, BeginPaint, layout, style renderer, legend and data table,
    ''' border, markers, tooltip and front layer. rectTemp starts as the control area inside the
    ''' margins and shrinks with each reserved band, so the renderer gets only the space left over.
    ''' Both i (legend height) and x (legend column width) are computed early and used again later
    ''' to place the legend in the gap they reserved.
    ''' </summary>
    <Description("Refresco del gráfico; esta función llama a las demás")> _
    Private Sub m_RefreshGraph(ByRef m_surface As Bitmap)
        Dim rectTemp As Rectangle
        Dim i As Integer
        Dim x As Integer
        Dim intDTRowHeight As Integer
        Dim intDTHeight As Integer
        Dim intWidth As Integer, intHeight As Integer
        Dim previousXAxisScaleMaximumDateTime As DateTime
        Dim previousXAxisScaleMinimumDateTime As DateTime
        Dim previousXAxisScaleMaximumNumeric As Double
        Dim previousXAxisScaleMinimumNumeric As Double
        Dim previousYAxisScaleMaximum As Double
        Dim previousYAxisScaleMinimum As Double
        Dim previousZAxisScaleMaximumNumeric As Double
        Dim previousZAxisScaleMinimumNumeric As Double

        ' Computed before the Try so the restore block after End Try can see it.
        Dim blnApplyZoom As Boolean = Me.m_ZoomApplied()
        Try
            Me.m_surface = m_surface

            ' The full drawing size drives the title band, the full-width top and bottom legends,
            ' the data-table anchor and the border.
            intWidth = _g.Width
            intHeight = _g.Height

            ' Backup current axis mins/maxs
            If blnApplyZoom Then
                ' m_ZoomApply overwrites these scale bounds. They are copied here so the unzoomed
                ' values can be put back once this pass has drawn with the zoomed ones.
                previousXAxisScaleMaximumDateTime = Me.m_XAxisScaleMaximumDateTime
                previousXAxisScaleMinimumDateTime = Me.m_XAxisScaleMinimumDateTime
                previousXAxisScaleMaximumNumeric = Me.m_XAxisScaleMaximumNumeric
                previousXAxisScaleMinimumNumeric = Me.m_XAxisScaleMinimumNumeric
                previousYAxisScaleMaximum = Me.m_YAxisScaleMaximum
                previousYAxisScaleMinimum = Me.m_YAxisScaleMinimum
                previousZAxisScaleMaximumNumeric = Me.m_ZAxisScaleMaximumNumeric
                previousZAxisScaleMinimumNumeric = Me.m_ZAxisScaleMinimumNumeric
                ' Do the zoom
                Me.m_ClipChartArea = False
                ' m_ClipChartArea is cleared first, so the title, legend and data-table layout
                ' below runs unless m_ZoomApply sets the flag again.
                Me.m_ZoomApply()
            ElseIf Not Me.m_blnComputedDoublesValid Then
                ' Without zoom, values are recalculated only when the cached doubles are marked
                ' invalid. Repeated repaints of unchanged data skip m_DoCalc.
                Me.m_DoCalc()
            End If

            ' A chart drawn as a member of a composite skips validation and its own background.
            If Not Me.m_blnCompositeMode Then
                ' Valida que todos los parámetros del control sean correctos.
                ValidateParameters()

                ' Draws the background (scales or areas)
                Me.m_DrawBackground()
            End If

            ' RaiseEvent and allow the Front layer be visible on top of the pie or other drawing
            RaiseEvent BeginPaint(_g)

            ' When clipping is on, this whole layout is skipped and rectTemp keeps its default
            ' empty value. The size test before the renderer lets that case through.
            If Not Me.m_ClipChartArea Then  'Clipping
                ' Draw Titles
                ' Original Rectangle without the legend and table
                rectTemp = New Rectangle(Me.m_intMarginLeft, _
                                            Me.m_intMarginTop, _
                                            intWidth - Me.m_intMarginLeft - Me.m_intMarginRight, _
                                            intHeight - Me.m_intMarginBottom - Me.m_intMarginTop)

                ' i is the legend height. It later cuts space for top and bottom legends and sets
                ' the height of the legend rectangle.
                If Me.m_blnLegend Then
                    i = Me.m_intLegendMaxHeight()
                End If

                ' Draw the main title
                Dim szTitle As Long = CLng(_g.MeasureString(Me.m_strTitle, m_TitleFont).Height)
                ' The title band is the measured text height plus 5, and the plot area starts 20
                ' below it. The band is reserved even when no title is drawn. Example: top margin
                ' 10 and text height 18 give a band from 10 to 33, so the plot area starts at 53.
                Dim rectTitle As RectangleF = New RectangleF(rectTemp.Left, rectTemp.Top, rectTemp.Width, szTitle + 5)
                Dim sf As StringFormat = New StringFormat()
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center

                ' The title is drawn only when it is non-empty and the chart is not a composite
                ' member.
                If Me.m_strTitle <> "" AndAlso Not Me.m_blnCompositeMode Then
                    _g.DrawString(Me.m_strTitle, Me.m_TitleFont, New SolidBrush(Me.m_TitleColor), rectTitle, sf)
                End If

                ' Sets the rectTemp var with the space without the Title
                rectTemp = Rectangle.FromLTRB(rectTemp.Left, CInt(rectTitle.Bottom + 20), rectTemp.Right, rectTemp.Bottom)
            End If

            ' With more than one chart, and no composite pass already running, the flag is raised
            ' around m_RefreshComposite. While it stays set this branch is not taken again, and
            ' the border, tooltip, front layer and Invalidate steps below are skipped.
            If Me.m_Charts.Count > 1 And Not Me.m_blnCompositing Then
                m_blnCompositing = True
                m_RefreshComposite()
                m_blnCompositing = False

            ElseIf IsArray(Me.m_arrSeries) Then
                ' Legend and data-table space is cut only when the chart area is not clipped.
                If Not Me.m_ClipChartArea Then
                    ' x is the legend column width: the widest legend entry plus 35 plus the inner
                    ' padding. For example, 100 + 35 + 5 = 140. If the legend is off, x stays 0.
                    If Me.m_blnLegend Then
                        ' Rectangle without the legend
                        x = Me.m_intLegendMaxWidth() + 35 + Me.m_LegendInnerPadding
                        ' Bottom-side legends take their column here, before the data table is
                        ' subtracted. A bottom-left legend also moves the left edge right by x.
                        Select Case Me.m_LegendAlignment
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_RIGHT
                                rectTemp = New Rectangle(rectTemp.Left, _
                                                            rectTemp.Top, _
                                                            rectTemp.Width - x, _
                                                            rectTemp.Height)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_LEFT
                                rectTemp = New Rectangle(rectTemp.Left + x, _
                                                            rectTemp.Top, _
                                                            rectTemp.Width - x, _
                                                            rectTemp.Height)
                        End Select
                    End If

                    ' The data table needs one text row of height plus 5 per line of content. The
                    ' result is taken from the bottom of the plot area.
                    If Me.m_blnDataTable Then
                        ' A Gantt data table has one row per item plus one more. Example: 3 items
                        ' and a row height of 15 give 20 × 4 = 80, then 105 after the 25 added
                        ' below.
                        If Me.m_lngStyle = STYLE2D3D.STYLE2D_GANTT Then
                            If m_arrItemsLegend.Length > 0 Then
                                intDTRowHeight = CInt(_g.MeasureString(m_arrItemsLegend(0), Me.m_DataTableFont).Height)
                                intDTHeight = (intDTRowHeight + 5) * (m_arrItemsLegend.Length + 1)
                            End If
                        Else
                            ' Other styles use one row per series. A pie chart, or an items legend
                            ' with more than one entry, adds one extra row.
                            intDTRowHeight = CInt(_g.MeasureString(m_arrSeriesLegend(0), Me.m_DataTableFont).Height)
                            intDTHeight = (intDTRowHeight + 5) * m_intNumSeries()
                            If IsArray(m_arrItemsLegend) AndAlso (m_blnIsPie() Or UBound(m_arrItemsLegend) > 0 And Me.m_blnItemsLegend) Then
                                intDTHeight = (intDTRowHeight + 5) * (m_intNumSeries + 1)
                            End If
                        End If
                        ' Puts the Datatable on Bottom, keeping at least 30 pixels for the chart
                        intDTHeight += 25
                        ' The plot height never drops below 30. Example: height 200 with a
                        ' 105-pixel table leaves 95, but height 120 leaves max(15, 30) = 30.
                        m_DataTableHeight = intDTHeight
                        rectTemp = New Rectangle(rectTemp.Left, rectTemp.Top, rectTemp.Width, Math.Max(rectTemp.Height - intDTHeight, 30))
                    End If

                    ' Puts the Legend
                    If Me.m_blnLegend Then
                        ' Top and bottom centre legends take i + 10 pixels vertically. Middle and
                        ' top side legends take x horizontally. Bottom-side legends already took
                        ' their space above, so they are not listed here.
                        Select Case Me.m_LegendAlignment
                            Case STYLEALIGNMENT.STYLEALIGNMENT_TOP_CENTER
                                rectTemp = New Rectangle(rectTemp.Left, rectTemp.Top + i + 10, rectTemp.Width, rectTemp.Height - i - 10)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_CENTER
                                rectTemp = New Rectangle(rectTemp.Left, rectTemp.Top, rectTemp.Width, rectTemp.Height - i - 10)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_RIGHT, STYLEALIGNMENT.STYLEALIGNMENT_TOP_RIGHT
                                rectTemp = New Rectangle(rectTemp.Left, rectTemp.Top, rectTemp.Width - x, rectTemp.Height)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_LEFT, STYLEALIGNMENT.STYLEALIGNMENT_TOP_LEFT
                                rectTemp = New Rectangle(rectTemp.Left + x, rectTemp.Top, rectTemp.Width - x, rectTemp.Height)
                        End Select
                    End If
                End If

                ' The style renderer runs only when there are X values and either clipping is on
                ' or the area is larger than 30 × 80. Example: a plot area 70 wide draws no
                ' series, but the legend and table below are still placed.
                If (Me.m_ClipChartArea OrElse (rectTemp.Height > 30 And rectTemp.Width > 80)) And Me.m_lngNumX > 0 Then

                    ' Direction 1 starts an axis at 0. Any other value starts it at the far edge,
                    ' so a reversed axis counts from the right or the bottom. The Z axis uses the
                    ' width.
                    If Me.m_XAxisDirection = 1 Then
                        Me.m_XAxisStart = 0
                    Else
                        Me.m_XAxisStart = rectTemp.Width
                    End If
                    If Me.m_YAxisDirection = 1 Then
                        Me.m_YAxisStart = 0
                    Else
                        Me.m_YAxisStart = rectTemp.Height
                    End If
                    If Me.m_ZAxisDirection = 1 Then
                        Me.m_ZAxisStart = 0
                    Else
                        Me.m_ZAxisStart = rectTemp.Width
                    End If
                    ' Any style not listed here is drawn by the vertical renderer.
                    Select Case Me.m_lngStyle
                        Case STYLE2D3D.STYLE2D_HORIZONTAL_BAR, STYLE2D3D.STYLE2D_TORNADO, STYLE2D3D.STYLE2D_HORIZONTAL_LINES
                            Me.m_RefreshGraphHorizontal(rectTemp)
                        Case STYLE2D3D.STYLE2D_GAUGE
                            Me.m_RefreshGraphGauge(rectTemp)
                        Case STYLE2D3D.STYLE2D_GANTT
                            Me.m_RefreshGraphGantt(rectTemp)
                        Case STYLE2D3D.STYLE2D_RADAR
                            Me.m_RefreshGraphRadar(rectTemp)
                        Case STYLE2D3D.STYLE3D_XYZ_SCATTER, STYLE2D3D.STYLE3D_XYZ_LINE, STYLE2D3D.STYLE3D_XYZ_MESH, STYLE2D3D.STYLE3D_XYZ_SURFACE, STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE
                            Me.m_RefreshGraphXYZ(rectTemp)
                        Case Else
                            Me.m_RefreshGraphVertical(rectTemp)
                    End Select
                End If

                '* Bottom elements
                If Not Me.m_ClipChartArea AndAlso Not Me.m_blnCompositeMode Then
                    ' LEGEND
                    If Me.m_blnLegend And Me.m_lngNumX > 0 Then
                        ' Centres the side legend vertically on the plot area, but never above y =
                        ' 20. Example: top 50, height 300 and legend height 100 give 50 + 150 − 50
                        ' = 150.
                        Dim posY As Integer = CInt(Math.Max(rectTemp.Top + (rectTemp.Height / 2) - (i / 2), 20))
                        Dim legendRect As Rectangle
                        ' Side legends go in the x-wide column reserved beside rectTemp. Centre
                        ' legends span the full control width above or below it.
                        Select Case Me.m_LegendAlignment
                            Case STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_RIGHT
                                legendRect = New Rectangle(rectTemp.Right + Me.m_LegendInnerPadding, posY, x - Me.m_LegendInnerPadding, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_RIGHT
                                legendRect = New Rectangle(rectTemp.Right + Me.m_LegendInnerPadding, rectTemp.Bottom - i, x - Me.m_LegendInnerPadding, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_LEFT
                                ' Left-side legends start x pixels left of the plot, which is the
                                ' column cut from the left earlier.
                                legendRect = New Rectangle(rectTemp.Left - x, rectTemp.Bottom - i, x - Me.m_LegendInnerPadding, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_CENTER
                                ' The bottom centre legend sits below the plot, offset by the
                                ' padding plus 10.
                                legendRect = New Rectangle(0, rectTemp.Bottom + Me.m_LegendInnerPadding + 10, intWidth, i - Me.m_LegendInnerPadding)
                                Me.m_DrawLegendHorizontal(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_LEFT
                                legendRect = New Rectangle(rectTemp.Left - x, posY, x - Me.m_LegendInnerPadding, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_TOP_LEFT
                                legendRect = New Rectangle(rectTemp.Left - x, rectTemp.Top, x, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_TOP_RIGHT
                                legendRect = New Rectangle(rectTemp.Right + Me.m_LegendInnerPadding, rectTemp.Top, x - Me.m_LegendInnerPadding, i)
                                Me.m_DrawLegendVertical(legendRect)
                            Case STYLEALIGNMENT.STYLEALIGNMENT_TOP_CENTER
                                ' The top centre legend goes in the i + 10 band reserved above the
                                ' plot.
                                legendRect = New Rectangle(0, rectTemp.Top - i - 10, intWidth, i - Me.m_LegendInnerPadding)
                                Me.m_DrawLegendHorizontal(legendRect)
                        End Select
                    End If
                    ' DATA TABLE
                    If Me.m_blnDataTable And Me.m_lngNumX > 0 Then
                        ' The data table is anchored to the control's bottom edge at intHeight −
                        ' intDTHeight − 10 and is 20 pixels narrower than the plot. The Gantt
                        ' version is also 10 pixels shorter.
                        If Me.m_lngStyle = STYLE2D3D.STYLE2D_GANTT Then
                            m_DrawDataTableGantt(New Rectangle(rectTemp.Left, intHeight - intDTHeight - 10, rectTemp.Width - 20, intDTHeight - 10))
                        Else
                            m_DrawDataTable(New Rectangle(rectTemp.Left, intHeight - intDTHeight - 10, rectTemp.Width - 20, intDTHeight))
                        End If
                    End If
                End If
            Else
                ' Without a series array there are no value captions. Clearing m_vcc makes the
                ' null-conditional highlight call below do nothing.
                m_vcc = Nothing
            End If

            'Draws Border of the control
            If Not Me.m_ClipChartArea AndAlso Not Me.m_blnCompositing Then
                ' The border is skipped while clipping or while a composite pass is running.
                _g.DrawRectangle(New Pen(New SolidBrush(Me.m_BorderColor), 5), New Rectangle(0, 0, intWidth, intHeight))
            End If

            ' Markers are drawn after the chart and border, so they appear over them.
            Me.AdditionalMarkersManager.DrawAdditionalMarkers()

            ' The tooltip and selection are drawn after the markers, so they end up on top.
            RefreshSelectionAndTooltip()

            ' Graph is ready and no calculations on progress, show the graph Fully.
            If Not Me.m_blnCompositing Then
                ' The front layer belongs to a standalone chart only. Invalidate then asks the
                ' control to repaint with the new surface.
                If Not Me.m_blnCompositeMode Then
                    m_DrawFrontLayer()
                End If
                Me.Invalidate()
            End If

        Catch errA As ApplicationException
        End Try

        ' Only ApplicationException is caught inside, so this restore runs after a normal pass or
        ' after that exception. m_DoCalc then rebuilds the computed values from the unzoomed
        ' bounds, ready for the next refresh.
        If blnApplyZoom Then
            Me.m_XAxisScaleMaximumDateTime = previousXAxisScaleMaximumDateTime
            Me.m_XAxisScaleMinimumDateTime = previousXAxisScaleMinimumDateTime
            Me.m_XAxisScaleMaximumNumeric = previousXAxisScaleMaximumNumeric
            Me.m_XAxisScaleMinimumNumeric = previousXAxisScaleMinimumNumeric
            Me.m_YAxisScaleMaximum = previousYAxisScaleMaximum
            Me.m_YAxisScaleMinimum = previousYAxisScaleMinimum
            Me.m_ZAxisScaleMaximumNumeric = previousZAxisScaleMaximumNumeric
            Me.m_ZAxisScaleMinimumNumeric = previousZAxisScaleMinimumNumeric
            Me.m_DoCalc()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the selection and tooltip on each chart in m_Charts, for use when they are drawn
    ''' together.
    ''' </summary>
    Friend Sub RefreshSelectionAndTooltipComposite()
        For Each cc As CrossingCharts In Me.m_Charts
            cc.RefreshSelectionAndTooltip()
        Next
    End Sub
    ''' <summary>
    ''' The highlight runs only if captions exist. The tooltip, drawn over the m_rectChart area, and
    ''' the AfterPaint event run only outside a composite pass.
    ''' </summary>
    Friend Sub RefreshSelectionAndTooltip()
        Me.m_vcc?.HighlightSelection(Me)
        If Not Me.m_blnCompositing Then
            ' Creates Tooltip
            m_RefreshGraphShowToolTip(m_rectChart)
            RaiseEvent AfterPaint(_g)
        End If
    End Sub

    ''' <summary>
    ''' Draws the hot-spot feedback for the caption in m_caption: an outline, an optional crosshair,
    ''' then a balloon label. With no caption it does nothing, and any exception while drawing ends
    ''' it quietly.
    ''' </summary>
    Private Sub m_RefreshGraphShowToolTip(ByVal r As Rectangle)

        If Me.m_caption Is Nothing Then
            Exit Sub
        End If
        Try
            ' A caption with a non-zero RECT width has its PATH outlined. Otherwise a dot chart
            ' gets a dot PointSize + 2 wide, centred on the hot spot. Example: PointSize 6 at
            ' (100, 50) gives the square (96, 46, 8, 8).
            If Me.m_HotSpotOutlineEnabled Then
                'dot graphs
                If Me.m_caption.RECT.Width <> 0 Then
                    _g.DrawPath(Me.m_HotSpotOutlineStyle, Me.m_caption.PATH)
                Else
                    If Me.m_blnIsDotty Then
                        _g.FillEllipse(New SolidBrush(Me.m_HotSpotOutlineStyle.Color), New Rectangle(CInt(Me.m_caption.X_HotSpot - (Me.m_PointSize / 2.0R) - 1), CInt(Me.m_caption.Y_HotSpot - (Me.m_PointSize / 2.0R) - 1), Me.m_PointSize + 2, Me.m_PointSize + 2))
                        'draw ellipse with specified colors
                        _g.DrawEllipse(New Pen(Me.m_BorderColor), New Rectangle(CInt(Me.m_caption.X_HotSpot - (Me.m_PointSize / 2.0R) - 1), CInt(Me.m_caption.Y_HotSpot - (Me.m_PointSize / 2.0R) - 1), Me.m_PointSize + 2, Me.m_PointSize + 2))
                    End If
                End If
            End If
            ' The horizontal hair runs at Y − 1 and reaches the tick length past each side of r.
            ' The vertical hair runs from r.Top to 5 below r.Bottom. Pie charts get no crosshair.
            If Me.m_HotSpotCross And Not Me.m_blnIsPie Then
                _g.DrawLine(Me.m_HotSpotCrossLineStyle, CSng(r.Left - Me.m_YAxisTickLength), CSng(Me.m_caption.Y_HotSpot - 1), CSng(r.Right + Me.m_YAxisTickLength), CSng(Me.m_caption.Y_HotSpot - 1))
                _g.DrawLine(Me.m_HotSpotCrossLineStyle, CSng(Me.m_caption.X_HotSpot), CSng(r.Top), CSng(Me.m_caption.X_HotSpot), CSng(r.Bottom + 5))
            End If

            If m_HotSpotLabelEnabled Then
                ' recalc the tooltip to show the newest value/date
                Dim strLabelText As String = Me.m_caption(Me.m_HotSpotNumericFormat)
                ' Each point can have its own tooltip template, indexed by series, then item.
                Dim strTooltipInput As String = CStr(Me.m_HotSpotToolTips(Me.m_caption.seriesIndex)(Me.m_caption.itemIndex))
                ' Template rules: "$$y" is replaced by the raw numeric value. Otherwise "$$" is
                ' replaced by the default text. Text without "$$" is used as is, and an empty
                ' template keeps the default. Example: "Sales: $$" with default "12.5" shows
                ' "Sales: 12.5".
                If strTooltipInput <> "" Then
                    ' Customized tooltips
                    If strTooltipInput.IndexOf("$$") >= 0 Then
                        If strTooltipInput.IndexOf("$$y") >= 0 Then
                            ' And $$y are value
                            strLabelText = strTooltipInput.Replace("$$y", CStr(Me.m_caption.ValueNumeric))
                        Else
                            ' We replace the $$ with the current value
                            strLabelText = strTooltipInput.Replace("$$", strLabelText)
                        End If
                    Else
                        ' This is a tooltip static
                        strLabelText = strTooltipInput
                    End If
                End If
                ' The label uses the values font in bold italic. Its measured size sets the size
                ' of the balloon.
                Dim fuente As Font = New Font(Me.m_ValuesFont, FontStyle.Bold Or FontStyle.Italic)
                Dim sSize As SizeF = _g.MeasureString(strLabelText, fuente)
                Dim intWidth As Integer = CInt(sSize.Width), intHeight As Integer = CInt(sSize.Height)

                ' The balloon flips to the left of the point only when it would pass r.Right and
                ' there is room on the left. Example: Right 400, X 350 and width 60 give 435 > 400
                ' and 290 ≥ 0, so it goes left.
                Dim liTootipRight As Boolean = Me.m_caption.X_HotSpot + intWidth + 25 > r.Right _
                                            And Me.m_caption.X_HotSpot - intWidth >= 0
                ' The tooltip should be always shown inside of the graph
                Dim points() As PointF
                ' Seven points form a box from Y − 11 to Y + height − 5, plus a pointer between Y
                ' − 6 and Y + 4. The pointer's tip is at (X, Y − 1) on the left side, or (X + 5, Y
                ' − 1) on the right.
                If liTootipRight Then
                    points = New PointF() {New PointF(Me.m_caption.X_HotSpot - 15, Me.m_caption.Y_HotSpot - 11), _
                                                    New PointF(Me.m_caption.X_HotSpot - intWidth - 25, Me.m_caption.Y_HotSpot - 11), _
                                                    New PointF(Me.m_caption.X_HotSpot - intWidth - 25, Me.m_caption.Y_HotSpot + intHeight - 5), _
                                                    New PointF(Me.m_caption.X_HotSpot - 15, Me.m_caption.Y_HotSpot + intHeight - 5), _
                                                    New PointF(Me.m_caption.X_HotSpot - 15, Me.m_caption.Y_HotSpot + 4), _
                                                    New PointF(Me.m_caption.X_HotSpot, Me.m_caption.Y_HotSpot - 1), _
                                                    New PointF(Me.m_caption.X_HotSpot - 15, Me.m_caption.Y_HotSpot - 6)}
                Else
                    points = New PointF() {New PointF(Me.m_caption.X_HotSpot + 20, Me.m_caption.Y_HotSpot - 11), _
                                                    New PointF(Me.m_caption.X_HotSpot + intWidth + 30, Me.m_caption.Y_HotSpot - 11), _
                                                    New PointF(Me.m_caption.X_HotSpot + intWidth + 30, Me.m_caption.Y_HotSpot + intHeight - 5), _
                                                    New PointF(Me.m_caption.X_HotSpot + 20, Me.m_caption.Y_HotSpot + intHeight - 5), _
                                                    New PointF(Me.m_caption.X_HotSpot + 20, Me.m_caption.Y_HotSpot + 4), _
                                                    New PointF(Me.m_caption.X_HotSpot + 5, Me.m_caption.Y_HotSpot - 1), _
                                                    New PointF(Me.m_caption.X_HotSpot + 20, Me.m_caption.Y_HotSpot - 6)}
                End If

                ' The shadow is the same polygon moved 3 pixels right and down in 25% black (alpha
                ' 64). ResetTransform returns to identity, which also drops any transform that was
                ' set before this call.
                If Me.m_HotSpotLabelStyle = HOTSPOT_LABEL_STYLE.SMARTTAG Then
                    ' Creates the path (object to be displayed) to perform the Drop Shadow
                    Dim DropShadow As New Drawing2D.GraphicsPath()
                    DropShadow.AddPolygon(points)
                    ' Draw the object with the semi-transparent color
                    _g.TranslateTransform(3, 3)
                    _g.FillPath(New SolidBrush(Color.FromArgb(64, 0, 0, 0)), DropShadow)
                    _g.ResetTransform()
                    ' Draws the Tooltip
                    _g.FillPolygon(New SolidBrush(Me.m_HotSpotBackColor), points)
                    _g.DrawPolygon(New Pen(Me.m_BorderColor), points)
                    ' Text starts 5 pixels inside the box: X − width − 20 when on the left, X + 25
                    ' when on the right.
                    If liTootipRight Then
                        _g.DrawString(strLabelText, fuente, New SolidBrush(Me.m_HotSpotColor), CInt(Me.m_caption.X_HotSpot - intWidth - 20), CInt(Me.m_caption.Y_HotSpot - 8))
                    Else
                        _g.DrawString(strLabelText, fuente, New SolidBrush(Me.m_HotSpotColor), CInt(Me.m_caption.X_HotSpot + 25), CInt(Me.m_caption.Y_HotSpot - 8))
                    End If
                ElseIf Me.m_HotSpotLabelStyle = HOTSPOT_LABEL_STYLE.ROUNDED_RECTANGLE Then
                    ' The rounded style places the label through DrawLabel. The X offset is
                    ' subtracted on both sides and the Y offset is added.
                    If liTootipRight Then
                        DrawLabel(strLabelText, New PointF(Me.m_caption.X_HotSpot - intWidth - 15 - Me.m_HotSpotLabelOffset.X, Me.m_caption.Y_HotSpot - 8 + Me.m_HotSpotLabelOffset.Y), fuente, Me.m_HotSpotColor, Me.m_HotSpotBackColor, Me.m_BorderColor, Me.m_HotSpotLabelShadowOffset, Me.m_HotSpotLabelShadowColor)
                    Else
                        DrawLabel(strLabelText, New PointF(Me.m_caption.X_HotSpot + 12 - Me.m_HotSpotLabelOffset.X, Me.m_caption.Y_HotSpot - 8 + Me.m_HotSpotLabelOffset.Y), fuente, Me.m_HotSpotColor, Me.m_HotSpotBackColor, Me.m_BorderColor, Me.m_HotSpotLabelShadowOffset, Me.m_HotSpotLabelShadowColor)
                    End If
                End If
            End If
        Catch errA As Exception
        End Try

    End Sub

    ''' <summary>
    ''' During a composite pass only this chart is highlighted. Otherwise each member chart draws
    ''' its own.
    ''' </summary>
    Friend Sub DrawHighlightSelectionComposite()
        If Me.m_blnCompositing Then
            Me.DrawHighlightSelection()
            Exit Sub
        End If
        For Each cc As CrossingCharts In Me.m_Charts
            cc.DrawHighlightSelection()
        Next
    End Sub

    ''' <summary>
    ''' Per-item colour outlines are always drawn. The selection overlay is drawn only when
    ''' auto-highlight is on.
    ''' </summary>
    Friend Sub DrawHighlightSelection()
        Me.DrawHighlightColoredItems()
        If Me.m_SelectionAutoHighlight Then
            Me.DrawHighlightOnlySelection()
        End If
    End Sub

    ''' <summary>
    ''' XYZ surface only. For each selected caption it adds strokes from the hot spot to the
    ''' midpoints toward its neighbours at item ± 1 and series ± 1, then draws them all in one pass.
    ''' In bounded mode a neighbour counts only inside the selection range and when
    ''' SelectionContains returns it; otherwise any neighbour in m_vcc counts.
    ''' </summary>
    Friend Sub DrawHighlightOnlySelection()

        If Me.m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Then
            If Me.m_ItemsSelected IsNot Nothing Then
                Dim gr As New GraphicsPath
                Dim seriMin As Integer, seriMax As Integer, itemMin As Integer, itemMax As Integer
                ' Normalising the range lets a selection be made in either direction. Example:
                ' from series 5 to 2 gives min 2 and max 5.
                seriMin = Math.Min(Me.m_SelectionFromSerie, Me.m_SelectionToSerie)
                seriMax = Math.Max(Me.m_SelectionFromSerie, Me.m_SelectionToSerie)
                itemMin = Math.Min(Me.m_SelectionFromItem, Me.m_SelectionToItem)
                itemMax = Math.Max(Me.m_SelectionFromItem, Me.m_SelectionToItem)

                For i As Integer = 0 To Me.m_ItemsSelected.Count - 1
                    Dim VC As ValueCaption = CType(Me.m_ItemsSelected(i), ValueCaption)
                    If VC Is Nothing Then
                        Continue For
                    End If
                    Dim serie As Integer = VC.seriesIndex
                    Dim item As Integer = VC.itemIndex
                    ' The caption is looked up again in m_vcc by index, so the stroke uses the
                    ' hot-spot position from the current drawing.
                    VC = CType(Me.m_vcc.GetByItemIndex(serie, item), ValueCaption)
                    If VC IsNot Nothing Then
                        Dim hotSpot As New PointF(CSng(VC.X_HotSpot), CSng(VC.Y_HotSpot))
                        Dim VCitemNext As ValueCaption = Nothing

                        ' Determine TOP
                        If Me.m_SelectionAutoHighlightBounded Then
                            ' Top neighbour is item + 1. Its midpoint with VC is the stroke end.
                            ' Example: VC at (100, 200) and next at (120, 180) give (110, 190).
                            If itemMax > item Then
                                Me.SelectionContains(serie, item + 1, VCitemNext)
                            Else
                                VCitemNext = Nothing
                            End If
                        Else
                            VCitemNext = CType(Me.m_vcc.GetByItemIndex(serie, item + 1), ValueCaption)
                        End If
                        If VCitemNext IsNot Nothing Then
                            ' Midpoints are cached on the caption with a flag. They are reused by
                            ' later calls and shared with the coloured-item routine, which reads
                            ' the same fields.
                            If VC.pointTopCalculated Then
                                ' Each stroke starts its own figure, so the path draws separate
                                ' segments rather than joining them into one polyline.
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointTop)
                            Else
                                VC.pointTop = New PointF(CSng((VCitemNext.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCitemNext.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointTopCalculated = True
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointTop)
                            End If
                        End If

                        ' Determine LEFT
                        Dim VCserieNext As ValueCaption = Nothing
                        If Me.m_SelectionAutoHighlightBounded Then
                            ' The left neighbour is series − 1. In bounded mode it must not lie
                            ' below seriMin.
                            If seriMin < serie Then
                                Me.SelectionContains(serie - 1, item, VCserieNext)
                            Else
                                VCserieNext = Nothing
                            End If
                        Else
                            VCserieNext = CType(Me.m_vcc.GetByItemIndex(serie - 1, item), ValueCaption)
                        End If
                        If VCserieNext IsNot Nothing Then
                            If VC.pointLeftCalculated Then
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointLeft)
                            Else
                                VC.pointLeft = New PointF(CSng((VCserieNext.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCserieNext.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointLeftCalculated = True
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointLeft)
                            End If
                        End If

                        ' Determine RIGHT
                        Dim VCserieNext2 As ValueCaption = Nothing
                        If Me.m_SelectionAutoHighlightBounded Then
                            ' The right neighbour is series + 1. In bounded mode it must not lie
                            ' above seriMax.
                            If seriMax > serie Then
                                Me.SelectionContains(serie + 1, item, VCserieNext2)
                            Else
                                VCserieNext2 = Nothing
                            End If
                        Else
                            VCserieNext2 = CType(Me.m_vcc.GetByItemIndex(serie + 1, item), ValueCaption)
                        End If
                        If VCserieNext2 IsNot Nothing Then
                            If VC.pointRightCalculated Then
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointRight)
                            Else
                                VC.pointRight = New PointF(CSng((VCserieNext2.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCserieNext2.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointRightCalculated = True
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointRight)
                            End If
                        End If

                        ' Determine Bottom
                        Dim VCitemNext2 As ValueCaption = Nothing
                        If Me.m_SelectionAutoHighlightBounded Then
                            ' The bottom neighbour is item − 1. In bounded mode it must not lie
                            ' below itemMin.
                            If itemMin < item Then
                                Me.SelectionContains(serie, item - 1, VCitemNext2)
                            Else
                                VCitemNext2 = Nothing
                            End If
                        Else
                            VCitemNext2 = CType(Me.m_vcc.GetByItemIndex(serie, item - 1), ValueCaption)
                        End If
                        If VCitemNext2 IsNot Nothing Then
                            If VC.pointBottomCalculated Then
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointBottom)
                            Else
                                VC.pointBottom = New PointF(CSng((VCitemNext2.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCitemNext2.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointBottomCalculated = True
                                gr.StartFigure()
                                gr.AddLine(hotSpot, VC.pointBottom)
                            End If
                        End If

                    End If
                Next

                ' One DrawPath uses the selection colour and width. If there are no segments,
                ' nothing is drawn.
                If gr.PointCount > 0 Then
                    Dim p As New Pen(Me.m_SelectionAutoHighlightColor, Me.m_SelectionAutoHighlightLineWidth)
                    _g.DrawPath(p, gr)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws the same per-cell cross outline as the selection, but for items given a colour in
    ''' m_ItemsColor(series)(item). Colours with alpha 0 are skipped. Strokes are grouped into one
    ''' path per distinct colour, so each colour is drawn once.
    ''' </summary>
    Friend Sub DrawHighlightColoredItems()
        If Me.m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Then
            If IsArray(Me.m_ItemsColor) Then
                Dim dicGraph As New Dictionary(Of Color, GraphicsPath)
                Dim oldColor As Color = Color.Transparent
                Dim cGraph As GraphicsPath = New GraphicsPath()

                For i As Integer = 0 To Me.m_ItemsColor.Length - 1
                    If Me.m_ItemsColor(i) Is Nothing Then
                        Continue For
                    End If
                    Dim arrColors() As Color = Me.m_ItemsColor(i)
                    For j As Integer = 0 To arrColors.Length - 1
                        Dim c As Color = arrColors(j)
                        If c.A = 0 Then
                            Continue For
                        End If
                        ' Here i is the series index and j the item index, matching the order used
                        ' by GetByItemIndex.
                        Dim VC As ValueCaption = Me.m_vcc.GetByItemIndex(i, j)
                        If VC Is Nothing Then
                            Continue For
                        End If
                        ' Selects the path of the current color
                        If oldColor <> c Then
                            oldColor = c
                            If Not dicGraph.TryGetValue(c, cGraph) Then
                                cGraph = New GraphicsPath()
                                dicGraph(c) = cGraph
                            End If
                        End If

                        Dim hotSpot As New PointF(CSng(VC.X_HotSpot), CSng(VC.Y_HotSpot))

                        ' Determine TOP
                        Dim VCitemNext As ValueCaption = CType(Me.m_vcc.GetByItemIndex(i, j + 1), ValueCaption)
                        If VCitemNext IsNot Nothing Then
                            If VC.pointTopCalculated Then
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointTop)
                            Else
                                VC.pointTop = New PointF(CSng((VCitemNext.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCitemNext.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointTopCalculated = True
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointTop)
                            End If
                        End If

                        ' Determine LEFT
                        Dim VCserieNext As ValueCaption = CType(Me.m_vcc.GetByItemIndex(i - 1, j), ValueCaption)
                        If VCserieNext IsNot Nothing Then
                            If VC.pointLeftCalculated Then
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointLeft)
                            Else
                                VC.pointLeft = New PointF(CSng((VCserieNext.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCserieNext.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointLeftCalculated = True
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointLeft)
                            End If
                        End If

                        ' Determine RIGHT
                        Dim VCserieNext2 As ValueCaption = CType(Me.m_vcc.GetByItemIndex(i + 1, j), ValueCaption)
                        If VCserieNext2 IsNot Nothing Then
                            If VC.pointRightCalculated Then
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointRight)
                            Else
                                VC.pointRight = New PointF(CSng((VCserieNext2.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCserieNext2.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointRightCalculated = True
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointRight)
                            End If
                        End If

                        ' Determine Bottom
                        Dim VCitemNext2 As ValueCaption = CType(Me.m_vcc.GetByItemIndex(i, j - 1), ValueCaption)
                        If VCitemNext2 IsNot Nothing Then
                            If VC.pointBottomCalculated Then
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointBottom)
                            Else
                                VC.pointBottom = New PointF(CSng((VCitemNext2.X_HotSpot + VC.X_HotSpot) / 2.0), CSng((VCitemNext2.Y_HotSpot + VC.Y_HotSpot) / 2.0))
                                VC.pointBottomCalculated = True
                                cGraph.StartFigure()
                                cGraph.AddLine(hotSpot, VC.pointBottom)
                            End If
                        End If
                    Next
                Next

                ' Draw all different colors
                Dim p As New Pen(Color.Black, Me.m_ItemsLineWidth)
                ' One pen of width m_ItemsLineWidth is reused, with its colour changed for each
                ' group's path.
                For Each itemColor As Color In dicGraph.Keys
                    cGraph = dicGraph(itemColor)
                    If cGraph.PointCount > 0 Then
                        p.Color = itemColor
                        _g.DrawPath(p, cGraph)
                    End If
                Next
            End If
        End If
    End Sub

#End Region

End Class

End Namespace
