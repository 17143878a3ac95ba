Imports System.IO

Public Class DataTests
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
End Class
