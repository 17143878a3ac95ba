Imports System.CodeDom.Compiler
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Exports (PNG, PDF, animated GIF), settings and animation.</summary>
Public Class ExportTests
    Private Shared Function BarChart() As CrossingCharts
        ' Two series of three items, drawn once so that Image is ready.
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        chart.SeriesFromString = "10,20,30;15,25,35"
        chart.RefreshChart()
        Return chart
    End Function

    Private Shared Function FramePng(ByVal img As Image, ByVal index As Integer) As String
        ' Selects frame index and encodes it as base64 PNG text, so frames can be compared as
        ' strings.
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
        ' Image grows with Resolution: 144 doubles 600 by 400 to 1200 by 800, so the base is 72.
        chart.Resolution = 144
        Assert.Equal(New Size(1200, 800), chart.Image.Size)
        Using ms As New MemoryStream()
            chart.Image.Save(ms, ImageFormat.Png)
            ms.Position = 0
            Using png As New Bitmap(ms)
                Assert.Equal(chart.Image.Size, png.Size)
                ' The centre pixel must be unchanged after the PNG round trip.
                Assert.Equal(chart.Image.GetPixel(600, 400).ToArgb(), png.GetPixel(600, 400).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PdfHoldsTheChartImageOnOnePage()
        Dim chart = BarChart()
        ' Both the landscape PDF and the report sheet are checked: the header, an image object,
        ' exactly one /Type/Page (the \b keeps out /Type/Pages) and the closing %%EOF.
        For Each pdf In {chart.CreatePDF(STYLE_ORIENTATION.ORIENTATION_LANDSCAPE, 50, True), chart.CreatePDF_ReportSheet(30)}
            Dim text = Encoding.ASCII.GetString(pdf)
            Assert.StartsWith("%PDF-", text)
            Assert.Contains("/Subtype/Image", text)
            Assert.Single(RegularExpressions.Regex.Matches(text, "/Type/Page\b").Cast(Of Object)())
            Assert.EndsWith("%%EOF", text.TrimEnd())
        Next
    End Sub

    <Fact>
    Public Sub AnimatedGifHasOneDistinctFrameEachStep()
        Dim chart = BarChart()
        Dim gif As Image = chart.CreateAnimatedGIF(4, 50, True, STYLEANIMATION.STYLEANIMATION_RISE)
        ' Four steps give 5 frames, the start included; all 5 must differ, and saving and loading
        ' again must keep them.
        Assert.Equal(5, gif.GetFrameCount(FrameDimension.Time))
        Dim frames = Enumerable.Range(0, 5).Select(Function(i) FramePng(gif, i)).ToList()
        Assert.Equal(5, frames.Distinct().Count())

        Dim ms As New MemoryStream()
        gif.Save(ms, ImageFormat.Gif)
        ms.Position = 0
        Assert.Equal(5, Image.FromStream(ms).GetFrameCount(FrameDimension.Time))
    End Sub

    <Fact>
    Public Sub SvgTextIsWrittenAsXmlText()
        Dim chart = BarChart()
        chart.Title = "Sales & costs <2024>"
        ' XDocument.Parse succeeds only if &, < and > in the title were escaped, and the parsed
        ' text must equal the original title.
        Dim svg = Xml.Linq.XDocument.Parse(chart.CreateSVG(False))
        Assert.Contains(svg.Descendants().Where(Function(e) e.Name.LocalName = "text"), Function(e) e.Value = "Sales & costs <2024>")

        ' Sizes and places keep a decimal point on a system with a decimal comma.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            chart.TitleFont = New Font(FontFamily.GenericSansSerif, 12.5F)
            chart.ShowValues = True
            ' Under de-DE, no x, y, width, height or font-size attribute may contain a comma.
            Assert.DoesNotMatch(" (x|y|width|height|font-size)=""[^""]*,", chart.CreateSVG(False))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    Private Shared ReadOnly SliceColours As Color() = {ChartTests.Red, ChartTests.Blue, Color.Lime, Color.Orange}

    Private Shared Function PieChart(ByVal style As STYLE2D3D) As CrossingCharts
        Dim chart = ChartTests.NewChart(style)
        chart.SeriesFromString = "10,20,30,40"
        chart.ShowLegend = False
        chart.ShowDataTable = False
        chart.SeriesColor = SliceColours
        Return chart
    End Function

    <Fact>
    Public Sub PieSlicesWithSolidFillStylesReachImageAndSvg()
        Dim chart = PieChart(STYLE2D3D.STYLE2D_PIE)
        ' One solid brush per slice; each colour must cover more than 1000 pixels and fill an SVG
        ' path.
        chart.SeriesFillStyle = SliceColours.Select(Function(c) CType(New SolidBrush(c), Brush)).ToArray()
        Dim svg = chart.CreateSVG(False)
        For Each c In SliceColours
            Assert.True(ChartTests.PixelsNear(chart.Image, c) > 1000, c.ToString())
            Assert.Contains("<path style=""fill-rule:evenodd;fill:rgb(" & c.R & "," & c.G & "," & c.B & ")", svg)
        Next
    End Sub

    <Theory>
    <InlineData(STYLE2D3D.STYLE3D_PIE)>
    <InlineData(STYLE2D3D.STYLE2D_DOUGHNUT)>
    Public Sub PieStylesDrawEverySliceIntoSvg(ByVal style As STYLE2D3D)
        Dim svg = PieChart(style).CreateSVG(False)
        ' Each slice is a path filled with its own gradient.
        Assert.True(Regex.Matches(svg, "<path style=""fill-rule:\w+;fill:url\(#f\d+\)").Count >= 4)
    End Sub

    <Fact>
    Public Sub CSharpCodeRebuildsTheChart()
        Dim chart = ChartTests.NewChart(STYLE2D3D.STYLE2D_XY_DATETIME)
        chart.Series = {New ArrayList From {New Object() {#1/5/2024#, 3.0}, New Object() {#1/25/2024#, 8.0}}}
        chart.ShowLegend = False
        chart.ShowSolidColors = True
        chart.XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME
        chart.XAxisScaleMinimumDateTime = #1/1/2024#
        chart.XAxisScaleMaximumDateTime = #3/1/2024#
        chart.HotSpotTooltips = {New ArrayList From {"start", "end"}}
        chart.RefreshChart()
        Dim source = "using System; using System.Collections; using System.Collections.Generic; using System.Drawing; using CrossingChartsLibrary;" &
            "public static class Generated { public static void Apply(CrossingCharts chart) {" & chart.Settings().GetCode(CODE_LANGUAGE.CSHARP) & "} }"
        ' The C# the settings produce is compiled in memory against the chart library and the
        ' System assemblies it uses.
        Dim options As New CompilerParameters({"System.dll", "System.Drawing.dll", "System.Windows.Forms.dll", GetType(CrossingCharts).Assembly.Location}) With {.GenerateInMemory = True}
        Dim result = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options, source)
        Assert.Empty(result.Errors.Cast(Of CompilerError)().Where(Function(e) Not e.IsWarning).Select(Function(e) e.ToString()))

        Dim copy = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
        ' The generated Apply is run on a fresh bar chart; byte-identical PNGs mean that style,
        ' dates, scale and tooltips all carried over.
        result.CompiledAssembly.GetType("Generated").GetMethod("Apply").Invoke(Nothing, {copy})
        Using drawn As New MemoryStream(), rebuilt As New MemoryStream()
            chart.Image.Save(drawn, ImageFormat.Png)
            copy.Image.Save(rebuilt, ImageFormat.Png)
            Assert.Equal(drawn.ToArray(), rebuilt.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SettingsTravelToAnotherChart()
        Dim chart = BarChart()
        chart.Title = "Exported"
        chart.Style = STYLE2D3D.STYLE2D_LINE
        chart.YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
        chart.YAxisScaleMaximum = 80
        ' The settings string carries the series too: SettingsFromString leaves them out, so
        ' Series stays Nothing, and only Apply(settings, False) brings them in.
        Dim settings = chart.Settings().GetSettings(False)

        Dim other = ChartTests.NewChart(STYLE2D3D.STYLE2D_PIE)
        other.SettingsFromString = settings
        Assert.Equal("Exported", other.Title)

        ' Titles keep their markup characters and accents, fonts their family and size, on a
        ' system with a decimal comma too.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim titled = BarChart()
            titled.Title = "Año & <Q1>"
            titled.TitleFont = New Font(FontFamily.GenericSerif, 8.25F)
            Dim restored = ChartTests.NewChart(STYLE2D3D.STYLE2D_BAR)
            ' A Title with an accent, & and <> must come back unchanged, and the font size must
            ' come back as 8.25 under de-DE.
            restored.SettingsFromString = titled.Settings().GetSettings()
            Assert.Equal("Año & <Q1>", restored.Title)
            Assert.Equal({FontFamily.GenericSerif.Name, "8.25"}, {restored.TitleFont.FontFamily.Name, restored.TitleFont.Size.ToString(Globalization.CultureInfo.InvariantCulture)})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal(STYLE2D3D.STYLE2D_LINE, other.Style)
        Assert.Equal(80.0, other.YAxisScaleMaximum)
        Assert.Null(other.Series)
        other.Settings().Apply(settings, False)
        Assert.Equal({10.0, 20.0, 30.0}, other.Series(0).Cast(Of Double)())

        Dim code = chart.Settings().GetCode(CODE_LANGUAGE.CSHARP)
        Assert.Contains("chart.Title =""Exported"";", code)
        Assert.Contains("SeriesFactory sf = new SeriesFactory();", code)

        ' The clone keeps its own values: Reset(True) returns the original to a new chart's title
        ' and leaves the copy's style as it was.
        Dim copy = CType(chart.Clone(), CrossingCharts)
        Assert.Equal("Exported", copy.Title)
        chart.Reset(True)
        Assert.Equal(New CrossingCharts().Title, chart.Title)
        Assert.Equal(STYLE2D3D.STYLE2D_LINE, copy.Style)
        chart.Style = STYLE2D3D.STYLE2D_XY_SPLINE_DEV
        chart.Series = {New ArrayList From {New Double() {1, 2, 0.5}}}
        ' Three-value points in the spline style are written as AddPoint calls with all three
        ' numbers.
        Assert.Contains("sf.AddPoint(1, 2, 0.5);", chart.Settings().GetCode(CODE_LANGUAGE.CSHARP))
    End Sub

    <Fact>
    Public Sub AnimationsDrawTheirFramesAndEndOnTheData()
        Dim chart = BarChart()
        Dim frames = 0
        AddHandler chart.AfterPaint, Sub(g) frames += 1
        chart.Animate(STYLEANIMATION.STYLEANIMATION_WAVE, 25)
        ' Frames at 0, 25, 50, 75 and 100, then the restored data once more.
        Assert.Equal(6, frames)
        ' After the animation the series are back at their values from before it.
        Assert.Equal({10.0, 20.0, 30.0}, chart.Series(0).Cast(Of Double)())

        Dim target = {New ArrayList From {1.0, 2.0, 3.0}, New ArrayList From {4.0, 5.0, 6.0}}
        ' AnimateTo ends with the chart holding the target series.
        chart.AnimateTo(STYLEANIMATION.STYLEANIMATION_RISE, 50, target)
        Assert.Equal({4.0, 5.0, 6.0}, chart.Series(1).Cast(Of Double)())
    End Sub
End Class
