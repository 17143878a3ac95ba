Imports System.Drawing.Imaging
Imports System.IO

Public Class ExportTests
    Private Shared Function FramePng(ByVal img As Image, ByVal index As Integer) As String
        img.SelectActiveFrame(FrameDimension.Time, index)
        Using copy As New Bitmap(img), ms As New MemoryStream()
            copy.Save(ms, ImageFormat.Png)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    <Fact>
    Public Sub AnimatedGifHasOneDistinctFrameEachStep()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30;15,25,35"
        chart.RefreshChart()
        Dim gif As Image = chart.CreateAnimatedGIF(4, 50, True, STYLEANIMATION.STYLEANIMATION_RISE)
        Assert.Equal(5, gif.GetFrameCount(FrameDimension.Time))
        Dim frames = Enumerable.Range(0, 5).Select(Function(i) FramePng(gif, i)).ToList()
        Assert.Equal(5, frames.Distinct().Count())

        Dim ms As New MemoryStream()
        gif.Save(ms, ImageFormat.Gif)
        ms.Position = 0
        Assert.Equal(5, Image.FromStream(ms).GetFrameCount(FrameDimension.Time))
    End Sub
End Class
