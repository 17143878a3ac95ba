' Works out legend and data-table sizes and draws the legend for the chart control.
' m_DrawLegendGetCaptions flattens the captions and fill brushes of the charts in m_Charts into
' two parallel arrays. m_intLegendMaxHeight refreshes those arrays and the shared line height
' m_intLegendHeight. The vertical and horizontal drawing routines then read both without setting
' them. Surface styles draw m_LegendColorChartSteps value bands instead, each colored from its
' midpoint. The width helpers measure text with _g and take the maximum over m_Charts when it
' holds more than one chart, otherwise over this control itself.
#Region "Imports"
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
#End Region

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl

#Region "Variable declaration"
    'internal

#End Region

#Region "Draw legend"
    ''' <summary>
    ''' Appends the legend entries of each chart with ShowLegend to m_arrLegendCaptions and the
    ''' parallel m_arrLegendColors, chart after chart. A pie that shows item legends adds one entry
    ''' per item, capped by the point count of its first series. Other charts add one entry per
    ''' series, capped by the series count. Both arrays restart with one empty slot, so when no
    ''' chart adds anything they keep Length 1 with Nothing in slot 0.
    ''' </summary>
    Private Sub m_DrawLegendGetCaptions()
        Dim I, J, lngIndexCaption, lngMaxLegend As Integer
        ' lngIndexCaption holds the last filled index; starting at -1 puts the first entry in slot
        ' 0 and overwrites the empty default.
        lngIndexCaption = -1
        ReDim m_arrLegendCaptions(0)
        ReDim m_arrLegendColors(0)
        For I = 1 To m_Charts.Count
            If m_Charts.Item(I).ShowLegend Then
                If m_Charts.Item(I).ShowItemsLegend And m_Charts.Item(I).IsPie Then
                    'PIE DIAGRAMS
                    lngMaxLegend = Math.Min(UBound(m_Charts.Item(I).ItemsLegend), m_Charts.Item(I).series(0).count - 1)
                    ' Grows both arrays by lngMaxLegend + 1 slots and keeps earlier charts'
                    ' entries. Example: after a pie filled indices 0..2, a chart with 2 series
                    ' legends gives lngMaxLegend 1 and a new upper bound of 2 + 1 + 1 = 4.
                    ReDim Preserve m_arrLegendCaptions(0 To lngIndexCaption + lngMaxLegend + 1)
                    ReDim Preserve m_arrLegendColors(0 To lngIndexCaption + lngMaxLegend + 1)
                    For J = 0 To lngMaxLegend
                        lngIndexCaption = lngIndexCaption + 1
                        m_arrLegendCaptions(lngIndexCaption) = m_Charts.Item(I).ItemsLegend(J)
                        ' A brush is copied only while J is within seriescolor. Later item slots
                        ' stay Nothing, and the non-stacked drawing loops then draw only their
                        ' outline.
                        If J <= UBound(m_Charts.Item(I).seriescolor) Then
                            m_arrLegendColors(lngIndexCaption) = m_Charts.Item(I).SeriesFillStyle(J)
                        End If
                    Next
                ElseIf Not m_Charts.Item(I).Series Is Nothing And Not m_Charts.Item(I).SeriesLegend Is Nothing Then
                    'OTHER DIAGRAMS WITH MORE THAN ONE SERIE
                    lngMaxLegend = Math.Min(UBound(m_Charts.Item(I).SeriesLegend), m_Charts.Item(I).Series.length - 1)
                    ' Only as many entries are added as there are both legend texts and series,
                    ' e.g. 4 legend texts over 3 series add 3.
                    ReDim Preserve m_arrLegendCaptions(0 To lngIndexCaption + lngMaxLegend + 1)
                    ReDim Preserve m_arrLegendColors(0 To lngIndexCaption + lngMaxLegend + 1)
                    For J = 0 To lngMaxLegend
                        lngIndexCaption = lngIndexCaption + 1
                        m_arrLegendCaptions(lngIndexCaption) = m_Charts.Item(I).SeriesLegend(J)
                        m_arrLegendColors(lngIndexCaption) = m_Charts.Item(I).SeriesFillStyle(J)
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the pixel height the legend needs. As a side effect it sets m_intLegendHeight and,
    ''' for non-surface styles, rebuilds the caption arrays. The drawing routines here read those
    ''' values without setting them.
    ''' </summary>
    Private Function m_intLegendMaxHeight() As Integer
        Dim lngSteps As Integer
        Dim intSpaceBetween As Integer
        ' The height of one measured capital letter serves as both the swatch size and the row
        ' height.
        m_intLegendHeight = _g.MeasureString("A", m_LegendFont).Height
        If (m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE) Then
            lngSteps = m_LegendColorChartSteps
        Else
            m_DrawLegendGetCaptions()
            ' The row count is the flattened entry count; when no chart added entries, the single
            ' empty default slot still counts as one row.
            lngSteps = m_arrLegendCaptions.Length
        End If

        ' Centered top or bottom alignment lays the entries out in one row, so one line height is
        ' enough.
        If m_LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_CENTER Or m_LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_TOP_CENTER Then
            m_intLegendMaxHeight = m_intLegendHeight
        Else
            'Vertical
            If m_strLegendCaption <> "" Then
                intSpaceBetween = intSpaceBetween + 30
            End If
            ' Each row takes 1.2 line heights, matching the height + height / 5 step in
            ' m_DrawLegendVertical, and 30 pixels are kept for a title as there. Example: line
            ' height 15, 4 entries and a title give 30 + 15 * 1.2 * 4 = 102.
            m_intLegendMaxHeight = intSpaceBetween + m_intLegendHeight * 1.2 * lngSteps
        End If
    End Function

    ''' <summary>
    ''' Draws the legend as a column inside r: an optional title box centered at the top, then one
    ''' row per entry with a square swatch at r.Left + 5 and its text to the right. Nothing is drawn
    ''' when m_lngNumX is 0.
    ''' </summary>
    Private Sub m_DrawLegendVertical(ByVal r As Rectangle)
        Dim lngPosYCaption, lngIndex As Integer
        Dim m_GraphicColor As Brush
        Dim pen1 As Pen
        Dim sf As StringFormat
        Dim fontLegendGraphics As Font
        Dim txtSize As SizeF
        Dim r1 As RectangleF
        Dim rect As Rectangle
        If m_lngNumX <> 0 Then
            sf = New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap
            fontLegendGraphics = New Font(m_LegendFont, FontStyle.Bold)

            'Draw legend grahic caption
            txtSize = _g.MeasureString(m_strLegendCaption, fontLegendGraphics)
            ' Pads the measured title by 10 pixels in width and 6 in height so the rounded box
            ' leaves room around the text.
            txtSize.Width = txtSize.Width + 10
            txtSize.Height = txtSize.Height + 6
            r1 = New RectangleF(r.Left + 10, r.Top + 5, r.Width - 20, r.Height)
            If m_strLegendCaption <> "" Then
                ' The title box is centered horizontally in r1 and raised 3 pixels above r1's top,
                ' which puts it 2 pixels below r.Top.
                With New RoundedRectangle(_g, New RectangleF(r1.Left + r1.Width / 2 - txtSize.Width / 2, r1.Top - 3, txtSize.Width, txtSize.Height), 0.5)
                    .Render(Color.Black, m_LegendBackColor)
                    _g.DrawString(m_strLegendCaption, fontLegendGraphics, New SolidBrush(m_LegendColor), .RECT, sf)
                End With
                ' With a title, entries start 30 pixels below r.Top, the same 30 that
                ' m_intLegendMaxHeight reserves.
                lngPosYCaption = r.Top + 30
            Else
                lngPosYCaption = r.Top
            End If
            ' Entries use top-left alignment, unlike the centered title.
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Near
            ' Any exception while drawing entries is swallowed. Drawing stops at the failing
            ' entry, and the bold font is still disposed below.
            Try
                pen1 = m_penBlack
                If (m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE) Then
                    'draw legend for surface plot
                    Dim intHue As Integer
                    Dim surfaceMaxColor, surfaceMinColor As Color
                    Dim hsbMinColor As HsbColorUtil = Nothing
                    Dim hsbMaxColor As HsbColorUtil = Nothing
                    GetBoundColorsForSurface(surfaceMinColor, surfaceMaxColor, hsbMinColor, hsbMaxColor, intHue)
                    For e As Integer = 0 To m_LegendColorChartSteps - 1

                        rect = New Rectangle(r.Left + 5, lngPosYCaption, m_intLegendHeight, m_intLegendHeight)

                        ' Bands run downward from the maximum, so the first row shows the highest
                        ' values. Example: min 0, max 100, 4 steps; e = 0 gives ybefore 100,
                        ' yafter 75, midpoint 87.5, y01 0.875 and the label "75...100".
                        Dim ybefore As Double = m_dblSeriesMaxY - (m_dblSeriesRangeY * e / m_LegendColorChartSteps)
                        Dim yafter As Double = m_dblSeriesMaxY - (m_dblSeriesRangeY * (e + 1) / m_LegendColorChartSteps)
                        ' y01 places the band midpoint on a 0..1 scale between the series minimum
                        ' and maximum; that fraction is what gets passed to
                        ' GetColorForSurfaceValue01.
                        Dim y01 As Double = ((yafter + ybefore) * 0.5 - m_dblSeriesMinY) / m_dblSeriesRangeY

                        Dim cseriescolor As Color = GetColorForSurfaceValue01(y01, surfaceMinColor, surfaceMaxColor, hsbMaxColor, hsbMinColor)
                        _g.FillRectangle(New SolidBrush(cseriescolor), rect)
                        _g.DrawRectangle(pen1, rect)

                        ' Text starts 5 pixels right of the swatch, whose right edge is at r.Left
                        ' + 5 + the line height.
                        r1 = New RectangleF(r.Left + m_intLegendHeight + 10, lngPosYCaption, r.Width, m_intLegendHeight + 10)

                        _g.DrawString(yafter.ToString(m_YAxisNumericFormat) & "..." & ybefore.ToString(m_YAxisNumericFormat), m_LegendFont, New SolidBrush(m_LegendColor), r1, sf)
                        ' The row step is the line height plus a fifth, rounded when stored as
                        ' Integer, e.g. 15 + 3 = 18.
                        lngPosYCaption = lngPosYCaption + m_intLegendHeight + m_intLegendHeight / 5
                    Next
                ElseIf m_lngStyle = STYLE2D3D.STYLE2D_STACKED_AREA Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_ACUM_BAR Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_STACKED_AREA Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_STACKED_BAR Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_STACKED_COLUMN Then
                    'Draw legend for other charts. Must follow stack rules, legends inverse
                    For lngIndex = UBound(m_arrLegendCaptions) To 0 Step -1

                        ' Walking from UBound down to 0 puts the last appended entry at the top.
                        m_GraphicColor = m_arrLegendColors(lngIndex)

                        rect = New Rectangle(r.Left + 5, lngPosYCaption, m_intLegendHeight, m_intLegendHeight)
                        _g.FillRectangle(m_GraphicColor, rect)
                        _g.DrawRectangle(pen1, rect)
                        r1 = New RectangleF(r.Left + m_intLegendHeight + 10, lngPosYCaption, r.Width, m_intLegendHeight + 10)
                        _g.DrawString(m_arrLegendCaptions(lngIndex), m_LegendFont, New SolidBrush(m_LegendColor), r1, sf)
                        lngPosYCaption = lngPosYCaption + m_intLegendHeight + m_intLegendHeight / 5
                    Next
                Else
                    For lngIndex = 0 To UBound(m_arrLegendCaptions)
                        m_GraphicColor = m_arrLegendColors(lngIndex)
                        rect = New Rectangle(r.Left + 5, lngPosYCaption, m_intLegendHeight, m_intLegendHeight)
                        ' Slots that m_DrawLegendGetCaptions left without a brush get only the
                        ' black outline.
                        If Not m_GraphicColor Is Nothing Then _g.FillRectangle(m_GraphicColor, rect)
                        _g.DrawRectangle(pen1, rect)
                        r1 = New RectangleF(r.Left + m_intLegendHeight + 10, lngPosYCaption, r.Width, m_intLegendHeight + 10)
                        Using brCaption As New SolidBrush(m_LegendColor)
                            _g.DrawString(m_arrLegendCaptions(lngIndex), m_LegendFont, brCaption, r1, sf)
                        End Using
                        lngPosYCaption = lngPosYCaption + m_intLegendHeight + m_intLegendHeight / 5
                    Next
                End If


            Catch ex As Exception
            End Try
            ' The bold title font is created on each call and released here; this line runs only
            ' when m_lngNumX is nonzero.
            fontLegendGraphics.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws the legend as one row centered horizontally in r. The total width of the title and all
    ''' entries is computed first so the row can be centered. Swatches and texts are then placed
    ''' left to right with the same per-entry step used for that total.
    ''' </summary>
    Private Sub m_DrawLegendHorizontal(ByVal r As Rectangle)
        Dim lngPosXCaption, lngIndex As Integer
        Dim m_GraphicColor As Brush
        ' Every text slot is as wide as the widest legend text, so all entries get the same width.
        Dim lngSpaceBetween As Integer = m_intLegendMaxWidth()
        Dim fontLegendGraphics As New Font(m_LegendFont, FontStyle.Bold)
        Dim lngWidthLegends As Integer
        Dim caption As SizeF
        Dim sf As StringFormat
        Dim r1 As RectangleF
        Dim rect As Rectangle
        Dim pen1 As Pen

        If m_lngNumX <> 0 Then
            'Calculamos el tamaño de las leyendas
            If (m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE) Then
                'draw legend for surface plot
                lngWidthLegends = m_LegendColorChartSteps * (lngSpaceBetween + 20 + m_intLegendHeight)
            ElseIf m_arrLegendCaptions.Length = 1 AndAlso m_arrLegendCaptions(0) = Nothing Then
                ' A single Nothing caption, as left in the default slot when no chart added
                ' entries, reserves no entry width.
                lngWidthLegends = 0
            Else
                ' Each entry takes its text slot, a swatch one line height wide and 20 pixels of
                ' gaps. Example: 3 captions, widest text 60, line height 15 give 3 * (60 + 20 +
                ' 15) = 285.
                lngWidthLegends = m_arrLegendCaptions.Length * (lngSpaceBetween + 20 + m_intLegendHeight)
            End If
            'Draw legend grahic caption
            If m_strLegendCaption <> "" Then
                caption = _g.MeasureString(m_strLegendCaption, fontLegendGraphics)
                caption.Width = caption.Width + 10
                caption.Height = caption.Height + 6
                ' The padded title width plus a 20 pixel gap is added to the total, e.g. 285 + 70
                ' + 20 = 375 for a title box 70 wide.
                lngWidthLegends = lngWidthLegends + caption.Width + 20
            End If
            sf = New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            ' r1 is the centered band for the whole row; its left edge sits half the total width
            ' left of r's center, and it keeps r's top and height.
            r1 = New RectangleF(r.Left + r.Width / 2 - lngWidthLegends / 2, r.Top, lngWidthLegends, r.Height)
            If m_strLegendCaption <> "" Then
                With New RoundedRectangle(_g, New RectangleF(r1.Left, r1.Top + r1.Height / 2 - caption.Height / 2, caption.Width, caption.Height), 0.5)
                    .Render(Color.Black, m_LegendBackColor)
                    _g.DrawString(m_strLegendCaption, fontLegendGraphics, New SolidBrush(m_LegendColor), New RectangleF(r1.Left, r1.Top + r1.Height / 2 - caption.Height / 2, caption.Width, caption.Height), sf)
                End With
                ' Entries begin 20 pixels after the title box, matching the gap added to the
                ' total.
                lngPosXCaption = r1.Left + caption.Width + 20
            Else
                lngPosXCaption = r1.Left
            End If

            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Center
            ' NoClip lets text longer than its slot run past the slot instead of being cut off.
            sf.FormatFlags = StringFormatFlags.NoClip
            Try
                pen1 = m_penBlack

                If (m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE) Then
                    'draw legend for surface plot
                    Dim intHue As Integer
                    Dim surfaceMaxColor, surfaceMinColor As Color
                    Dim hsbMinColor As HsbColorUtil = Nothing
                    Dim hsbMaxColor As HsbColorUtil = Nothing
                    GetBoundColorsForSurface(surfaceMinColor, surfaceMaxColor, hsbMinColor, hsbMaxColor, intHue)
                    For e As Integer = 0 To m_LegendColorChartSteps - 1

                        ' The swatch is vertically centered in r1. r1 is reassigned below, but
                        ' each time it reuses its own Top and Height, so all swatches stay on one
                        ' center line.
                        rect = New Rectangle(lngPosXCaption, r1.Top + r1.Height / 2 - m_intLegendHeight / 2, m_intLegendHeight, m_intLegendHeight)

                        Dim ybefore As Double = m_dblSeriesMaxY - (m_dblSeriesRangeY * e / m_LegendColorChartSteps)
                        Dim yafter As Double = m_dblSeriesMaxY - (m_dblSeriesRangeY * (e + 1) / m_LegendColorChartSteps)
                        Dim y01 As Double = ((yafter + ybefore) * 0.5 - m_dblSeriesMinY) / m_dblSeriesRangeY

                        Dim cseriescolor As Color = GetColorForSurfaceValue01(y01, surfaceMinColor, surfaceMaxColor, hsbMaxColor, hsbMinColor)
                        _g.FillRectangle(New SolidBrush(cseriescolor), rect)
                        _g.DrawRectangle(pen1, rect)

                        ' The text slot starts 5 pixels right of the swatch and is lngSpaceBetween
                        ' wide; for surface styles that is the measured width of the whole
                        ' "min...max" range label.
                        r1 = New RectangleF(lngPosXCaption + m_intLegendHeight + 5, r1.Top, lngSpaceBetween, r1.Height)
                        _g.DrawString(yafter.ToString(m_YAxisNumericFormat) & "..." & ybefore.ToString(m_YAxisNumericFormat), m_LegendFont, New SolidBrush(m_LegendColor), r1, sf)
                        ' This is the same step used to compute lngWidthLegends, so the row ends
                        ' where the centering assumed.
                        lngPosXCaption = lngPosXCaption + (lngSpaceBetween + 20 + m_intLegendHeight)
                    Next
                Else
                    For lngIndex = 0 To UBound(m_arrLegendCaptions)
                        m_GraphicColor = m_arrLegendColors(lngIndex)

                        rect = New Rectangle(lngPosXCaption, r1.Top + r1.Height / 2 - m_intLegendHeight / 2, m_intLegendHeight, m_intLegendHeight)

                        If Not m_GraphicColor Is Nothing Then _g.FillRectangle(m_GraphicColor, rect)
                        _g.DrawRectangle(pen1, rect)
                        r1 = New RectangleF(lngPosXCaption + m_intLegendHeight + 5, r1.Top, lngSpaceBetween, r1.Height)

                        _g.DrawString(m_arrLegendCaptions(lngIndex), m_LegendFont, New SolidBrush(m_LegendColor), r1, sf)
                        lngPosXCaption = lngPosXCaption + (lngSpaceBetween + 20 + m_intLegendHeight)
                    Next
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub

#End Region

#Region "Datatable"
    '*
    '*Calculates the max width of the datatable items
	<Description("Calcula el ancho máximo de los items en el datatable (composición)")> _
	Private Function m_intDatatableItemsMaxWidthOneChart(ByVal chart As CrossingCharts) As Integer
		' Returns the widest data-table item text for one chart: its item-legend captions when
		' this control shows item legends, is a pie or is a Gantt chart, compared with the chart's
		' formatted maximum and minimum values. The style and item-legend tests read this
		' control's own fields, while the captions and values come from chart.
		Dim lngLoopItem, lngWidth, lngMaxWidth As Long
		If m_blnItemsLegend Or m_blnIsPie() Or m_lngStyle = STYLE2D3D.STYLE2D_GANTT Then
			For lngLoopItem = 0 To UBound(chart.ItemsLegend)
				lngWidth = _g.MeasureString(chart.m_arrItemsLegend(lngLoopItem), m_DataTableFont).Width
				If lngWidth > lngMaxWidth Then
					lngMaxWidth = lngWidth
				End If
			Next
		End If
		'Comparación de máxima width con la de máximo y mínimo valor suministrado
		lngMaxWidth = Math.Max(lngMaxWidth, _g.MeasureString(chart.SeriesMaxY.ToString(m_strValuesFormat), m_DataTableFont).Width)
		' Both ends are formatted with m_strValuesFormat, so the minimum can be the wider one,
		' e.g. because of a leading minus sign.
		lngMaxWidth = Math.Max(lngMaxWidth, _g.MeasureString(chart.SeriesMinY.ToString(m_strValuesFormat), m_DataTableFont).Width)
		m_intDatatableItemsMaxWidthOneChart = lngMaxWidth
	End Function

	''' <summary>
	''' With more than one chart in m_Charts, takes the widest over all of them; with one or none,
	''' uses this control's own data. The result is then widened to fit any additional row value.
	''' </summary>
	Private Function m_intDataTableItemsMaxWidth() As Integer
		Dim lngWidth As Integer
		m_intDataTableItemsMaxWidth = 0
		If m_Charts.Count > 1 Then
			For I As Integer = 1 To m_Charts.Count
				lngWidth = m_intDatatableItemsMaxWidthOneChart(m_Charts.Item(I))
				If lngWidth > m_intDataTableItemsMaxWidth Then
					m_intDataTableItemsMaxWidth = lngWidth
				End If
			Next
		Else
			m_intDataTableItemsMaxWidth = m_intDatatableItemsMaxWidthOneChart(Me)
		End If
		If Not m_DataTableAdditionalRowValues Is Nothing Then
			Dim lngW As Integer
			' The loop counts from 1 over a 0-based array, hence the index i - 1.
			For i As Integer = 1 To m_DataTableAdditionalRowValues.Length
				lngW = _g.MeasureString(m_DataTableAdditionalRowValues(i - 1), m_DataTableFont).Width
				If lngW > m_intDataTableItemsMaxWidth Then
					m_intDataTableItemsMaxWidth = lngW
				End If
			Next
		End If
	End Function

    '*
    '*Calculates the max width of the datatable series legend titles
	<Description("Calcula el ancho máximo de la leyenda para la gráfica indicada (composición)")> _
	Private Function m_intDatatableLegendMaxWidthOneChart(ByVal chart As CrossingCharts) As Integer
		' Measures the widest SeriesLegend text of chart in the data-table font. UBound needs
		' chart.SeriesLegend to be an array, and an array with no elements gives 0.
		Dim lngLoopItem, lngWidth, lngMaxWidth As Long
		For lngLoopItem = 0 To UBound(chart.SeriesLegend)
			lngWidth = _g.MeasureString(chart.SeriesLegend(lngLoopItem), m_DataTableFont).Width
			If lngWidth > lngMaxWidth Then
				lngMaxWidth = lngWidth
			End If
		Next
		m_intDatatableLegendMaxWidthOneChart = lngMaxWidth
	End Function

	''' <summary>
	''' Follows the same pattern as m_intDataTableItemsMaxWidth, widened to fit
	''' m_DataTableAdditionalRowTitle when it is set.
	''' </summary>
	Private Function m_intDatatableLegendMaxWidth() As Integer
		Dim lngWidth As Integer
		m_intDatatableLegendMaxWidth = 0
		If m_Charts.Count > 1 Then
			For I As Integer = 1 To m_Charts.Count
				lngWidth = m_intDatatableLegendMaxWidthOneChart(m_Charts.Item(I))
				If lngWidth > m_intDatatableLegendMaxWidth Then
					m_intDatatableLegendMaxWidth = lngWidth
				End If
			Next
		Else
			m_intDatatableLegendMaxWidth = m_intDatatableLegendMaxWidthOneChart(Me)
		End If
		If m_DataTableAdditionalRowTitle <> "" Then
			Dim lngW As Integer
			lngW = _g.MeasureString(m_DataTableAdditionalRowTitle, m_DataTableFont).Width
			If lngW > m_intDatatableLegendMaxWidth Then
				m_intDatatableLegendMaxWidth = lngW
			End If
		End If
	End Function

#End Region

    ''' <summary>
    ''' Returns the legend text-slot width for one chart, one pixel wider than its widest text.
    ''' Surface styles measure this control's whole "min...max" range as an upper bound for every
    ''' band label. Pies that show item legends measure ItemsLegend, and other charts measure
    ''' SeriesLegend. The style is read from this control, not from chart.
    ''' </summary>
    <Description("Calcula el ancho máximo de la leyenda para la gráfica indicada (composición)")> _
    Private Function m_intLegendMaxWidthOneChart(ByVal chart As CrossingCharts) As Integer
        Dim lngLoopItem, lngWidth, lngMaxWidth As Long
        Dim strRange As String
        If m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Then
            strRange = m_dblSeriesMinY.ToString(m_YAxisNumericFormat) & "..." & m_dblSeriesMaxY.ToString(m_YAxisNumericFormat)
            m_intLegendMaxWidthOneChart = _g.MeasureString(strRange, m_LegendFont).Width + 1
        Else
            If chart.ShowItemsLegend And chart.IsPie Then
                For lngLoopItem = 0 To UBound(chart.ItemsLegend)
                    lngWidth = _g.MeasureString(chart.m_arrItemsLegend(lngLoopItem), m_LegendFont).Width
                    If lngWidth > lngMaxWidth Then
                        lngMaxWidth = lngWidth
                    End If
                Next
            Else
                For lngLoopItem = 0 To UBound(chart.SeriesLegend)
                    lngWidth = _g.MeasureString(chart.SeriesLegend(lngLoopItem), m_LegendFont).Width
                    If lngWidth > lngMaxWidth Then
                        lngMaxWidth = lngWidth
                    End If
                Next
            End If
            m_intLegendMaxWidthOneChart = lngMaxWidth + 1
        End If
    End Function

    ''' <summary>
    ''' Takes the widest legend text across m_Charts when it holds more than one chart, otherwise
    ''' uses this control's own. m_DrawLegendHorizontal uses it as the uniform slot width.
    ''' </summary>
    Private Function m_intLegendMaxWidth() As Integer
        Dim lngWidth As Integer
        If m_Charts.Count > 1 Then
            m_intLegendMaxWidth = 0
            For I As Integer = 1 To m_Charts.Count
                lngWidth = m_intLegendMaxWidthOneChart(m_Charts.Item(I))
                If lngWidth > m_intLegendMaxWidth Then
                    m_intLegendMaxWidth = lngWidth
                End If
            Next
        Else
            m_intLegendMaxWidth = m_intLegendMaxWidthOneChart(Me)
        End If
    End Function

	''' <summary>
	''' Measures m_dblSeriesMaxY in m_ValuesFont after converting it to text with default formatting
	''' rather than a numeric format string.
	''' </summary>
	Protected Function m_intValuesMaxWidth() As Integer
		Return _g.MeasureString(m_dblSeriesMaxY, m_ValuesFont).Width
	End Function

End Class
End Namespace
