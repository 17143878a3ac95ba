' Draws the XYZ chart styles of the control. m_RefreshGraphXYZ settles the chart rectangle and
' paints an optional faded background image. It then dispatches on m_lngStyle to a scatter, line,
' mesh or surface drawer and finally renders the value captions collected meanwhile. The scatter,
' line and mesh drawers each run their worker twice, first with drawing off and then on, and each
' pass is bracketed by m_DrawGridXYZ_Start and m_DrawGridXYZ_End. Every point is scaled from the
' series minimum and range into rectangle units and projected by m_transformToXY. Captions go into
' the ValueCaptionRenderer created at the start of the refresh, and helper functions derive the
' surface colors.
Option Explicit On 

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits UserControl
    Implements ICloneable

#Region "private variables"


    ' Variabili aggiunte per implementare i nuovi stili del surface.

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' r is passed ByRef, so with clipping on the caller's rectangle is replaced by the clip
    ''' rectangle. Otherwise m_clipRect is reset to r, so code that later reads m_clipRect or
    ''' m_rectChart sees the whole area.
    ''' </summary>
    Friend Sub m_RefreshGraphXYZ(ByRef r As Rectangle)
        'Define the value caption renderer object and associate it with the graphic
        m_vcc = New ValueCaptionRenderer(_g, False, m_dblShowValuesMin, m_dblShowValuesMax)

        'Define the graphic area in relation to the clipbox properties
        If m_ClipChartArea = True Then
            '[04-04-2005] The next instructions redefine the chart client area considering only the clipped area.
            r = m_clipRect
            m_rectChart = m_clipRect
        Else
            m_rectChart = r
            m_clipRect = r
        End If

        'Draw the grid
        If m_arrSeries IsNot Nothing Then

            ' The background is painted only when series exist and before any series drawing, so
            ' the plot lands on top of it.
            If m_GridBackgroundImage IsNot Nothing Then
                If m_GridBackgroundImageTransparency > 0 Then
                    ' This is an identity color matrix except that alpha is scaled by
                    ' m_GridBackgroundImageTransparency / 100. For example, 40 multiplies every
                    ' pixel's alpha by 0.4, while 0 takes the Else branch and draws the image
                    ' unaltered.
                    Dim colorMatrixElements As Single()() = { _
                                           New Single() {1, 0, 0, 0, 0}, _
                                           New Single() {0, 1, 0, 0, 0}, _
                                           New Single() {0, 0, 1, 0, 0}, _
                                           New Single() {0, 0, 0, CSng(m_GridBackgroundImageTransparency / 100), 0}, _
                                           New Single() {0, 0, 0, 0, 1}}

                    Dim colorMatrix As ColorMatrix = New ColorMatrix(colorMatrixElements)

                    Dim imageAttributes As ImageAttributes = New ImageAttributes()
                    imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

                    ' The full source image, measured in pixels, is stretched into r with the
                    ' alpha-scaling attributes applied.
                    _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, imageAttributes)
                    imageAttributes.Dispose()
                Else
                    _g.g.DrawImage(m_GridBackgroundImage, r)
                End If

            End If

            ' Any style other than these five leaves only the background; no grid pass and no
            ' series are drawn.
            Select Case m_lngStyle
                Case STYLE2D3D.STYLE3D_XYZ_SCATTER
                    m_DrawXYZScatter(r)
                Case STYLE2D3D.STYLE3D_XYZ_LINE
                    m_DrawXYZLines(r)
                Case STYLE2D3D.STYLE3D_XYZ_MESH
                    m_DrawXYZMesh(r)
                Case STYLE2D3D.STYLE3D_XYZ_SURFACE
                    m_DrawXYZSurfaceQuads(r)
                Case STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE
                    m_DrawXYZSurfaceTriangle(r)
            End Select
        End If

        'Render the value captions
        If m_blnShowValues Then
            ' The Select has only Case Else, so every values location style renders the captions
            ' the same way.
            Select Case m_ValuesLocationStyle
                Case Else
                    ' The first argument is True unless the style is one of the listed line,
                    ' point, spline or area styles.
                    m_vcc.Render(Not m_lngStyle = STYLE2D3D.STYLE2D_LINE And Not m_lngStyle = STYLE2D3D.STYLE2D_POINT And Not m_lngStyle = STYLE2D3D.STYLE2D_SPLINE And Not m_lngStyle = STYLE2D3D.STYLE3D_LINE And Not m_lngStyle = STYLE2D3D.STYLE3D_SPLINE And Not m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_AREA And Not m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA, r, m_ItemsSelected, Me)
            End Select
        End If

    End Sub

#Region "XYZ"

    ''' <summary>
    ''' Nothing is drawn when m_lngNumX is 0. The first pass runs with blnDraw False, and only the
    ''' second draws points and adds captions.
    ''' </summary>
    Private Sub m_DrawXYZScatter(ByVal r As Rectangle)
        If Not m_lngNumX = 0 Then
            Me.m_DrawOrNotXYZScatter(r, False)
            Me.m_DrawOrNotXYZScatter(r, True)
        End If
    End Sub
    Private Sub m_DrawOrNotXYZScatter(ByVal r As Rectangle, ByVal blnDraw As Boolean)

        Dim blnLine As Boolean
        Dim dblX As Double
        Dim dblY As Double
        Dim dblZ As Double
        Dim p As PointF

        Me.m_DrawGridXYZ_Start(r, blnLine, blnDraw)
        ' Each item of a series is expected to be an array whose elements 0, 1 and 2 are x, y and
        ' z.
        For lngSeries As Integer = 0 To UBound(Me.m_arrSeries)
            Dim a As IEnumerator = Me.m_arrSeries(lngSeries).GetEnumerator
            Dim j As Integer = 0
            Do While a.MoveNext
                Try
                    ' A non-array item returns from the whole pass at once, so the remaining
                    ' series and the closing m_DrawGridXYZ_End call do not run.
                    If Not IsArray(a.Current) Then Exit Sub
                    ' x is scaled by width: with min 0, range 10 and width 200, x = 5 gives 100
                    ' units, multiplied by the axis direction and offset by the axis start. z
                    ' below is also scaled by r.Width, while y uses r.Height.
                    dblX = CDbl(Me.m_XAxisStart + Me.m_XAxisDirection * (a.Current(0) - Me.m_dblSeriesMinX) / Me.m_dblSeriesRangeX * r.Width)

                    dblY = CDbl(Me.m_YAxisStart + (Me.m_YAxisDirection * ((a.Current(1) - Me.m_dblSeriesMinY) / Me.m_dblSeriesRangeY * r.Height)))

                    dblZ = CDbl(Me.m_ZAxisStart + (Me.m_ZAxisDirection * ((a.Current(2) - Me.m_dblSeriesMinZ) / Me.m_dblSeriesRangeZ * r.Width)))

                    ' The projection receives the coordinates in the order z, y, x.
                    p = Me.m_transformToXY(r, dblZ, dblY, dblX)

                    If blnDraw Then
                        Me.DrawPoint(p, lngSeries)
                        ' The caption sits 15 px above the point and reads x:y:z, each value
                        ' formatted with m_strValuesFormat.
                        If Me.m_blnShowValues Or Me.m_blnHotSpots Then Me.m_vcc.AddCaption(New ValueCaption(lngSeries, j, p.X, p.Y - 15, CDbl(a.Current(0)).ToString(Me.m_strValuesFormat) & ":" & CDbl(a.Current(1)).ToString(Me.m_strValuesFormat) & ":" & CDbl(a.Current(2)).ToString(Me.m_strValuesFormat), 0, p.X, p.Y, 0, 0))

                    End If

                    ' j advances only after a point succeeds. Any exception is swallowed, so a bad
                    ' point is skipped without shifting j for it.
                    j = j + 1
                Catch ex As Exception
                End Try
            Loop
        Next
        Me.m_DrawGridXYZ_End(r, blnDraw, False)
    End Sub

    ''' <summary>
    ''' Nothing is drawn when m_lngNumX is 0; the first pass draws nothing and the second draws the
    ''' mesh.
    ''' </summary>
    Private Sub m_DrawXYZMesh(ByVal r As Rectangle)
        If Not m_lngNumX = 0 Then
            Me.m_DrawOrNotXYZMesh(r, False)
            Me.m_DrawOrNotXYZMesh(r, True)
        End If
    End Sub
    ''' <summary>
    ''' Reads the jagged m_arrDblSeries and pairs each row with the next row at the same index j.
    ''' Each cell is formed from points j-1 and j of both rows, so a following row must have at
    ''' least as many points as the current one, or the exception skips that point.
    ''' </summary>
    Private Sub m_DrawOrNotXYZMesh(ByVal r As Rectangle, ByVal blnDraw As Boolean)

        Dim i As Integer
        Dim t As Integer

        Dim blnLine As Boolean
        Dim dblX As Double
        Dim dblY As Double
        Dim dblZ As Double

        Dim dblX_next As Double
        Dim dblY_next As Double
        Dim dblZ_next As Double

        Dim p As PointF
        Dim p0 As PointF
        Dim p_next As PointF
        Dim p0_next As PointF

        ' The loop stops one row early because row lngSeries + 1 is read; with a single row, i =
        ' 0, the loop runs zero times and no lines are drawn.
        i = UBound(Me.m_arrDblSeries)
        t = -1

        Me.m_DrawGridXYZ_Start(r, blnLine, blnDraw)
        For lngSeries As Integer = 0 To i - 1
            For j As Integer = 0 To UBound(Me.m_arrDblSeries(lngSeries))
                Try

                    ' t is a running caption index over all points and is bumped before any work,
                    ' so a point that throws still consumes an index.
                    t = t + 1

                    Dim x As Double = Me.m_arrDblSeries(lngSeries)(j)(0)
                    Dim y As Double = Me.m_arrDblSeries(lngSeries)(j)(1)
                    Dim z As Double = Me.m_arrDblSeries(lngSeries)(j)(2)
                    Dim x_next As Double = Me.m_arrDblSeries(lngSeries + 1)(j)(0)
                    Dim y_next As Double = Me.m_arrDblSeries(lngSeries + 1)(j)(1)
                    Dim z_next As Double = Me.m_arrDblSeries(lngSeries + 1)(j)(2)

                    dblX = Me.m_XAxisStart + Me.m_XAxisDirection * (x - Me.m_dblSeriesMinX) / Me.m_dblSeriesRangeX * r.Width
                    dblY = Me.m_YAxisStart + (Me.m_YAxisDirection * ((((y - Me.m_dblSeriesMinY) / Me.m_dblSeriesRangeY) * r.Height)))
                    dblZ = Me.m_ZAxisStart + (Me.m_ZAxisDirection * ((((z - Me.m_dblSeriesMinZ) / Me.m_dblSeriesRangeZ) * r.Width)))

                    p = Me.m_transformToXY(r, dblZ, dblY, dblX)

                    dblX_next = Me.m_XAxisStart + Me.m_XAxisDirection * (x_next - Me.m_dblSeriesMinX) / Me.m_dblSeriesRangeX * r.Width
                    dblY_next = Me.m_YAxisStart + (Me.m_YAxisDirection * ((((y_next - Me.m_dblSeriesMinY) / Me.m_dblSeriesRangeY) * r.Height)))
                    dblZ_next = Me.m_ZAxisStart + (Me.m_ZAxisDirection * ((((z_next - Me.m_dblSeriesMinZ) / Me.m_dblSeriesRangeZ) * r.Width)))

                    p_next = Me.m_transformToXY(r, dblZ_next, dblY_next, dblX_next)

                    If blnDraw Then
                        'Draw the series symbols
                        If Not j = 0 Then
                            ' The rung between the two rows at index 0 is drawn once, at j = 1,
                            ' from the stored p0 and p0_next.
                            If j = 1 Then
                                Me._g.DrawLine(SeriesLineStyle(lngSeries), p0.X, p0.Y, p0_next.X, p0_next.Y)
                            End If
                            ' These lines draw the next row's segment from j-1 to j and the rung
                            ' from the next row back to this row at j.
                            Me._g.DrawLine(SeriesLineStyle(lngSeries), p0_next.X, p0_next.Y, p_next.X, p_next.Y)
                            Me._g.DrawLine(SeriesLineStyle(lngSeries), p_next.X, p_next.Y, p.X, p.Y)
                            ' Only the first row needs its own along-row segment, because every
                            ' later row is drawn as the "next" row of the previous pair.
                            If lngSeries = 0 Then
                                Me._g.DrawLine(SeriesLineStyle(lngSeries), p.X, p.Y, p0.X, p0.Y)
                            End If
                        End If

                        'Draw the series labels
                        If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                            Me.m_vcc.AddCaption(New ValueCaption(lngSeries, j, p.X, p.Y - 15, Me.GetXYZFormattedValueCaption(t, x, y, z), 0, p.X, p.Y, 0, 0))
                            ' The last row is never the current row, so its captions are added
                            ' here and t is bumped again. With three rows, the second pair
                            ' therefore numbers its captions alternately from row 1 and row 2.
                            If lngSeries = i - 1 Then
                                t = t + 1
                                Me.m_vcc.AddCaption(New ValueCaption(lngSeries + 1, j, p_next.X, p_next.Y - 15, Me.GetXYZFormattedValueCaption(t, x_next, y_next, z_next), 0, p_next.X, p_next.Y, 0, 0))
                            End If
                        End If

                        ' The previous points are stored only in the drawing pass, which is the
                        ' only pass that reads them.
                        p0 = p
                        p0_next = p_next
                    End If
                Catch ex As Exception

                End Try

            Next j
        Next lngSeries

        Me.m_DrawGridXYZ_End(r, blnDraw, False)
    End Sub

    ''' <summary>
    ''' Nothing is drawn when m_lngNumX is 0; the first pass draws nothing and the second draws the
    ''' lines.
    ''' </summary>
    Private Sub m_DrawXYZLines(ByVal r As Rectangle)
        If Not m_lngNumX = 0 Then
            Me.m_DrawOrNotXYZLines(r, False)
            Me.m_DrawOrNotXYZLines(r, True)
        End If
    End Sub
    Private Sub m_DrawOrNotXYZLines(ByVal r As Rectangle, ByVal blnDraw As Boolean)

        Dim blnLine As Boolean
        Dim dblX As Double
        Dim dblY As Double
        Dim dblZ As Double
        Dim p As PointF
        Dim P0 As PointF

        Me.m_DrawGridXYZ_Start(r, blnLine, blnDraw)
        For lngSeries As Integer = 0 To UBound(Me.m_arrSeries)
            Dim a As IEnumerator = Me.m_arrSeries(lngSeries).GetEnumerator
            Dim j As Integer = 0
            Do While a.MoveNext
                Try
                    ' A non-array item ends the whole pass here, skipping the closing
                    ' m_DrawGridXYZ_End call.
                    If Not IsArray(a.Current) Then Exit Sub
                    dblX = Me.m_XAxisStart + Me.m_XAxisDirection * (CDbl(a.Current(0)) - Me.m_dblSeriesMinX) / Me.m_dblSeriesRangeX * r.Width

                    dblY = Me.m_YAxisStart + (Me.m_YAxisDirection * ((((CDbl(a.Current(1)) - Me.m_dblSeriesMinY) / Me.m_dblSeriesRangeY) * r.Height)))

                    dblZ = Me.m_ZAxisStart + (Me.m_ZAxisDirection * ((((CDbl(a.Current(2)) - Me.m_dblSeriesMinZ) / Me.m_dblSeriesRangeZ) * r.Width)))

                    p = Me.m_transformToXY(r, dblZ, dblY, dblX)

                    If blnDraw Then
                        'Draw the series symbols
                        If Not j = 0 Then
                            ' Consecutive points of one series are joined; the j = 0 test keeps
                            ' the first point of a series from joining the last point of the
                            ' previous one, since P0 is not reset between series.
                            Me._g.DrawLine(SeriesLineStyle(lngSeries), P0.X, P0.Y, p.X, p.Y)
                        End If

                        'Draw the series labels
                        If Me.m_blnShowValues Or Me.m_blnHotSpots Then Me.m_vcc.AddCaption(New ValueCaption(lngSeries, j, p.X, p.Y - 15, CDbl(a.Current(0)).ToString(Me.m_strValuesFormat) & ":" & CDbl(a.Current(1)).ToString(Me.m_strValuesFormat) & ":" & CDbl(a.Current(2)).ToString(Me.m_strValuesFormat), 0, p.X, p.Y, 0, 0))

                        P0 = p
                    End If

                    ' j counts only points that passed without an exception, which keeps the
                    ' caption indices and the line joins consecutive.
                    j = j + 1
                Catch ex As Exception
                End Try
            Loop
        Next
        Me.m_DrawGridXYZ_End(r, blnDraw, False)
    End Sub


#End Region


    ''' <summary>
    ''' Both bounds are inclusive; a value equal to min or max is returned unchanged.
    ''' </summary>
    Private Function Clamp(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        If value < min Then
            Return min
        ElseIf value > max Then
            Return max
        Else
            Return value
        End If
    End Function

    Private Function Clamp(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
        If value < min Then
            Return min
        ElseIf value > max Then
            Return max
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Used to keep computed ARGB channels within the 0 to 255 range that Color.FromArgb accepts.
    ''' </summary>
    Private Function Clamp255(ByVal value As Integer) As Integer
        Return Clamp(value, 0, 255)
    End Function

    ''' <summary>
    ''' Honors a non-zero lower bound. Nothing or an empty array yields Double.MinValue, the
    ''' opposite extreme from what MaxArray returns.
    ''' </summary>
    Private Function MinArray(ByVal values() As Double) As Double

        If values Is Nothing OrElse values.Length = 0 Then
            Return Double.MinValue
        End If

        Dim lower As Integer = values.GetLowerBound(0)
        Dim upper As Integer = values.GetUpperBound(0)

        Dim min As Double = values(lower)
        For t As Integer = lower To upper
            If (values(t) < min) Then
                min = values(t)
            End If
        Next

        Return min

    End Function
    Private Function MaxArray(ByVal values() As Double) As Double

        ' Nothing or an empty array yields Double.MaxValue.
        If values Is Nothing OrElse values.Length = 0 Then
            Return Double.MaxValue
        End If

        Dim lower As Integer = values.GetLowerBound(0)
        Dim upper As Integer = values.GetUpperBound(0)

        Dim max As Double = values(lower)
        For t As Integer = lower To upper
            If (values(t) > max) Then
                max = values(t)
            End If
        Next
        Return max
    End Function

    ''' <summary>
    ''' Maps value, expected in 0 to 1, to a color. In the list branch bc and tc are overwritten
    ''' through ByRef, so the caller's bound colors change.
    ''' </summary>
    Private Function GetColorForSurfaceValue01(ByVal value As Double, ByRef bc As Color, ByRef tc As Color, ByRef hsb_tc As HsbColorUtil, ByRef hsb_bc As HsbColorUtil) As Color

        Select Case m_SurfaceGradientType
            Case SURFACE_GRADIENT_TYPE.LIST_OF_COLORS_LINEAR_GRADIENT
                Dim numColors As Integer = m_arrSurfaceGradientColors.Count
                ' With an empty color list the function exits and returns the default Color value.
                If numColors <= 0 Then
                    Exit Function
                End If

                ' With 4 colors and value 0.6: t = Floor(2.4) = 2, tn = 3, x = 0.25 and i = (0.6 -
                ' 0.5) / 0.25 = 0.4. The result is 60% of color 2 blended with 40% of color 3.
                Dim t As Integer = CInt(Math.Floor(value * numColors))

                ' value 1.0 gives t = 4, which is clamped to 3, so tn = 3 and i = 1, returning the
                ' last color.
                If t > (numColors - 1) Then t = numColors - 1
                If t < 0 Then t = 0

                Dim tn As Integer = t + 1 ' Next color index to calculate gradient
                If tn > (numColors - 1) Then tn = numColors - 1


                ' Now interpolate intensity and color of current bar.
                bc = m_arrSurfaceGradientColors(t)
                tc = m_arrSurfaceGradientColors(tn)
                ' "i" goes from 0.0 to 1.0 in interval [t/colorsCount, (t+1)/colorsCount]
                Dim x As Double = 1.0F / numColors
                Dim i As Double = (value - t * x) / x

                If (i < 0.0) Then
                    i = 0.0
                ElseIf (i > 1.0) Then
                    i = 1.0
                End If

                Dim r As Integer = CInt(Math.Round(bc.R * (1.0 - i) + tc.R * (i)))
                Dim g As Integer = CInt(Math.Round(bc.G * (1.0 - i) + tc.G * (i)))
                Dim b As Integer = CInt(Math.Round(bc.B * (1.0 - i) + tc.B * (i)))
                Dim a As Integer = CInt(Math.Round(bc.A * (1.0 - i) + tc.A * (i)))

                Return Color.FromArgb(a, r, g, b)

            Case SURFACE_GRADIENT_TYPE.TWO_COLORS_HUE_GRADIENT

                ' Hue, luminance and saturation are interpolated separately; for example, value
                ' 0.5 between hues 0 and 240 gives hue 120.
                Dim h As Double = value * (hsb_tc.Hue - hsb_bc.Hue) + hsb_bc.Hue
                Dim l As Double = value * (hsb_tc.Luminance - hsb_bc.Luminance) + hsb_bc.Luminance
                Dim s As Double = value * (hsb_tc.Saturation - hsb_bc.Saturation) + hsb_bc.Saturation

                h = Clamp(h, 0, 360.0)
                l = Clamp(l, 0.0, 1.0)
                s = Clamp(s, 0.0, 1.0)
                Dim hsb As New HsbColorUtil(h, l, s)
                Return hsb.Color

            Case Else
                ' Not SURFACE_GRADIENT_TYPE.LIST_OF_COLORS_LINEAR_GRADIENT
                ' value overflows
                If value < m_SurfaceBrushMinBrightness Then
                    value = m_SurfaceBrushMinBrightness
                End If

                If value > m_SurfaceBrushMaxBrightness Then
                    value = m_SurfaceBrushMaxBrightness
                End If

                ' value 0.25 with bc.R = 0 and tc.R = 200 gives 50.
                Dim r As Integer = CInt(Math.Round(value * tc.R - value * bc.R + bc.R))
                Dim g As Integer = CInt(Math.Round(value * tc.G - value * bc.G + bc.G))
                Dim b As Integer = CInt(Math.Round(value * tc.B - value * bc.B + bc.B))
                ' Alpha is widened with CInt because subtracting two Byte values would overflow
                ' when tc.A is smaller than bc.A.
                Dim a As Integer = CInt(Math.Round(value * (CInt(tc.A) - CInt(bc.A)) + bc.A))

                Return Color.FromArgb(Clamp255(a), Clamp255(r), Clamp255(g), Clamp255(b))

        End Select

        Return Color.Empty

    End Function
    ''' <summary>
    ''' Fills the gradient bounds for the current type. If the brush is not of the expected kind, or
    ''' for any other gradient type, the ByRef arguments are left as they came in.
    ''' </summary>
    Private Sub GetBoundColorsForSurface(ByRef bc As Color, ByRef tc As Color, ByRef hsb_bc As HsbColorUtil, ByRef hsb_tc As HsbColorUtil, ByRef trans As Integer)

        Select Case m_SurfaceGradientType
            Case SURFACE_GRADIENT_TYPE.ONE_COLOR
                If TypeOf m_SurfaceBrushStyle Is SolidBrush Then
                    Dim sb As SolidBrush = CType(m_SurfaceBrushStyle, SolidBrush)
                    ' The single solid color is spread into a lighter top and a darker bottom, and
                    ' its alpha becomes the transparency.
                    tc = ControlPaint.Light(sb.Color)
                    bc = ControlPaint.Dark(sb.Color)
                    trans = CInt(sb.Color.A)
                End If
            Case SURFACE_GRADIENT_TYPE.TWO_COLORS_LINEAR_GRADIENT
                If TypeOf m_SurfaceBrushStyle Is LinearGradientBrush Then
                    Dim lgb As LinearGradientBrush = CType(m_SurfaceBrushStyle, LinearGradientBrush)
                    ' The brush's two gradient colors become the bounds, and the transparency
                    ' comes from the first one.
                    bc = lgb.LinearColors(0)
                    tc = lgb.LinearColors(1)
                    trans = bc.A
                End If
            Case SURFACE_GRADIENT_TYPE.TWO_COLORS_HUE_GRADIENT
                hsb_bc = m_SurfaceGradientHueStart
                hsb_tc = m_SurfaceGradientHueEnd
        End Select


    End Sub

#End Region

End Class

End Namespace
