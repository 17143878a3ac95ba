' Prepares the numbers that chart drawing depends on: axis extremes, ranges, zero-line offsets,
' per-position totals, stacked running totals and an optional overlay line, all kept in the
' control's fields. m_DoCalc is the entry point. It counts the X positions and sends gauge data to
' m_DoCalcGauge and multi-value items to a style-specific calculator. It handles plain scalar
' series itself and then calls m_DoCalcAdditional for the average, Pareto or top-line overlay.
' UpdateValue and UpdateValueXYZ edit stored items and only mark the cached doubles stale; they do
' not rerun these calculations. GetValueDimensions, m_blnIsPie and m_blnIsDotty answer questions
' about item shape and chart style.
Imports VB = Microsoft.VisualBasic

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable



    'Miembros angulares
    'Resto de miembros

    'Calculos adicionales

    'Modo del eje Y
    'Las siguientes propiedades tienen un Array de Elementos dentro si son para Gauge

    'Propiedades calculadas para Gauges

    <System.ComponentModel.Description("Realiza cálculos previos al dibujado de la gráfica, tales como máximos, mínimos, totales, etc.")> _
    Private Sub m_DoCalc()

        Dim objElement As Object
        Dim i As Long
        Dim j As Long
        Dim dblValue As Double
        Dim lngNumX As Long

        'Comprobamos que nuestro objeto tenga datos
        If IsArray(m_arrSeries) Then

            Dim dimIndex As Integer
            ' Looks up the current style in the values table; a style that is not listed skips the
            ' dimension check entirely.
            dimIndex = Array.IndexOf(values, m_lngStyle)

            If dimIndex >= 0 Then
                'Validate dimensions
                Dim expectedDimension As Integer
                ' chartDimensions is read at the same index as values, so the two tables must stay
                ' aligned entry by entry.
                expectedDimension = chartDimensions(dimIndex)
                'expectedDimension debe corresponder a la dimension del primer valor
                Dim baseSerieValues As Object
                ' Only the first item of the first series is checked, so series 0 must hold at
                ' least one item and every later item is assumed to have the same shape.
                baseSerieValues = m_arrSeries(0).Item(0)
                Dim realValueDimension As Integer
                realValueDimension = GetValueDimensions(baseSerieValues)
                If (realValueDimension <> expectedDimension) Then 'Inconsistencia en el número de dimensiones
                    ' Zeroing the X count is the only signal of a shape mismatch; every later
                    ' calculation is skipped and the previously computed fields keep their old
                    ' values.
                    m_lngNumX = 0
                    Exit Sub
                End If
            End If
            'Buscamos el número de divisiones en el eje X
            m_lngNumX = m_arrSeries(0).Count
            For i = 1 To UBound(m_arrSeries)
                lngNumX = m_arrSeries(i).Count
                If lngNumX > m_lngNumX Then m_lngNumX = lngNumX
            Next
            If m_lngNumX <> 0 Then

                'STYLE2D_GAUGE
                If m_lngStyle = STYLE2D3D.STYLE2D_GAUGE Then
                    ' Gauges use per-series bounds instead of the shared Y extremes, so none of
                    ' the scalar calculations below run for them.
                    m_DoCalcGauge()
                    Exit Sub
                End If

                'Si estamos aqui es porque todos los estilos menos el STYLE2D_GAUGE comparten varias series
                'Comprobamos si el objeto array es multidimensional
                If IsArray(m_arrSeries(0).Item(0)) Then
                    ' Items that are arrays (several values per point) go to a calculator chosen
                    ' by style; the date-time styles are tested first, so they win over the other
                    ' XY styles.
                    If m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Or IsDate(m_arrSeries(0).Item(0)) Then
                        m_DoCalcMulti2dDateTime()
                    ElseIf m_lngStyle = STYLE2D3D.STYLE2D_GANTT Then
                        m_DoCalcGantt()
                    ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Or m_lngStyle = STYLE2D3D.STYLE2D_BUBBLE Then
                        m_DoCalcMulti2d()
                    ElseIf m_lngStyle >= 120 Then
                        ' Every style code from 120 upward takes the XYZ calculation, the same
                        ' threshold m_blnIsDotty uses.
                        m_DoCalcMultiXYZ()
                    Else
                        m_DoCalcMulti()
                    End If
                Else
                    ' Extremes are seeded from the first value instead of zero, so all-positive
                    ' data keeps a positive minimum until the scale mode overrides it.
                    m_dblSeriesMaxY = m_arrSeries(0).Item(0)
                    m_dblSeriesMinY = m_arrSeries(0).Item(0)

                    ' One absolute-value total per series, indexed like m_arrSeries.
                    ReDim m_dblSeriesRangeSumY(UBound(m_arrSeries))
                    For i = 0 To UBound(m_arrSeries)
                        For Each objElement In m_arrSeries(i)
                            dblValue = CDbl(objElement)
                            ' In fixed mode a value below the minimum becomes the minimum, a value
                            ' above it is shifted down by the minimum, and the result is capped at
                            ' the maximum; with min 10 and max 100, 5 gives 10, 50 gives 40, and
                            ' 150 gives 140 and then 100.
                            Select Case m_YAxisScaleMode
                                Case SCALEMODE.SCALEMODE_FIXED
                                    'If value is lower than min, set it to min
                                    If dblValue < m_YAxisScaleMinimum Then
                                        dblValue = m_YAxisScaleMinimum
                                    Else
                                        'If value is higher than min, substract min from it
                                        If dblValue > m_YAxisScaleMinimum Then
                                            dblValue = dblValue - m_YAxisScaleMinimum
                                        End If
                                    End If
                                    'If value is higher than max, set it to max
                                    If dblValue > m_YAxisScaleMaximum Then
                                        dblValue = m_YAxisScaleMaximum
                                    End If
                            End Select

                            If dblValue > m_dblSeriesMaxY Then m_dblSeriesMaxY = dblValue
                            If dblValue < m_dblSeriesMinY Then m_dblSeriesMinY = dblValue
                            ' Absolute values are summed, so a series with 5 and -5 totals 10, not
                            ' 0.
                            m_dblSeriesRangeSumY(i) = m_dblSeriesRangeSumY(i) + Math.Abs(dblValue)
                        Next objElement
                    Next

                    ' The scale mode has the final say over the data extremes, so in fixed mode
                    ' the clamped values above only affect the per-series totals.
                    If m_YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED Then
                        m_dblSeriesMinY = m_YAxisScaleMinimum
                        m_dblSeriesMaxY = m_YAxisScaleMaximum
                    ElseIf m_YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO Then
                        m_dblSeriesMinY = 0
                        m_dblSeriesMaxY = m_dblSeriesMaxY
                    ElseIf m_YAxisScaleMode = SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                        ' Custom intervals only widen the range so that every configured axis
                        ' value fits; they never narrow it below the data.
                        m_dblSeriesMinY = Math.Min(m_dblSeriesMinY, MinArray(m_YAxisValues))
                        m_dblSeriesMaxY = Math.Max(m_dblSeriesMaxY, MaxArray(m_YAxisValues))
                    End If

                    m_dblSeriesRangeY = Math.Abs(m_dblSeriesMaxY - m_dblSeriesMinY)
                    ' A range of 1 stands in for an empty range so later divisions by the range
                    ' cannot divide by zero, for example when every value is equal.
                    If m_dblSeriesRangeY = 0 Then
                        m_dblSeriesRangeY = 1
                    End If

                    ' When both extremes share a sign the zero line is not inside the range and
                    ' the offset is 0; with min -20 and max 80 the product is negative and the
                    ' offset is 20.
                    If (m_dblSeriesMaxY * m_dblSeriesMinY) > 0 Then
                        m_dblSeriesMiddleY = 0
                    Else
                        m_dblSeriesMiddleY = Math.Abs(m_dblSeriesMinY)
                    End If

                    ' Per-position totals across all series, sized to the X count found above.
                    ReDim m_arrSeriesSum(m_lngNumX - 1)

                    For i = 0 To UBound(m_arrSeries)
                        j = 0
                        For Each objElement In m_arrSeries(i)
                            ' A series longer than the array grows it so the sum loop cannot index
                            ' past the end.
                            If j > UBound(m_arrSeriesSum) Then
                                ReDim Preserve m_arrSeriesSum(j)
                                m_lngNumX = j
                            End If
                            If i = 0 Then
                                ' The first series writes each slot and later series add to it, so
                                ' a slot ends as the sum of absolute values at that X position
                                ' across all series.
                                m_arrSeriesSum(j) = Math.Abs(objElement)
                            Else
                                m_arrSeriesSum(j) += Math.Abs(objElement)
                            End If
                            j += 1
                        Next objElement
                    Next

                    ' The stacked extremes are again seeded from the first raw value, not from
                    ' zero.
                    m_dblSeriesMaxYAcum = m_arrSeries(0).Item(0)
                    m_dblSeriesMinYAcum = m_arrSeries(0).Item(0)
                    Dim arrAcum() As Double
                    ' arrAcum carries the running total at each X position from one series to the
                    ' next.
                    ReDim arrAcum(m_lngNumX - 1)
                    ReDim m_arrSeriesAcum(UBound(m_arrSeries))

                    For i = 0 To UBound(m_arrSeries)
                        j = 0
                        ' Each series gets its own list of stacked totals; with series [1,2] and
                        ' [3,4] the lists become [1,2] and [4,6].
                        m_arrSeriesAcum(i) = New Collections.ArrayList
                        For Each objElement In m_arrSeries(i)
                            If j > UBound(arrAcum) Then
                                ReDim Preserve arrAcum(j)
                            End If
                            If i = 0 Then
                                arrAcum(j) = CDbl(objElement)
                            Else
                                ' Unlike the per-position sums, stacking keeps the sign, so
                                ' negative values lower the stack.
                                arrAcum(j) += objElement
                            End If
                            m_arrSeriesAcum(i).Add(arrAcum(j))
                            If arrAcum(j) < m_dblSeriesMinYAcum Then
                                m_dblSeriesMinYAcum = arrAcum(j)
                            End If
                            If arrAcum(j) > m_dblSeriesMaxYAcum Then
                                m_dblSeriesMaxYAcum = arrAcum(j)
                            End If
                            j = j + 1
                        Next objElement
                    Next

                    ' Only fixed and minimum-zero modes override the stacked extremes; custom
                    ' intervals do not widen them as they do for the plain extremes.
                    If m_YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED Then
                        m_dblSeriesMinYAcum = m_YAxisScaleMinimum
                        m_dblSeriesMaxYAcum = m_YAxisScaleMaximum
                    ElseIf m_YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO Then
                        m_dblSeriesMinYAcum = 0
                        m_dblSeriesMaxYAcum = m_dblSeriesMaxYAcum
                    End If

                    m_dblSeriesRangeYAcum = Math.Abs(m_dblSeriesMaxYAcum - m_dblSeriesMinYAcum)
                    If m_dblSeriesRangeYAcum = 0 Then
                        m_dblSeriesRangeYAcum = 1
                    End If

                    ' Same zero-line offset rule as above, applied to the stacked extremes.
                    If (m_dblSeriesMaxYAcum * m_dblSeriesMinYAcum) > 0 Then
                        m_dblSeriesMiddleYAcum = 0
                    Else
                        m_dblSeriesMiddleYAcum = Math.Abs(m_dblSeriesMinYAcum)
                    End If

                    ' The overlay needs m_dblSeriesMinY and m_dblSeriesRangeY (Pareto scales to
                    ' them), so it must run after they are set.
                    m_DoCalcAdditional()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Computes separate bounds and ranges for each gauge, one gauge per series, using per-gauge
    ''' scale settings that fall back to the Y-axis settings.
    ''' </summary>
    Private Sub m_DoCalcGauge()
        Dim i As Long
        Dim objElement As Object
        Dim dblValue As Double
        Dim length As Integer
        'Both m_GaugesMax(), m_GaugesMin() and m_GaugesRange() offer gauge's bounds and could be manually established or automatically calculated


        length = UBound(m_arrSeries)
        ' Every per-gauge result array is sized to the series count; their entries start at zero
        ' until the loop below fills them.
        ReDim m_arrSeriesAcum(length) 'Buffer
        ReDim m_GaugesMax(length)
        ReDim m_GaugesMin(length)
        ReDim m_GaugesRange(length)

        Try
            ' A missing settings array becomes a single entry copied from the Y-axis setting.
            If m_GaugesScaleMode Is Nothing Then
                ReDim m_GaugesScaleMode(0)
                m_GaugesScaleMode(0) = m_YAxisScaleMode
            End If

            ' If the settings array has fewer entries than there are gauges, it is rebuilt with
            ' every entry set to the Y-axis default, so per-gauge values survive only when they
            ' already cover every series. The same rule is applied to each settings array below.
            If UBound(m_GaugesScaleMode) < length Then
                ReDim m_GaugesScaleMode(length)
                For i = 0 To length
                    m_GaugesScaleMode(i) = m_YAxisScaleMode
                Next
            End If

            If m_GaugesScaleMinimum Is Nothing Then
                ReDim m_GaugesScaleMinimum(0)
                m_GaugesScaleMinimum(0) = m_YAxisScaleMinimum
            End If

            If UBound(m_GaugesScaleMinimum) < length Then
                ' Preserve keeps old entries here, but the loop then overwrites all of them with
                ' the Y-axis minimum anyway.
                ReDim Preserve m_GaugesScaleMinimum(length)
                For i = 0 To length
                    m_GaugesScaleMinimum(i) = m_YAxisScaleMinimum
                Next
            End If

            If m_GaugesScaleMaximum Is Nothing Then
                ReDim m_GaugesScaleMaximum(0)
                m_GaugesScaleMaximum(0) = m_YAxisScaleMaximum
            End If

            If UBound(m_GaugesScaleMaximum) < length Then
                ReDim m_GaugesScaleMaximum(length)
                For i = 0 To length
                    m_GaugesScaleMaximum(i) = m_YAxisScaleMaximum
                Next
            End If

            If m_GaugesDividersCount Is Nothing Then
                ReDim m_GaugesDividersCount(0)
                m_GaugesDividersCount(0) = m_lngNumDividersY
            End If

            If UBound(m_GaugesDividersCount) < length Then
                ReDim m_GaugesDividersCount(length)
                For i = 0 To length
                    m_GaugesDividersCount(i) = m_lngNumDividersY
                Next
            End If

            If m_GaugesNumericFormat Is Nothing Then
                ReDim m_GaugesNumericFormat(0)
                m_GaugesNumericFormat(0) = YAxisNumericFormat
            End If

            If UBound(m_GaugesNumericFormat) < length Then
                ReDim m_GaugesNumericFormat(length)
                For i = 0 To length
                    m_GaugesNumericFormat(i) = YAxisNumericFormat
                Next
            End If

            For i = 0 To length

                ' Each gauge's bounds are seeded from its own first item, so each series needs at
                ' least one item.
                m_GaugesMax(i) = m_arrSeries(i)(0)
                m_GaugesMin(i) = m_arrSeries(i)(0)

                For Each objElement In m_arrSeries(i)
                    dblValue = CDbl(objElement)
                    Select Case m_GaugesScaleMode(i)
                        ' The fixed-mode clamp compares against the running bounds of this gauge,
                        ' not the configured scale limits, which are applied only after the loop.
                        Case SCALEMODE.SCALEMODE_FIXED
                            'If value is lower than min, set it to min
                            If dblValue < m_GaugesMin(i) Then
                                dblValue = m_GaugesMin(i)
                            Else
                                'If value is higher than min, substract min from it
                                If dblValue > m_GaugesMin(i) Then
                                    dblValue = dblValue - m_GaugesMin(i)
                                End If
                            End If
                            'If value is higher than max, set it to max
                            If dblValue > m_GaugesMax(i) Then
                                dblValue = m_GaugesMax(i)
                            End If
                    End Select

                    If dblValue > m_GaugesMax(i) Then m_GaugesMax(i) = dblValue
                    If dblValue < m_GaugesMin(i) Then m_GaugesMin(i) = dblValue
                Next

                ' Fixed mode replaces the data bounds with the configured per-gauge limits, and
                ' minimum-zero mode pins the lower bound to 0.
                If m_GaugesScaleMode(i) = SCALEMODE.SCALEMODE_FIXED Then
                    m_GaugesMin(i) = m_GaugesScaleMinimum(i)
                    m_GaugesMax(i) = m_GaugesScaleMaximum(i)
                ElseIf m_GaugesScaleMode(i) = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO Then
                    m_GaugesMin(i) = 0
                    m_GaugesMax(i) = m_GaugesMax(i)
                End If

                m_GaugesRange(i) = Math.Abs(m_GaugesMax(i) - m_GaugesMin(i))

                ' A zero range becomes 1 to avoid dividing by zero when drawing.
                If m_GaugesRange(i) = 0 Then
                    m_GaugesRange(i) = 1
                End If
                ' The shared range is overwritten on every pass, so afterwards it holds the last
                ' gauge's range.
                m_dblSeriesRangeY = m_GaugesRange(i)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds m_arrCalculation, one overlay value per X position, from the values of all series at
    ''' that position; Double.MinValue marks a position with no data.
    ''' </summary>
    Private Sub m_DoCalcAdditional()
        Dim dblSum As Double
        Dim dblSumElement As Double
        Dim i As Integer
        Dim j As Integer

        'Comprobamos si hay datos asignados
        If IsArray(m_arrSeries) Then

            ' numSerie is the number of items in the first series (the X positions) and numValues
            ' is the number of series; the overlay length follows the first series only.
            Dim numSerie As Integer = m_arrSeries(0).Count
            Dim numValues As Integer = m_arrSeries.Length

            ReDim m_arrCalculation(numSerie - 1)

            Dim arrTotal(numSerie - 1) As Double

            Select Case m_CalculationStyle

                ' Average: each position's total is divided by the full series count, even when
                ' some series have no item there.
                Case CALCULATION.CALCULATION_AVERAGE, CALCULATION.CALCULATION_AVERAGE_SPLINE
                    'Recorremos el array y calculamos primeros y últimos elementos
                    For i = 1 To numSerie
                        dblSumElement = Double.MinValue
                        ' When items are arrays, only their last element is summed, which is taken
                        ' to be the value column.
                        If IsArray(m_arrSeries(0).Item(i - 1)) Then
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1))) Is Nothing Then
                                    ' The Double.MinValue sentinel is replaced by 0 only once a
                                    ' real value shows up, so an all-empty position keeps the
                                    ' sentinel.
                                    If dblSumElement = Double.MinValue Then
                                        dblSumElement = 0
                                    End If
                                    dblSumElement = dblSumElement + m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1)))
                                End If
                            Next
                        Else
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1) Is Nothing Then
                                    If dblSumElement = Double.MinValue Then dblSumElement = 0
                                    dblSumElement = dblSumElement + m_arrSeries(j - 1).Item(i - 1)
                                End If
                            Next
                        End If
                        If dblSumElement = Double.MinValue Then
                            arrTotal(i - 1) = Double.MinValue
                        Else
                            arrTotal(i - 1) = dblSumElement / numValues
                        End If
                    Next

                    'Recorremos el array y rellenamos los datos calculados
                    m_arrCalculation(0) = arrTotal(0)
                    m_arrCalculation(numSerie - 1) = arrTotal(numSerie - 1)

                    ' Interior points average the previous, current and next totals, but a value
                    ' counts only if every earlier one in that chain exists; for totals [2,4,9]
                    ' the middle gets (2+4+9)/3 = 5, and a missing previous total makes the result
                    ' Double.MinValue.
                    For i = 2 To numSerie - 1
                        j = 0
                        m_arrCalculation(i - 1) = 0
                        If arrTotal(i - 2) > Double.MinValue Then
                            m_arrCalculation(i - 1) = m_arrCalculation(i - 1) + arrTotal(i - 2)
                            j = j + 1
                            If arrTotal(i - 1) > Double.MinValue Then
                                m_arrCalculation(i - 1) = m_arrCalculation(i - 1) + arrTotal(i - 1)
                                j = j + 1
                                If arrTotal(i) > Double.MinValue Then
                                    m_arrCalculation(i - 1) = m_arrCalculation(i - 1) + arrTotal(i)
                                    j = j + 1
                                End If
                            End If
                        End If
                        If j > 0 Then
                            m_arrCalculation(i - 1) = m_arrCalculation(i - 1) / j
                        Else
                            m_arrCalculation(i - 1) = Double.MinValue
                        End If
                    Next

                ' Pareto: per-position averages are added up into a running total, and each
                ' running value is then scaled into the Y range.
                Case CALCULATION.CALCULATION_PARETO
                    dblSum = 0
                    'Recorremos el array y calculamos primeros y últimos elementos
                    For i = 1 To numSerie
                        dblSumElement = Double.MinValue
                        If IsArray(m_arrSeries(0).Item(i - 1)) Then
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1))) Is Nothing Then
                                    If dblSumElement = Double.MinValue Then
                                        dblSumElement = 0
                                    End If
                                    dblSumElement = dblSumElement + m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1)))
                                End If
                            Next
                        Else
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1) Is Nothing Then
                                    If dblSumElement = Double.MinValue Then
                                        dblSumElement = 0
                                    End If
                                    dblSumElement = dblSumElement + m_arrSeries(j - 1).Item(i - 1)
                                End If
                            Next
                        End If
                        If dblSumElement > Double.MinValue Then
                            dblSumElement = dblSumElement / numValues
                            ' Missing positions do not add to dblSum and keep the sentinel, so the
                            ' later scaling skips them.
                            dblSum = dblSum + dblSumElement
                            arrTotal(i - 1) = dblSum
                        Else
                            arrTotal(i - 1) = Double.MinValue
                        End If
                    Next

                    'Recorremos el array y rellenamos los datos calculados
                    For i = 1 To numSerie
                        If arrTotal(i - 1) > Double.MinValue Then
                            ' With averages [6,3,1] the running totals are [6,9,10]; with a Y
                            ' minimum of 0 and a range of 20, this gives [12,18,20], ending at the
                            ' top of the range.
                            m_arrCalculation(i - 1) = m_dblSeriesMinY + (m_dblSeriesRangeY * arrTotal(i - 1)) / dblSum
                        Else
                            m_arrCalculation(i - 1) = arrTotal(i - 1)
                        End If
                    Next

                ' Top line: each position takes the value with the largest absolute value across
                ' series, keeping its sign; 3, -7 and 5 give -7.
                Case CALCULATION.CALCULATION_TOP_LINE, CALCULATION.CALCULATION_TOP_SPLINE
                    'Recorremos el array y calculamos primeros y últimos elementos
                    Dim maxValue As Double
                    For i = 1 To numSerie
                        maxValue = Double.MinValue
                        If IsArray(m_arrSeries(0).Item(i - 1)) Then
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1))) Is Nothing Then
                                    ' The j = 1 test lets the first series seed the value. While
                                    ' maxValue is still Double.MinValue its absolute value is
                                    ' Double.MaxValue, so later series can replace it only after
                                    ' the first series has supplied a value.
                                    If (j = 1) Or (System.Math.Abs(maxValue) < System.Math.Abs(m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1))))) Then
                                        maxValue = m_arrSeries(j - 1).Item(i - 1)(UBound(m_arrSeries(j - 1).Item(i - 1)))
                                    End If
                                End If
                            Next
                        Else
                            For j = 1 To numValues
                                If m_arrSeries(j - 1).Count >= i AndAlso Not m_arrSeries(j - 1).Item(i - 1) Is Nothing Then
                                    If (j = 1) Or (System.Math.Abs(maxValue) < System.Math.Abs(m_arrSeries(j - 1).Item(i - 1))) Then
                                        maxValue = m_arrSeries(j - 1).Item(i - 1)
                                    End If
                                End If
                            Next
                        End If
                        arrTotal(i - 1) = maxValue
                    Next

                    'Recorremos el array y rellenamos los datos calculados
                    For i = 1 To numSerie
                        m_arrCalculation(i - 1) = arrTotal(i - 1)
                    Next

                ' Other calculation styles leave m_arrCalculation filled with the zeros from its
                ' ReDim.
                Case Else

            End Select

        End If

    End Sub

    'Establece un valor a la serie
    Overloads Sub UpdateValue(ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal value As Object)
        ' Replaces one stored item without rerunning any range calculation; the flag below only
        ' marks the cached double values as stale.
        m_arrSeries(serieIndex).Item(itemIndex) = value
        m_blnComputedDoublesValid = False
    End Sub

    ' XYZ
    Overloads Sub UpdateValueXYZ(ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal value As Double, Optional ByVal recalculateRanges As Boolean = False)
        'Optionaly recalculate ranges affected by the new value
        m_arrSeries(serieIndex).Item(itemIndex)(1) = value 'We only need to refresh column 1 becaus is the one which stores the value in a XYZ chart
        ' Both the object series and its double copy are updated, so each must already hold an
        ' array with at least two elements at that item.
        m_arrDblSeries(serieIndex)(itemIndex)(1) = value

        ' The cached doubles are marked stale only on request, so a caller that skips this keeps
        ' using the current ranges.
        If recalculateRanges Then
            m_blnComputedDoublesValid = False
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, the element count for an array and 1 for a scalar; for example, an
    ''' item {x, y} gives 2, the value m_DoCalc compares with chartDimensions.
    ''' </summary>
    Private Function GetValueDimensions(ByVal value As Object) As Integer
        Dim length As Integer
        If (value Is Nothing) Then
            length = 0
        ElseIf (IsArray(value)) Then
            length = value.Length
        Else
            length = 1
        End If
        Return length
    End Function

    ''' <summary>
    ''' True only for the 2D and 3D pie and doughnut styles.
    ''' </summary>
    Protected Function m_blnIsPie() As Boolean
        Return (m_lngStyle = STYLE2D3D.STYLE2D_PIE) Or (m_lngStyle = STYLE2D3D.STYLE2D_DOUGHNUT) Or (m_lngStyle = STYLE2D3D.STYLE3D_PIE) Or (m_lngStyle = STYLE2D3D.STYLE3D_DOUGHNUT)
    End Function

    ''' <summary>
    ''' True for the line, point, area, spline, XY, gauge and radar styles listed, and for every
    ''' style code of 120 or more.
    ''' </summary>
    Protected Function m_blnIsDotty() As Boolean
        Return (m_lngStyle = STYLE2D3D.STYLE2D_STACKED_AREA) Or (m_lngStyle = STYLE2D3D.STYLE2D_LINE) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME) Or (m_lngStyle = STYLE2D3D.STYLE2D_POINT) Or (m_lngStyle = STYLE2D3D.STYLE2D_SPLINE) Or (m_lngStyle = STYLE2D3D.STYLE2D_SPLINE_AREA) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV) Or (m_lngStyle >= 120) Or (m_lngStyle = STYLE2D3D.STYLE2D_GAUGE) Or (m_lngStyle = STYLE2D3D.STYLE3D_STACKED_AREA) Or (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE) Or (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_AREA) Or (m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA) Or (m_lngStyle = STYLE2D3D.STYLE2D_RADAR)
    End Function

End Class
End Namespace
