Imports System.IO

''' <summary>Data in: SeriesFactory, the Excel workbook and the DataGridView binding.</summary>
Public Class DataTests
    <Fact>
    Public Sub SeriesFactoryBuildsSeriesWithTheirLegendsColoursAndTooltips()
        Dim factory As New SeriesFactory()
        ' ItemLegend, ItemColor and AddToolTip each apply to the value added just before them.
        factory.AddValue(3) : factory.ItemLegend("Jan") : factory.ItemColor(ChartTests.Red) : factory.AddToolTip("three")
        factory.AddValue(5) : factory.ItemLegend("Feb") : factory.ItemColor(ChartTests.Blue) : factory.AddToolTip("five")
        ' NewSerie starts series 1; its item 1 (6) gets no colour, so ItemColorGet returns an
        ' empty colour for it.
        factory.NewSerie()
        factory.AddValue(4) : factory.ItemColor(ChartTests.Red)
        factory.AddValue(6)
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        factory.ApplyTo(chart)
        Assert.Equal({3.0, 5.0}, chart.Series(0).Cast(Of Double)())
        Assert.Equal({4.0, 6.0}, chart.Series(1).Cast(Of Double)())
        Assert.Equal({"Jan", "Feb"}, chart.ItemsLegend.Take(2))
        Assert.Equal(ChartTests.Blue.ToArgb(), chart.ItemColorGet(0, 1).ToArgb())
        Assert.True(chart.ItemColorGet(1, 1).IsEmpty)
        Assert.Equal("five", chart.HotSpotTooltips(0)(1))

        Dim curve As New SeriesFactory()
        ' x runs from 0 to 4 in steps of 1, giving 5 points of {x, x * x}; point 4 is {4, 16}.
        curve.AddPoints(0, 4, 1, Function(x) x * x)
        Assert.Equal(5, curve.Series(0).Count)
        Assert.Equal({4.0, 16.0}, curve.Series(0)(4))
        Dim tasks As New SeriesFactory()
        tasks.AddTask(#1/1/2024#, #1/9/2024#, 0.25)
        ' A task is stored as one object array: start, end and the fraction.
        Assert.Equal(New Object() {#1/1/2024#, #1/9/2024#, 0.25}, tasks.Series(0)(0))
    End Sub

    <Fact>
    Public Sub SeriesFactoryItemsWithoutAColourTakeTheSeriesColour()
        Dim factory As New SeriesFactory()
        ' ItemColor follows the third AddValue, so only item 2 (30) gets red, and items 0 and 1
        ' fall back to the blue series colour.
        factory.AddValue(10) : factory.AddValue(20) : factory.AddValue(30) : factory.ItemColor(ChartTests.Red)
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesColor = {ChartTests.Blue}
        chart.ShowSolidColors = True
        factory.ApplyTo(chart)
        ' Bar 1 (20) stands in the series colour, bar 2 (30) in its own.
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Blue) > 3000)
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Red) > 3000)
    End Sub

    <Fact>
    Public Sub SeriesFactoryCaptionsFollowTheValuesFromTheFirst()
        Dim factory As New SeriesFactory()
        For Each v In {10, 20, 30}
            factory.AddValue(v)
        Next
        For Each caption In {"a $$", "b $$", "c $$"}
            ' Captions are added after all the values and are matched to them from item 0 on, with
            ' $$ replaced by the value written with two decimals.
            factory.AddValueCaption(caption)
        Next
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.ShowDataTable = False
        factory.ApplyTo(chart)
        Dim svg = chart.CreateSVG(False)
        For Each caption In {">a 10.00<", ">b 20.00<", ">c 30.00<"}
            Assert.Contains(caption, svg)
        Next
    End Sub

    <Fact>
    Public Sub GenerateMeshTurnsPointsIntoTriangles()
        Dim factory As New SeriesFactory()
        For Each p In {New Double() {0, 1, 0}, New Double() {10, 2, 0}, New Double() {0, 3, 10}, New Double() {10, 4, 10}}
            factory.AddPoint(p(0), p(1), p(2))
        Next
        factory.GenerateMesh()
        ' Four corners of a square give two triangles, three corners each.
        Assert.Equal(6, factory.Series(0).Count)
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE)
        ' A solid red surface brush lets the drawn triangles be counted as red pixels.
        chart.SurfaceBrushStyle = New SolidBrush(ChartTests.Red)
        factory.ApplyTo(chart)
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Red) > 100)
    End Sub

    <Fact>
    Public Sub PointsFromWorkbookBecomeSeriesAndDrawAsXyzScatter()
        Dim factory As New SeriesFactory()
        factory.AddPointsFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "points.xls"))
        ' Sheet1: (0,1,2,3), (0,4,5,6), (1,7,8,9) and a row with text in X, which is skipped.
        Assert.Equal(2, factory.Series.Length)
        Assert.Equal({1.0, 2.0, 3.0}, factory.Series(0)(0))
        Assert.Equal({4.0, 5.0, 6.0}, factory.Series(0)(1))
        Assert.Equal(2, factory.Series(0).Count)
        Assert.Equal({7.0, 8.0, 9.0}, factory.Series(1)(0))
        Assert.Equal(1, factory.Series(1).Count)

        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        factory.ApplyTo(chart)
        Dim svg As String = chart.CreateSVG(False)
        For Each caption In {"1.00:2.00:3.00", "4.00:5.00:6.00", "7.00:8.00:9.00"}
            Assert.Contains(caption, svg)
        Next
    End Sub

    <Fact>
    Public Sub WorkbookWithoutSeriesZeroLeavesItEmpty()
        Dim factory As New SeriesFactory()
        ' Sheet1: (1,1,2,3), (2,4,5,6), (1,7,8,9).
        factory.AddPointsFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "series1and2.xls"))
        ' Series indices 1 and 2 give an array of 3, and series 0 is left empty; within a series
        ' the points keep the order of the rows.
        Assert.Equal(3, factory.Series.Length)
        Assert.Empty(factory.Series(0))
        Assert.Equal({New Double() {1, 2, 3}, New Double() {7, 8, 9}}, factory.Series(1).Cast(Of Double()))
        Assert.Equal({New Double() {4, 5, 6}}, factory.Series(2).Cast(Of Double()))
    End Sub

    Private Shared Function Grid(ByVal host As Form, ByVal rows()() As Object) As DataGridView
        ' With AllowUserToAddRows off, the grid holds exactly the given rows, one column for each
        ' cell of the first row.
        Dim view As New DataGridView With {.AllowUserToAddRows = False, .Dock = DockStyle.Bottom}
        host.Controls.Add(view)
        For c = 0 To rows(0).Length - 1
            view.Columns.Add("c" & c, "C" & c)
        Next
        For Each row In rows
            view.Rows.Add(row)
        Next
        Return view
    End Function

    <Fact>
    Public Sub DataGridViewFeedsTheChartAndTakesItsEdits()
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_BAR)
        ' The grid is placed on the chart's host form.
        Dim view = Grid(chart.Host, {New Object() {1, 2, 3}, New Object() {4, 5, 6}})
        chart.DataSourceMode = DATASOURCE_SCHEME.CELL_VALUES
        chart.DataSource = view
        ' A row is a series, its cells the items.
        Assert.Equal({1.0, 2.0, 3.0}, chart.Series(0).Cast(Of Double)())
        Assert.Equal({4.0, 5.0, 6.0}, chart.Series(1).Cast(Of Double)())

        ' The DataGridView indexer takes column first, so this is row 1, column 2, which the chart
        ' reads as series 1 item 2 without a reload.
        view(2, 1).Value = 9
        Assert.Equal(9.0, chart.Series(1)(2))

        chart.RefreshChart()
        chart.SelectionAddItem(0, 1)
        ' Series 0 item 1 (2) is selected, and adding 10 to it writes 12 back into row 0, column 1
        ' of the grid.
        chart.SelectionOpAdd(0, 10)
        Assert.Equal(12.0, Val(view(1, 0).Value))
        chart.DataSourceReload()
        Assert.Equal(12.0, chart.Series(0)(1))

        chart.RefreshChart()
        ' Making a cell current selects the matching item, series 1 item 2, and only that one.
        view.CurrentCell = view(2, 1)
        Assert.True(chart.SelectionContains(1, 2))
        Assert.Equal(1, chart.SelectionItems.Count)

        ' An empty cell reads as 0.
        view(2, 1).Value = DBNull.Value
        chart.DataSourceReload()
        Assert.Equal(0.0, chart.Series(1)(2))
    End Sub

    <Fact>
    Public Sub DataSourceModesReadTheGridTheirOwnWay()
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_XY)
        Dim view = Grid(chart.Host, {New Object() {1, 10}, New Object() {2, 20}})
        chart.DataSource = view
        chart.DataSourceMode = DATASOURCE_SCHEME.XY
        Assert.Single(chart.Series)
        ' In XY mode each row is one point {x, y}, so the two rows form a single series.
        Assert.Equal({2.0, 20.0}, chart.Series(0)(1))

        view.Columns(0).HeaderCell.Value = "5"
        view.Columns(1).HeaderCell.Value = "6"
        view.Rows(0).HeaderCell.Value = "7"
        view.Rows(1).HeaderCell.Value = "8"
        chart.Style = STYLE2D3D.STYLE3D_XYZ_SURFACE
        chart.DataSourceMode = DATASOURCE_SCHEME.XZ_HEADERS_Y_CELLS
        ' One series a row: x from the column header, y from the cell, z from the row header.
        Assert.Equal(2, chart.Series.Length)
        ' Row 1, column 1: x 6 from the column header, y 20 from the cell, z 8 from the row
        ' header.
        Assert.Equal({6.0, 20.0, 8.0}, chart.Series(1)(1))

        chart.DataSourceMode = DATASOURCE_SCHEME.NONE
        view(1, 1).Value = 99
        ' With mode NONE, grid edits no longer reach the series, which keep their earlier values.
        Assert.Equal({6.0, 20.0, 8.0}, chart.Series(1)(1))
    End Sub

    <Fact>
    Public Sub EmptyCellsAreLeftOutOfSurfacesOnlyWhenHidden()
        Dim chart As New TestChart(STYLE2D3D.STYLE3D_XYZ_SURFACE)
        chart.SurfaceBrushStyle = New SolidBrush(ChartTests.Red)
        chart.ShowValues = False
        ' Row 0, column 0 is left empty; the other cells hold 6-9, and the headers 0-2 give x and
        ' z.
        Dim view = Grid(chart.Host, {New Object() {Nothing, 6, 7}, New Object() {6, 7, 8}, New Object() {7, 8, 9}})
        For i = 0 To 2
            view.Columns(i).HeaderCell.Value = CStr(i)
            view.Rows(i).HeaderCell.Value = CStr(i)
        Next
        chart.SurfaceHideEmptyValues = True
        chart.DataSourceMode = DATASOURCE_SCHEME.XZ_HEADERS_Y_CELLS
        chart.DataSource = view
        chart.RefreshChart()
        ' With empty values hidden, the empty cell plays no part in the scale, so the scale runs
        ' 6-9.
        Assert.Equal({6.0, 9.0}, {chart.YAxisScaleMinimumCalculated, chart.YAxisScaleMaximumCalculated})
        Dim hidden = ChartTests.PixelsNear(chart.Image, ChartTests.Red)

        chart.SurfaceHideEmptyValues = False
        chart.RefreshChart()
        ' Shown, the empty cell reads as 0, which pulls the scale minimum down to 0.
        Assert.Equal({0.0, 0.0, 0.0}, chart.Series(0)(0))
        Assert.Equal(0.0, chart.YAxisScaleMinimumCalculated)
        ' The quad at the empty corner is drawn again.
        Assert.True(ChartTests.PixelsNear(chart.Image, ChartTests.Red) > hidden)
    End Sub
End Class
