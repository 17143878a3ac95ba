' Prepares the chart's parameters and derived numbers before drawing: one public routine pads
' every per-series and per-item style, legend, tooltip and gauge array to the size the current
' data needs. Private routines then measure the data's extents for each chart family (multi-value,
' 2D, date-time, Gantt, XYZ). Each pass clears the accumulator array and fills the shared min,
' max, range and middle fields for each axis. Every family funnels through two helpers: one that
' measures one element of each item and one that applies the axis scale mode and zoom. The padding
' has to run before the extents, because later steps index the padded arrays by series.
Option Strict Off
Option Explicit On

Imports System.Threading.Thread
Imports System.Math
Imports System.Convert
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements System.ICloneable
#Region " Private Members Shared: Declaration"
#Region " Style"
#End Region
#Region " Series Values and Properties"
    '-values of each series
    '-each series is an array of arraylists, with each item having an array
    ' of values (for each series)
    'Holds the sum of all values for every series (only if add sum as last value)

    '-auxiliar shared values
#End Region
#Region " Series Labels"
#End Region
#Region " Autoscale and X axis,titles, legends, sum,margins,logos,images"
#End Region
#Region " Gauge Styles"
#End Region

#End Region
#Region " Private Members: Declaration"
#End Region
#Region " Public Methods: Definition"
    ''' <summary>
    ''' Runs only while the dirty flag is set. Each style array shorter than it needs to be is grown
    ''' with ReDim Preserve, and only the missing tail gets defaults, so user-supplied entries are
    ''' kept. The flag is cleared as the last step inside the Try, so if anything throws, the
    ''' exception is swallowed, the flag stays set and the next call repeats the whole pass.
    ''' </summary>
    <Description("Verifica que se han proporcionado todos los valores adecuados")> _
    Public Sub ValidateParameters()
        If m_blnDirtyParameters Then
            Try

                'Check the number of series is not greater than the passed to method h,
                'and that all series have the same size
                Dim lngSeries, lngItems, lngTotElements, lngElements As Integer

                ' Series count comes from the outer array, and item count from the first series
                ' alone, which is taken as the size of every series. With no series array at all,
                ' both counts are zero and no padding happens below.
                If IsArray(m_arrSeries) = False Then
                    lngSeries = 0 : lngItems = 0
                Else
                    'should be equal for every series
                    lngSeries = m_arrSeries.Length
                    lngItems = m_arrSeries(0).Count
                End If

                'I put the following condition here since it always can be check when
                'drawing the control (STYLE2D_)
                If m_lngStyle = STYLE2D3D.STYLE2D_GANTT Or _
                    m_lngStyle = STYLE2D3D.STYLE2D_DOUGHNUT Or _
                    m_lngStyle = STYLE2D3D.STYLE2D_PIE Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_DOUGHNUT Or _
                    m_lngStyle = STYLE2D3D.STYLE3D_PIE Then
                    ' Gantt, pie and doughnut styles colour each item, not each series, so
                    ' colours, fills and line pens are sized by item count there. Every other
                    ' style sizes them by series count. For example, a pie with 1 series of 5
                    ' items needs 5 colours.
                    lngTotElements = lngItems
                Else
                    lngTotElements = lngSeries
                End If


                'Check the m_arrItemsLegend items
                If IsArray(m_arrItemsLegend) = False Then lngElements = 0 Else lngElements = m_arrItemsLegend.Length
                ' Pads item legends with the defaults "Item 1", "Item 2", and so on, numbered from
                ' 1. The check at the end relies on that first default text.
                If lngElements < lngItems Then
                    ReDim Preserve m_arrItemsLegend(lngItems - 1)
                    'put some random stuff for those extra items not provided
                    Do While lngElements < lngItems
                        m_arrItemsLegend(lngElements) = "Item " & CStr(lngElements + 1)
                        lngElements = lngElements + 1
                    Loop
                End If
                'Check the m_arrItemsHighlight items
                If IsArray(m_arrItemsHighlight) = False Then lngElements = 0 Else lngElements = m_arrItemsHighlight.Length
                ' Missing highlight entries become empty strings.
                If lngElements < lngItems Then
                    ReDim Preserve m_arrItemsHighlight(lngItems - 1)
                    'put some random stuff for those extra items not provided
                    Do While lngElements < lngItems
                        m_arrItemsHighlight(lngElements) = ""
                        lngElements = lngElements + 1
                    Loop
                End If

                'Border Style
                If IsArray(m_arrSeriesBorderStyle) = False Then lngElements = 0 Else lngElements = m_arrSeriesBorderStyle.Length
                ' Border pens are per series; every missing entry refers to the same black pen.
                If lngElements < lngSeries Then
                    ReDim Preserve m_arrSeriesBorderStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_arrSeriesBorderStyle(lngElements) = m_penBlack
                        lngElements = lngElements + 1
                    Loop
                End If
                'Colors
                If IsArray(m_arrSeriesColor) = False Then lngElements = 0 Else lngElements = m_arrSeriesColor.Length
                ' Colours must be complete before the fill, gauge brush and gauge pen steps run,
                ' since those read m_arrSeriesColor by index.
                If lngElements < lngTotElements Then
                    ReDim Preserve m_arrSeriesColor(lngTotElements - 1)
                    Do While lngElements < lngTotElements
                        ' For Gantt, every added colour after the first copies element 0. If no
                        ' colour was given at all, element 0 is random and the rest match it, so
                        ' all bars share one colour.
                        If m_lngStyle = STYLE2D3D.STYLE2D_GANTT And lngElements > 0 Then
                            'All members would follow the same color unless User specifies the contrary
                            m_arrSeriesColor(lngElements) = m_arrSeriesColor(0)
                        Else
                            'Random stuff whilst user provides colors
                            m_arrSeriesColor(lngElements) = Color.FromArgb(255, Rnd() * 255, Rnd() * 255, Rnd() * 255)
                        End If
                        lngElements = lngElements + 1
                    Loop
                End If
                'Fill Styles
                If IsArray(m_arrSeriesFillStyle) = False Then lngElements = 0 Else lngElements = m_arrSeriesFillStyle.Length
                If lngElements < lngTotElements Then
                    ReDim Preserve m_arrSeriesFillStyle(lngTotElements - 1)
                    Do While lngElements < lngTotElements
                        ' Each missing fill is a solid brush of the colour at the same index, so
                        ' it matches the colour that was just padded.
                        m_arrSeriesFillStyle(lngElements) = New Drawing.SolidBrush(m_arrSeriesColor(lngElements))
                        lngElements = lngElements + 1
                    Loop
                End If
                'Line Styles
                Dim penSeries As Pen
                Dim rdnStyle As Single
                If IsArray(m_arrSeriesLineStyle) = False Then lngElements = 0 Else lngElements = m_arrSeriesLineStyle.Length
                If lngElements < lngTotElements Then
                    ReDim Preserve m_arrSeriesLineStyle(lngTotElements - 1)
                    Do While lngElements < lngTotElements
                        ' With a default pen set, every missing entry points at that same Pen
                        ' object; changing it later changes them all. Otherwise each entry gets
                        ' its own random-colour pen with a random dash style.
                        If m_SeriesLineStyleDefault IsNot Nothing Then
                            penSeries = m_SeriesLineStyleDefault
                        Else
                            penSeries = New Pen(Color.FromArgb(255, Rnd() * 255, Rnd() * 255, Rnd() * 255))
                            ' Int of Rnd times 4 gives a whole number from 0 to 3, which selects
                            ' one of the dash styles below.
                            rdnStyle = Int(Rnd() * 4)
                            If rdnStyle = 0 Then
                                penSeries.DashStyle = DashStyle.Dash
                            ElseIf rdnStyle = 1 Then
                                penSeries.DashStyle = DashStyle.Dot
                            ElseIf rdnStyle = 2 Then
                                penSeries.DashStyle = DashStyle.DashDotDot
                            ElseIf rdnStyle = 3 Then
                                penSeries.DashStyle = DashStyle.DashDot
                            ElseIf rdnStyle = 4 Then
                                penSeries.DashStyle = DashStyle.Dash
                            End If
                        End If
                        m_arrSeriesLineStyle(lngElements) = penSeries
                        lngElements = lngElements + 1
                    Loop
                End If
                'm_arrSeriesLegend
                If IsArray(m_arrSeriesLegend) = False Then lngElements = 0 Else lngElements = m_arrSeriesLegend.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_arrSeriesLegend(lngSeries - 1)
                    'put some random stuff for those extra items not provided
                    Do While lngElements < lngSeries
                        ' Series legends are numbered from 0 ("Legend 0"), unlike item legends,
                        ' which start at 1.
                        m_arrSeriesLegend(lngElements) = "Legend " & CStr(lngElements)
                        lngElements = lngElements + 1
                    Loop
                End If
                'm_arrSeriesPictures
                If IsArray(m_arrSeriesPictures) = False Then lngElements = 0 Else lngElements = m_arrSeriesPictures.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_arrSeriesPictures(lngSeries - 1)
                    Do While lngElements < lngSeries
                        ' Missing series pictures are blank 10x10 bitmaps, so drawing code can
                        ' always find an image.
                        m_arrSeriesPictures(lngElements) = New Drawing.Bitmap(10, 10)
                        lngElements = lngElements + 1
                    Loop
                End If

                ' Date-based styles, or a fixed date-time X scale, need a date format. So the
                ' numeric defaults "N" and "0" are swapped for "d", and any other format is kept.
                ' On numeric axes a leftover "d" goes back to "N".
                If m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME _
                    Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME _
                    Or m_lngStyle = STYLE2D3D.STYLE2D_GANTT _
                    Or m_XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Then

                    If m_XAxisNumericFormat = "N" Or m_XAxisNumericFormat = "0" Then
                        m_XAxisNumericFormat = "d"
                    End If
                Else
                    If m_XAxisNumericFormat = "d" Then
                        'The NumericFormat is only used to define the ones used for the Date (d)
                        m_XAxisNumericFormat = "N"
                    End If
                End If

                'Gauge Styles
                If IsArray(m_GaugeBackStyle) = False Then lngElements = 0 Else lngElements = m_GaugeBackStyle.Length
                ' The gauge arrays below are per series. Brushes and pens take the series colour
                ' at the same index, with big ticks 5 wide, borders 3, small ticks and circle
                ' borders 1, and a relative central radius of 0.25. Needles are blue, 4 wide.
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeBackStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeBackStyle(lngElements) = New SolidBrush(m_arrSeriesColor(lngElements))
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeBigTickStyle) = False Then lngElements = 0 Else lngElements = m_GaugeBigTickStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeBigTickStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeBigTickStyle(lngElements) = New Pen(m_arrSeriesColor(lngElements), 5)
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeSmallTickStyle) = False Then lngElements = 0 Else lngElements = m_GaugeSmallTickStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeSmallTickStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeSmallTickStyle(lngElements) = New Pen(m_arrSeriesColor(lngElements), 1)
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeBorderStyle) = False Then lngElements = 0 Else lngElements = m_GaugeBorderStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeBorderStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeBorderStyle(lngElements) = New Pen(m_arrSeriesColor(lngElements), 3)
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeCentralCircleBackStyle) = False Then lngElements = 0 Else lngElements = m_GaugeCentralCircleBackStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeCentralCircleBackStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeCentralCircleBackStyle(lngElements) = New SolidBrush(m_arrSeriesColor(lngElements))
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeCentralCircleBorderStyle) = False Then lngElements = 0 Else lngElements = m_GaugeCentralCircleBorderStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeCentralCircleBorderStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeCentralCircleBorderStyle(lngElements) = New Pen(m_arrSeriesColor(lngElements))
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeCentralCircleRadius) = False Then lngElements = 0 Else lngElements = m_GaugeCentralCircleRadius.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeCentralCircleRadius(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeCentralCircleRadius(lngElements) = 0.25
                        lngElements = lngElements + 1
                    Loop
                End If
                If IsArray(m_GaugeNeedleStyle) = False Then lngElements = 0 Else lngElements = m_GaugeNeedleStyle.Length
                If lngElements < lngSeries Then
                    ReDim Preserve m_GaugeNeedleStyle(lngSeries - 1)
                    Do While lngElements < lngSeries
                        m_GaugeNeedleStyle(lngElements) = New Pen(Color.Blue, 4)
                        lngElements = lngElements + 1
                    Loop
                End If

                'Set the default value for today's date
                If Year(m_GanttTodayDate) <= 1900 Then m_GanttTodayDate = Now

                'Tooltips
                If IsArray(m_HotSpotToolTips) = False Then lngElements = 0 Else lngElements = m_HotSpotToolTips.Length
                ' The tooltip array is only grown here; its new slots stay Nothing until the loop
                ' below creates their lists.
                If lngElements < lngSeries Then
                    ReDim Preserve m_HotSpotToolTips(lngSeries - 1)
                End If
                Dim j As Integer
                ' Each series gets a tooltip list with at least as many entries as it has items.
                ' Missing ones are filled with "$$". Lists that are longer than their series are
                ' left alone.
                For j = 1 To lngSeries
                    If m_HotSpotToolTips(j - 1) Is Nothing Then
                        m_HotSpotToolTips(j - 1) = New ArrayList
                    End If
                    'Add elements if not enough with "$$"
                    Do While m_HotSpotToolTips(j - 1).Count < m_arrSeries(j - 1).Count
                        m_HotSpotToolTips(j - 1).Add("$$")
                    Loop
                Next

                ' Guarantees at least one caption, an empty string, when none were set.
                If IsArray(m_ValuesCaptions) = False Then
                    ReDim m_ValuesCaptions(0)
                    m_ValuesCaptions(0) = ""
                End If

                'Check if the ItemsLegend has been set by the method SetItemsLegend
                'there are at least two in the array. It is not set if only 1 element
                'and it is called Item 1 (random values)
                m_blnItemsLegendSet = False
                If IsArray(m_arrItemsLegend) Then
                    If m_arrItemsLegend.Length > 0 Then
                        ' After padding, the legend array holds at least as many entries as there
                        ' are items. The flag is set when the array exceeds the item count by at
                        ' most one and its first entry is not the default "Item 1". For example, 3
                        ' items with legends {"Q1","Q2","Q3"} gives True, while fully defaulted
                        ' legends give False.
                        m_blnItemsLegendSet = (lngItems >= m_arrItemsLegend.Length - 1 And m_arrItemsLegend(0) <> "Item 1")
                    End If
                End If

                ' Reached only when every step above succeeded.
                m_blnDirtyParameters = False
            Catch ex01 As Exception

            End Try
        End If
    End Sub
#End Region
#Region " Private Members: Definition "
#Region " Calcs "
    ''' <summary>
    ''' Used for series whose items are arrays of several values. It scans every value of every item
    ''' of every series for the overall Y min and max, and keeps a per-series sum of absolute
    ''' values. Nothing is computed when the very first value is not numeric, so the previous
    ''' extents remain.
    ''' </summary>
    <Description("Realiza cálculos de un array con valores multidimensionales previos al dibujado de la gráfica, tales como máximos, mínimos, totales, etc.")> _
    Private Sub m_DoCalcMulti()
        Dim arrMulti As IEnumerator
        Dim lngI As Integer
        Dim lngJ As Integer

        'Get the max and min of the Y values for the multiserie
        If IsNumeric(m_arrSeries(0)(0)(0)) Then
            ' Min and max are seeded from the first value, not from sentinels, so the first value
            ' always takes part in the comparison.
            m_dblSeriesMaxY = m_arrSeries(0)(0)(0)
            m_dblSeriesMinY = m_arrSeries(0)(0)(0)
            ' ReDim without Preserve zeroes every per-series sum before accumulation. For example,
            ' a series with items {3,-2} and {1,4} sums to 10.
            ReDim m_dblSeriesRangeSumY(UBound(m_arrSeries))
            For lngJ = 0 To UBound(m_arrSeries)
                arrMulti = m_arrSeries(lngJ).GetEnumerator
                Do While arrMulti.MoveNext
                    For lngI = 0 To UBound(arrMulti.Current)
                        If arrMulti.Current(lngI) > m_dblSeriesMaxY Then
                            m_dblSeriesMaxY = arrMulti.Current(lngI)
                        End If
                        If arrMulti.Current(lngI) < m_dblSeriesMinY Then
                            m_dblSeriesMinY = arrMulti.Current(lngI)
                        End If
                        m_dblSeriesRangeSumY(lngJ) = m_dblSeriesRangeSumY(lngJ) + Abs(arrMulti.Current(lngI))
                    Next lngI
                Loop
            Next lngJ

            'Finally calculate the min, max, range of the whole multiserie
            If m_YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED Then
                ' A fixed Y scale replaces the measured extents, but the per-series sums keep the
                ' measured values.
                m_dblSeriesMinY = m_YAxisScaleMinimum
                m_dblSeriesMaxY = m_YAxisScaleMaximum
            End If
            ' For example, with min -5 and max 10, the range is 15. Their product is negative, so
            ' the middle is 5, the offset of zero above the minimum. With min 2 and max 8, the
            ' product is positive and the middle is 0.
            m_dblSeriesRangeY = Abs(m_dblSeriesMaxY - m_dblSeriesMinY)
            'if all values are the same, avoid the range being zero
            If m_dblSeriesRangeY = 0 Then m_dblSeriesRangeY = 1
            'Check if the middle value (zero-> y level if applies)
            If m_dblSeriesMaxY * m_dblSeriesMinY > 0 Then
                m_dblSeriesMiddleY = 0
            Else
                m_dblSeriesMiddleY = Abs(m_dblSeriesMinY)
            End If
        End If
    End Sub

    ''' <summary>
    ''' X comes from element 0 and Y from element 1 of each item, and each axis goes through its own
    ''' scale mode. Bubble charts also measure element 2 as the bubble size.
    ''' </summary>
    <Description("Extremos de X (elemento 0) e Y (elemento 1), y de Z (elemento 2) para las burbujas")> _
    Private Sub m_DoCalcMulti2d()
        ' Resets the accumulator to one empty slot per series before drawing.
        ReDim m_arrSeriesAcum(UBound(m_arrSeries))
        m_SeriesElementExtents(0, m_dblSeriesMinX, m_dblSeriesMaxX)
        m_ApplyScaleMode(m_XAxisScaleMode, m_XAxisScaleMinimumNumeric, m_XAxisScaleMaximumNumeric, m_XAxisValues, m_dblSeriesMinX, m_dblSeriesMaxX, m_dblSeriesRangeX, m_dblSeriesMiddleX)
        m_SeriesElementExtents(1, m_dblSeriesMinY, m_dblSeriesMaxY)
        m_ApplyScaleMode(m_YAxisScaleMode, m_YAxisScaleMinimum, m_YAxisScaleMaximum, m_YAxisValues, m_dblSeriesMinY, m_dblSeriesMaxY, m_dblSeriesRangeY, m_dblSeriesMiddleY)
        If m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Then
            m_SeriesElementExtents(2, m_dblSeriesMinZ, m_dblSeriesMaxZ)
            ' The Z scale bounds passed here are the measured extents themselves, so even when
            ' zoom is applied the Z extents stay as measured. The range computed in this call is
            ' then replaced by the line below.
            m_ApplyScaleMode(SCALEMODE.SCALEMODE_AUTOMATIC, m_dblSeriesMinZ, m_dblSeriesMaxZ, Nothing, m_dblSeriesMinZ, m_dblSeriesMaxZ, m_dblSeriesRangeZ, m_dblSeriesMiddleZ)
            ' Sizes are magnitudes measured from 0: the largest of them spans the range.
            m_dblSeriesRangeZ = Math.Max(Abs(m_dblSeriesMinZ), Abs(m_dblSeriesMaxZ))
            ' For example, sizes from -3 to 7 give a Z range of 7, so a bubble of size 7 gets the
            ' full scale; all-zero sizes fall back to a range of 1.
            If m_dblSeriesRangeZ = 0 Then m_dblSeriesRangeZ = 1
        End If
    End Sub

    ''' <summary>
    ''' X bounds are dates from the items, while Y is measured from element 1 and scaled like any
    ''' numeric axis.
    ''' </summary>
    <Description("Fechas extremas del eje X (elemento 0) y extremos de Y (elemento 1)")> _
    Private Sub m_DoCalcMulti2dDateTime()
        ReDim m_arrSeriesAcum(UBound(m_arrSeries))
        m_SeriesDateExtents()
        m_SeriesElementExtents(1, m_dblSeriesMinY, m_dblSeriesMaxY)
        m_ApplyScaleMode(m_YAxisScaleMode, m_YAxisScaleMinimum, m_YAxisScaleMaximum, m_YAxisValues, m_dblSeriesMinY, m_dblSeriesMaxY, m_dblSeriesRangeY, m_dblSeriesMiddleY)
    End Sub

    ''' <summary>
    ''' Gantt needs only the date bounds; bar positions are derived from them when drawn.
    ''' </summary>
    <Description("Fecha de inicio más temprana y fecha de fin más tardía de las tareas")> _
    Private Sub m_DoCalcGantt()
        ReDim m_arrSeriesAcum(UBound(m_arrSeries))
        m_SeriesDateExtents()
    End Sub

    ''' <summary>
    ''' Copies every point (x, y, z) into m_arrDblSeries with its caption, then takes the extents
    ''' of the three axes. There is one Z division per series.
    ''' </summary>
    Private Sub m_DoCalcMultiXYZ()
        ' UBound gives the last series index, so every per-series array is sized to the series
        ' count. For example, 2 series give upper = 1 and m_lngNumZ = 2.
        Dim upper As Integer = UBound(m_arrSeries)
        ReDim m_arrSeriesAcum(upper)
        ReDim m_arrDblSeries(upper)
        ReDim m_arrStrValueCaptions(upper)
        For i As Integer = 0 To upper
            ' Inner arrays are sized per series, so series may hold different numbers of points.
            ReDim m_arrDblSeries(i)(m_arrSeries(i).Count - 1)
            ReDim m_arrStrValueCaptions(i)(m_arrSeries(i).Count - 1)
            For j As Integer = 0 To m_arrSeries(i).Count - 1
                Dim point As Object = m_arrSeries(i)(j)
                ' Every item must have at least three elements that convert to Double. A missing
                ' element or a text value throws here, and no extents are computed.
                m_arrDblSeries(i)(j) = New Double() {CDbl(point(0)), CDbl(point(1)), CDbl(point(2))}
                m_arrStrValueCaptions(i)(j) = GetXYZFormattedValueCaption(CDbl(point(0)), CDbl(point(1)), CDbl(point(2)))
            Next
        Next
        m_SeriesElementExtents(0, m_dblSeriesMinX, m_dblSeriesMaxX)
        m_ApplyScaleMode(m_XAxisScaleMode, m_XAxisScaleMinimumNumeric, m_XAxisScaleMaximumNumeric, m_XAxisValues, m_dblSeriesMinX, m_dblSeriesMaxX, m_dblSeriesRangeX, m_dblSeriesMiddleX)
        m_SeriesElementExtents(1, m_dblSeriesMinY, m_dblSeriesMaxY)
        m_ApplyScaleMode(m_YAxisScaleMode, m_YAxisScaleMinimum, m_YAxisScaleMaximum, m_YAxisValues, m_dblSeriesMinY, m_dblSeriesMaxY, m_dblSeriesRangeY, m_dblSeriesMiddleY)
        m_SeriesElementExtents(2, m_dblSeriesMinZ, m_dblSeriesMaxZ)
        ' Unlike the bubble case, Z here has its own scale mode and fixed bounds, so it can be
        ' fixed or zoomed like X and Y.
        m_ApplyScaleMode(m_ZAxisScaleMode, m_ZAxisScaleMinimumNumeric, m_ZAxisScaleMaximumNumeric, m_ZAxisValues, m_dblSeriesMinZ, m_dblSeriesMaxZ, m_dblSeriesRangeZ, m_dblSeriesMiddleZ)
        m_lngNumZ = upper + 1
        ' Set only after the copies and all three extents are done, so the flag is never raised on
        ' partial data.
        m_blnComputedDoublesValid = True
    End Sub

    ''' <summary>
    ''' Smallest and largest numeric element k over every item of every series, empty values
    ''' (NULL_VALUE) left out; 0 and 0 when there is none.
    ''' </summary>
    Private Sub m_SeriesElementExtents(ByVal k As Integer, ByRef min As Double, ByRef max As Double)
        ' Starting from the opposite extremes lets the first valid value set both bounds. If no
        ' value qualifies, min stays above max, which the check at the end detects.
        min = Double.MaxValue
        max = Double.MinValue
        For Each serie As ArrayList In m_arrSeries
            For Each item As Object In serie
                ' An item counts only if it is an array long enough to hold index k and its value
                ' is numeric and not the empty marker. Short items, scalars and empty values are
                ' skipped, not treated as zero.
                If IsArray(item) AndAlso UBound(item) >= k AndAlso IsNumeric(item(k)) AndAlso CDbl(item(k)) <> NULL_VALUE Then
                    min = Math.Min(min, CDbl(item(k)))
                    max = Math.Max(max, CDbl(item(k)))
                End If
            Next
        Next
        If min > max Then
            min = 0
            max = 0
        End If
    End Sub

    ''' <summary>
    ''' X axis dates: element 0 of each item, or for Gantt every start and end of its triples
    ''' {start, end, progress}. A fixed date-time scale, or an applied zoom (not for Gantt),
    ''' takes the scale bounds instead. The span is never zero: an empty one becomes one day.
    ''' </summary>
    Private Sub m_SeriesDateExtents()
        ' Non-Gantt items supply one date, element 0. Gantt items may hold several {start, end,
        ' progress} triples in one array.
        Dim blnGantt As Boolean = (m_lngStyle = STYLE2D3D.STYLE2D_GANTT)
        m_XAxisMinDateTime = Date.MaxValue
        m_XAxisMaxDateTime = Date.MinValue
        For Each serie As ArrayList In m_arrSeries
            For Each item As Object In serie
                If IsArray(item) Then
                    For j As Integer = 0 To If(blnGantt, UBound(item), 0)
                        ' j Mod 3 keeps positions 0 and 1 of each triple and skips the progress
                        ' value. For example, a six-element Gantt item reads indexes 0, 1, 3 and
                        ' 4.
                        If j Mod 3 < 2 AndAlso IsDate(item(j)) Then
                            If CDate(item(j)) < m_XAxisMinDateTime Then m_XAxisMinDateTime = CDate(item(j))
                            If CDate(item(j)) > m_XAxisMaxDateTime Then m_XAxisMaxDateTime = CDate(item(j))
                        End If
                    Next
                End If
            Next
        Next
        ' Zoom overrides the data bounds only for non-Gantt charts, while a fixed date-time scale
        ' overrides them for every chart.
        If m_XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED_DATETIME Or (m_ZoomApplied() And Not blnGantt) Then
            m_XAxisMinDateTime = m_XAxisScaleMinimumDateTime
            m_XAxisMaxDateTime = m_XAxisScaleMaximumDateTime
        End If
        ' If no date was found, min is still Date.MaxValue, above max, so it becomes today and max
        ' becomes tomorrow. Equal bounds keep their day and gain one day, so later divisions by
        ' the span never see zero.
        If m_XAxisMaxDateTime <= m_XAxisMinDateTime Then
            If m_XAxisMinDateTime > m_XAxisMaxDateTime Then m_XAxisMinDateTime = Date.Today
            m_XAxisMaxDateTime = m_XAxisMinDateTime.AddDays(1)
        End If
    End Sub

    ''' <summary>
    ''' The scale-mode rules of m_DoCalc for one axis, given its measured extents: a fixed scale,
    ''' or an applied zoom, takes the scale bounds; minimum zero sets the minimum to 0; custom
    ''' intervals widen the extents to every interval value there is. A range of 0 becomes 1, and
    ''' the middle is where the axes cross: 0 when both bounds share a sign, else |min|.
    ''' </summary>
    Private Sub m_ApplyScaleMode(ByVal mode As SCALEMODE, ByVal scaleMinimum As Double, ByVal scaleMaximum As Double, ByVal intervals() As Double, ByRef min As Double, ByRef max As Double, ByRef range As Double, ByRef middle As Double)
        ' Zoom takes priority over every other mode, in the same way a fixed scale does. The
        ' automatic-min-zero and custom-interval branches run only without zoom, and plain
        ' automatic keeps the measured extents.
        If mode = SCALEMODE.SCALEMODE_FIXED Or m_ZoomApplied() Then
            min = scaleMinimum
            max = scaleMaximum
        ElseIf mode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO Then
            min = 0
        ElseIf mode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS AndAlso intervals IsNot Nothing AndAlso intervals.Length > 0 Then
            ' Custom intervals can only widen the extents. For example, data from 5 to 40 with
            ' intervals {0, 25, 50} becomes 0 to 50.
            min = Math.Min(min, MinArray(intervals))
            max = Math.Max(max, MaxArray(intervals))
        End If
        range = Abs(max - min)
        If range = 0 Then range = 1
        ' Same rule as m_DoCalcMulti. For example, -20 to 60 gives a range of 80 and a middle of
        ' 20, while 10 to 60 gives a middle of 0.
        middle = If(max * min > 0, 0, Abs(min))
    End Sub

    ''' <summary>
    ''' Zoom counts as applied only when it is enabled and the factor or at least one offset differs
    ''' from its neutral value (factor 1, offsets 0). An enabled zoom at rest leaves the scale modes
    ''' untouched.
    ''' </summary>
    Private Function m_ZoomApplied() As Boolean
        Return Me.m_ZoomEnabled AndAlso _
               (Me.m_ZoomFactor <> 1 OrElse _
                Me.m_ZoomOffsetX <> 0 OrElse _
                Me.m_ZoomOffsetY <> 0 OrElse _
                Me.m_ZoomOffsetZ <> 0)
    End Function

#End Region
#End Region
End Class
End Namespace
