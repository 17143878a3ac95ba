Imports System.Text.RegularExpressions

''' <summary>Drawing the chart: on screen, into Image and SVG, in every style, with its settings.</summary>
Public Class ChartTests
    ''' <summary>
    ''' Red and Blue lie 340 apart in summed RGB distance, far beyond the 90 that PixelsNear allows,
    ''' so counts of one never include the other.
    ''' </summary>
    Friend Shared ReadOnly Red As Color = Color.FromArgb(255, 200, 30, 40)
    Friend Shared ReadOnly Blue As Color = Color.FromArgb(255, 30, 40, 200)

    ''' <summary>
    ''' All charts here are 600 by 400, so the pixel thresholds and the clip rectangles in these
    ''' tests mean the same in each one.
    ''' </summary>
    Friend Shared Function NewChart(ByVal style As STYLE2D3D) As CrossingCharts
        Dim chart As New CrossingCharts()
        chart.Size = New Size(600, 400)
        chart.Style = style
        Return chart
    End Function

    ''' <summary>Pixels of Image within a small distance of the colour c.</summary>
    Friend Shared Function PixelsNear(ByVal image As Bitmap, ByVal c As Color) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To image.Width - 1
            For y As Integer = 0 To image.Height - 1
                Dim p = image.GetPixel(x, y)
                ' Summed absolute channel difference, with alpha ignored. For example, (230,50,60)
                ' against Red gives 30 + 20 + 20 = 70 < 90 and is counted.
                If Math.Abs(CInt(p.R) - c.R) + Math.Abs(CInt(p.G) - c.G) + Math.Abs(CInt(p.B) - c.B) < 90 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub BarChartSvgHoldsAShapeForEachBar()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30;15,25,35"
        Dim svg As String = chart.CreateSVG(False)
        ' Each bar is outlined once; the bars stand on the same base line.
        Dim bars = Regex.Matches(svg, "<rect x=""\d+"" y=""(\d+)"" width=""(\d+)"" height=""(\d+)"" style=""fill:none;stroke-width:1;stroke:rgb\(0,0,0\)""").Cast(Of Match)() _
            .GroupBy(Function(m) CInt(m.Groups(1).Value) + CInt(m.Groups(3).Value)).OrderByDescending(Function(g) g.Count()).First() _
            .Select(Function(m) CInt(m.Groups(3).Value)).ToList()
        ' The outlines are grouped by their bottom edge, y + height, and the largest group is
        ' taken to be the bars: 2 series by 3 items gives 6.
        Assert.Equal(6, bars.Count)
        ' Series 0 holds 10, 20, 30 and series 1 15, 25, 35: drawn item by item, both series.
        Assert.Equal(bars.OrderBy(Function(h) h).ToList(), {bars(0), bars(3), bars(1), bars(4), bars(2), bars(5)}.ToList())
    End Sub

    <Fact>
    Public Sub ChartIsPaintedOnScreenAsInImage()
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30"
        chart.SeriesColor = {Red}
        chart.ShowSolidColors = True
        chart.RefreshChart()
        ' The bar filled in the series colour must cover more than 1000 pixels of Image first;
        ' DrawToBitmap then renders the control as it appears on screen, and both counts must
        ' match.
        Assert.True(PixelsNear(chart.Image, Red) > 1000)
        Using screen As New Bitmap(chart.Width, chart.Height)
            chart.DrawToBitmap(screen, New Rectangle(0, 0, chart.Width, chart.Height))
            Assert.Equal(PixelsNear(chart.Image, Red), PixelsNear(screen, Red))
        End Using
    End Sub

    Public Shared ReadOnly Property AllStyles As IEnumerable(Of Object())
        Get
            ' The styles from AvailableStyles(1) with STYLE2D_GANTT appended, each wrapped in an
            ' object array as MemberData expects.
            Return CType(New CrossingCharts().AvailableStyles(1), STYLE2D3D()).Concat({STYLE2D3D.STYLE2D_GANTT}).Select(Function(s) New Object() {s})
        End Get
    End Property

    <Theory, MemberData(NameOf(AllStyles))>
    Public Sub EveryStyleDrawsItsData(ByVal style As STYLE2D3D)
        Dim chart = NewChart(style)
        chart.ShowValues = False
        chart.ShowLegend = False
        chart.ShowDataTable = False
        ' Gantt takes tasks, not values: each task is a start date, an end date and a fraction,
        ' the layout that DataTests checks for AddTask.
        If style = STYLE2D3D.STYLE2D_GANTT Then
            Dim tasks As New SeriesFactory()
            tasks.AddTask(#1/1/2024#, #1/20/2024#, 0.5)
            tasks.AddTask(#1/10/2024#, #2/5/2024#, 1.0)
            tasks.ApplyTo(chart)
        Else
            ' Fills the chart with generated data of 2 series and 5 items, the shape
            ' SampleDataAndSampleChartFillTheChart checks with other arguments.
            chart.SampleData(2, 5, 10, 200)
        End If
        ' Red is given through every colour route (series colours, pens, surface brush, pictures),
        ' so any style yields red pixels whichever route it draws with.
        chart.SeriesColor = {Red, Blue}
        chart.SeriesLineStyle = {New Pen(Red, 3), New Pen(Blue, 3)}
        chart.SurfaceBrushStyle = New SolidBrush(Red)
        Dim picture As New Bitmap(20, 20)
        Using g = Graphics.FromImage(picture)
            g.Clear(Red)
        End Using
        chart.SeriesPictures = {picture, picture}
        chart.RefreshChart()
        ' The threshold is low, so a style needs only to draw a few pixels of its data in red to
        ' pass.
        Assert.True(PixelsNear(chart.Image, Red) > 5)
    End Sub

    <Theory>
    <InlineData(STYLE2D3D.STYLE3D_LINE)>
    <InlineData(STYLE2D3D.STYLE3D_STACKED_AREA)>
    Public Sub ThreeDLinesAndAreasDrawASingleXValue(ByVal style As STYLE2D3D)
        Dim chart = NewChart(style)
        ' Two series of one item each; 20 must appear as a label, written with either decimal
        ' separator.
        chart.SeriesFromString = "10;20"
        Assert.Matches(">20[.,]00<", chart.CreateSVG(False))
    End Sub

    <Fact>
    Public Sub ThreeDSplineRibbonsEndAtTheirLastValue()
        Dim chart = NewChart(STYLE2D3D.STYLE3D_SPLINE)
        ' The blue middle series has 2 items between two grey series of 4, so no blue may appear
        ' in the clip of x 300-599.
        chart.SeriesFromString = "10,10,10,10;10,10;90,90,90,90"
        chart.SeriesColor = {Color.Gray, Blue, Color.Gray}
        chart.ShowSolidColors = True
        chart.ShowValues = False
        chart.ShowLegend = False
        chart.ShowDataTable = False
        chart.RefreshChart()
        ' The short series stops at item 2 and leaves the right half of the plot alone.
        Assert.Equal(0, PixelsNear(chart.Image.Clone(New Rectangle(300, 0, 300, 400), chart.Image.PixelFormat), Blue))
    End Sub

    <Fact>
    Public Sub RadarScaleLabelsRunFromTheMinimumToTheMaximum()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_RADAR)
        chart.SeriesFromString = "30,40,50"
        ' A fixed scale of 20-60 around data in 30-50 must still be labelled at both of its ends.
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
        chart.YAxisScaleMinimum = 20
        chart.YAxisScaleMaximum = 60
        Dim svg = chart.CreateSVG(False)
        Assert.Matches(">20[.,]00<", svg)
        Assert.Matches(">60[.,]00<", svg)
    End Sub

    <Fact>
    Public Sub ThreeDPieLeavesOutTheRingsWithNoRoom()
        ' The data table and each series' depth leave no height to some rings, or to all.
        For Each size In {New Integer() {400, 55, 3}, New Integer() {300, 30, 3}, New Integer() {200, 30, 1}, New Integer() {400, 40, 3}}
            Dim chart = NewChart(STYLE2D3D.STYLE3D_PIE)
            chart.Size = New Size(600, size(0))
            chart.Depth = size(1)
            chart.SeriesFromString = String.Join(";", Enumerable.Repeat("10,20,30,40", size(2)))
            Dim svg = chart.CreateSVG(False)
            ' At depth 40 the rings of series 0 and 1 fit.
            If size(1) = 40 Then Assert.Equal(2, Regex.Matches(svg, ">Item 1 \(10%\)<").Count)
        Next
    End Sub

    <Fact>
    Public Sub SeriesInAndValueUpdatesReachTheChart()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_LINE)
        ' Semicolons separate series and commas separate items, so series 1 holds 4 and 5.
        chart.SeriesFromString = "1,2,3;4,5"
        Assert.Equal(2, chart.Series.Length)
        Assert.Equal({1.0, 2.0, 3.0}, chart.Series(0).Cast(Of Double)())
        ' Series 1 item 1 goes from 5 to 50, which becomes the largest value, and the calculated
        ' maximum equals it.
        chart.UpdateValue(1, 1, 50.0)
        chart.RefreshChart()
        Assert.Equal(50.0, chart.YAxisScaleMaximumCalculated)

        chart.Style = STYLE2D3D.STYLE3D_XYZ_SCATTER
        ' An XYZ series holds {x, y, z} arrays; UpdateValueXYZ changes element 1, the y of point
        ' 1, from 2 to 1.5, and its screen position moves.
        chart.Series = {New ArrayList From {New Double() {0, 1, 0}, New Double() {1, 2, 1}}}
        chart.RefreshChart()
        Dim before = chart.GetScreenPositionByIndexes(0, 1)
        chart.UpdateValueXYZ(0, 1, 1.5)
        Assert.Equal(1.5, chart.Series(0)(1)(1))
        Assert.NotEqual(before, chart.GetScreenPositionByIndexes(0, 1))
    End Sub

    <Fact>
    Public Sub SampleDataAndSampleChartFillTheChart()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_XY)
        ' Arguments are series count, item count, minimum and maximum: 3 series of 7 points, with
        ' every y in 0-100.
        chart.SampleData(3, 7, 0, 100)
        Assert.Equal(3, chart.Series.Length)
        Assert.All(chart.Series, Sub(s) Assert.Equal(7, s.Count))
        Assert.All(chart.Series(0).Cast(Of Double()), Sub(p) Assert.InRange(p(1), 0, 100))
        ' SampleChart replaces the chart wholesale, switching the style to bar and setting the
        ' title as well as the data.
        chart.SampleChart(2)
        Assert.Equal(STYLE2D3D.STYLE2D_BAR, chart.Style)
        Assert.Equal("Random chart", chart.Title)
        Assert.NotEmpty(chart.Series)
    End Sub

    <Fact>
    Public Sub AppearanceSettingsAreDrawn()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30"
        chart.ShowDataTable = False
        chart.Title = "Quarterly sales"
        chart.YAxisTitle = "Units"
        chart.ShowLegend = True
        chart.SeriesLegend = {"North"}
        Dim svg = chart.CreateSVG(False)
        Assert.Contains(">Quarterly sales<", svg)
        Assert.Contains(">Units<", svg)
        Assert.Contains(">North<", svg)

        chart.ShowLegend = False
        chart.Title = ""
        Dim plain = chart.CreateSVG(False)
        Assert.DoesNotContain(">North<", plain)
        Assert.DoesNotContain(">Quarterly sales<", plain)

        ' A side legend beside the data table keeps the plot as wide as without the table.
        chart.ShowLegend = True
        chart.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_RIGHT
        ' The width of the first rect filled with an rgb colour is read as the width of the plot.
        Dim plotWidth = Function() Regex.Match(chart.CreateSVG(False), "<rect x=""\d+"" y=""\d+"" width=""(\d+)"" height=""\d+"" style=""fill:rgb\(").Groups(1).Value
        Dim withoutTable = plotWidth()
        chart.ShowDataTable = True
        Assert.Equal(withoutTable, plotWidth())

        ' Items 2 and 3 head the table's columns when it starts at the second item.
        chart.ItemsLegend = {"Q1", "Q2", "Q3"}
        chart.ShowItemsLegend = True
        chart.DataTableStartIndex = 2
        Dim table = chart.CreateSVG(False)
        ' Q1 appears once and Q3 twice; the second Q3 comes from the table heading, which starts
        ' at item 2.
        Assert.Equal(1, Regex.Matches(table, ">Q1<").Count)
        Assert.Equal(2, Regex.Matches(table, ">Q3<").Count)

        ' A transparency of 10 draws the grid image at 90 % of its strength.
        chart.GridBackgroundImage = New Bitmap(10, 10)
        Using g = Graphics.FromImage(chart.GridBackgroundImage)
            g.Clear(Red)
        End Using
        chart.GridBackgroundImageTransparency = 10
        chart.RefreshChart()
        ' The grid image must cover more than 20000 of the 240000 pixels in red.
        Assert.True(PixelsNear(chart.Image, Red) > 20000)
    End Sub

    <Fact>
    Public Sub ValueCaptionsShowTheFormattedValues()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10.5,20.25,30"
        chart.ShowDataTable = False
        chart.ShowValues = True
        chart.ValuesFormat = "0.0"
        Dim svg = chart.CreateSVG(False)
        ' "0.0" rounds 20.25 to 20.3 and pads 30 to 30.0.
        For Each caption In {">10.5<", ">20.3<", ">30.0<"}
            Assert.Contains(caption, svg)
        Next
        chart.ShowValues = False
        Assert.DoesNotContain(">30.0<", chart.CreateSVG(False))
    End Sub

    <Fact>
    Public Sub AddedChartsAreDrawnOverTheFirst()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30"
        chart.SeriesColor = {Blue}
        chart.ShowSolidColors = True
        ' The added chart's series colour is grey but its pen is red, so red pixels can only come
        ' from the added line.
        Dim line As New CrossingCharts With {.Style = STYLE2D3D.STYLE2D_LINE, .SeriesFromString = "30,10,20", .SeriesColor = {Color.Gray}}
        line.SeriesLineStyle = {New Pen(Red, 4)}
        chart.ChartAdd(line)
        Assert.Equal(2, chart.ChartCount())
        ' ChartItem is counted from 1 here: the chart itself is item 1 and the added chart item 2,
        ' which ChartRemove(2) removes again.
        Assert.Same(line, chart.ChartItem(2))
        chart.RefreshChart()
        Assert.True(PixelsNear(chart.Image, Red) > 50)
        chart.ChartRemove(2)
        Assert.Equal(1, chart.ChartCount())
        chart.RefreshChart()
        Assert.Equal(0, PixelsNear(chart.Image, Red))
    End Sub

    <Fact>
    Public Sub ItemColoursAndPositionsFollowTheItem()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30;15,25,35"
        chart.SeriesColor = {Blue, Color.Lime}
        chart.ShowSolidColors = True
        chart.RefreshChart()
        Dim bluePixels = PixelsNear(chart.Image, Blue), limePixels = PixelsNear(chart.Image, Color.Lime)
        ' Recolours series 0 item 1, the bar of value 20; series 1 (lime) must stay pixel for
        ' pixel the same.
        chart.ItemColorSet(0, 1, Red)
        Assert.Equal(Red.ToArgb(), chart.ItemColorGet(0, 1).ToArgb())
        chart.RefreshChart()
        Assert.True(PixelsNear(chart.Image, Red) > 1000)
        ' The other bars keep their series colours.
        Assert.True(PixelsNear(chart.Image, Blue) > bluePixels / 2)
        Assert.Equal(limePixels, PixelsNear(chart.Image, Color.Lime))
        chart.ItemColorRemove(0, 1)
        chart.RefreshChart()
        Assert.Equal(0, PixelsNear(chart.Image, Red))
        ' Removing the item colour gives back exactly the blue count taken before it was set.
        Assert.Equal(bluePixels, PixelsNear(chart.Image, Blue))

        chart.Style = STYLE2D3D.STYLE3D_XYZ_SCATTER
        chart.Series = {New ArrayList From {New Double() {0, 0, 0}, New Double() {4, 4, 4}}}
        chart.RefreshChart()
        Assert.Equal(chart.GetScreenPositionByXYZValues(4, 4, 4), chart.GetScreenPositionByIndexes(0, 1))
        ' Asking for item 5 of a two-point series gives (-1, -1).
        Assert.Equal(New Point(-1, -1), chart.GetScreenPositionByIndexes(0, 5))
    End Sub

    <Fact>
    Public Sub HostDrawsThroughThePaintEventsAndIntoSvg()
        Dim chart = NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30"
        Dim before = 0, after = 0
        ' CreateSVG raises both events; what the AfterPaint handler draws reaches the SVG as a
        ' rect and a text element, and Image as at least 40 by 30 red pixels.
        AddHandler chart.BeginPaint, Sub(g) before += 1
        AddHandler chart.AfterPaint, Sub(g)
                                         after += 1
                                         g.FillRectangle(New SolidBrush(Red), New Rectangle(5, 5, 40, 30))
                                         g.DrawString("host note", New Font("DejaVu Sans", 10), New SolidBrush(Color.Black), 5, 50)
                                     End Sub
        Dim svg = chart.CreateSVG(False)
        Assert.True(before > 0 AndAlso after > 0)
        Assert.Contains(">host note<", svg)
        Assert.Contains("<rect x=""5"" y=""5"" width=""40"" height=""30"" style=""fill:rgb(200,30,40)", svg)
        Assert.True(PixelsNear(chart.Image, Red) >= 40 * 30)
    End Sub
End Class
