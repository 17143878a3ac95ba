Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

''' <summary>Exports (PNG, PDF, animated GIF), settings and animation.</summary>
Public Class ExportTests
    Private Shared Function BarChart() As CrossingCharts
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30;15,25,35"
        chart.RefreshChart()
        Return chart
    End Function

    Private Shared Function FramePng(ByVal img As Image, ByVal index As Integer) As String
        img.SelectActiveFrame(FrameDimension.Time, index)
        Using copy As New Bitmap(img), ms As New MemoryStream()
            copy.Save(ms, ImageFormat.Png)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    <Fact>
    Public Sub ImageIsDrawnAtTheChosenResolutionAndSavesAsPng()
        Dim chart = BarChart()
        Assert.Equal(New Size(600, 400), chart.Image.Size)
        chart.Resolution = 144
        Assert.Equal(New Size(1200, 800), chart.Image.Size)
        Using ms As New MemoryStream()
            chart.Image.Save(ms, ImageFormat.Png)
            ms.Position = 0
            Using png As New Bitmap(ms)
                Assert.Equal(chart.Image.Size, png.Size)
                Assert.Equal(chart.Image.GetPixel(600, 400).ToArgb(), png.GetPixel(600, 400).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PdfHoldsTheChartImageOnOnePage()
        Dim chart = BarChart()
        For Each pdf In {chart.CreatePDF(STYLE_ORIENTATION.ORIENTATION_LANDSCAPE, 50, True), chart.CreatePDF_ReportSheet(30)}
            Dim text = Encoding.ASCII.GetString(pdf)
            Assert.StartsWith("%PDF-", text)
            Assert.Contains("/Subtype/Image", text)
            Assert.Single(RegularExpressions.Regex.Matches(text, "/Type/Page\b").Cast(Of Object)())
            Assert.Contains("%%EOF", text)
        Next
    End Sub

    <Fact>
    Public Sub AnimatedGifHasOneDistinctFrameEachStep()
        Dim chart = BarChart()
        Dim gif As Image = chart.CreateAnimatedGIF(4, 50, True, STYLEANIMATION.STYLEANIMATION_RISE)
        Assert.Equal(5, gif.GetFrameCount(FrameDimension.Time))
        Dim frames = Enumerable.Range(0, 5).Select(Function(i) FramePng(gif, i)).ToList()
        Assert.Equal(5, frames.Distinct().Count())

        Dim ms As New MemoryStream()
        gif.Save(ms, ImageFormat.Gif)
        ms.Position = 0
        Assert.Equal(5, Image.FromStream(ms).GetFrameCount(FrameDimension.Time))
    End Sub

    <Fact>
    Public Sub SettingsTravelToAnotherChart()
        Dim chart = BarChart()
        chart.Title = "Exported"
        chart.Style = STYLE2D3D.STYLE2D_LINE
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
        chart.YAxisScaleMaximum = 80
        Dim settings = chart.Settings().GetSettings(False)

        Dim other = ChartTests.NewChart(STYLE2D3D.STYLE2D_PIE)
        other.SettingsFromString = settings
        Assert.Equal("Exported", other.Title)
        Assert.Equal(STYLE2D3D.STYLE2D_LINE, other.Style)
        Assert.Equal(80.0, other.YAxisScaleMaximum)
        Assert.Null(other.Series)
        other.Settings().Apply(settings, False)
        Assert.Equal({10.0, 20.0, 30.0}, other.Series(0).Cast(Of Double)())

        Dim code = chart.Settings().GetCode(CODE_LANGUAGE.CSHARP)
        Assert.Contains("chart.Title =""Exported"";", code)
        Assert.Contains("SeriesFactory sf = new SeriesFactory();", code)

        Dim copy = CType(chart.Clone(), CrossingCharts)
        Assert.Equal("Exported", copy.Title)
        chart.Reset(True)
        Assert.Equal(New CrossingCharts().Title, chart.Title)
        Assert.Equal(STYLE2D3D.STYLE2D_LINE, copy.Style)
    End Sub

    <Fact>
    Public Sub AnimationsDrawTheirFramesAndEndOnTheData()
        Dim chart = BarChart()
        Dim frames = 0
        AddHandler chart.AfterPaint, Sub(g) frames += 1
        chart.Animate(STYLEANIMATION.STYLEANIMATION_WAVE, 25)
        ' Frames at 0, 25, 50, 75 and 100, then the restored data once more.
        Assert.Equal(6, frames)
        Assert.Equal({10.0, 20.0, 30.0}, chart.Series(0).Cast(Of Double)())

        Dim target = {New ArrayList From {1.0, 2.0, 3.0}, New ArrayList From {4.0, 5.0, 6.0}}
        chart.AnimateTo(STYLEANIMATION.STYLEANIMATION_RISE, 50, target)
        Assert.Equal({4.0, 5.0, 6.0}, chart.Series(1).Cast(Of Double)())
    End Sub
End Class
