' Draws the frame of a 3-D Cartesian chart on the shared Graphics _g: the floor and wall panels,
' the Y, Z and X axis lines with their titles, the X grid lines and ticks, and the rotated value
' labels of the X and Z axes. m_DrawGridXYZ_Start directs the frame and runs in two modes. With
' blnDraw False it resets the m_XYZ_ bounds, projects box corners and reports title extents to
' m_checkBoundaries without painting. With blnDraw True it turns m_XYZ_applyScale on and paints.
' Every 3-D point goes through m_transformToXY, whose second, third and fourth arguments are used
' here as depth (Z), height and X position.
#Region "Imports"
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Design
#End Region

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

#Region "Member Variables"

    '07/09/2008
    '08/09/2008

#End Region

    ''' <summary>
    ''' Writes one number at each Z division, turned to lie along the X direction at that depth. In
    ''' custom-interval mode both position and text come from m_ZAxisValues, or, when that is
    ''' Nothing, from the third component of the first point of each series. Otherwise labels are
    ''' spaced evenly over the Z range, or over the accumulated range when blnAcum is set.
    ''' </summary>
    Private Sub m_DrawGridXYZ_ZAxis_Labels(ByVal blnDraw As Boolean, ByVal blnAcum As Boolean, ByVal r As System.Drawing.Rectangle)
        Dim iDivisionsCount As Integer
        Dim SF As New StringFormat

        SF.Alignment = StringAlignment.Near
        ' In custom mode there is one division per listed value (UBound is the last index) or one
        ' per series. In even mode the count is the number of dividers.
        If Me.m_ZAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If Me.m_ZAxisValues Is Nothing Then
                iDivisionsCount = m_lngNumZ - 1
            Else
                iDivisionsCount = UBound(Me.m_ZAxisValues)
            End If

        Else
            iDivisionsCount = CInt(m_lngNumDividersZ)
        End If
        ' As on the X axis, the fallback to 10 applies only in evenly spaced mode.
        If iDivisionsCount = 0 AndAlso Me.m_ZAxisScaleMode <> SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then iDivisionsCount = 10


        ' Inclusive bound: a count of n gives n+1 labels, so both ends of the axis are labelled.
        For i As Integer = 0 To iDivisionsCount

            Dim Y As Double
            If m_ZAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then

                If Me.m_ZAxisValues Is Nothing Then
                    ' Places a value in proportion to its share of the Z range: start 0, direction
                    ' 1, width 200, min 0, range 50 and value 25 give depth 100. A direction of -1
                    ' mirrors the offset from m_ZAxisStart.
                    Y = m_ZAxisStart + (m_ZAxisDirection * (Me.m_arrSeries(i)(0)(2) - m_dblSeriesMinZ) * r.Width) / m_dblSeriesRangeZ
                Else
                    Y = m_ZAxisStart + (m_ZAxisDirection * (Me.m_ZAxisValues(i) - m_dblSeriesMinZ) * r.Width) / m_dblSeriesRangeZ
                End If
            Else
                ' Even spacing: with 4 divisions and width 200, i = 2 lands 100 from m_ZAxisStart.
                Y = m_ZAxisStart + (m_ZAxisDirection * (i * r.Width) / CDbl(iDivisionsCount))
            End If

            Dim p1 As PointF
            Dim p2 As PointF
            p1 = m_transformToXY(r, Y, r.Height, r.Width)
            ' Only this second assignment counts: p1 is the point at this depth on the edge where
            ' height and X are 0, and it anchors the label unless docking moves it.
            p1 = m_transformToXY(r, Y, 0, 0)
            If blnDraw Then
                ' p2 is the far X end at the same depth, so the line between p1 and p2 sets the
                ' angle of the text.
                p2 = m_transformToXY(r, Y, 0, r.Width)
                Dim l As Integer, w As Integer
                ' The box size comes from the text of the maximum Z value, so every label gets the
                ' same box whatever its own length.
                l = _g.MeasureString(m_dblSeriesMaxZ.ToString(Me.m_ZAxisNumericFormat), m_ZAxisValuesFont).Width
                w = _g.MeasureString(m_dblSeriesMaxZ.ToString(Me.m_ZAxisNumericFormat), m_ZAxisValuesFont).Height
                Dim sx As Double = p2.X - p1.X
                Dim sy As Double = p2.Y - p1.Y
                Dim L2 As Double = Math.Sqrt(sx * sx + sy * sy)
                ' Adding half a turn makes the angle point from p2 back to p1. When it falls
                ' between a quarter and three quarters of a turn another half turn is added and
                ' the box is put before the anchor. Otherwise the box starts 10 pixels past the
                ' anchor, so the text never touches the edge point.
                Dim Angle As Double = Math.Atan2(sy, sx) + Math.PI
                Dim r2 As RectangleF
                If Angle > Math.PI / 2 And Angle < Math.PI * 3 / 2 Then
                    Angle += Math.PI
                    r2 = New RectangleF(-l - 10, -w / 2, l + 20, w)
                Else
                    r2 = New RectangleF(10, -w / 2, l + 20, w)
                End If
                Dim strValue As Double
                If blnAcum Then
                    ' Accumulated mode always spreads values evenly over the accumulated range,
                    ' even when the axis uses custom intervals.
                    strValue = i * Me.m_dblSeriesRangeZAcum / iDivisionsCount + Me.m_dblSeriesMinZAcum
                Else

                    If m_ZAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                        If Me.m_ZAxisValues Is Nothing Then
                            strValue = Val(Me.m_arrSeries(i)(0)(2))
                        Else
                            strValue = Me.m_ZAxisValues(i)
                        End If
                    Else
                        strValue = i * Me.m_dblSeriesRangeZ / iDivisionsCount + Me.m_dblSeriesMinZ
                    End If
                End If

                ' Rotation is set first and the translation appended, so text is turned about the
                ' origin and then moved to the anchor; r2 is therefore in label-local coordinates.
                _g.RotateTransform(CSng(Angle * 180 / Math.PI))
                ' With docking, the anchor becomes the screen position of the label's own value,
                ' while the angle stays that of the edge.
                If Me.m_ZAxisLabelsDockToChart Then p1 = m_GetScreenPositionByZValue(strValue)
                _g.TranslateTransform(p1.X, p1.Y, MatrixOrder.Append)
                Using brLabel As New SolidBrush(Me.m_ZAxisColor)
                    _g.DrawString(strValue.ToString(Me.m_ZAxisNumericFormat), m_ZAxisValuesFont, brLabel, r2, SF)
                End Using
            End If
            ' Reset on every pass of the loop, drawing or not, so one label's rotation and
            ' translation never stack onto the next.
            _g.ResetTransform()
        Next
    End Sub
    '08/09/2008
    Private Sub m_DrawGridXYZ_XAxis(ByVal blnDraw As Boolean, ByVal r As System.Drawing.Rectangle)
        'Set the number of divisions
        Dim iDivisionsCount As Integer
        ' Same count rules as the Z labels, but the fallback to 10 sits inside the even branch; in
        ' custom mode with m_lngNumX of 1 the count is 0 and one line at index 0 is drawn.
        If Me.m_XAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If Me.m_XAxisValues Is Nothing Then
                iDivisionsCount = m_lngNumX - 1
            Else
                iDivisionsCount = UBound(Me.m_XAxisValues)
            End If

        Else
            iDivisionsCount = CInt(m_lngNumDividersX)
            If iDivisionsCount = 0 Then iDivisionsCount = 10
        End If
        For i As Integer = 0 To iDivisionsCount
            Dim X As Double
            If m_XAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                If Me.m_XAxisValues Is Nothing Then
                    ' Without explicit values, X positions come from the first component of each
                    ' point of the first series only.
                    X = m_XAxisStart + (m_XAxisDirection * (Me.m_arrSeries(0)(i)(0) - m_dblSeriesMinX) * r.Width) / m_dblSeriesRangeX
                Else
                    X = m_XAxisStart + (m_XAxisDirection * (Me.m_XAxisValues(i) - m_dblSeriesMinX) * r.Width) / m_dblSeriesRangeX
                End If
            Else
                X = m_XAxisStart + (m_XAxisDirection * (i * r.Width) / CDbl(iDivisionsCount))
            End If
            Dim p1 As PointF
            Dim p2 As PointF

            ' p1 is this X position on the floor at full depth (r.Width).
            p1 = m_transformToXY(r, r.Width, 0, X)

            ' A divider is two segments: one up the full-depth wall to height r.Height, and one
            ' across the floor from depth 0 to p1. With blnDraw False the points are projected but
            ' nothing is painted.
            If m_blnShowDividersX Then
                p2 = m_transformToXY(r, r.Width, r.Height, X)
                If blnDraw Then _g.DrawLine(Me.m_GridLineStyle, p1, p2)

                p2 = m_transformToXY(r, 0, 0, X)
                If blnDraw Then _g.DrawLine(Me.m_GridLineStyle, p2, p1)
            End If

            If Me.m_XAxisTickLength <> 0 Then
                p1 = m_transformToXY(r, 0, 0, X)
                ' The tick starts at depth 0 and extends m_XAxisTickLength past it on the outside
                ' of the floor, at height 0.
                p2 = m_transformToXY(r, -Me.m_XAxisTickLength, 0, X)
                If blnDraw Then
                    _g.DrawLine(Me.m_GridLineStyle, p1.X, p1.Y, p2.X, p2.Y)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Writes one number per X division at the depth-0 edge of the floor, turned to run along the
    ''' depth direction at that X. Positions and texts follow the same custom, even and accumulated
    ''' rules as the Z labels, using the first component of the first series' points when
    ''' m_XAxisValues is Nothing.
    ''' </summary>
    Private Sub m_DrawGridXYZ_XAxis_Labels(ByVal blnDraw As Boolean, ByVal blnAcum As Boolean, ByVal r As System.Drawing.Rectangle)
        Dim iDivisionsCount As Integer
        Dim SF As New StringFormat

        SF.Alignment = StringAlignment.Near
        If Me.m_XAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
            If Me.m_XAxisValues Is Nothing Then
                iDivisionsCount = m_lngNumX - 1
            Else
                iDivisionsCount = UBound(Me.m_XAxisValues)
            End If

        Else
            iDivisionsCount = CInt(m_lngNumDividersX)
            If iDivisionsCount = 0 Then iDivisionsCount = 10
        End If
        For i As Integer = 0 To iDivisionsCount
            Dim X As Double
            If m_XAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                If Me.m_XAxisValues Is Nothing Then
                    X = m_XAxisStart + (m_XAxisDirection * (Me.m_arrSeries(0)(i)(0) - m_dblSeriesMinX) * r.Width) / m_dblSeriesRangeX
                Else
                    X = m_XAxisStart + (m_XAxisDirection * (Me.m_XAxisValues(i) - m_dblSeriesMinX) * r.Width) / m_dblSeriesRangeX
                End If
            Else
                X = m_XAxisStart + (m_XAxisDirection * (i * r.Width) / CDbl(iDivisionsCount))
            End If
            Dim p1 As PointF
            Dim p2 As PointF
            p1 = m_transformToXY(r, r.Width, 0, X)
            ' p2 keeps the full-depth point while p1 becomes the depth-0 point, so p1 to p2 is the
            ' depth direction used for the angle.
            p2 = p1
            Dim l As Integer, w As Integer
            ' As on the Z axis, one box size from the text of m_dblSeriesMaxX; here it is measured
            ' on every pass of the loop, also when nothing is drawn.
            l = _g.MeasureString(m_dblSeriesMaxX.ToString(Me.m_XAxisNumericFormat), m_XAxisValuesFont).Width
            w = _g.MeasureString(m_dblSeriesMaxX.ToString(Me.m_XAxisNumericFormat), m_XAxisValuesFont).Height
            p1 = m_transformToXY(r, 0, 0, X)
            If blnDraw Then
                Dim sx As Double = p2.X - p1.X
                Dim sy As Double = p2.Y - p1.Y
                Dim L2 As Double = Math.Sqrt(sx * sx + sy * sy)
                Dim Angle As Double = Math.Atan2(sy, sx)
                Dim r2 As RectangleF
                ' No half turn is added first here. If the depth direction points left (beyond a
                ' quarter turn either way), the text is turned half a turn to stay upright and the
                ' box starts 10 pixels after the anchor. Otherwise the box starts l+10 before it,
                ' so text as wide as the widest label ends 10 pixels short of the anchor.
                If (Angle < -Math.PI / 2) Or (Angle > Math.PI / 2) Then
                    Angle += Math.PI
                    r2 = New RectangleF(10, -w / 2, l + 20, w)
                Else
                    r2 = New RectangleF(-l - 10, -w / 2, l + 20, w)
                End If
                Dim strValue As Double
                If blnAcum Then
                    ' Accumulated mode spreads the labels evenly over the accumulated X range
                    ' whatever the scale mode.
                    strValue = i * Me.m_dblSeriesRangeXAcum / iDivisionsCount + Me.m_dblSeriesMinXAcum
                Else

                    If m_XAxisScaleMode = CrossingChartsLibrary.SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                        If Me.m_XAxisValues Is Nothing Then
                            strValue = Val(Me.m_arrSeries(0)(i)(0))
                        Else
                            strValue = Me.m_XAxisValues(i)
                        End If
                    Else
                        strValue = i * Me.m_dblSeriesRangeX / iDivisionsCount + Me.m_dblSeriesMinX
                    End If
                End If

                _g.RotateTransform(CSng(Angle * 180 / Math.PI))
                ' Docking moves the anchor to the screen position of the value; the rotation
                ' already set still comes from the floor edge.
                If Me.m_XAxisLabelsDockToChart Then p1 = m_GetScreenPositionByXValue(strValue)
                _g.TranslateTransform(p1.X, p1.Y, MatrixOrder.Append)
                _g.DrawString(strValue.ToString(Me.m_XAxisNumericFormat), m_XAxisValuesFont, New SolidBrush(Me.m_XAxisColor), r2, SF)
            End If
            ' Cleared on every pass of the loop so each label starts from an identity transform.
            _g.ResetTransform()
        Next
    End Sub
    'Director of the drawing of grid in Cartesian chart
    Private Sub m_DrawGridXYZ_Start(ByVal r As System.Drawing.Rectangle, ByVal blnAcum As Boolean, ByVal blnDraw As Boolean)
        ' In composite mode the whole frame, titles and grids included, is skipped.
        If Not Me.m_blnCompositeMode Then

            Dim SF As New StringFormat
            Dim txtRectangle As RectangleF

            Dim x1 As Double
            Dim x2 As Double

            Dim c As Color
            Dim Points(3) As PointF

            'Cartesian Chart
            If Not blnDraw Then
                ' Measuring pass: scaling is off, and the m_XYZ_ bounds are reset to 99990 and 0
                ' before seven box corners are projected. Their results are discarded, so these
                ' calls matter only for what m_transformToXY does with those fields.
                m_XYZ_applyScale = False
                m_XYZ_minX = 99990
                m_XYZ_minY = 99990
                m_XYZ_maxX = 0
                m_XYZ_maxY = 0
                m_transformToXY(r, 0, 0, 0)
                m_transformToXY(r, r.Width, 0, 0)
                m_transformToXY(r, r.Width, 0, r.Width)
                m_transformToXY(r, 0, 0, r.Width)
                m_transformToXY(r, r.Width, r.Height, r.Width)
                m_transformToXY(r, 0, r.Height, r.Width)
                m_transformToXY(r, r.Width, r.Height, 0)
            Else
                ' The drawing pass turns scaling on and leaves the bounds untouched, so it relies
                ' on what a previous pass with blnDraw False left there.
                m_XYZ_applyScale = True
            End If
            If blnDraw Then
                ' Floor panel at height 0: filled only for a solid background and outlined when a
                ' walls style is set; bands never apply to it.
                If (Me.m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID) OrElse (Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE) Then
                    Points(0) = m_transformToXY(r, 0, 0, 0)
                    Points(1) = m_transformToXY(r, r.Width, 0, 0)
                    Points(2) = m_transformToXY(r, r.Width, 0, r.Width)
                    Points(3) = m_transformToXY(r, 0, 0, r.Width)
                    Select Case Me.m_WallsBackStyle
                        Case STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID
                            _g.FillPolygon(New SolidBrush(Me.m_WallsBackColorPrincipal), Points)
                    End Select
                    If (Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE) Then _g.DrawPolygon(Me.m_GridLineStyle, Points)
                End If
                '07/09/2008
                If (Me.m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID) OrElse (Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE) Then
                    ' Side panel at X = r.Width, spanning all depths and heights, with the same
                    ' solid-fill and outline rules as the floor.
                    Points(0) = m_transformToXY(r, 0, 0, r.Width)
                    Points(1) = m_transformToXY(r, r.Width, 0, r.Width)
                    Points(2) = m_transformToXY(r, r.Width, r.Height, r.Width)
                    Points(3) = m_transformToXY(r, 0, r.Height, r.Width)
                    Select Case Me.m_WallsBackStyle
                        Case STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID
                            _g.FillPolygon(New SolidBrush(Me.m_WallsBackColorPrincipal), Points)
                    End Select
                    If (Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE) Then _g.DrawPolygon(Me.m_GridLineStyle, Points)
                End If
                '07/09/2008
                If (Me.m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID) OrElse (Me.m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS) OrElse Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE Then
                    ' Panel at full depth, spanning all X and heights; it is the only panel that
                    ' can take bands, so the bands style alone is enough to enter here.
                    Points(0) = m_transformToXY(r, r.Width, 0, 0)
                    Points(1) = m_transformToXY(r, r.Width, 0, r.Width)
                    Points(2) = m_transformToXY(r, r.Width, r.Height, r.Width)
                    Points(3) = m_transformToXY(r, r.Width, r.Height, 0)
                    Select Case Me.m_WallsBackStyle
                        Case STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS
                            Dim Points2(3) As PointF
                            ' Strips of equal height starting at height 0, alternating principal
                            ' and secondary colours. With height 300 and 3 dividers the strips are
                            ' 0–100, 100–200 and 200–300 in principal, secondary, principal. With
                            ' 0 dividers no strip is filled, but the outline is still drawn.
                            For i As Integer = 0 To m_lngNumDividersY - 1
                                If i Mod 2 = 0 Then
                                    c = Me.m_WallsBackColorPrincipal
                                Else
                                    c = Me.m_WallsBackColorSecondary
                                End If
                                x1 = (i * r.Height) / m_lngNumDividersY
                                x2 = ((i + 1) * r.Height) / m_lngNumDividersY
                                Points2(0) = m_transformToXY(r, r.Width, x1, 0)
                                Points2(1) = m_transformToXY(r, r.Width, x2, 0)
                                Points2(2) = m_transformToXY(r, r.Width, x2, r.Width)
                                Points2(3) = m_transformToXY(r, r.Width, x1, r.Width)
                                _g.FillPolygon(New SolidBrush(c), Points2)
                            Next
                        Case STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID
                            _g.FillPolygon(New SolidBrush(Me.m_WallsBackColorPrincipal), Points)
                    End Select
                    If (Me.m_WallsStyle <> STYLEWALLS.STYLEWALLS_NONE) Then _g.DrawPolygon(Me.m_GridLineStyle, Points)
                End If
            End If

            ' Start transform axes with GDI+
            'Draw YAxis for cartesian chart
            Dim pt1 As PointF
            Dim pt2 As PointF

            Dim w As Single
            ' The Y label column is as wide as the wider of the max and min Y texts plus 10; the Y
            ' title is pushed out by this width.
            m_sngYAxisWidth = _g.MeasureString(m_dblSeriesMaxY.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 10
            w = _g.MeasureString(m_dblSeriesMinY.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 10
            If w > m_sngYAxisWidth Then m_sngYAxisWidth = w

            pt1 = m_transformToXY(r, 0, 0, r.Width)
            pt2 = m_transformToXY(r, r.Width, 0, r.Width)
            ' The Y labels go on the right when moving deeper at X = r.Width moves left on screen.
            m_blnYAxisRightSide = pt2.X < pt1.X

            If m_YAxisTitle <> "" Then
                Dim h As Integer
                h = _g.MeasureString(Me.m_YAxisTitle, m_YAxisTitleFont).Height
                pt1 = m_transformToXY(r, 0, 0, r.Width)
                pt2 = m_transformToXY(r, 0, r.Height, r.Width)
                Dim dblLongitude As Double
                Dim dblAngle As Double
                dblLongitude = pt2.X - pt1.X
                Dim dy As Double = pt2.Y - pt1.Y
                Dim Distance As Double = Math.Sqrt(dblLongitude * dblLongitude + dy * dy)
                ' The title follows the vertical edge at depth 0 and X = r.Width, from height 0
                ' upward.
                dblAngle = Math.Atan2(dy, dblLongitude)
                If Me.m_blnYAxisRightSide Then
                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI))
                    _g.TranslateTransform(pt1.X, pt1.Y, MatrixOrder.Append)
                    SF.Alignment = StringAlignment.Center
                    SF.LineAlignment = StringAlignment.Center
                    ' On the right side the box sits m_sngYAxisWidth past the rotated edge; on the
                    ' left it sits h plus that width before it. In the measuring pass, three
                    ' points pushed out by the same amount go to m_checkBoundaries instead.
                    txtRectangle = New RectangleF(0, m_sngYAxisWidth, CSng(Distance), h)

                    If blnDraw Then
                        _g.DrawString(Me.m_YAxisTitle, Me.m_YAxisTitleFont, New SolidBrush(Me.m_YAxisColor), txtRectangle, SF)
                    Else
                        m_checkBoundaries(pt2.X + h + Me.m_sngYAxisWidth, pt1.Y)
                        m_checkBoundaries(pt1.X, pt1.Y - h - Me.m_sngYAxisWidth)
                        m_checkBoundaries(pt1.X, pt2.Y + h + Me.m_sngYAxisWidth)
                    End If
                    _g.ResetTransform()
                Else
                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI))
                    _g.TranslateTransform(pt1.X, pt1.Y, MatrixOrder.Append)
                    SF.Alignment = StringAlignment.Center
                    SF.LineAlignment = StringAlignment.Center
                    txtRectangle = New RectangleF(0, -h - m_sngYAxisWidth, CSng(Distance), h)

                    If blnDraw Then
                        _g.DrawString(Me.m_YAxisTitle, Me.m_YAxisTitleFont, New SolidBrush(Me.m_YAxisColor), txtRectangle, SF)
                    Else
                        m_checkBoundaries(pt1.X - h - Me.m_sngYAxisWidth, pt1.Y)
                        m_checkBoundaries(pt1.X, pt1.Y - h - Me.m_sngYAxisWidth)
                        m_checkBoundaries(pt1.X, pt2.Y + h + Me.m_sngYAxisWidth)
                    End If
                    _g.ResetTransform()
                End If

            End If

            ' The Y grid is drawn after its title and before anything on the Z axis.
            If Me.m_blnYAxis Then Me.m_DrawGridXYZ_YAxis(blnDraw, r)

            pt1 = m_transformToXY(r, 0, 0, 0)
            pt2 = m_transformToXY(r, r.Width, 0, 0)
            If blnDraw AndAlso Me.m_blnZAxis Then
                _g.DrawLine(Me.m_GridLineStyle, pt1.X, pt1.Y, pt2.X, pt2.Y)
            End If
            'Draw ZAxis for cartesian chart
            Dim w2 As Single = 0
            ' w2 is the gap between the Z axis and its title: the wider of the min and max Z texts
            ' plus 10 and m_sngZAxisTitlePadding. When the Z axis is hidden, only the 10 and the
            ' padding count.
            If Me.m_blnZAxis Then

                w2 = _g.MeasureString(m_dblSeriesMaxZ.ToString(Me.m_ZAxisNumericFormat), m_ZAxisValuesFont).Width
                Dim w3 As Single = _g.MeasureString(m_dblSeriesMinZ.ToString(Me.m_ZAxisNumericFormat), m_ZAxisValuesFont).Width
                If w3 > w2 Then w2 = w3

            End If
            w2 += 10 + Me.m_sngZAxisTitlePadding
            'Draw ZaxisTile
            If Me.m_ZAxisTitle <> "" Then

                Dim h As Integer
                h = _g.MeasureString(Me.m_ZAxisTitle, Me.m_ZAxisTitleFont).Height
                ' Docking is used only when drawing; the measuring pass keeps the axis line ends.
                ' Example: min at (0,0), max at (100,0) and the middle value at (50,10) give a
                ' midpoint of (50,0), so both ends shift by (0,10).
                If blnDraw And Me.m_ZAxisLabelsDockToChart Then
                    pt1 = m_GetScreenPositionByZValue(m_dblSeriesMinZ)
                    pt2 = m_GetScreenPositionByZValue(m_dblSeriesMaxZ)
                    Dim pt0 As New PointF((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)
                    Dim pt3 As PointF = m_GetScreenPositionByZValue((m_dblSeriesMinZ + m_dblSeriesMaxZ) / 2)
                    pt1 = New PointF(pt1.X + pt3.X - pt0.X, pt1.Y + pt3.Y - pt0.Y)
                    pt2 = New PointF(pt2.X + pt3.X - pt0.X, pt2.Y + pt3.Y - pt0.Y)

                End If
                Dim dblLongitude As Double
                Dim dblAngle As Double
                dblLongitude = pt2.X - pt1.X
                Dim dy As Double = pt2.Y - pt1.Y
                Dim Distance As Double = Math.Sqrt(dblLongitude * dblLongitude + dy * dy)
                dblAngle = Math.Atan2(dy, dblLongitude)
                Dim incY As Single
                ' And binds tighter than Or, so this reads angle > pi/2 Or (angle < -pi/2 And
                ' angle > -pi), meaning a leftward direction. The text is then turned back half a
                ' turn, anchored at pt2 and offset by -w2 so it stays upright on the same side.
                If (dblAngle > Math.PI / 2) Or (dblAngle < -Math.PI / 2) And (dblAngle > -Math.PI) Then
                    dblAngle -= Math.PI
                    incY = -w2
                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI))

                    _g.TranslateTransform(pt2.X, pt2.Y, MatrixOrder.Append)
                Else
                    incY = w2
                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI))

                    _g.TranslateTransform(pt1.X, pt1.Y, MatrixOrder.Append)
                End If

                SF.Alignment = StringAlignment.Center
                SF.LineAlignment = StringAlignment.Center
                ' The box starts at the anchor, is as long as the axis, is centred both ways and
                ' is offset by w2 across the axis.
                txtRectangle = New RectangleF(0, incY, CSng(Distance), h)
                If blnDraw Then
                    _g.DrawString(Me.m_ZAxisTitle, Me.m_ZAxisTitleFont, New SolidBrush(Me.m_ZAxisColor), txtRectangle, SF)
                Else
                    ' The measuring pass reports both ends raised by the title height plus w2.
                    m_checkBoundaries(pt1.X, pt1.Y - h - w2)
                    m_checkBoundaries(pt2.X, pt2.Y - h - w2)
                End If
                _g.ResetTransform()
            End If

            ' The Z grid is drawn after its title.
            If m_blnZAxis Then Me.m_DrawGridXYZ_ZAxis(blnDraw, r)

            If blnDraw Then
                pt1 = m_transformToXY(r, 0, 0, 0)
                pt2 = m_transformToXY(r, 0, 0, r.Width)
                'draw here
                If m_blnXAxis Then _g.DrawLine(Me.m_GridLineStyle, pt1.X, pt1.Y, pt2.X, pt2.Y)
            End If
            Dim w1 As Single = 0

            ' The X title is only drawn, never measured, so the measuring pass reports no
            ' boundaries for it.
            If blnDraw And Me.m_XAxisTitle <> "" Then
                Dim h As Integer
                h = _g.MeasureString(Me.m_XAxisTitle, Me.m_XAxisTitleFont).Height
                If m_blnXAxis Then
                    w1 = _g.MeasureString(m_dblSeriesMaxX.ToString(Me.m_XAxisNumericFormat), m_XAxisValuesFont).Width
                    Dim w3 As Single = _g.MeasureString(m_dblSeriesMinX.ToString(Me.m_XAxisNumericFormat), m_XAxisValuesFont).Width
                    If w3 > w1 Then w1 = w3
                End If

                ' w1 plays the role of w2 for the X title: the widest X text, when the axis is
                ' shown, plus 10 and m_sngXAxisTitlePadding.
                w1 += 10 + Me.m_sngXAxisTitlePadding

                If Me.m_XAxisLabelsDockToChart Then
                    pt1 = m_GetScreenPositionByXValue(m_dblSeriesMinX)
                    pt2 = m_GetScreenPositionByXValue(m_dblSeriesMaxX)
                    Dim pt0 As New PointF((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)
                    Dim pt3 As PointF = m_GetScreenPositionByXValue((m_dblSeriesMinX + m_dblSeriesMaxX) / 2)
                    pt1 = New PointF(pt1.X + pt3.X - pt0.X, pt1.Y + pt3.Y - pt0.Y)
                    pt2 = New PointF(pt2.X + pt3.X - pt0.X, pt2.Y + pt3.Y - pt0.Y)

                    ' With a reversed X direction the docked ends are swapped so the title
                    ' direction follows the axis as drawn.
                    If Me.XAxisDirection < 0 Then
                        Dim pt4 As PointF = pt1
                        pt1 = pt2
                        pt2 = pt4
                    End If
                End If
                Dim dblLongitude As Double
                Dim dblAngle As Double
                dblLongitude = pt2.X - pt1.X
                Dim dy As Double = pt2.Y - pt1.Y
                Dim Distance As Double = Math.Sqrt(dblLongitude * dblLongitude + dy * dy)
                ' Adding half a turn makes the angle point from pt2 back to pt1. Between a quarter
                ' and three quarters of a turn it is brought back, and the title is anchored at
                ' pt2; otherwise it is anchored at pt1.
                dblAngle = Math.Atan2(dy, dblLongitude) + Math.PI
                If dblAngle > Math.PI / 2 And dblAngle < Math.PI * 3 / 2 Then
                    dblAngle -= Math.PI
                    ' After ResetTransform this offset comes before the appended rotation, so it
                    ' moves the title w1+h off the axis line in text-local terms. The other branch
                    ' moves it w1 the other way.
                    _g.TranslateTransform(0, -w1 - h)

                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI), MatrixOrder.Append)

                    _g.TranslateTransform(pt2.X, pt2.Y, MatrixOrder.Append)

                Else
                    _g.TranslateTransform(0, w1)
                    _g.RotateTransform(CSng(dblAngle * 180 / Math.PI), MatrixOrder.Append)

                    _g.TranslateTransform(pt1.X, pt1.Y, MatrixOrder.Append)

                End If
                SF.Alignment = StringAlignment.Center
                SF.LineAlignment = StringAlignment.Center
                ' The box runs from -Distance to 0 along the rotated baseline, so the centred
                ' title lies over the axis segment that ends at the anchor.
                txtRectangle = New RectangleF(-Distance, 0, Distance, h)
                _g.DrawString(Me.m_XAxisTitle, Me.m_XAxisTitleFont, New SolidBrush(Me.m_XAxisColor), txtRectangle, SF)
                _g.ResetTransform()
            End If

            ' The X grid is drawn last, after the walls and all titles.
            If m_blnXAxis Then Me.m_DrawGridXYZ_XAxis(blnDraw, r)


        End If
    End Sub

End Class

End Namespace
