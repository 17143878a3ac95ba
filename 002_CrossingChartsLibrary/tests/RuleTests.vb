Imports System.Text.RegularExpressions

''' <summary>
''' The rules the jobs rest on: axis extents under each scale mode, value-caption forms and HSL
''' colours.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' Take(dimensions) trims each point to (x, y) for 2D styles. Across both series, x spans 2–12,
    ''' y spans -3–9 and the third element spans 1–7.
    ''' </summary>
    Private Shared Function XyChart(ByVal style As STYLE2D3D, Optional ByVal dimensions As Integer = 3) As CrossingCharts
        Dim chart = ChartTests.NewChart(style)
        chart.Series = {New ArrayList From {New Double() {2, -3, 7}.Take(dimensions).ToArray(), New Double() {12, 9, 1}.Take(dimensions).ToArray()}, New ArrayList From {New Double() {5, 4, 3}.Take(dimensions).ToArray()}}
        chart.RefreshChart()
        Return chart
    End Function

    <Fact>
    Public Sub XyExtentsFollowTheScaleModes()
        Dim chart = XyChart(STYLE2D3D.STYLE2D_XY, 2)
        ' Automatic scales use the data's exact extremes, with no padding.
        Assert.Equal({2.0, 12.0, -3.0, 9.0}, {chart.XAxisScaleMinimumCalculated, chart.XAxisScaleMaximumCalculated, chart.YAxisScaleMinimumCalculated, chart.YAxisScaleMaximumCalculated})

        chart.XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
        chart.XAxisScaleMinimum = -10
        chart.XAxisScaleMaximum = 40
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO
        chart.RefreshChart()
        ' The fixed x scale is used as given. Minimum-zero replaces the y minimum of -3 with 0 and
        ' keeps the maximum of 9.
        Assert.Equal({-10.0, 40.0, 0.0, 9.0}, {chart.XAxisScaleMinimumCalculated, chart.XAxisScaleMaximumCalculated, chart.YAxisScaleMinimumCalculated, chart.YAxisScaleMaximumCalculated})

        chart.XAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS
        chart.XAxisValues = {0, 5, 20}
        chart.RefreshChart()
        ' Custom intervals take their extent from the first and last entries of XAxisValues.
        Assert.Equal({0.0, 20.0}, {chart.XAxisScaleMinimumCalculated, chart.XAxisScaleMaximumCalculated})
    End Sub

    <Fact>
    Public Sub BubbleAndXyzStylesMeasureTheThirdElement()
        Dim bubble = XyChart(STYLE2D3D.STYLE2D_BUBBLE)
        ' Bubble styles measure the third element (7, 1, 3) for the z range.
        Assert.Equal({1.0, 7.0}, {bubble.ZAxisScaleMinimumCalculated, bubble.ZAxisScaleMaximumCalculated})

        Dim xyz = XyChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        Assert.Equal({2.0, 12.0, -3.0, 9.0, 1.0, 7.0}, {xyz.XAxisScaleMinimumCalculated, xyz.XAxisScaleMaximumCalculated, xyz.YAxisScaleMinimumCalculated, xyz.YAxisScaleMaximumCalculated, xyz.ZAxisScaleMinimumCalculated, xyz.ZAxisScaleMaximumCalculated})
        ' The third axis has one division a series, at the series' own z.
        xyz.ZAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS
        xyz.RefreshChart()
        Assert.Equal({1.0, 7.0}, {xyz.ZAxisScaleMinimumCalculated, xyz.ZAxisScaleMaximumCalculated})
        ' Once z values are supplied, they set the z extent to 0..10.
        xyz.ZAxisValues = {0, 10}
        xyz.RefreshChart()
        Assert.Equal({0.0, 10.0}, {xyz.ZAxisScaleMinimumCalculated, xyz.ZAxisScaleMaximumCalculated})
    End Sub

    <Fact>
    Public Sub BubblesAreSizedByTheirMagnitude()
        Dim widths = Function(sizes As Double())
                         Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BUBBLE)
                         ' Each size z becomes a bubble at (i, i). The regex reads rx, which is
                         ' doubled to give each bubble's width.
                         chart.Series = {New ArrayList(sizes.Select(Function(z, i) New Double() {i, i, z}).ToArray())}
                         Return Regex.Matches(chart.CreateSVG(False), "<ellipse fill=""url\(#r\d+\)"" cx=""\d+"" cy=""\d+"" rx=""(\d+)""").Cast(Of Match)().Select(Function(m) 2 * CInt(m.Groups(1).Value)).ToList()
                     End Function
        ' The largest bubble is drawn about 100 pixels wide, even when all sizes are close
        ' together.
        Assert.InRange(widths({100, 105, 110}).Max(), 99, 100)
        Dim small = widths({4, 10, 20})
        Assert.InRange(small.Max(), 99, 100)
        ' Diameters scale with value over the maximum: 10 against a maximum of 20 gives half of
        ' 100, so 50.
        Assert.Contains(50, small)
    End Sub

    <Fact>
    Public Sub MinimumZeroScaleKeepsEveryValue()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "50,150,250,120"
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO
        chart.RefreshChart()
        ' Minimum-zero keeps 0 below the smallest value of 50 and uses the largest value, 250, as
        ' the maximum, with no padding.
        Assert.Equal(0.0, chart.YAxisScaleMinimumCalculated)
        Assert.Equal(250.0, chart.YAxisScaleMaximumCalculated)
    End Sub

    <Fact>
    Public Sub GaugeMinimumZeroScaleReachesTheLargestValue()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_GAUGE)
        chart.SeriesFromString = "10,50"
        chart.GaugesScaleMode = {SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO}
        ' Ten scale labels from 0 to 50.
        Assert.Contains(">44.44<", chart.CreateSVG(False))
    End Sub

    <Fact>
    Public Sub EqualValuesStillGiveARange()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        chart.Series = {New ArrayList From {New Double() {4, 4, 4}, New Double() {4, 4, 4}}}
        chart.RefreshChart()
        Dim p = chart.GetScreenPositionByIndexes(0, 0)
        ' Identical points must still get a real screen position, not (-1000,-1000).
        Assert.NotEqual(New Point(-1000, -1000), p)
        Assert.Equal(4.0, chart.XAxisScaleMaximumCalculated)
    End Sub

    Private Shared Function AxisDates(ByVal chart As CrossingCharts) As List(Of Date)
        ' Forces date labels and four dividers. Hiding the data table keeps its cells out of the
        ' matches.
        chart.XAxisNumericFormat = "yyyy-MM-dd"
        chart.XAxisDividersCount = 4
        chart.ShowDataTable = False
        Dim svg = chart.CreateSVG(False)
        ' Accepts either the requested format or month/day/year and parses with the invariant
        ' culture, so the result does not depend on the machine's culture.
        Return Regex.Matches(svg, ">(\d{4}-\d\d-\d\d|\d\d/\d\d/\d{4})<").Cast(Of Match)() _
            .Select(Function(m) Date.ParseExact(m.Groups(1).Value, {"yyyy-MM-dd", "MM/dd/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)).ToList()
    End Function

    <Fact>
    Public Sub DateAxisSpansTheDatesOrTheFixedScale()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_XY_DATETIME)
        ' Dates run from Jan 5 to Jan 25 across the two series. The y range must be 1..8.
        chart.Series = {New ArrayList From {New Object() {#1/5/2024#, 3.0}, New Object() {#1/25/2024#, 8.0}}, New ArrayList From {New Object() {#1/15/2024#, 1.0}}}
        Dim dates = AxisDates(chart)
        Assert.Equal(#1/5/2024#, dates.Min())
        Assert.Equal(#1/25/2024#, dates.Max())
        Assert.Equal({1.0, 8.0}, {chart.YAxisScaleMinimumCalculated, chart.YAxisScaleMaximumCalculated})
        FixedDatesBoundTheAxis(chart)
    End Sub

    Private Shared Sub FixedDatesBoundTheAxis(ByVal chart As CrossingCharts)
        ' The fixed date scale takes its bounds from the two DateTime properties, not from the
        ' data.
        chart.XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME
        chart.XAxisScaleMinimumDateTime = #1/1/2024#
        chart.XAxisScaleMaximumDateTime = #4/1/2024#
        Dim dates = AxisDates(chart)
        Assert.Equal(#1/1/2024#, dates.Min())
        Assert.Equal(#4/1/2024#, dates.Max())
    End Sub

    <Fact>
    Public Sub GanttAxisRunsFromTheFirstStartToTheLastEnd()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_GANTT)
        Dim tasks As New SeriesFactory()
        ' Each task is a start, an end and a fraction. The axis must run from the earliest start
        ' (Feb 1) to the latest end (Mar 2), which belongs to a task that starts in the middle.
        tasks.AddTask(#2/10/2024#, #2/20/2024#, 0.5)
        tasks.AddTask(#2/1/2024#, #2/12/2024#, 1.0)
        tasks.AddTask(#2/5/2024#, #3/2/2024#, 0.0)
        tasks.ApplyTo(chart)
        Dim dates = AxisDates(chart)
        Assert.Equal(#2/1/2024#, dates.Min())
        Assert.Equal(#3/2/2024#, dates.Max())
        FixedDatesBoundTheAxis(chart)
    End Sub

    <Fact>
    Public Sub ValueCaptionFormsFillInWhatTheyAreNotGiven()
        ' The 8-argument form keeps the position (30, 40), the hot spot (10, 60) and the numeric
        ' value given.
        Dim full As New ValueCaption(1, 2, 30, 40, "12.5", 12.5, 10, 60)
        ' Directions come from where the caption sits against its hot spot.
        Assert.Equal({30.0, 40.0, 10.0, 60.0}, {full.X, full.Y, CDbl(full.X_HotSpot), CDbl(full.Y_HotSpot)})
        Assert.Equal(12.5, full.ValueNumeric)

        Dim parsed As New ValueCaption(0, 0, 5, 5, "7.25", 1, 2)
        Assert.Equal(7.25, parsed.ValueNumeric)
        ' Text that does not parse as a number gives a ValueNumeric of 0.
        Assert.Equal(0.0, New ValueCaption(0, 0, 5, 5, "n/a", 1, 2).ValueNumeric)

        ' Without a hot spot, the hot spot defaults to the caption position (8, 9).
        Dim atPosition As New ValueCaption(0, 3, 8, 9, "4", 4.0)
        Assert.Equal({8.0, 9.0}, {CDbl(atPosition.X_HotSpot), CDbl(atPosition.Y_HotSpot)})

        Dim fromObject As New ValueCaption(0, 1, 8, 9, 2.5)
        Assert.Equal(2.5, fromObject.ValueNumeric)
        Assert.Equal("2.50", fromObject("0.00"))
        Dim fromText As New ValueCaption(0, 1, 8, 9, CObj("label"))
        Assert.Equal("label", fromText("0.00"))
    End Sub

    <Fact>
    Public Sub DoughnutCaptionsGiveTheSliceShare()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_DOUGHNUT)
        ' The values add up to 100, so each slice's share equals its value.
        chart.SeriesFromString = "10,20,30,40"
        chart.ValuesFormat = "0"
        Dim shares = Regex.Matches(chart.CreateSVG(False), ">Item \d \((\d+)%\)<").Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value))
        Assert.Equal({10, 20, 30, 40}, shares)
    End Sub

    <Fact>
    Public Sub ThreeDPieRingsTakeTheShareOfTheirOwnSeries()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_PIE)
        chart.SeriesFromString = "10,30;1,1"
        chart.ShowDataTable = False
        Dim shares = Regex.Matches(chart.CreateSVG(False), ">Item \d \((\d+)%\)<").Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value))
        ' Each ring uses its own series' total: 10 and 30 of 40 give 25% and 75%, and 1 and 1 of 2
        ' give 50% each.
        Assert.Equal({25, 75, 50, 50}, shares)
    End Sub

    ''' <summary>
    ''' The constructor takes hue, lightness and saturation in that order. Lightness 0.25 halves
    ''' full blue to 128; saturation 0 gives gray at 0.5 × 255 rounded to 128; hue 360 wraps to red.
    ''' </summary>
    <Theory>
    <InlineData(0, 0.5, 1, 255, 0, 0)>
    <InlineData(120, 0.5, 1, 0, 255, 0)>
    <InlineData(240, 0.25, 1, 0, 0, 128)>
    <InlineData(60, 0.75, 1, 255, 255, 128)>
    <InlineData(300, 0.5, 0, 128, 128, 128)>
    <InlineData(360, 0.5, 1, 255, 0, 0)>
    Public Sub HslColoursConvertToRgb(ByVal h As Double, ByVal l As Double, ByVal s As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Dim c = New HsbColorUtil(h, l, s).Color
        Assert.Equal({r, g, b}, {CInt(c.R), CInt(c.G), CInt(c.B)})
    End Sub
End Class
