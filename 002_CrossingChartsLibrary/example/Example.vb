Imports CrossingChartsLibrary

''' <summary>
''' A form holding one chart: sample data for the style named on the command line (a STYLE2D3D
''' name such as STYLE2D_PIE), else a sample chart. The chart's right-click menu does the rest.
''' </summary>
Module Example
    Sub Main(ByVal args As String())
        Dim chart As New CrossingCharts With {.Dock = DockStyle.Fill}
        Dim form As New Form With {.Text = "CrossingCharts", .ClientSize = New Size(800, 600)}
        form.Controls.Add(chart)
        If args.Length > 0 Then
            chart.Style = CType([Enum].Parse(GetType(STYLE2D3D), args(0), True), STYLE2D3D)
            chart.SampleData()
        Else
            chart.SampleChart()
        End If
        AddHandler form.Shown, Sub() chart.RefreshChart()
        Application.Run(form)
    End Sub
End Module
