Imports System.Text.RegularExpressions

''' <summary>Triangulated surfaces, calculation lines, additional markers and their trace line.</summary>
Public Class FeatureTests
    <Fact>
    Public Sub TriangulationCoversThePointsAndTheSurfaceShadesByHeight()
        Dim dt As New DelaunayTriangulation()
        dt.AssignData(New ArrayList From {New Double() {0, 0, 0}, New Double() {10, 0, 0}, New Double() {0, 0, 10}, New Double() {10, 0, 10}, New Double() {5, 9, 5}})
        dt.DoTriangulation()
        ' A square with its centre gives four triangles, each with the centre as a corner.
        Dim corners = dt.getPoints.Cast(Of Double()).ToList()
        ' getPoints returns the triangles' corners as a flat list, three entries per triangle, so
        ' four triangles give 4 × 3 = 12 entries.
        Assert.Equal(12, corners.Count)
        ' Only the centre has y = 9, and it appears once in each of the four triangles, so it is
        ' counted four times.
        Assert.Equal(4, corners.Where(Function(p) p(1) = 9).Count())

        ' Builds a 5 × 5 grid with x and z in 0, 5, …, 20 and height y = x + z, so heights run
        ' from 0 at (0,0) to 40 at (20,20).
        Dim factory As New SeriesFactory()
        For x = 0 To 20 Step 5
            For z = 0 To 20 Step 5
                factory.AddPoint(x, x + z, z)
            Next
        Next
        factory.GenerateMesh()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE)
        ' Per the HSL rows in RuleTests, hue 0 at lightness 0.5 and saturation 1 gives pure red
        ' and hue 240 gives pure blue, so low triangles should be reddish and high ones bluish.
        chart.SurfaceGradientType = SURFACE_GRADIENT_TYPE.TWO_COLORS_HUE_GRADIENT
        chart.SurfaceGradientHueStart = New HsbColorUtil(0, 0.5, 1)
        chart.SurfaceGradientHueEnd = New HsbColorUtil(240, 0.5, 1)
        factory.ApplyTo(chart)
        ' Gives the start index of each triangle: 0, 3, 6, … up to the last full group of three.
        Dim triangles = Enumerable.Range(0, factory.Series(0).Count \ 3).Select(Function(t) t * 3)
        ' Ranks a triangle by the sum of its three corner heights (element 1 of each point), which
        ' orders triangles the same way as their mean height.
        Dim height = Function(i As Integer) Enumerable.Range(i, 3).Sum(Function(k) CType(factory.Series(0)(k), Double())(1))
        Dim low = chart.GetTriSurfaceColorByIndexes(0, triangles.OrderBy(height).First())
        Dim high = chart.GetTriSurfaceColorByIndexes(0, triangles.OrderBy(height).Last())
        ' The thresholds leave room for the colour being blended rather than exactly at the
        ' gradient ends.
        Assert.True(low.R > 200 AndAlso low.B < 100, low.ToString())
        Assert.True(high.B > 200 AndAlso high.R < 100, high.ToString())
    End Sub

    ''' <summary>
    ''' Runs for both the row-per-series grid surface and the single-series triangulated surface.
    ''' </summary>
    <Theory>
    <InlineData(STYLE2D3D.STYLE3D_XYZ_SURFACE)>
    <InlineData(STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE)>
    Public Sub SurfacesDrawValuesOfZeroLikeAnyOther(ByVal style As STYLE2D3D)
        ' The same surface, once with heights 0..2 and once lifted to 1..3, covers the same area.
        Dim area = Function(lift As Double)
                       ' Draws one surface in solid red and returns how many pixels are near red,
                       ' which serves as the covered area.
                       Dim chart = ChartTests.NewChart(style)
                       chart.SurfaceBrushStyle = New SolidBrush(ChartTests.Red)
                       chart.ShowValues = False
                       Dim factory As New SeriesFactory()
                       For z = 0 To 3
                           If z > 0 And style = STYLE2D3D.STYLE3D_XYZ_SURFACE Then factory.NewSerie()
                           For x = 0 To 3
                               ' Mod binds tighter than +, so the height is lift + ((x × z) Mod
                               ' 3); for example, x = 2 and z = 2 give lift + 1. With lift 0,
                               ' heights of exactly zero occur at every x = 0 or z = 0 point.
                               factory.AddPoint(x, lift + (x * z) Mod 3, z)
                           Next
                       Next
                       If style = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Then factory.GenerateMesh()
                       factory.ApplyTo(chart)
                       ' Edges and data-table swatches take the series colours, random unless set.
                       chart.SeriesColor = factory.Series.Select(Function(serie) Color.Gray).ToArray()
                       chart.RefreshChart()
                       Return ChartTests.PixelsNear(chart.Image, ChartTests.Red)
                   End Function
        Dim lifted = area(1)
        ' A 5% tolerance allows for small differences in projection between the two lifts.
        ' Zero-height cells drawn any differently would change the red area by more than that.
        Assert.InRange(area(0), lifted * 0.95, lifted * 1.05)
    End Sub

    <Fact>
    Public Sub SurfaceCustomIntervalsLabelEachColumnWithItsX()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SURFACE)
        chart.ShowValues = False
        chart.XAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS
        Dim factory As New SeriesFactory()
        ' Makes two series, at z = 0 and z = 5, each with columns at the uneven x values 10, 20,
        ' 40 and 80.
        For z = 0 To 5 Step 5
            If z > 0 Then factory.NewSerie()
            For Each x In {10, 20, 40, 80}
                factory.AddPoint(x, (x + z) Mod 3, z)
            Next
        Next
        factory.ApplyTo(chart)
        ' Captures the integer part of every label printed with two decimals, using either a dot
        ' or a comma separator, so the match works in either culture.
        Dim labels = Regex.Matches(chart.CreateSVG(False), ">(\d+)[.,]00<").Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value))
        ' Assert.Subset takes the superset first, so this requires all four column x values to
        ' appear among the labels; other two-decimal labels, such as the y axis labels, may also
        ' be present.
        Assert.Subset(labels.ToHashSet(), New HashSet(Of Integer) From {10, 20, 40, 80})
    End Sub

    <Fact>
    Public Sub CalculationLineIsDrawnAndTheTrendLineFitsTheSeries()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        ' The semicolon separates series and the commas separate items, giving two series of three
        ' bars.
        chart.SeriesFromString = "10,40,20;30,20,10"
        ' With gray series, any red pixel can only come from the red calculation pen.
        chart.SeriesColor = {Color.Gray, Color.Gray}
        chart.CalculationLineStyle = New Pen(ChartTests.Red, 3)
        chart.Calculation = CALCULATION.CALCULATION_AVERAGE
        chart.RefreshChart()
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Red) > 100)
        chart.Calculation = CALCULATION.CALCULATION_NONE
        chart.RefreshChart()
        ' Switching the calculation back to none must remove every red pixel on the next refresh.
        Assert.Equal(0, ChartTests.PixelsNear(chart.Image, ChartTests.Red))

        chart.Style = STYLE2D3D.STYLE2D_XY
        ' The points (0,1), (1,3) and (2,5) lie exactly on y = 2x + 1, so the fit must give slope
        ' b = 2, intercept a = 1 and y2 = 5 at the last x of 2.
        chart.Series = {New ArrayList From {New Double() {0, 1}, New Double() {1, 3}, New Double() {2, 5}}}
        Dim trend = chart.CalculationTrendLine(0)
        Assert.Equal(2.0, trend.b, 9)
        Assert.Equal(1.0, trend.a, 9)
        Assert.Equal(5.0, trend.y2, 9)
    End Sub

    <Fact>
    Public Sub CalculationLinesTakeSeriesOfUnequalLength()
        ' Series 1 is two values short; every calculation style is drawn over series 0's items.
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        ' Series 0 has items 0–4 and series 1 only items 0–2, so items 3 and 4 exist in series 0
        ' alone.
        chart.SeriesFromString = "2,4,3,7,9;4,6,5"
        chart.SeriesColor = {Color.Gray, Color.Gray}
        chart.ShowValues = False
        chart.CalculationLineStyle = New Pen(ChartTests.Red, 3)
        ' Sets a calculation style, requires that red is drawn, and returns the y1 and y2 of each
        ' SVG line stroked rgb(200,30,40), in document order.
        Dim lines = Function(calculationStyle As CALCULATION)
                        chart.Calculation = calculationStyle
                        chart.RefreshChart()
                        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Red) > 100, calculationStyle.ToString())
                        Return Regex.Matches(chart.CreateSVG(False), "<line x1=""\d+"" y1=""(\d+)"" x2=""\d+"" y2=""(\d+)"" style=""stroke:rgb\(200,30,40\)").Cast(Of Match)().Select(Function(m) {CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)}).ToList()
                    End Function
        ' These three styles are only checked for being drawn.
        For Each calculationStyle In {CALCULATION.CALCULATION_AVERAGE_SPLINE, CALCULATION.CALCULATION_PARETO, CALCULATION.CALCULATION_TOP_SPLINE}
            lines(calculationStyle)
        Next
        ' Series by series, the bar tops of 4, 7, 9 and 5 give the heights the lines must reach.
        Dim tops = Regex.Matches(chart.CreateSVG(False), "<rect x=""\d+"" y=""(\d+)"" width=""\d+"" height=""\d+"" style=""fill:none;stroke-width:1;stroke:rgb\(0,0,0\)""").Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value)).ToList()
        Dim top = lines(CALCULATION.CALCULATION_TOP_LINE)
        ' The top line's fourth segment runs from item 3 to item 4, where series 0 has the only
        ' values (7 and 9), so its ends must match those bar tops within a pixel.
        Assert.InRange(top(3)(0), tops(3) - 1, tops(3) + 1)
        Assert.InRange(top(3)(1), tops(4) - 1, tops(4) + 1)
        Dim average = lines(CALCULATION.CALCULATION_AVERAGE)
        ' The last average segment must end at the pixel midway between the tops of the bars of 4
        ' and 5, within one pixel.
        Assert.InRange(average.Last()(1), (tops(1) + tops(7)) \ 2 - 1, (tops(1) + tops(7)) \ 2 + 1)

        chart.Style = STYLE2D3D.STYLE2D_XY
        ' This is the same unequal pair as XY points: five against three.
        chart.Series = {New ArrayList From {New Double() {1, 2}, New Double() {2, 4}, New Double() {3, 3}, New Double() {4, 7}, New Double() {5, 9}}, New ArrayList From {New Double() {1, 4}, New Double() {2, 6}, New Double() {3, 5}}}
        lines(CALCULATION.CALCULATION_AVERAGE)
        ' These styles only have to draw without throwing on the unequal XY series.
        For Each calculationStyle In {CALCULATION.CALCULATION_PARETO, CALCULATION.CALCULATION_TOP_LINE, CALCULATION.CALCULATION_TOP_SPLINE}
            chart.Calculation = calculationStyle
            chart.RefreshChart()
        Next

        ' A single item gives no curve to draw, and the chart is drawn without it.
        chart.Style = STYLE2D3D.STYLE2D_BAR
        ' One item per series leaves the spline nothing to draw, and the refresh must still
        ' complete.
        chart.SeriesFromString = "5;7"
        chart.Calculation = CALCULATION.CALCULATION_AVERAGE_SPLINE
        chart.RefreshChart()
    End Sub

    ''' <summary>
    ''' Two points span 0 to 10 on all three axes. The chart is refreshed before returning, so
    ''' screen positions are already computed for callers.
    ''' </summary>
    Private Shared Function ScatterChart() As CrossingCharts
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        chart.ShowValues = False
        chart.Series = {New ArrayList From {New Double() {0, 0, 0}, New Double() {10, 10, 10}}}
        chart.SeriesColor = {Color.Gray}
        chart.RefreshChart()
        Return chart
    End Function

    <Fact>
    Public Sub MarkersAreDrawnAtTheirValuesWithTheirLabels()
        Dim chart = ScatterChart()
        ' Places marker 0 at the data point (5,5,5) as a filled square of size 12.
        Dim marker = chart.AdditionalMarkersManager.SetMarker(0, 5, 5, 5, STYLEPOINT.STYLEPOINT_SQUARE_FILLED, ChartTests.Red, 12, True)
        marker.SetLabel("probe", New Font("DejaVu Sans", 9), 10, -10, Color.Black, Color.White, Color.Black, 0, Color.Gray)
        chart.RefreshChart()
        ' After a refresh, the marker's screen position must equal the chart's own projection of
        ' the same value.
        Assert.Equal(chart.GetScreenPositionByXYZValues(5, 5, 5), marker.screenPosition)
        ' The pixel at the marker's centre must be exactly red, because the square is filled.
        Assert.Equal(ChartTests.Red.ToArgb(), chart.Image.GetPixel(marker.screenPosition.X, marker.screenPosition.Y).ToArgb())
        Assert.False(marker.labelScreenRect.IsEmpty)
        marker.visible = False
        chart.RefreshChart()
        ' A hidden marker must leave no red at all, including its label.
        Assert.Equal(0, ChartTests.PixelsNear(chart.Image, ChartTests.Red))
    End Sub

    <Fact>
    Public Sub MarkersTellTheHostWhenThePointerEntersAndLeavesThem()
        Dim chart As New TestChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        chart.ShowValues = False
        chart.Series = {New ArrayList From {New Double() {0, 0, 0}, New Double() {10, 10, 10}}}
        chart.SeriesColor = {Color.Gray}
        Dim markers = chart.AdditionalMarkersManager
        ' Marker 0 uses the three-coordinate overload; marker 1 uses the overload without a z
        ' value.
        markers.SetMarker(0, 0, 0, 0, STYLEPOINT.STYLEPOINT_CIRCLE, Color.Black, 12, True)
        markers.SetMarker(1, 0, 1, STYLEPOINT.STYLEPOINT_CIRCLE, Color.Black, 12, True)
        chart.RefreshChart()
        Dim events As New List(Of String)
        AddHandler markers.OnMouseEnterAdditionalMarker, Sub(ByRef m, g)
                                                              events.Add("enter " & markers.AdditionalMarkers.IndexOf(m))
                                                              g.FillRectangle(New SolidBrush(ChartTests.Red), New Rectangle(5, 5, 20, 20))
                                                          End Sub
        AddHandler markers.OnMouseExitAdditionalMarker, Sub(ByRef m, g) events.Add("exit " & markers.AdditionalMarkers.IndexOf(m))
        Dim one = markers.AdditionalMarkers(1).screenPosition
        chart.MouseAt(one)
        ' A point 3 pixels off marker 1 is still within its size of 12, so no second enter and no
        ' exit is raised.
        chart.MouseAt(one + New Size(3, 3))
        ' A far corner leaves marker 1, so exit 1 is raised; moving onto marker 0 then raises
        ' enter 0. The list must contain exactly these three events, in order.
        chart.MouseAt(New Point(300, 5))
        chart.MouseAt(markers.AdditionalMarkers(0).screenPosition)
        Assert.Equal({"enter 1", "exit 1", "enter 0"}, events)
        Assert.Equal(ChartTests.Red.ToArgb(), chart.Image.GetPixel(10, 10).ToArgb())
    End Sub

    <Fact>
    Public Sub TraceLineFollowsAMovingMarker()
        Dim chart = ScatterChart()
        chart.TraceLineEnabled = True
        chart.TraceLineColor = ChartTests.Blue
        chart.TraceLineWidth = 3
        ' Only a marker with traceLine set leaves a trail.
        Dim marker = chart.AdditionalMarkersManager.SetMarker(0, 0, 0, 0, STYLEPOINT.STYLEPOINT_CIRCLE, Color.Black, 4, True)
        marker.traceLine = True
        ' Steps the marker along the diagonal from (0,0,0) to (10,10,10). SelectionRefresh after
        ' each step lets the trail build up segment by segment.
        For i = 0 To 10
            chart.AdditionalMarkersManager.SetMarker(0, i, i, i, STYLEPOINT.STYLEPOINT_CIRCLE, Color.Black, 4, True)
            chart.SelectionRefresh()
        Next
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Blue) > 50)
        chart.TraceLineEnabled = False
        ' Clearing the stored trail, together with disabling the trace line, must leave no blue
        ' after a full refresh.
        chart.AdditionalMarkersManager.TraceLineClear()
        chart.RefreshChart()
        Assert.Equal(0, ChartTests.PixelsNear(chart.Image, ChartTests.Blue))
    End Sub
End Class
