Public Class InteractionTests
    Private Shared Function XyzChart() As TestChart
        Dim chart As New TestChart(STYLE2D3D.STYLE3D_XYZ_SCATTER)
        chart.HotSpotsEnabled = True
        chart.Series = New ArrayList() {New ArrayList From {New Double() {0, 0, 0}, New Double() {10, 5, 0}}, New ArrayList From {New Double() {0, 10, 10}, New Double() {10, 2, 10}}}
        chart.RefreshChart()
        Return chart
    End Function

    <Fact>
    Public Sub HoverRaisesValueMouseOverForTheItemUnderThePointer()
        Dim chart = XyzChart()
        Dim over As New List(Of Integer())
        AddHandler chart.ValueMouseOver, Sub(g, s, i) over.Add({s, i})
        chart.MouseAt(chart.GetScreenPositionByIndexes(1, 1))
        Assert.Equal({New Integer() {1, 1}}, over)
    End Sub

    <Fact>
    Public Sub ClickSelectsTheItemAndRaisesValueClick()
        Dim chart = XyzChart()
        Dim clicked As New List(Of Integer())
        AddHandler chart.ValueClick, Sub(g, s, i) clicked.Add({s, i})
        Dim p = chart.GetScreenPositionByIndexes(0, 1)
        chart.MouseAt(p)
        chart.ClickAt(p)
        Assert.Equal({New Integer() {0, 1}}, clicked)
        Assert.True(chart.SelectionContains(0, 1))
        Assert.Equal(1, chart.SelectionItems.Count)
    End Sub
End Class
