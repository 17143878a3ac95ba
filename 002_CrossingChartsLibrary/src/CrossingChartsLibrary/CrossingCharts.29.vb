' Handles mouse interaction for the chart control and supplies the 3D projection and grid helpers
' used by the XYZ styles. A left-button drag does one of three things: it grows a rectangular
' selection from the drag-start item, moves the selected items by an offset in value units, or
' rotates and pans the view. Without a button, the pointer is hit-tested against the hot spots of
' every linked chart in m_Charts to set the active caption. m_transformToXY rotates a point and
' then either widens the shared min/max bounds (unscaled pass) or maps it into the chart rectangle
' using those bounds. The grid routines therefore need an earlier pass with scaling off and
' blnDraw False before the scaled pass that draws.
#If _MINIMAL <> True Then
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

    ''' <summary>
    ''' Runs only when the handler is not already active (al) and no clicks are being ignored. al
    ''' stays True for the whole body, so a MouseMove dispatched by Application.DoEvents further
    ''' down is dropped instead of re-entering.
    ''' </summary>
    Friend Sub CrossingCharts_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not (al Or ignoreClick > 0) Then
            al = True
            Try
                ' eventZoom asks for a full m_RefreshGraph redraw and event2dItemDrag asks only
                ' for a selection repaint; if both are set, the full redraw wins.
                Dim eventZoom As Boolean = False : Dim event2dItemDrag As Boolean = False
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    'item dragging 
                    If Not m_SelectionDisabled And m_EnableRectangularSelectionOnDrag And m_dragStartSerie >= 0 Then
                        'selection region by dragging
                        If CInt(m_MouseMoveLastItemX - e.X) * (m_MouseMoveLastItemX - e.X) + (m_MouseMoveLastItemY - e.Y) * (m_MouseMoveLastItemY - e.Y) >= m_HotSpotHitTestPrecision * m_HotSpotHitTestPrecision Then
                            ' Reached only after the pointer has moved at least
                            ' m_HotSpotHitTestPrecision pixels from the last hot spot. Squared
                            ' distances are compared, so with a precision of 5 a move of (3,4)
                            ' gives 9+16=25 and qualifies.
                            Dim cap As ValueCaption = GetMouseHotSpot(e.X, e.Y)
                            If cap IsNot Nothing Then
                                ' Later distances are measured from this item's hot spot rather
                                ' than from the raw pointer, so small jitter around the same item
                                ' does not redo the selection.
                                m_MouseMoveLastItemX = cap.X_HotSpot : m_MouseMoveLastItemY = cap.Y_HotSpot
                                If cap.seriesIndex <> m_dragStartSerie Or cap.itemIndex <> m_dragStartItemIndex Then
                                    'selection changed
                                    Dim sd, iSerieEnd, id, iItemEnd As Integer
                                    ' sd and id are always ±1 and serve as For...Step values, so
                                    ' the loops below can walk from the start item toward the
                                    ' current one in either direction.
                                    If cap.seriesIndex < m_dragStartSerie Then
                                        sd = -1
                                    Else
                                        sd = 1
                                    End If
                                    id = Math.Sign(cap.itemIndex - m_dragStartItemIndex)
                                    If cap.itemIndex < m_dragStartItemIndex Then
                                        id = -1
                                    Else
                                        id = 1
                                    End If
                                    ' Both extents are inclusive counts. From start series 1, item
                                    ' 4 to hit series 3, item 2 this gives sd=1, id=-1 and a 3×3
                                    ' block of 9 cells.
                                    iSerieEnd = Math.Abs(cap.seriesIndex - m_dragStartSerie) + 1 : iItemEnd = Math.Abs(cap.itemIndex - m_dragStartItemIndex) + 1
                                    'apply selection max count
                                    If iSerieEnd * iItemEnd > m_SelectionMaxCount Then
                                        ' Once a drag has hit m_SelectionMaxCount, the dimensions
                                        ' stored on that move are kept. This stops the block from
                                        ' changing shape while the pointer stays outside the
                                        ' allowed size.
                                        If m_dragSelectionTopped Then 'reuse last iItemEnd and iSerieEnd
                                            iItemEnd = m_dragItemLength
                                            iSerieEnd = m_dragSerieLength
                                        Else
                                            ' Keeps the longer span and cuts the other one to fit.
                                            ' With a maximum of 10 and spans of 4×3=12, iItemEnd
                                            ' becomes 10\4=2, leaving 8 cells.
                                            If iSerieEnd > iItemEnd Then
                                                iItemEnd = m_SelectionMaxCount \ iSerieEnd
                                            Else
                                                iSerieEnd = m_SelectionMaxCount \ iItemEnd
                                            End If
                                            m_dragSelectionTopped = True
                                        End If
                                    End If
                                    ' The loops below only add cells. If either dimension shrank
                                    ' since the last move, the whole selection is cleared first so
                                    ' that cells outside the new block are dropped.
                                    If iSerieEnd < m_dragSerieLength Or iItemEnd < m_dragItemLength Then m_SelectionClear() 'zone reduction
                                    'store last iItemEnd and iSerieEnd
                                    m_dragSerieLength = iSerieEnd : m_dragItemLength = iItemEnd
                                    Dim lastSIndex, lastIIndex As Integer
                                    ' These are the far corners of the block. Continuing the
                                    ' example: lastSIndex=1+2*1=3 and lastIIndex=4+2*(-1)=2.
                                    lastSIndex = m_dragStartSerie + (iSerieEnd - 1) * sd : lastIIndex = m_dragStartItemIndex + (iItemEnd - 1) * id
                                    For istart As Integer = m_dragStartSerie To lastSIndex Step sd
                                        For iitem As Integer = m_dragStartItemIndex To lastIIndex Step id
                                            m_SelectionAddItem(istart, iitem)
                                        Next
                                    Next
                                    event2dItemDrag = True
                                End If
                            End If
                        End If
                    ElseIf (m_ItemsSelected.Count > 0 Or m_EnableDragItemsWithoutSelection And m_caption IsNot Nothing) And (m_EnableDragItems Or m_EnableDragItemsWithControl And (Control.ModifierKeys And Keys.Control) <> 0) Then
                        ' When nothing is selected but dragging without a selection is allowed,
                        ' the hovered caption is added first so that there is something to move.
                        If m_ItemsSelected.Count = 0 And m_EnableDragItemsWithoutSelection And m_caption IsNot Nothing Then m_SelectionAddValueCaption(m_caption, True)
                        ' Converts the pixel delta into value units as pixels × range ÷ chart
                        ' size. For example, a 20-pixel move left with a range of 50 over 200
                        ' pixels gives gapX=5, which is passed as -5 so that moving left lowers X.
                        Dim gapX As Double = CDbl(((m_MouseLastX - e.X) * m_dblSeriesRangeX) / m_rectChart.Width)
                        ' Screen Y grows downward, so this gap is passed without negation: moving
                        ' the pointer up gives a positive gap and raises the values.
                        Dim gapY As Double = CDbl(((m_MouseLastY - e.Y) * m_dblSeriesRangeY) / m_rectChart.Height)
                        If Not m_blnItemsSelectedDragged Then
                            m_blnItemsSelectedDragged = True
                            ' The flag makes SelectionDragStart fire only on the first movement of
                            ' a drag, not on every move.
                            RaiseEvent SelectionDragStart(_g)
                        End If
                        m_ItemsSelected_Add(-gapX, gapY, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
                        eventZoom = True
                    Else
                        ' A plain drag, with no item selection or item drag, drops the hovered
                        ' caption before rotating or panning.
                        If m_caption IsNot Nothing Then ClearActiveItem() : event2dItemDrag = True
                        'rotation handling
                        If m_blnCanRotate Then
                            ' Each pixel of movement turns the view by one degree (π/180 radians).
                            ' Horizontal motion changes the Y angle and vertical motion changes
                            ' the X angle.
                            If m_XAxisRotationEnabled Then m_XYZ_YAngle -= ((m_MouseLastX - e.X) * Math.PI) / 180 : eventZoom = True
                            If m_YAxisRotationEnabled Then m_XYZ_XAngle -= ((m_MouseLastY - e.Y) * Math.PI) / 180 : eventZoom = True
                        End If
                        'zoom handling
                        If m_ZoomEnabled And m_lngStyle < 121 Then
                            ' Panning accumulates raw pixel deltas into the target offsets: X
                            ' grows when the pointer moves right, and Y grows when it moves up.
                            If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.XAXIS_ONLY Then
                                m_ZoomTargetOffsetX -= m_MouseLastX - e.X
                            End If
                            If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.YAXIS_ONLY Then
                                m_ZoomTargetOffsetY += m_MouseLastY - e.Y
                            End If
                        Else
                            ' When panning is unavailable a full redraw is always requested. When
                            ' panning is active, only the rotation lines above set eventZoom.
                            eventZoom = True
                        End If
                        ' The trace line is cleared whenever the chart will be fully redrawn.
                        If m_traceLineEnabled And eventZoom Then AdditionalMarkersManager.TraceLineClear()
                    End If
                ElseIf m_blnHotSpots And Not m_ZoomOldChanges And Not m_SelectionDisabled Then
                    ' Hover hit-testing runs only when hot spots are on, no zoom changes are
                    ' pending and selection is enabled. As with drag selection, it also waits
                    ' until the pointer has moved the precision distance.
                    If CInt(m_MouseMoveLastItemX - e.X) * (m_MouseMoveLastItemX - e.X) + (m_MouseMoveLastItemY - e.Y) * (m_MouseMoveLastItemY - e.Y) >= m_HotSpotHitTestPrecision * m_HotSpotHitTestPrecision Then
                        Dim alreadySelected As Boolean
                        ' The first linked chart whose renderer reports a hit wins and the loop
                        ' exits. Charts checked before it lose their caption; charts after it are
                        ' not visited on this move.
                        For Each chart As CrossingCharts In m_Charts
                            Dim ch As ValueCaptionRenderer = chart.m_vcc
                            If ch IsNot Nothing Then
                                Dim vc As ValueCaption = ch.HitTest(e.X, e.Y, m_HotSpotHitTestPrecision)
                                'mouse over item event (mouse not clicked at this point)
                                If vc IsNot Nothing Then
                                    m_MouseMoveLastItemX = vc.X_HotSpot : m_MouseMoveLastItemY = vc.Y_HotSpot
                                    ' The three values are combined bitwise, so the result is
                                    ' non-zero only when Shift is held and
                                    ' m_EnableSelectItemsWithSHIFTKey contributes the Shift bit.
                                    If (ModifierKeys And Keys.Shift And m_EnableSelectItemsWithSHIFTKey) <> 0 Then
                                        RaiseEvent SelectionMouseAdd(_g, vc.seriesIndex, vc.itemIndex, alreadySelected)
                                        ' alreadySelected is read after the event, so a handler
                                        ' that sets it stops the built-in add.
                                        If Not alreadySelected Then
                                            'selection disabled (custom behavior could be done on SelectionMouseAdd event)
                                            m_SelectionAddValueCaption(vc, True)
                                        End If
                                    End If
                                    ' Dotty styles keep the hit caption unchanged. Bar-like styles
                                    ' and the final Else branch assign vc itself and move its hot
                                    ' spot to the pointer, which changes the renderer's own
                                    ' caption object. The third branch builds a new caption at the
                                    ' pointer and leaves vc untouched.
                                    If m_blnIsDotty() Then
                                        chart.m_caption = vc
                                    ElseIf m_lngStyle = STYLE2D3D.STYLE2D_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM Or m_lngStyle = STYLE2D3D.STYLE2D_ACUM_FIXED Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_TORNADO Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
                                        chart.m_caption = vc : chart.m_caption.X_HotSpot = e.X : chart.m_caption.Y_HotSpot = e.Y
                                    ElseIf Not m_lngStyle = STYLE2D3D.STYLE2D_PIE And Not m_lngStyle = STYLE2D3D.STYLE3D_PIE And Not m_lngStyle = STYLE2D3D.STYLE2D_DOUGHNUT And Not m_lngStyle = STYLE2D3D.STYLE3D_DOUGHNUT And m_lngStyle < 120 And Not m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME And Not m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME And Not m_lngStyle = STYLE2D3D.STYLE2D_XY Then
                                        chart.m_caption = New ValueCaption(vc.seriesIndex, vc.itemIndex, e.X, e.Y, vc.ValueNumeric)
                                    Else
                                        chart.m_caption = vc : chart.m_caption.X_HotSpot = e.X : chart.m_caption.Y_HotSpot = e.Y
                                    End If
                                    'caption content modification with time values on datetime mode
                                    Select Case XAxisScaleMode
                                        ' Maps the caption's X pixel linearly onto the fixed date
                                        ' range. With the chart left at 100 and width 400, X=300
                                        ' lands exactly halfway between the minimum and maximum
                                        ' dates.
                                        Case SCALEMODE.SCALEMODE_FIXED_DATETIME
                                            Dim minDateRange As Long = m_XAxisScaleMinimumDateTime.Ticks
                                            Dim rangeXtotal As Long = m_XAxisScaleMaximumDateTime.Ticks - minDateRange
                                            Dim currentDateTime As New System.DateTime(CLng(minDateRange + ((chart.m_caption.X - m_rectChart.Left) * rangeXtotal) / m_rectChart.Width))
                                            Dim dateStr As String = currentDateTime.ToString(m_HotSpotDateTimeFormat)
                                            ' Replaces the caption text with the date and the
                                            ' value, each formatted with its own hot-spot format.
                                            chart.m_caption.Caption = dateStr & ": " & chart.m_caption.ValueNumeric.ToString(m_HotSpotNumericFormat)
                                    End Select
                                    RaiseEvent ValueMouseOver(_g, vc.seriesIndex, vc.itemIndex)
                                    event2dItemDrag = True
                                    Exit For
                                Else
                                    ' Only a chart that had a caption and missed is cleared, and a
                                    ' selection repaint is requested for it.
                                    If chart.m_caption IsNot Nothing Then chart.ClearActiveItem() : event2dItemDrag = True
                                End If
                            End If
                        Next chart
                    End If
                End If
                ' Updated on every pass, so each drag delta above is relative to the previous
                ' event rather than to where the drag began.
                m_MouseLastY = e.Y : m_MouseLastX = e.X
                If eventZoom Then
                    ' Application.DoEvents processes pending messages before repainting. Because
                    ' al is still True, any nested MouseMove it dispatches is ignored.
                    m_blnHasDragged = True : Application.DoEvents() : m_RefreshGraph(True)
                ElseIf event2dItemDrag Then
                    m_blnHasDragged = True : Application.DoEvents() : SelectionRefresh()
                End If
                ' The additional markers are tested on every move, whichever branch ran above.
                AdditionalMarkersManager.MouseMoveTest(e.X, e.Y)
            Catch ex As Exception
            End Try
            al = False
        End If
    End Sub

    ''' <summary>
    ''' Only the target factor changes here, by one m_ZoomInterval per wheel event whatever the size
    ''' of the delta. A delta of zero counts as zooming in.
    ''' </summary>
    Private Sub CrossingCharts_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If e.Delta < 0 Then ' wheel down
            m_ZoomTargetFactor -= m_ZoomInterval
        Else
            m_ZoomTargetFactor += m_ZoomInterval
        End If
    End Sub

    'automatic save PDF file (internal)
    Private Sub m_SavePDF(ByVal res As Integer, ByVal orientation As STYLE_ORIENTATION)
        ' Resolution is switched to res only while the PDF is built and is restored in Finally,
        ' even if CreatePDF or the file write throws. Cancelling the dialog leaves Resolution
        ' untouched.
        Dim sSaveDialog As New SaveFileDialog
        Dim resBackup As Integer = Resolution
        sSaveDialog.AddExtension = True
        sSaveDialog.DefaultExt = "PDF"
        ' Any language other than ENGLISH gets the second set of dialog strings.
        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            sSaveDialog.Filter = "PDF format|*.pdf"
            sSaveDialog.Title = "Save chart to file"
        Else
            sSaveDialog.Filter = "Formato PDF|*.pdf"
            sSaveDialog.Title = "Salvar imagen de gráfica a disco"
        End If
        Dim dr As DialogResult = sSaveDialog.ShowDialog()
        If dr = Windows.Forms.DialogResult.OK Then
            Resolution = res
            Try
                File.WriteAllBytes(sSaveDialog.FileName, CreatePDF(orientation, 50, True))
            Finally
                Resolution = resBackup
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws the labels for each enabled axis in Y, Z, X order and then the walls. With blnDraw
    ''' False the same transforms still run, which lets the measuring pass widen the bounds.
    ''' </summary>
    Private Sub m_DrawGridXYZ_End(ByVal r As Rectangle, ByVal blnDraw As Boolean, ByVal blnAcum As Boolean)
        If m_blnYAxis Then m_DrawGridXYZ_YAxis_Labels(blnDraw, blnAcum, r)
        If m_blnZAxis Then m_DrawGridXYZ_ZAxis_Labels(blnDraw, blnAcum, r)
        If m_blnXAxis Then m_DrawGridXYZ_XAxis_Labels(blnDraw, blnAcum, r)
        m_DrawGridXYZ_Box(r, blnDraw)
    End Sub

    ''' <summary>
    ''' Builds three wall faces from transformed cube corners, reusing the gp field and resetting it
    ''' between faces. The faces lie in the planes y=r.Height, x=0 and z=0.
    ''' </summary>
    Private Sub m_DrawGridXYZ_Box(ByVal r As Rectangle, ByVal blnDraw As Boolean)
        If m_WallsStyle = STYLEWALLS.STYLEWALLS_BOXED Then
            gp = New GraphicsPath : gp.StartFigure()
            ' Points are given as (x, y, z) in the pixel units of r, with r.Width also serving as
            ' the depth, so the box is as deep as it is wide.
            Dim px1 As PointF = m_transformToXY(r, 0, r.Height, r.Width) : Dim px2 As PointF = m_transformToXY(r, r.Width, r.Height, r.Width)
            Dim px3 As PointF = m_transformToXY(r, r.Width, r.Height, 0) : Dim px4 As PointF = m_transformToXY(r, 0, r.Height, 0)
            gp.AddLine(px1.X, px1.Y, px2.X, px2.Y) : gp.AddLine(px2.X, px2.Y, px3.X, px3.Y) : gp.AddLine(px3.X, px3.Y, px4.X, px4.Y)
            gp.CloseFigure()
            If blnDraw Then
                If m_WallsStyle = STYLEWALLS.STYLEWALLS_VISIBLE Then
                    _g.FillPath(New SolidBrush(Color.FromArgb(64, 148, 232, 255)), gp)
                End If
                _g.DrawPath(m_GridLineStyle, gp)
            End If
            gp.Reset() : gp.StartFigure()
            px1 = m_transformToXY(r, 0, 0, r.Width) : px2 = m_transformToXY(r, 0, r.Height, r.Width) : px3 = m_transformToXY(r, 0, r.Height, 0) : px4 = m_transformToXY(r, 0, 0, 0)
            gp.AddLine(px1.X, px1.Y, px2.X, px2.Y) : gp.AddLine(px2.X, px2.Y, px3.X, px3.Y) : gp.AddLine(px3.X, px3.Y, px4.X, px4.Y)
            gp.CloseFigure()
            If blnDraw Then
                If m_WallsStyle = STYLEWALLS.STYLEWALLS_VISIBLE Then
                    _g.FillPath(New SolidBrush(Color.FromArgb(64, 88, 152, 255)), gp)
                End If
                _g.DrawPath(m_GridLineStyle, gp)
            End If
            gp.Reset() : gp.StartFigure()
            px1 = m_transformToXY(r, 0, 0, 0) : px2 = m_transformToXY(r, 0, r.Height, 0) : px3 = m_transformToXY(r, r.Width, r.Height, 0) : px4 = m_transformToXY(r, r.Width, 0, 0)
            gp.AddLine(px1.X, px1.Y, px2.X, px2.Y) : gp.AddLine(px2.X, px2.Y, px3.X, px3.Y) : gp.AddLine(px3.X, px3.Y, px4.X, px4.Y)
            gp.CloseFigure()
            If blnDraw Then
                If m_WallsStyle = STYLEWALLS.STYLEWALLS_VISIBLE Then
                    _g.FillPath(New SolidBrush(Color.FromArgb(64, 88, 152, 255)), gp)
                End If
                _g.DrawPath(m_GridLineStyle, gp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Widens the running bounds to include the point. In composite mode the bounds are left fixed,
    ''' so later scaled transforms use whatever range was already set.
    ''' </summary>
    Private Sub m_checkBoundaries(ByVal dx As Double, ByVal dy As Double)
        If Not m_blnCompositeMode Then
            If dx < m_XYZ_minX Then m_XYZ_minX = dx
            If dx > m_XYZ_maxX Then m_XYZ_maxX = dx
            If dy < m_XYZ_minY Then m_XYZ_minY = dy
            If dy > m_XYZ_maxY Then m_XYZ_maxY = dy
        End If
    End Sub

    ''' <summary>
    ''' The sines and cosines are recomputed only when an angle differs from its last cached value.
    ''' m_transformVector shares the same cache fields, so either function keeps the cache current
    ''' for the other.
    ''' </summary>
    Private Function m_transformToXY(ByVal r As RectangleF, ByVal x As Double, ByVal y As Double, ByVal z As Double) As PointF
        If m_XYZ_XAngle_LastValue <> m_XYZ_XAngle Then
            m_XYZ_XAngle_LastValue = m_XYZ_XAngle
            m_XYZ_cosXAngle = Math.Cos(m_XYZ_XAngle)
            m_XYZ_sinXAngle = Math.Sin(m_XYZ_XAngle)
        End If
        If m_XYZ_YAngle_LastValue <> m_XYZ_YAngle Then
            m_XYZ_YAngle_LastValue = m_XYZ_YAngle
            m_XYZ_cosYAngle = Math.Cos(m_XYZ_YAngle)
            m_XYZ_sinYAngle = Math.Sin(m_XYZ_YAngle)
        End If
        If m_XYZ_ZAngle_LastValue <> m_XYZ_ZAngle Then
            m_XYZ_ZAngle_LastValue = m_XYZ_ZAngle
            m_XYZ_cosZAngle = Math.Cos(m_XYZ_ZAngle)
            m_XYZ_sinZAngle = Math.Sin(m_XYZ_ZAngle)
        End If

        ' Rotates about Z, then Y, then X, and keeps only the first two components, which is an
        ' orthographic projection that drops depth.
        Dim nx As Double = m_XYZ_cosYAngle * (m_XYZ_sinZAngle * y + m_XYZ_cosZAngle * x) - m_XYZ_sinYAngle * z 'Calculate new x
        Dim ny As Double = m_XYZ_sinXAngle * (m_XYZ_cosYAngle * z + m_XYZ_sinYAngle * (m_XYZ_sinZAngle * y + m_XYZ_cosZAngle * x)) + m_XYZ_cosXAngle * (m_XYZ_cosZAngle * y - m_XYZ_sinZAngle * x) 'Calculate new y
        If m_XYZ_applyScale Then
            ' Maps [minX,maxX] onto the rectangle's width. With minX=-50, maxX=150, a width of 400
            ' and Left=10, nx=50 becomes 100*400/200+10=210.
            nx = (nx - m_XYZ_minX) * r.Width / (m_XYZ_maxX - m_XYZ_minX) : nx += r.Left 'X Convert the spatial coordinates to two-dimensional coordinates for X
            ' Y is flipped because screen Y grows downward. With minY=0, maxY=100, a height of 200
            ' and Bottom=250, ny=25 becomes 250-50=200.
            ny = (ny - m_XYZ_minY) * r.Height / (m_XYZ_maxY - m_XYZ_minY) : ny = r.Bottom - ny 'Y Convert the spatial coordinates to two-dimensional coordinates for Y
        Else
            ' In the unscaled pass the raw rotated point is recorded in the bounds and also
            ' returned as is.
            m_checkBoundaries(nx, ny)
        End If
        Return New PointF(nx, ny)
    End Function

    ''' <summary>
    ''' Applies the same rotation as m_transformToXY but keeps the depth nz, and neither scales the
    ''' result nor touches the bounds.
    ''' </summary>
    Private Function m_transformVector(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Vector
        If m_XYZ_XAngle_LastValue <> m_XYZ_XAngle Then
            m_XYZ_XAngle_LastValue = m_XYZ_XAngle
            m_XYZ_cosXAngle = Math.Cos(m_XYZ_XAngle)
            m_XYZ_sinXAngle = Math.Sin(m_XYZ_XAngle)
        End If
        If m_XYZ_YAngle_LastValue <> m_XYZ_YAngle Then
            m_XYZ_YAngle_LastValue = m_XYZ_YAngle
            m_XYZ_cosYAngle = Math.Cos(m_XYZ_YAngle)
            m_XYZ_sinYAngle = Math.Sin(m_XYZ_YAngle)
        End If
        If m_XYZ_ZAngle_LastValue <> m_XYZ_ZAngle Then
            m_XYZ_ZAngle_LastValue = m_XYZ_ZAngle
            m_XYZ_cosZAngle = Math.Cos(m_XYZ_ZAngle)
            m_XYZ_sinZAngle = Math.Sin(m_XYZ_ZAngle)
        End If

        Dim nx As Double = m_XYZ_cosYAngle * (m_XYZ_sinZAngle * y + m_XYZ_cosZAngle * x) - m_XYZ_sinYAngle * z 'Calculate new x
        Dim ny As Double = m_XYZ_sinXAngle * (m_XYZ_cosYAngle * z + m_XYZ_sinYAngle * (m_XYZ_sinZAngle * y + m_XYZ_cosZAngle * x)) + m_XYZ_cosXAngle * (m_XYZ_cosZAngle * y - m_XYZ_sinZAngle * x) 'Calculate new y
        Dim nz As Double = m_XYZ_cosXAngle * (m_XYZ_cosYAngle * z + m_XYZ_sinYAngle * (m_XYZ_sinZAngle * y + m_XYZ_cosZAngle * x)) - m_XYZ_sinXAngle * (m_XYZ_cosZAngle * y - m_XYZ_sinZAngle * x)
        Return New Vector(nx, ny, nz)
    End Function

    Private Sub m_DrawGridXYZ_YAxis(ByVal blnDraw As Boolean, ByVal r As RectangleF)
        Dim iDividersY As Integer
        If m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If m_YAxisValues Is Nothing Then Exit Sub
            ' UBound gives the last index, so looping from 0 to it covers every custom value, each
            ' placed in proportion to its distance from the series minimum.
            iDividersY = UBound(m_YAxisValues)
        Else
            iDividersY = m_lngNumDividersY
            If iDividersY = 0 Then iDividersY = 10
        End If
        For j As Integer = 0 To iDividersY
            Dim dbl1 As Double
            If m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                dbl1 = m_YAxisStart + m_YAxisDirection * (m_YAxisValues(j) - m_dblSeriesMinY) * r.Height / m_dblSeriesRangeY
            Else
                ' Even spacing: with 10 dividers and a height of 200, each step moves 20 pixels in
                ' m_YAxisDirection from m_YAxisStart.
                dbl1 = m_YAxisStart + (m_YAxisDirection * j * r.Height) / iDividersY
            End If
            ' Each divider runs along the wall at x=r.Width and then along the wall at z=r.Width.
            Dim pt1 As PointF = m_transformToXY(r, r.Width, dbl1, 0)
            Dim pt2 As PointF = m_transformToXY(r, r.Width, dbl1, r.Width)
            If m_blnShowDividersY Then
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt1, pt2)
                pt1 = m_transformToXY(r, 0, dbl1, r.Width)
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt2, pt1)
            End If
            pt1 = m_transformToXY(r, 0, dbl1, r.Width)
            If m_blnYAxisRightSide Then
                ' In the measuring pass, the label box plus its 5-pixel gap is added to the
                ' bounds, so the scaled layout leaves room for the labels.
                If Not blnDraw Then m_checkBoundaries(pt1.X + 5 + m_sngYAxisWidth, pt1.Y)
            Else
                If Not blnDraw Then m_checkBoundaries(pt1.X - m_sngYAxisWidth - 5, pt1.Y)
            End If
            If m_YAxisTickLength <> 0 Then  '- & -
                ' The tick extends outward into negative x from the front edge of the axis.
                pt1 = m_transformToXY(r, -m_YAxisTickLength, dbl1, r.Width) : pt2 = m_transformToXY(r, 0, dbl1, r.Width)
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt1.X, pt1.Y, pt2.X, pt2.Y)
            End If
        Next
    End Sub

    Private Sub m_DrawGridXYZ_YAxis_Labels(ByVal blnDraw As Boolean, ByVal blnAcum As Boolean, ByVal r As RectangleF)
        Dim sf As New StringFormat
        If m_blnYAxisRightSide Then
            sf.Alignment = StringAlignment.Near
        Else
            sf.Alignment = StringAlignment.Far
        End If
        sf.LineAlignment = StringAlignment.Near
        Dim iDividersY As Integer
        If m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If m_YAxisValues Is Nothing Then Exit Sub
            iDividersY = UBound(m_YAxisValues)
        Else
            iDividersY = m_lngNumDividersY
            If iDividersY = 0 Then iDividersY = 10
        End If

        For j As Integer = 0 To iDividersY
            Dim dbl1 As Double
            If m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                dbl1 = m_YAxisStart + m_YAxisDirection * (m_YAxisValues(j) - m_dblSeriesMinY) * r.Height / m_dblSeriesRangeY
            Else
                dbl1 = m_YAxisStart + (m_YAxisDirection * j * r.Height) / iDividersY
            End If
            ' Labels use the same positions as the dividers drawn by m_DrawGridXYZ_YAxis, anchored
            ' at the x=0, z=r.Width edge.
            Dim pt1 As PointF = m_transformToXY(r, 0, dbl1, r.Width)

            Dim rText As RectangleF
            If m_blnYAxisRightSide Then
                ' The label box starts 10 pixels above the divider and is 50 pixels tall; it sits
                ' right of the axis when the axis is on the right side, and left of it otherwise.
                rText = New RectangleF(pt1.X + 5, pt1.Y - 10, m_sngYAxisWidth, 50)
            Else
                rText = New RectangleF(pt1.X - m_sngYAxisWidth - 5, pt1.Y - 10, m_sngYAxisWidth, 50)
            End If
            If m_blnYAxisLabelsRotated Then
                ' Rotated labels are drawn at the origin after translating to the box and turning
                ' it by -45 degrees. This is why rText is rebuilt at (0,0).
                _g.TranslateTransform(rText.Left, rText.Top + 35)
                _g.RotateTransform(-45)
                rText = New RectangleF(0, 0, rText.Width, rText.Height)
            End If

            If blnDraw Then
                Dim br As New SolidBrush(m_YAxisColor)
                If blnAcum Then
                    ' The text is spread evenly over the range: with a range of 100, a minimum of
                    ' 0 and 10 dividers, j=3 shows 30.
                    _g.DrawString(((j * m_dblSeriesRangeYAcum) / iDividersY + m_dblSeriesMinYAcum).ToString(m_YAxisNumericFormat), m_YAxisValuesFont, br, _
                         rText, sf)
                Else
                    If m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                        _g.DrawString(m_YAxisValues(j).ToString(m_YAxisNumericFormat), m_YAxisValuesFont, br, _
                             rText, sf)
                    Else
                        _g.DrawString(((j * m_dblSeriesRangeY) / iDividersY + m_dblSeriesMinY).ToString(m_YAxisNumericFormat), m_YAxisValuesFont, br, _
                         rText, sf)
                    End If
                End If
                br.Dispose()
            End If
            ' The reset runs on every iteration, even for unrotated labels, so any transform set
            ' on _g before this call is also discarded.
            _g.ResetTransform()
        Next
    End Sub

    ''' <summary>
    ''' Custom intervals without m_ZAxisValues place one divider per series, at the Z value stored
    ''' in the series' first item (m_arrSeries(j)(0)(2)). Otherwise a zero count falls back to 10.
    ''' </summary>
    Private Sub m_DrawGridXYZ_ZAxis(ByVal blnDraw As Boolean, ByVal r As Rectangle)
        Dim iDividersZ As Integer
        If m_ZAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If m_ZAxisValues Is Nothing Then
                ' Without explicit values, the loop from 0 to m_lngNumZ-1 visits each series
                ' exactly once.
                iDividersZ = m_lngNumZ - 1
            Else
                iDividersZ = UBound(m_ZAxisValues)
            End If
        Else
            iDividersZ = m_lngNumDividersZ
            If iDividersZ = 0 Then iDividersZ = 10
        End If
        ' vertical axis
        For j As Integer = 0 To iDividersZ
            Dim dbl1 As Double
            If m_ZAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                If m_ZAxisValues Is Nothing Then
                    ' Z positions are scaled by r.Width because the depth of the box uses the
                    ' width.
                    dbl1 = m_ZAxisStart + m_ZAxisDirection * (m_arrSeries(j)(0)(2) - m_dblSeriesMinZ) * r.Width / m_dblSeriesRangeZ
                Else
                    dbl1 = m_ZAxisStart + m_ZAxisDirection * (m_ZAxisValues(j) - m_dblSeriesMinZ) * r.Width / m_dblSeriesRangeZ
                End If
            Else
                dbl1 = m_ZAxisStart + (CDbl(m_ZAxisDirection * j * r.Width) / iDividersZ)
            End If
            Dim pt1 As PointF = m_transformToXY(r, dbl1, r.Height, r.Width) : Dim pt2 As PointF
            If m_blnShowDividersZ Then
                ' Each divider runs down the wall at z=r.Width and then across the floor at y=0.
                pt2 = m_transformToXY(r, dbl1, 0, r.Width)
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt1, pt2)
                pt1 = m_transformToXY(r, dbl1, 0, 0)
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt2, pt1)
            End If
            pt1 = m_transformToXY(r, dbl1, 0, 0)
            If m_ZAxisTickLength <> 0 Then  '- & -
                pt1 = m_transformToXY(r, dbl1, 0, 0)
                ' The tick extends outward into negative z from the front edge of the floor.
                pt2 = m_transformToXY(r, dbl1, 0, -m_ZAxisTickLength)
                If blnDraw Then _g.DrawLine(m_GridLineStyle, pt1.X, pt1.Y, pt2.X, pt2.Y)
            End If
        Next
    End Sub

End Class
End Namespace
#End If
