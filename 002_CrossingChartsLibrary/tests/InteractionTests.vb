''' <summary>The mouse, the selection and editing, zoom, rotation and the built-in menu.</summary>
Public Class InteractionTests
    ''' <summary>
    ''' Series 0 lies at z = 0 and series 1 at z = 10, two points each. The chart is refreshed so
    ''' that hot spots and screen positions are ready for the tests.
    ''' </summary>
    Private Shared Function XyzChart() As TestChart
        Dim chart As New TestChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        chart.HotSpotsEnabled = True
        chart.Series = {New ArrayList From {New Double() {0, 0, 0}, New Double() {10, 5, 0}}, New ArrayList From {New Double() {0, 10, 10}, New Double() {10, 2, 10}}}
        chart.RefreshChart()
        Return chart
    End Function

    ''' <summary>
    ''' Two series of three bars with hot spots on, giving a 2 × 3 grid of (series, item) pairs.
    ''' </summary>
    Private Shared Function BarChart() As TestChart
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_BAR)
        chart.HotSpotsEnabled = True
        chart.SeriesFromString = "10,20,30;15,25,35"
        chart.RefreshChart()
        Return chart
    End Function

    <Fact>
    Public Sub HoverRaisesValueMouseOverForTheItemUnderThePointer()
        Dim chart = XyzChart()
        Dim over As New List(Of Integer())
        AddHandler chart.ValueMouseOver, Sub(g, s, i) over.Add({s, i})
        ' Hovering exactly over item 1 of series 1 must raise exactly one ValueMouseOver, with the
        ' pair {series, item}.
        chart.MouseAt(chart.GetScreenPositionByIndexes(1, 1))
        Assert.Equal({New Integer() {1, 1}}, over)
        Assert.Equal(1, chart.ActiveItem.seriesIndex)
        ' A corner away from every item must clear ActiveItem back to Nothing.
        chart.MouseAt(New Point(2, 2))
        Assert.Null(chart.ActiveItem)
    End Sub

    <Fact>
    Public Sub StackedSplineAreaHotSpotsCarryTheirOwnItem()
        Dim chart As New TestChart(STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA)
        chart.HotSpotsEnabled = True
        chart.SeriesFromString = "10,20,30"
        chart.RefreshChart()
        Dim items As New SortedSet(Of Integer)
        AddHandler chart.ValueMouseOver, Sub(g, s, i) items.Add(i)
        ' Sweeps the whole control on a 4-pixel grid. The sorted set keeps each distinct item
        ' index reported, so each of the three items must be reachable, and no hot spot may report
        ' an index that does not exist.
        For x = 0 To chart.Width Step 4
            For y = 0 To chart.Height Step 4
                chart.MouseAt(New Point(x, y))
            Next
        Next
        Assert.Equal({0, 1, 2}, items)
    End Sub

    <Fact>
    Public Sub ClickSelectsTheItemAndRaisesItsEvents()
        Dim chart = XyzChart()
        Dim events As New List(Of String)
        AddHandler chart.ValueClick, Sub(g, s, i) events.Add("click " & s & "," & i)
        Dim p = chart.GetScreenPositionByIndexes(0, 1)
        ' Hovering first makes the item active, so the click that follows raises only ValueClick.
        chart.MouseAt(p)
        chart.ClickAt(p)
        Assert.Equal({"click 0,1"}, events)
        ' The click leaves exactly that item in the selection.
        Assert.True(chart.SelectionContains(0, 1))
        Assert.Equal(1, chart.SelectionItems.Count)
        ' A click with no item hovered first finds the item itself and offers it to the host.
        AddHandler chart.SelectionMouseAdd, Sub(g, s, i, ByRef cancel) events.Add("add " & s & "," & i)
        chart.MouseAt(New Point(2, 2))
        ' The pointer is over empty space, so the click has to locate (1,0) itself. The expected
        ' order is "add" before "click".
        chart.ClickAt(chart.GetScreenPositionByIndexes(1, 0))
        Assert.Equal({"click 0,1", "add 1,0", "click 1,0"}, events)
        Assert.True(chart.SelectionContains(1, 0))
    End Sub

    <Fact>
    Public Sub SelectionApiMovesGrowsAndClears()
        Dim chart = BarChart()
        chart.SelectionAddItem(0, 0)
        ' (0,0) becomes (1,0) and (0,0) is dropped, so with False the selection moves rather than
        ' being extended.
        chart.SelectionMoveRight(1, False)
        Assert.True(chart.SelectionContains(1, 0))
        Assert.False(chart.SelectionContains(0, 0))
        ' Moving by (0, 2) from (1,0) lands on (1,2).
        chart.SelectionMove(0, 2, False)
        Assert.True(chart.SelectionContains(1, 2))
        chart.SelectionGrow(1)
        ' Four items equals the 3 × 3 block around (1,2) clipped to the 2-series × 3-item grid:
        ' series 0–1 by items 1–2.
        Assert.Equal(4, chart.SelectionItems.Count)
        chart.SelectionClear()
        Assert.Empty(chart.SelectionItems)
        chart.SelectionMaxCount = 1
        chart.SelectionAddItem(0, 0)
        ' With SelectionMaxCount at 1, the second add leaves the selection at a single item.
        chart.SelectionAddItem(0, 1)
        Assert.Single(chart.SelectionItems)
    End Sub

    ''' <summary>
    ''' With no effective limit, all four points fall in the dragged rectangle; a maximum of 2 caps
    ''' the result at 2.
    ''' </summary>
    <Theory, InlineData(99, 4), InlineData(2, 2)>
    Public Sub RectangleDragSelectsTheSpannedItemsUpToTheMaximum(ByVal maxCount As Integer, ByVal selected As Integer)
        Dim chart = XyzChart()
        chart.EnableRectangularSelectionOnDrag = True
        chart.SelectionMaxCount = maxCount
        Dim first = chart.GetScreenPositionByIndexes(0, 0), last = chart.GetScreenPositionByIndexes(1, 1)
        ' The drag needs this order: hover, press, move with the left button held, release.
        chart.MouseAt(first)
        chart.OnMouseDownAt(first)
        chart.MouseAt(last, MouseButtons.Left)
        chart.OnMouseUpAt(last)
        Assert.Equal(selected, chart.SelectionItems.Count)
    End Sub

    <Fact>
    Public Sub SelectedItemsAreEditedUnlessLocked()
        Dim chart = BarChart()
        chart.SelectionAddItem(0, 0)
        chart.SelectionAddItem(0, 1)
        chart.ItemLockedSet(0, 1, True)
        Assert.True(chart.ItemIsLocked(0, 1))
        ' Adds 5 to the selected items: item 0 goes from 10 to 15, while locked item 1 stays at
        ' 20.
        chart.SelectionOpAdd(0, 5)
        Assert.Equal(15.0, chart.Series(0)(0))
        Assert.Equal(20.0, chart.Series(0)(1))
        ' Item 0 goes from 15 to 30; the locked item is skipped again.
        chart.SelectionOpMultiply(1, 2)
        Assert.Equal(30.0, chart.Series(0)(0))
        chart.ItemLockedSet(0, 1, False)
        ' The last argument caps the result: item 0 would be 30 + 1 = 31 and ends at 25, while the
        ' now-unlocked item 1 becomes 20 + 1 = 21.
        chart.SelectionOpAdd(0, 1, Double.MinValue, Double.MaxValue, 0, 25)
        Assert.Equal(25.0, chart.Series(0)(0))
        Assert.Equal(21.0, chart.Series(0)(1))
    End Sub

    <Fact>
    Public Sub ItemsLockedBeforeTheChartIsShownStayLocked()
        Dim host As New Form With {.ClientSize = New Size(600, 400), .ShowInTaskbar = False}
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        host.Controls.Add(chart)
        chart.SeriesFromString = "10,20,30"
        chart.RefreshChart()
        ' The lock is set while the host form has not yet been shown.
        chart.ItemLockedSet(0, 1, True)
        chart.SelectionAddItem(0, 0)
        chart.SelectionAddItem(0, 1)
        chart.SelectionOpAdd(0, 5)
        ' Only item 0 changes (10 to 15): item 1 is locked, and item 2 was never selected.
        Assert.Equal({15.0, 20.0, 30.0}, chart.Series(0).Cast(Of Double)())
        ' Showing the form creates the control's window, and the lock set earlier must survive
        ' that.
        host.Show()
        Assert.True(chart.ItemIsLocked(0, 1))
    End Sub

    <Fact>
    Public Sub DraggingAnItemMovesItsValueAndRaisesTheDragEvents()
        Dim chart = XyzChart()
        Dim events As New List(Of String)
        AddHandler chart.SelectionDragStart, Sub(g) events.Add("start")
        AddHandler chart.SelectionDragEnd, Sub(g) events.Add("end")
        Dim p = chart.GetScreenPositionByIndexes(0, 1)
        ' Stores item 1's y value (5) before the drag.
        Dim before As Double = chart.Series(0)(1)(1)
        chart.MouseAt(p)
        chart.OnMouseDownAt(p)
        ' Moving 40 pixels up the screen means a larger y value, so the value must grow.
        chart.MouseAt(New Point(p.X, p.Y - 40), MouseButtons.Left)
        chart.OnMouseUpAt(New Point(p.X, p.Y - 40))
        Assert.Equal({"start", "end"}, events)
        Assert.True(CDbl(chart.Series(0)(1)(1)) > before)
    End Sub

    <Fact>
    Public Sub ZoomNarrowsTheAxesAndRestoreWidensThemAgain()
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_XY)
        chart.Series = {New ArrayList From {New Double() {0, 0}, New Double() {100, 50}}}
        chart.ZoomEnabled = True
        Dim span, ySpan As Double
        ' Each paint records the current x and y axis spans, so the asserts read whatever the last
        ' paint drew.
        AddHandler chart.AfterPaint, Sub(g)
                                         span = chart.XAxisScaleMaximumCalculated - chart.XAxisScaleMinimumCalculated
                                         ySpan = chart.YAxisScaleMaximumCalculated - chart.YAxisScaleMinimumCalculated
                                     End Sub
        chart.RefreshChart()
        Assert.Equal(100.0, span)
        chart.ZoomFactor = 2
        ' The zoom does not show up in the very next statement. Pumping messages for about 400 ms
        ' lets pending repaints run before the spans are read.
        For i = 1 To 40
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
        Assert.Equal(2.0, chart.ZoomFactor, 1)
        ' A factor of 2 halves the 100-wide x span to about 50; the range 45–55 allows for
        ' rounding of the scale.
        Assert.InRange(span, 45, 55)
        chart.ZoomRestore()
        chart.RefreshChart()
        Assert.Equal(1.0, chart.ZoomFactor)
        Assert.Equal(100.0, span)
        Dim wheel = chart.ZoomFactor
        ' One wheel notch (delta 120) must raise the zoom factor above the restored value of 1.
        chart.Wheel(New Point(100, 100), 120)
        For i = 1 To 40
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
        Assert.True(chart.ZoomFactor > wheel)
        ' Ranges away from zero narrow around their centres too.
        chart.ZoomRestore()
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC
        ' The x data runs 100–200 and the y data 20–70, away from zero, so halving has to shrink
        ' around the centre rather than toward zero.
        chart.Series = {New ArrayList From {New Double() {100, 20}, New Double() {200, 70}}}
        chart.RefreshChart()
        Dim fullY = ySpan
        chart.ZoomFactor = 2
        For i = 1 To 40
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
        Assert.InRange(span, 45, 55)
        ' ySpan must become about half of the automatic y span recorded before zooming.
        Assert.InRange(ySpan, fullY * 0.45, fullY * 0.55)
    End Sub

    <Fact>
    Public Sub ZoomStartsFromTheDataAfterRestoreOrWhenSwitchedOnLate()
        Dim chart As New TestChart(STYLE2D3D.STYLE2D_XY)
        chart.Series = {New ArrayList From {New Double() {0, 0}, New Double() {100, 50}}}
        Dim axis As Double() = Nothing
        ' Records the x axis minimum and maximum on every paint.
        AddHandler chart.AfterPaint, Sub(g) axis = {chart.XAxisScaleMinimumCalculated, chart.XAxisScaleMaximumCalculated}
        chart.RefreshChart()
        ' Zoom is switched on only after the chart has already been painted once.
        chart.ZoomEnabled = True
        Dim zoomIn = Sub()
                         chart.Wheel(New Point(300, 200), 120)
                         For i = 1 To 40
                             Application.DoEvents()
                             Threading.Thread.Sleep(10)
                         Next
                         ' After a wheel step, the x range must be narrower than the data's 100
                         ' but at least 10, and lie inside 0..100.
                         Assert.InRange(axis(1) - axis(0), 10, 99)
                         Assert.True(axis(0) >= 0 AndAlso axis(1) <= 100, String.Join("..", axis))
                     End Sub
        zoomIn()
        ' After restoring, the next zoom must again start from the data's range.
        chart.ZoomRestore()
        zoomIn()
    End Sub

    <Fact>
    Public Sub DraggingOutsideItemsRotatesA3dChart()
        Dim chart = XyzChart()
        Dim angle = chart.YAxisAngle
        ' (5,5) lies away from every item, so the drag rotates the chart instead of moving a
        ' value.
        chart.MouseAt(New Point(5, 5))
        chart.OnMouseDownAt(New Point(5, 5))
        chart.MouseAt(New Point(35, 5), MouseButtons.Left)
        chart.OnMouseUpAt(New Point(35, 5))
        ' A 30-pixel horizontal drag must turn YAxisAngle by 30 degrees (30 × π / 180 radians),
        ' one degree per pixel.
        Assert.Equal(angle + 30 * Math.PI / 180, chart.YAxisAngle, 6)
        chart.RotationReset()
        ' RotationReset returns YAxisAngle to this fixed value, whatever the earlier drag did.
        Assert.Equal(0.6283184885978699, chart.YAxisAngle, 6)
    End Sub

    <Fact>
    Public Sub ContextMenuSwitchesStylesInEitherLanguage()
        Dim chart = BarChart()
        ' The built-in menu is checked only with BuiltinDialogAllowed set.
        chart.BuiltinDialogAllowed = True
        Dim header = chart.ContextMenu.MenuItems(0).Text
        Assert.Equal("--- Customize chart ---", header)
        ' The entry is found by the chart's own style name, so the test does not depend on that
        ' wording.
        Dim pie = FindItem(chart.ContextMenu.MenuItems, chart.GetChartStyleName(STYLE2D3D.STYLE2D_PIE))
        pie.PerformClick()
        Assert.Equal(STYLE2D3D.STYLE2D_PIE, chart.Style)

        ' Changing the language must rebuild the menu's texts; the header and the bar entry are
        ' then looked up by their Spanish text.
        chart.BuiltinDialogLanguage = LANGUAGE.LANG_SPANISH
        Assert.Equal("--- Personalizar gráfica ---", chart.ContextMenu.MenuItems(0).Text)
        FindItem(chart.ContextMenu.MenuItems, "2D Barras").PerformClick()
        Assert.Equal(STYLE2D3D.STYLE2D_BAR, chart.Style)
    End Sub

    ''' <summary>
    ''' Searches depth-first through each item and its submenus, and returns the first item whose
    ''' text matches exactly, or Nothing.
    ''' </summary>
    Private Shared Function FindItem(ByVal items As Menu.MenuItemCollection, ByVal text As String) As MenuItem
        For Each item As MenuItem In items
            If item.Text = text Then Return item
            Dim found = FindItem(item.MenuItems, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
End Class
