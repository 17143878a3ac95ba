' Draws 3D surface charts and manages which chart items are selected or locked. The quad renderer
' pairs each series row with the next one to build four-cornered cells, sorts them with a comparer
' and paints them as wireframe, smooth gradient or flat fill. The triangle renderer takes
' consecutive point triples from the first series and hides triangles that face away. Both scale
' values by axis start, direction and range, project them with m_transformToXY and
' m_transformVector, and register ValueCaption entries in m_vcc. The selection code keeps
' m_ItemsSelected, m_DictSelectedItems and a series/item bounding box in step, and calls
' SelectionRefresh when auto refresh is on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Collections.Generic
Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable


#Region "DataGrid"

    ''' <summary>
    ''' Each cell joins point (i,j) with (i+1,j) and with the previous column's points (i,j-1) and
    ''' (i+1,j-1). Row i+1 is projected once and stored in ptf/vrs, so on the next row it is reused
    ''' as p0 instead of being projected again.
    ''' </summary>
    Private Sub m_DrawXYZSurfaceQuads(ByVal r As Rectangle)
        'Drawing-optimized version
        If m_lngNumX = 0 Then Return
        Dim a As Double ' x value
        Dim b As Double ' y value
        Dim c As Double ' z value
        Dim p0 As PointF
        Dim p1 As PointF
        Dim p2 As PointF
        Dim p3 As PointF
        Dim v0, v1, v2, v3 As Vector
        Dim nextY As Double
        Dim nextX As Double
        Dim nextZ As Double
        Dim count As Integer
        Dim quadColor, borderColor As Color
        Dim valueColor2, valueColor0 As Color
        Dim avgValue As Double
        ' The grid is started twice, the second time with its last flag set (marked as knots), and
        ' m_DrawGridXYZ_End closes it after the quads and captions are done.
        m_DrawGridXYZ_Start(r, False, False)
        m_DrawGridXYZ_Start(r, False, True) 'knots
        Dim upper As Integer = UBound(m_arrDblSeries)
        p0 = New PointF
        p1 = New PointF
        p2 = New PointF
        p3 = New PointF
        v0 = Nothing
        v1 = Nothing
        v2 = Nothing
        v3 = Nothing

        Dim color0 As Color 'slate color
        Dim alphaColor As Color
        Dim gradient0 As HsbColorUtil = Nothing
        Dim gradientAlpha0 As HsbColorUtil = Nothing
        ' Fills the base color, alpha color and the two HsbColorUtil gradients by reference; these
        ' four are then passed to every GetColorForSurfaceValue01 call below.
        GetBoundColorsForSurface(color0, alphaColor, gradient0, gradientAlpha0, count)
        Dim vx As Double, vy As Double, vz As Double
        Dim valueY0 As Double
        Dim valueY2 As Double
        Dim yvr As Double
        Dim yvl As Double
        Dim yPrev As Double
        Dim vyPrev As Double
        ' The cache is kept between draws and cleared rather than reallocated.
        If quadCache Is Nothing Then
            quadCache = New List(Of Quad)
        Else
            quadCache.Clear()
        End If
        Dim quadIndex As Integer = -1
        Dim ups As Integer = UBound(m_arrDblSeries(0))
        ' Sized from series 0, so every series is expected to have as many items as the first one;
        ' a longer series raises an exception, and the empty Catch below swallows it.
        Dim ptf(ups) As PointF
        Dim vrs(ups) As Vector

        ' vcs stamps each (series, item) cell with the draw pass number, so the array is only
        ' reallocated when the data shape changes. Incrementing vcsIteration invalidates every old
        ' stamp without clearing the array. A vertex shared by up to four quads therefore gets
        ' exactly one caption per pass.
        If vcs Is Nothing OrElse vcs.GetUpperBound(0) <> upper OrElse vcs.GetUpperBound(1) <> ups Then
            ReDim vcs(upper, ups)
        End If
        vcsIteration += 1
        Try
            ' Stops one row early because every row is paired with row i+1.
            For i As Integer = 0 To upper - 1
                'NOTE: x,y coordinates are swapped as when m_blnXYswap is False in m_DrawXYData !!!!
                valueY2 = Double.MinValue
                ' The MinValue sentinel marks that no previous column exists yet in this row, so
                ' the first flat color averages two values instead of four.
                valueY0 = Double.MinValue
                For j As Integer = 0 To UBound(m_arrDblSeries(i))
                    quadIndex += 1
                    a = m_arrDblSeries(i)(j)(0)
                    b = m_arrDblSeries(i)(j)(1)
                    c = m_arrDblSeries(i)(j)(2)
                    If i > 0 Then
                        ' Row i was projected on the previous pass as that pass's p1 and saved in
                        ' ptf/vrs.
                        p0 = ptf(j)
                        v0 = vrs(j)
                    Else
                        ' Linear scaling into the plot area, for example min 0, range 10, a = 5,
                        ' width 200, start 20, direction 1 gives 20 + 100 = 120. Z is scaled by
                        ' the width too. The values are then passed in (z, y, x) order, which is
                        ' the swap the note describes.
                        nextX = m_XAxisStart + m_XAxisDirection * (a - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width
                        nextY = m_YAxisStart + m_YAxisDirection * (b - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height
                        nextZ = m_ZAxisStart + m_ZAxisDirection * (c - m_dblSeriesMinZ) / m_dblSeriesRangeZ * r.Width
                        p0 = m_transformToXY(r, nextZ, nextY, nextX)
                        v0 = m_transformVector(nextZ, nextY, nextX)
                    End If
                    vx = m_arrDblSeries(i + 1)(j)(0)
                    vy = m_arrDblSeries(i + 1)(j)(1)
                    vz = m_arrDblSeries(i + 1)(j)(2)
                    nextX = m_XAxisStart + m_XAxisDirection * (vx - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width
                    nextY = m_YAxisStart + m_YAxisDirection * (vy - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height
                    nextZ = m_ZAxisStart + m_ZAxisDirection * (vz - m_dblSeriesMinZ) / m_dblSeriesRangeZ * r.Width

                    p1 = m_transformToXY(r, nextZ, nextY, nextX)

                    v1 = m_transformVector(nextZ, nextY, nextX)
                    ' Saves this projection for the next row, where row i+1 becomes row i.
                    ptf(j) = p1
                    vrs(j) = v1

                    ' yvl and yvr are the normalized heights of (i,j) and (i+1,j). They are 0 at
                    ' the series minimum and 1 at min plus range, and they select the colors.
                    yvl = (b - m_dblSeriesMinY) / m_dblSeriesRangeY
                    yvr = (vy - m_dblSeriesMinY) / m_dblSeriesRangeY

                    If m_SurfaceGradientSmooth AndAlso Not m_SurfaceWireOnly Then
                        ' In smooth mode each corner keeps its own color. quadColor belongs to row
                        ' i and borderColor to row i+1, and the previous column's pair is carried
                        ' forward in valueColor2/valueColor0.
                        quadColor = GetColorForSurfaceValue01(yvl, color0, alphaColor, gradientAlpha0, gradient0) 'computing gradient color for iteration
                        borderColor = GetColorForSurfaceValue01(yvr, color0, alphaColor, gradientAlpha0, gradient0)
                    Else
                        If valueY2 <> Double.MinValue Then
                            ' Flat mode averages the four corner heights once a previous column
                            ' exists, for example 0.2, 0.4, 0.6 and 0.8 give 0.5.
                            avgValue = (yvl + yvr + valueY2 + valueY0) / 4
                        Else
                            avgValue = (yvl + yvr) / 2.0 'valueY2 = double.MinValue still 
                        End If
                    End If

                    ' Column 0 has no left neighbour, so it only feeds the carried-forward values
                    ' at the bottom of the loop.
                    If j > 0 Then '2nd and next columns
                        If ((Not m_SurfaceGradientSmooth)) Then
                            quadColor = GetColorForSurfaceValue01(avgValue, color0, alphaColor, gradientAlpha0, gradient0) 'computing flat color for iteration
                        End If
                        'Stepping in m_arrDblSeries gives problems for hide empty (null values)
                        If ((b <> NULL_VALUE) And (vy <> NULL_VALUE) And (yPrev <> NULL_VALUE) And (vyPrev <> NULL_VALUE)) Then
                            Dim q As New Quad
                            ' The corners run (i+1,j-1), (i+1,j), (i,j), (i,j-1), so the four
                            ' points form a closed loop around the cell rather than a crossed
                            ' shape.
                            q.p0 = p2
                            q.p1 = p1
                            q.p2 = p0
                            q.p3 = p3
                            ' The average of the four transformed depths is the key that
                            ' quadCache.Sort uses.
                            q.z = (v2.z + v0.z + v3.z + v1.z) / 4.0
                            q.color0 = quadColor

                            If m_SurfaceGradientSmooth Then
                                ' color1 sits at (i+1,j), color2 at (i,j-1) and color3 at
                                ' (i+1,j-1); the gradient fill below maps them back to the
                                ' corners.
                                q.color1 = borderColor
                                q.color2 = valueColor2
                                q.color3 = valueColor0
                            End If
                            quadCache.Add(q)
                            ' Each of the four corners gets a caption the first time it is seen in
                            ' this pass, positioned 15 pixels above its point and carrying the
                            ' depth used by SortByZ.
                            If m_blnShowValues Or m_blnHotSpots Then

                                If (vcs(i, j) <> vcsIteration) Then
                                    vcs(i, j) = vcsIteration
                                    ' Declared As Object, so the later z assignment is late-bound,
                                    ' which Option Strict Off permits.
                                    Dim yz As Object = New ValueCaption(i, j, p0.X, p0.Y - 15, m_arrStrValueCaptions(i)(j), b, p0.X, p0.Y)
                                    yz.z = v0.z
                                    m_vcc.AddCaption(yz)
                                End If
                                If vcs(i + 1, j) <> vcsIteration Then
                                    vcs(i + 1, j) = vcsIteration
                                    Dim yz2 As Object = New ValueCaption(i + 1, j, p1.X, p1.Y - 15, m_arrStrValueCaptions(i + 1)(j), vy, p1.X, p1.Y)
                                    yz2.z = v1.z
                                    m_vcc.AddCaption(yz2)
                                End If
                                If (vcs(i, j - 1) <> vcsIteration) Then
                                    vcs(i, j - 1) = vcsIteration
                                    ' v2 and yPrev hold the (i,j-1) values carried from the
                                    ' previous column.
                                    Dim xz As Object = New ValueCaption(i, j - 1, p3.X, p3.Y - 15, m_arrStrValueCaptions(i)(j - 1), yPrev, p3.X, p3.Y)
                                    xz.z = v2.z
                                    m_vcc.AddCaption(xz)
                                End If

                                If (vcs(i + 1, j - 1) <> vcsIteration) Then
                                    vcs(i + 1, j - 1) = vcsIteration
                                    ' p2, v3 and vyPrev hold the (i+1,j-1) values carried from the
                                    ' previous column.
                                    Dim xz2 As Object = New ValueCaption(i + 1, j - 1, p2.X, p2.Y - 15, m_arrStrValueCaptions(i + 1)(j - 1), vyPrev, p2.X, p2.Y)
                                    xz2.z = v3.z
                                    m_vcc.AddCaption(xz2)
                                End If
                            End If
                        End If
                    End If 'j>0
                    ' Shifts the current column into the "previous" slots: p3, v2 and yPrev for
                    ' row i, and p2, v3 and vyPrev for row i+1.
                    valueY2 = yvl
                    valueY0 = yvr 'ouch - need this for m_SurfaceGradientSmooth=False
                    valueColor2 = quadColor
                    valueColor0 = borderColor
                    p3 = p0
                    v2 = v0
                    yPrev = b
                    p2 = p1
                    v3 = v1
                    vyPrev = vy
                Next
            Next
        Catch ex As Exception


        End Try
        Dim qc As New SurfaceQuadComparerClass
        ' Quads are painted in sorted order, so each later quad covers the earlier ones where they
        ' overlap.
        quadCache.Sort(qc)
        Dim pn As Pen = SeriesLineStyle(0)
        ' Outlines are drawn only when the series 0 pen is not transparent.
        Dim wireOn As Boolean = pn.Color <> Color.Transparent
        Dim quadCnt As Integer = quadCache.Count - 1
        ' In wire-only mode every outline goes into one path, each as its own figure so they don't
        ' join, and the whole path is stroked in a single DrawPath call.
        If m_SurfaceWireOnly Then
            Dim tbrush As New SolidBrush(Color.Black)
            Dim gp As New GraphicsPath()
            For m As Integer = 0 To quadCnt
                Dim q As Quad = quadCache(m)
                Dim pts() As PointF = New PointF() {q.p0, q.p1, q.p2, q.p3}
                If wireOn Then
                    gp.StartFigure()
                    gp.AddPolygon(pts)
                End If
            Next
            If gp.PointCount > 0 Then _g.DrawPath(pn, gp)
            gp.Dispose()
            tbrush.Dispose()
        ElseIf m_SurfaceGradientSmooth Then
            Dim pts(3) As PointF
            Dim cls(3) As Color
            For m As Integer = 0 To quadCnt
                ' An exception while building or filling one quad's brush skips that quad only.
                Try
                    Dim q As Quad = quadCache(m)
                    pts(0) = q.p0
                    pts(1) = q.p1
                    pts(2) = q.p2
                    pts(3) = q.p3
                    Dim pgb As New PathGradientBrush(pts)
                    ' The center point is the average of the corners. The center color is the
                    ' per-channel average of the four corner colors, for example alphas 255, 255,
                    ' 255 and 127 give 892/4 = 223.
                    pgb.CenterPoint = New PointF((q.p0.X + q.p1.X + q.p2.X + q.p3.X) * 0.25!, (q.p0.Y + q.p1.Y + q.p2.Y + q.p3.Y) * 0.25!)
                    Dim c0 As Integer = q.color0.A, c1 As Integer = q.color0.R, c2 As Integer = q.color0.G, c3 As Integer = q.color0.B
                    pgb.CenterColor = Color.FromArgb(CInt((c0 + q.color1.A + q.color2.A + q.color3.A) / 4),
                                                     CInt((c1 + q.color1.R + q.color2.R + q.color3.R) / 4),
                                                     CInt((c2 + q.color1.G + q.color2.G + q.color3.G) / 4),
                                                     CInt((c3 + q.color1.B + q.color2.B + q.color3.B) / 4))
                    ' SurroundColors must follow pts order: pts(0) = (i+1,j-1) gets color3, pts(1)
                    ' = (i+1,j) gets color1, pts(2) = (i,j) gets color0 and pts(3) = (i,j-1) gets
                    ' color2.
                    cls(0) = q.color3
                    cls(1) = q.color1
                    cls(2) = q.color0
                    cls(3) = q.color2
                    pgb.SurroundColors = cls
                    ' SourceCopy makes a translucent gradient replace the pixels underneath
                    ' instead of blending with quads behind it. The mode is set back to SourceOver
                    ' before the outline and later drawing.
                    _g.g.CompositingMode = CompositingMode.SourceCopy
                    _g.FillPolygon(pgb, pts)
                    _g.g.CompositingMode = CompositingMode.SourceOver
                    If wireOn Then
                        _g.DrawPolygon(pn, pts)
                    End If
                    pgb.Dispose()
                Catch ex As Exception
                End Try
            Next
        Else
            ' One brush is reused for every quad, and only its color changes.
            Dim tbrush As New SolidBrush(Color.Black)
            For m As Integer = 0 To quadCnt
                Dim q As Quad = quadCache(m)
                Dim pts() As PointF = New PointF() {q.p0, q.p1, q.p2, q.p3}
                tbrush.Color = q.color0
                _g.FillPolygon(tbrush, pts)
                If wireOn Then
                    _g.DrawPolygon(pn, pts)
                End If
            Next
        End If
        ' Captions are depth-sorted only once every quad has added its corners.
        m_vcc.SortByZ()
        m_DrawGridXYZ_End(r, True, False)
    End Sub
    ''' <summary>
    ''' The first call for a vcIndex formats "x:y:z" and stores it. Later calls return the stored
    ''' string even if other values are passed, until m_valuesFormattedDict is cleared.
    ''' </summary>
    Private Function GetXYZFormattedValueCaption(vcIndex As Integer, x As Double, y As Double, z As Double) As String
        Dim res As String = ""
        If Not m_valuesFormattedDict.TryGetValue(vcIndex, res) Then
            res = x.ToString(m_strValuesFormat) & ":" & y.ToString(m_strValuesFormat) & ":" & z.ToString(m_strValuesFormat)
            m_valuesFormattedDict(vcIndex) = res
        End If
        Return res
    End Function
    ''' <summary>
    ''' Uncached form of the same "x:y:z" format.
    ''' </summary>
    Private Function GetXYZFormattedValueCaption(x As Double, y As Double, z As Double) As String
        Return x.ToString(m_strValuesFormat) & ":" & y.ToString(m_strValuesFormat) & ":" & z.ToString(m_strValuesFormat)
    End Function
    ''' <summary>
    ''' Every three consecutive points of series 0 form one triangle. If the point count is not a
    ''' multiple of three, reading i+1 or i+2 throws, and the Catch shows the exception in a message
    ''' box and keeps the triangles built so far.
    ''' </summary>
    Private Sub m_DrawXYZSurfaceTriangle(ByVal r As Rectangle)
        If m_lngNumX = 0 Then Return
        Dim p0 As PointF
        Dim p1 As PointF
        Dim p2 As PointF
        Dim v0, v1, v2 As Vector
        Dim nextY As Double
        Dim nextX As Double
        Dim nextZ As Double
        Dim count As Integer
        Dim quadColor As Color
        m_DrawGridXYZ_Start(r, False, False)
        m_DrawGridXYZ_Start(r, False, True)
        p0 = New PointF
        p1 = New PointF
        p2 = New PointF
        v0 = Nothing
        v1 = Nothing
        v2 = Nothing

        Dim color0 As Color 'slate color
        Dim alphaColor As Color
        Dim gradient0 As HsbColorUtil = Nothing
        Dim gradientAlpha0 As HsbColorUtil = Nothing
        GetBoundColorsForSurface(color0, alphaColor, gradient0, gradientAlpha0, count)
        Dim triCount As Integer = 0
        Dim pointCount As Integer = m_arrSeries(0).Count
        ' Filled from index 1 because triCount is incremented before each store. pointCount + 1
        ' slots is far more than the at most pointCount/3 triangles.
        Dim triList(pointCount) As Tri
        Dim count3 As Integer = pointCount - 1
        Try
            For i As Integer = 0 To count3 Step 3
                'NOTE: x,y coordinates are swapped as when m_blnXYswap is False in m_DrawXYData !!!!
                Dim i0 As Double = m_arrDblSeries(0)(i)(0)
                Dim valueVz As Double = m_arrDblSeries(0)(i)(1)
                Dim valueVx As Double = m_arrDblSeries(0)(i)(2)
                nextX = m_XAxisStart + m_XAxisDirection * (i0 - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width
                ' Column 1 scales onto the Y axis and column 2 onto the Z axis, whatever the local
                ' names say.
                nextY = m_YAxisStart + m_YAxisDirection * ((valueVz - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height)
                nextZ = m_ZAxisStart + m_ZAxisDirection * ((valueVx - m_dblSeriesMinZ) / m_dblSeriesRangeZ * r.Width)
                p0 = m_transformToXY(r, nextZ, nextY, nextX)
                v0 = m_transformVector(nextZ, nextY, nextX)
                ' yvl sums the three raw heights and is then averaged and normalized, for example
                ' heights 2, 4 and 6 with min 0 and range 10 give 4/10 = 0.4.
                Dim yvl As Double = valueVz

                Dim i1 As Double = m_arrDblSeries(0)(i + 1)(0)
                Dim valueVz2 As Double = m_arrDblSeries(0)(i + 1)(1)
                Dim valueVx2 As Double = m_arrDblSeries(0)(i + 1)(2)
                nextX = m_XAxisStart + m_XAxisDirection * (i1 - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width
                nextY = m_YAxisStart + m_YAxisDirection * ((valueVz2 - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height)
                nextZ = m_ZAxisStart + m_ZAxisDirection * ((valueVx2 - m_dblSeriesMinZ) / m_dblSeriesRangeZ * r.Width)
                p1 = m_transformToXY(r, nextZ, nextY, nextX)
                v1 = m_transformVector(nextZ, nextY, nextX)
                yvl += valueVz2

                Dim i2 As Double = m_arrDblSeries(0)(i + 2)(0)
                Dim valueVz3 As Double = m_arrDblSeries(0)(i + 2)(1)
                Dim valueVx3 As Double = m_arrDblSeries(0)(i + 2)(2)
                nextX = m_XAxisStart + m_XAxisDirection * (i2 - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width
                nextY = m_YAxisStart + m_YAxisDirection * ((valueVz3 - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height)
                nextZ = m_ZAxisStart + m_ZAxisDirection * ((valueVx3 - m_dblSeriesMinZ) / m_dblSeriesRangeZ * r.Width)
                p2 = m_transformToXY(r, nextZ, nextY, nextX)
                v2 = m_transformVector(nextZ, nextY, nextX)
                yvl += valueVz3
                'this is for quad from triangle
                yvl = (yvl / 3 - m_dblSeriesMinY) / m_dblSeriesRangeY

                ' In wire-only mode quadColor stays unset; it is stored but never used for fill.
                If Not m_SurfaceWireOnly Then
                    quadColor = GetColorForSurfaceValue01(yvl, color0, alphaColor, gradientAlpha0, gradient0)
                End If
                'Stepping in m_arrDblSeries gives problems for hide empty (null values)
                'this counts triangle normal to test visibility - necessary for negative-Z orientation
                Dim vec1 As Vector = v2 - v0
                Dim vec2 As Vector = v1 - v0
                If ((vec1 * vec2).z > 0) And (valueVz2 <> NULL_VALUE) And (valueVz <> NULL_VALUE) And (valueVz3 <> NULL_VALUE) Then
                    triCount += 1
                    triList(triCount) = New Tri
                    With triList(triCount)
                        .p0 = p0
                        .p1 = p1
                        .p2 = p2
                        .z = (v0.z + v1.z + v2.z) / 3
                        .color = quadColor
                        ' The caption uses the first vertex's item index and position, the
                        ' formatted "x:y:z" text and a value of 0.
                        .vc = New ValueCaption(0, i, p0.X, p0.Y - 15, _
                            i0.ToString(m_strValuesFormat) & ":" & _
                            valueVz.ToString(m_strValuesFormat) & ":" & _
                            valueVx.ToString(m_strValuesFormat), 0, p0.X, p0.Y) 'test hide value
                        .vc.z = .z
                    End With
                End If
            Next
        Catch ex As Exception


            MessageBox.Show(ex.ToString)
        End Try
        Dim triSorted As Tri
        ' Exchange sort by descending z, so triangles with a larger z are drawn first and
        ' smaller-z ones are painted over them. The cost grows with the square of the triangle
        ' count.
        For m As Integer = 1 To triCount - 1
            For m2 As Integer = m + 1 To triCount
                If triList(m).z < triList(m2).z Then
                    triSorted = triList(m)
                    triList(m) = triList(m2)
                    triList(m2) = triSorted
                End If
            Next
        Next
        ' Triangles are filled unless wire-only is set, and always outlined with the series 0 line
        ' style. Only triangles that passed the visibility test get a caption.
        For m As Integer = 1 To triCount
            With triList(m)
                If Not m_SurfaceWireOnly Then
                    Using triBrush As New SolidBrush(.color)
                        _g.FillPolygon(triBrush, New PointF() {.p0, .p1, .p2})
                    End Using
                End If
                _g.DrawPolygon(m_arrSeriesLineStyle(0), New PointF() {.p0, .p1, .p2})
                If m_blnShowValues Or m_blnHotSpots Then
                    m_vcc.AddCaption(.vc)

                End If
            End With
        Next
        m_vcc.SortByZ()
        m_DrawGridXYZ_End(r, True, False)
    End Sub


#End Region

#Region "Selection"


    ''' <summary>
    ''' Clears every lock without triggering a refresh.
    ''' </summary>
    Public Sub ItemsLockedClear()
        m_ItemsLocked.Clear()
    End Sub
    Public Sub ItemLockedSet(serieIndex As Integer, itemIndex As Integer, locked As Boolean)
        ' The key packs the series into the upper bits, for example series 2, item 5 gives 131072
        ' + 5 = 131077. Keys stay distinct only while item indices are non-negative and below
        ' 65536.
        Dim dictIdx As Integer = (serieIndex << 16) + itemIndex
        m_ItemsLocked(dictIdx) = locked
        If m_blnAutoRefresh Then
            SelectionRefresh()
        End If
    End Sub
    ''' <summary>
    ''' Returns true if item with index is locked
    ''' </summary>
    ''' <param name="serieIndex"></param>
    ''' <param name="itemIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ItemIsLocked(serieIndex As Integer, itemIndex As Integer) As Boolean
        ' An item never set returns False, because TryGetValue leaves res at its default.
        Dim dictIdx As Integer = (serieIndex << 16) + itemIndex
        Dim res As Boolean
        m_ItemsLocked.TryGetValue(dictIdx, res)
        Return res
    End Function
    ''' <summary>
    ''' Takes a key already packed as (series &lt;&lt; 16) + item.
    ''' </summary>
    Public Function ItemIsLocked(dictIndex As Integer) As Boolean
        Dim res As Boolean
        m_ItemsLocked.TryGetValue(dictIndex, res)
        Return res
    End Function

    ''' <summary>
    ''' Selection works through captions, so an item with no caption in m_vcc, or a call made before
    ''' m_vcc exists, is silently ignored.
    ''' </summary>
    Private Sub m_SelectionAddItem(ByVal seriesIndex As Integer, ByVal itemIndex As Integer)
        Dim vc As ValueCaption = Nothing
        If m_vcc IsNot Nothing Then
            vc = m_vcc.GetByItemIndex(seriesIndex, itemIndex) 'but this search could be slow
            If vc IsNot Nothing Then
                m_SelectionAddValueCaption(vc, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when a selection existed (m_caption set or items in the list), which lets
    ''' callers skip a repaint. The data source is cleared with m_blnDataSourceUpdating raised, and
    ''' Finally lowers the flag even if ClearSelection throws. The bounding box is reset last.
    ''' </summary>
    Private Function m_SelectionClear() As Boolean
        Dim changed As Boolean = False
        m_dragSelectionTopped = False
        If m_DictSelectedItems Is Nothing Then
            m_DictSelectedItems = New Dictionary(Of Integer, ValueCaption)
        Else
            m_DictSelectedItems.Clear()
        End If
        If m_caption IsNot Nothing Then
            changed = True
        End If
        If m_ItemsSelected Is Nothing Then
            m_ItemsSelected = New ArrayList
        Else
            If m_ItemsSelected.Count > 0 Then
                m_ItemsSelected.Clear()
                changed = True
            End If
        End If
        If m_DataSource IsNot Nothing Then
            Try
                m_blnDataSourceUpdating = True
                m_DataSource.ClearSelection()
            Catch ex As Exception
            Finally
                m_blnDataSourceUpdating = False
            End Try
        End If
        m_SelectionBoundClear()
        Return changed
    End Function
    ''' <summary>
    ''' Add item to selection
    ''' </summary>
    ''' <param name="seriesIndex"></param>
    ''' <param name="itemIndex"></param>
    ''' <remarks></remarks>
    Public Sub SelectionAddItem(ByVal seriesIndex As Integer, ByVal itemIndex As Integer)
        m_SelectionAddItem(seriesIndex, itemIndex)
        If m_blnAutoRefresh Then
            SelectionRefresh()
        End If
    End Sub

    ''' <summary>
    ''' These overloads pass the full Double range as caps, so results are effectively unbounded.
    ''' </summary>
    Public Sub SelectionOpAdd(ByVal dx As Double, ByVal dy As Double)
        m_ItemsSelected_Add(dx, dy, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
    End Sub
    Public Sub SelectionOpAdd(ByVal dx As Double, ByVal dy As Double, ByVal xMinCap As Double, ByVal xMaxCap As Double, ByVal yMinCap As Double, ByVal yMaxCap As Double)
        m_ItemsSelected_Add(dx, dy, xMinCap, xMaxCap, yMinCap, yMaxCap)
    End Sub

    Public Sub SelectionOpMultiply(ByVal dx As Double, ByVal dy As Double)
        m_ItemsSelected_MultiplyBy(dx, dy, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
    End Sub

    Public Sub SelectionOpMultiply(ByVal dx As Double, ByVal dy As Double, ByVal xMinCap As Double, ByVal xMaxCap As Double, ByVal yMinCap As Double, ByVal yMaxCap As Double)
        m_ItemsSelected_MultiplyBy(dx, dy, xMinCap, xMaxCap, yMinCap, yMaxCap)
    End Sub

    ''' <summary>
    ''' Removes from both the list and the dictionary, keyed by dictIndex, so the two stay in step.
    ''' </summary>
    Public Sub m_SelectionRemoveValueCaption(vc As ValueCaption)
        m_ItemsSelected.Remove(vc)
        m_DictSelectedItems.Remove(vc.dictIndex)
    End Sub
    Public Sub m_SelectionRemoveItem(ByVal seriesIndex As Integer, ByVal itemIndex As Integer)
        Dim vc As ValueCaption = Nothing
        ' SelectionContains returns the matching caption through vc.
        If SelectionContains(seriesIndex, itemIndex, vc) Then m_SelectionRemoveValueCaption(vc)
    End Sub
    Public Sub SelectionRemoveItem(ByVal seriesIndex As Integer, ByVal itemIndex As Integer)
        ' Captions are built by a graph refresh first, since removal looks items up through m_vcc.
        If m_vcc Is Nothing Then m_RefreshGraph(True)
        If m_vcc IsNot Nothing Then
            m_SelectionRemoveItem(seriesIndex, itemIndex)
        End If
        If m_blnAutoRefresh Then
            SelectionRefresh()
        End If
    End Sub

#Region "MouseSelectionRange"
    ''' <summary>
    ''' From is set to MaxValue and To to 0, so the first m_SelectionBoundCheck call sets From to a
    ''' real index. To never drops below 0.
    ''' </summary>
    Private Sub m_SelectionBoundClear()
        m_SelectionToSerie = 0
        m_SelectionToItem = 0
        m_SelectionFromSerie = Integer.MaxValue
        m_SelectionFromItem = Integer.MaxValue
    End Sub

    ''' <summary>
    ''' Widens the series/item bounding box to include this index pair.
    ''' </summary>
    Private Sub m_SelectionBoundCheck(ByVal seriesIndex As Integer, ByVal itemIndex As Integer)
        If seriesIndex > m_SelectionToSerie Then m_SelectionToSerie = seriesIndex
        If seriesIndex < m_SelectionFromSerie Then m_SelectionFromSerie = seriesIndex
        If itemIndex > m_SelectionToItem Then m_SelectionToItem = itemIndex
        If itemIndex < m_SelectionFromItem Then m_SelectionFromItem = itemIndex
    End Sub
    ''' <summary>
    ''' Moves every selected caption by the offsets. An index past either end either wraps or
    ''' clamps. Wrapping jumps to the opposite end rather than taking a remainder, for example with
    ''' 3 series, 2 + 1 wraps to 0 and 0 - 2 wraps to 2. Clamping keeps 2 + 1 at 2. Item limits are
    ''' checked against the target series' count.
    ''' </summary>
    Private Sub m_SelectionOffset(ByVal serieOffset As Integer, ByVal itemOffset As Integer, ByVal wrap As Boolean)
        If m_vcc Is Nothing Then Exit Sub
        Dim selection As ArrayList = New ArrayList
        m_SelectionBoundClear()
        For i As Integer = 0 To m_ItemsSelected.Count - 1
            Dim vc As ValueCaption = CType(m_ItemsSelected(i), ValueCaption)
            If vc IsNot Nothing Then
                Dim serieOffsetIndex As Integer = vc.seriesIndex + serieOffset
                Dim itemOffsetIndex As Integer = vc.itemIndex + itemOffset
                If serieOffsetIndex < 0 Then
                    If wrap Then
                        serieOffsetIndex = m_arrSeries.Length - 1
                    Else
                        serieOffsetIndex = 0
                    End If
                End If
                If serieOffsetIndex >= m_arrSeries.Length Then
                    If wrap Then
                        serieOffsetIndex = 0
                    Else
                        serieOffsetIndex = m_arrSeries.Length - 1
                    End If
                End If
                If itemOffsetIndex < 0 Then
                    If wrap Then
                        itemOffsetIndex = m_arrSeries(serieOffsetIndex).Count - 1
                    Else
                        itemOffsetIndex = 0
                    End If
                End If
                If itemOffsetIndex >= m_arrSeries(serieOffsetIndex).Count Then 'exception:
                    If wrap Then
                        itemOffsetIndex = 0
                    Else
                        itemOffsetIndex = m_arrSeries(serieOffsetIndex).Count - 1
                    End If
                End If
                Dim vwa As ValueCaption = m_vcc.GetByItemIndex(serieOffsetIndex, itemOffsetIndex)
                ' Captions that land on the same target are kept once, so clamping at an edge can
                ' shrink the selection.
                If (vwa IsNot Nothing) AndAlso (Not selection.Contains(vwa)) Then
                    selection.Add(vwa)
                    m_SelectionBoundCheck(serieOffsetIndex, itemOffsetIndex)
                End If
            End If
        Next i
        ' The list is replaced, the dictionary and bounds are rebuilt from it, and the
        ' single-caption selection is dropped.
        m_caption = Nothing
        m_ItemsSelected = selection
        m_DictSelectedItems.Clear()
        For Each vc As ValueCaption In m_ItemsSelected
            m_DictSelectedItems.Add(vc.dictIndex, vc)
        Next
    End Sub
    ''' <summary>
    ''' Moves each edge of the bounding box on its own. A move that would leave the valid range is
    ''' ignored entirely rather than clamped, for example with 6 items, To = 5 plus 2 gives 7, so To
    ''' stays 5. Item limits use series 0's count. The selection then becomes every caption inside
    ''' the box.
    ''' </summary>
    Private Sub m_SelectionResize(ByVal serieFromOffset As Integer, ByVal serieToOffset As Integer, ByVal itemFromOffset As Integer, ByVal itemToOffset As Integer)
        If m_vcc Is Nothing OrElse m_ItemsSelected.Count = 0 Then Exit Sub
        Dim selection As ArrayList = New ArrayList
        If serieFromOffset > 0 Then
            If m_SelectionFromSerie + serieFromOffset < m_arrSeries.Length Then m_SelectionFromSerie += serieFromOffset
        ElseIf serieFromOffset < 0 Then
            If m_SelectionFromSerie + serieFromOffset >= 0 Then m_SelectionFromSerie += serieFromOffset
        End If
        If serieToOffset > 0 Then
            If m_SelectionToSerie + serieToOffset < m_arrSeries.Length Then m_SelectionToSerie += serieToOffset
        ElseIf serieToOffset < 0 Then
            If m_SelectionToSerie + serieToOffset >= 0 Then m_SelectionToSerie += serieToOffset
        End If
        If itemFromOffset > 0 Then
            If m_SelectionFromItem + itemFromOffset < m_arrSeries(0).Count Then m_SelectionFromItem += itemFromOffset
        ElseIf itemFromOffset < 0 Then
            If m_SelectionFromItem + itemFromOffset >= 0 Then m_SelectionFromItem += itemFromOffset
        End If
        If itemToOffset > 0 Then
            If m_SelectionToItem + itemToOffset < m_arrSeries(0).Count Then m_SelectionToItem += itemToOffset
        ElseIf itemToOffset < 0 Then
            If m_SelectionToItem + itemToOffset >= 0 Then m_SelectionToItem += itemToOffset
        End If
        ' From and To can cross after resizing, so min and max are used to give a valid loop
        ' range.
        Dim minSerie As Integer = Math.Min(m_SelectionFromSerie, m_SelectionToSerie)
        Dim maxSerie As Integer = Math.Max(m_SelectionFromSerie, m_SelectionToSerie)
        Dim minItem As Integer = Math.Min(m_SelectionFromItem, m_SelectionToItem)
        Dim maxItem As Integer = Math.Max(m_SelectionFromItem, m_SelectionToItem)
        For i As Integer = minSerie To maxSerie
            For j As Integer = minItem To maxItem
                Dim vc As ValueCaption = m_vcc.GetByItemIndex(i, j)
                If vc IsNot Nothing Then selection.Add(vc)
            Next
        Next
        ' As after an offset, the list is replaced and the dictionary rebuilt so both hold the
        ' same captions.
        m_caption = Nothing
        m_ItemsSelected = selection
        m_DictSelectedItems.Clear()
        For Each vc As ValueCaption In m_ItemsSelected
            m_DictSelectedItems.Add(vc.dictIndex, vc)
        Next
    End Sub
#End Region

#End Region


End Class
End Namespace
