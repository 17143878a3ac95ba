Imports System.Text.RegularExpressions

Public Class ChartTests
    Friend Shared Function NewChart(ByVal style As STYLE2D3D) As CrossingCharts
        Dim chart As New CrossingCharts()
        chart.Size = New Size(600, 400)
        chart.Style = style
        Return chart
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
        Assert.Equal(6, bars.Count)
        ' Series 0 holds 10, 20, 30 and series 1 15, 25, 35: drawn item by item, both series.
        Assert.Equal(bars.OrderBy(Function(h) h).ToList(), {bars(0), bars(3), bars(1), bars(4), bars(2), bars(5)}.ToList())
    End Sub
End Class
