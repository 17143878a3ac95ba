' Animates the chart from its current series data to a new data set by writing interpolated points
' into the live series arrays frame by frame and redrawing after each frame. A snapshot of the
' starting points is taken first. Then either every point moves together (rise) or the points are
' swept across in category order (wave), and each frame reruns the calculation passes and repaints
' while queued messages are processed. When the frames end, or a frame throws, the target data is
' assigned through the Series property and the animating flag is cleared. Option Strict Off is
' what lets the Object entries of the series lists be indexed and combined arithmetically through
' late binding.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing.Design
Imports System.Collections
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Security

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable


    ''' <summary>
    ''' intStep is the percent added per frame over the range 0 to 100, so a step of 5 gives 21
    ''' frames at 0, 5, … 100. A step that does not divide 100 ends the loop below 100, and the
    ''' final Series assignment then supplies the exact end state. targetSeriesData must hold, for
    ''' each series and category, a point shaped like the current one for the chart style, because
    ''' it is indexed the same way.
    ''' </summary>
    Private Sub m_AnimateTo(ByVal style As STYLEANIMATION, ByVal intStep As Double, ByVal targetSeriesData As ArrayList())

        Dim sngFPITMP_NUMZ As Double = m_sngSlantX
        Dim sngFPITMP_NUMY As Double = m_sngSlantY

        m_caption = Nothing

        ' The flag stays set through every frame and is reset only after the target data has been
        ' assigned, including after an exception was swallowed.
        m_blnAnimating = True

        ' Snapshot arrays are sized to the current series count. Each frame interpolates from
        ' these, so the start values must stay fixed while the m_arrSeries entries are replaced.
        Dim newSeries(UBound(m_arrSeries)) As ArrayList
        Dim newSeriesAcum(UBound(m_arrSeriesAcum)) As ArrayList

        For intSerie As Integer = 0 To UBound(m_arrSeries)
            newSeries(intSerie) = New ArrayList()
            newSeriesAcum(intSerie) = New ArrayList()

            ' Multi-value points are copied into fresh arrays so the start values are kept apart
            ' from the entries replaced each frame. The number of components copied follows the
            ' style: two, three or four. Gantt keeps a start date, an end date and a numeric third
            ' value as Object.
            For intCateg As Integer = 0 To m_arrSeries(intSerie).Count - 1
                Select Case m_lngStyle

                    Case STYLE2D3D.STYLE2D_HIGHLOW, STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE

                        newSeries(intSerie).Add(New Double() {m_arrSeries(intSerie)(intCateg)(0), m_arrSeries(intSerie)(intCateg)(1)})

                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV

                        newSeries(intSerie).Add(New Double() {m_arrSeries(intSerie)(intCateg)(0), m_arrSeries(intSerie)(intCateg)(1), m_arrSeries(intSerie)(intCateg)(2)})

                    Case STYLE2D3D.STYLE2D_CANDLESTICK

                        newSeries(intSerie).Add(New Double() {m_arrSeries(intSerie)(intCateg)(0), m_arrSeries(intSerie)(intCateg)(1), m_arrSeries(intSerie)(intCateg)(2), m_arrSeries(intSerie)(intCateg)(3)})

                    Case STYLE2D3D.STYLE2D_GANTT

                        newSeries(intSerie).Add(New Object() {m_arrSeries(intSerie)(intCateg)(0), m_arrSeries(intSerie)(intCateg)(1), m_arrSeries(intSerie)(intCateg)(2)})

                    Case STYLE2D3D.STYLE2D_GAUGE

                        ' Gauge entries are kept as the same reference rather than copied into a
                        ' new array.
                        newSeries(intSerie).Add(m_arrSeries(intSerie)(intCateg))

                    Case Else
                        ' Styles numbered 120 or above take three-component points. The remaining
                        ' styles are single values, with a matching accumulated entry kept
                        ' alongside each one.
                        If m_lngStyle >= 120 Then
                            newSeries(intSerie).Add(New Double() {m_arrSeries(intSerie)(intCateg)(0), m_arrSeries(intSerie)(intCateg)(1), m_arrSeries(intSerie)(intCateg)(2)})
                        Else
                            ' A Nothing entry marks a missing point, and the animation loops keep
                            ' it as Nothing in every frame.
                            newSeries(intSerie).Add(m_arrSeries(intSerie)(intCateg))
                            newSeriesAcum(intSerie).Add(m_arrSeriesAcum(intSerie)(intCateg))
                        End If

                End Select
            Next
        Next

        ' Any exception in a frame abandons the rest of the animation. The Catch is empty, so
        ' execution continues to the final assignment of the target data.
        Try

            Select Case style


                Case STYLEANIMATION.STYLEANIMATION_RISE

                    ' Rise moves each component linearly as start + (target − start) × r / 100, so
                    ' every point reaches the same fraction at the same time. For example, start
                    ' 10, target 30 and r 25 gives 15.
                    For r As Double = 0 To 100 Step intStep

                        For intSerie As Integer = 0 To m_arrSeries.Length - 1
                            For intCateg As Integer = 0 To m_arrSeries(intSerie).Count - 1
                                Select Case m_lngStyle

                                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV

                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * r / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * r / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * r / 100}

                                    Case STYLE2D3D.STYLE2D_HIGHLOW, STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE

                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * r / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * r / 100}

                                    Case STYLE2D3D.STYLE2D_CANDLESTICK

                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * r / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * r / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * r / 100, newSeries(intSerie)(intCateg)(3) + (targetSeriesData(intSerie)(intCateg)(3) - newSeries(intSerie)(intCateg)(3)) * r / 100}

                                    Case STYLE2D3D.STYLE2D_GANTT

                                        ' Gantt dates are interpolated on their tick counts. The
                                        ' Double product is narrowed back to Long for the Date
                                        ' constructor under Option Strict Off. The third element
                                        ' is interpolated as a plain number.
                                        m_arrSeries(intSerie)(intCateg) = New Object() {New Date(CDate(newSeries(intSerie)(intCateg)(0)).Ticks + ((CDate(targetSeriesData(intSerie)(intCateg)(0)).Ticks - CDate(newSeries(intSerie)(intCateg)(0)).Ticks) * r / 100)), New Date(CDate(newSeries(intSerie)(intCateg)(1)).Ticks + ((CDate(targetSeriesData(intSerie)(intCateg)(1)).Ticks - CDate(newSeries(intSerie)(intCateg)(1)).Ticks) * r / 100)), newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * r / 100}

                                    Case Else
                                        If m_lngStyle >= 120 Then
                                            m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * r / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * r / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * r / 100}
                                        Else
                                            If newSeries(intSerie)(intCateg) Is Nothing Then
                                                m_arrSeries(intSerie)(intCateg) = Nothing
                                                m_arrSeriesAcum(intSerie)(intCateg) = Nothing
                                            Else
                                                ' For a scalar point, both the value and its
                                                ' accumulated entry are rewritten each frame. The
                                                ' accumulated entry starts from its own snapshot.
                                                m_arrSeries(intSerie)(intCateg) = newSeries(intSerie)(intCateg) + (targetSeriesData(intSerie)(intCateg) - newSeries(intSerie)(intCateg)) * r / 100
                                                m_arrSeriesAcum(intSerie)(intCateg) = newSeriesAcum(intSerie)(intCateg) + ((targetSeriesData(intSerie)(intCateg) - newSeriesAcum(intSerie)(intCateg)) * r / 100)
                                            End If
                                        End If

                                End Select
                            Next
                        Next

                        ' The data has just changed, so the validity flag is cleared and the
                        ' calculation pass is rerun for this frame before anything is drawn.
                        m_blnComputedDoublesValid = False
                        m_DoCalc()

                        ' The extra calculation pass runs only for the eight styles tested in this
                        ' condition.
                        If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_POINT Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then m_DoCalcAdditional()

                        m_RefreshGraph(True)
                        ' DoEvents lets queued messages, including paint and input, be handled
                        ' between frames. Event handlers can therefore run while m_blnAnimating is
                        ' still True.
                        Application.DoEvents()
                    Next

                Case STYLEANIMATION.STYLEANIMATION_WAVE

                    Dim fpi As Double
                    Dim n As Integer
                    Dim nn As Integer

                    ' At r = 100, fpi equals m_lngNumX, so every category with an index below
                    ' m_lngNumX is at its target.
                    For r As Double = 0 To 100 Step intStep
                        ' fpi is the position of the sweep front, measured in categories. With
                        ' m_lngNumX 10 and r 35, fpi is 3.5 and n is 3.
                        fpi = m_lngNumX * r / 100
                        n = Math.Floor(fpi)

                        ' The category count is taken from the first series, so every other series
                        ' must have at least that many points.
                        For intCateg As Integer = 0 To m_arrSeries(0).Count - 1

                            ' Categories past the front stay at 0 percent, categories behind it
                            ' are at 100, and the category at the front gets the fractional part,
                            ' stored as a whole percent in the Integer nn. In the example,
                            ' categories 0 to 2 are at 100, category 3 is at 50, and categories 4
                            ' onward are at 0.
                            If intCateg > n Then
                                nn = 0
                            ElseIf intCateg < n Then
                                nn = 100
                            Else
                                nn = (fpi - n) * 100
                            End If

                            ' Each style is interpolated as in the rise branch, using the
                            ' per-category percent nn in place of r.
                            For intSerie As Integer = 0 To m_arrSeries.Length - 1
                                Select Case m_lngStyle

                                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV
                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * nn / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * nn / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * nn / 100}

                                    Case STYLE2D3D.STYLE2D_HIGHLOW, STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE

                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * nn / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * nn / 100}

                                    Case STYLE2D3D.STYLE2D_CANDLESTICK

                                        m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * nn / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * nn / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * nn / 100, newSeries(intSerie)(intCateg)(3) + (targetSeriesData(intSerie)(intCateg)(3) - newSeries(intSerie)(intCateg)(3)) * nn / 100}

                                    Case STYLE2D3D.STYLE2D_GANTT

                                        m_arrSeries(intSerie)(intCateg) = New Object() {New Date(CDate(newSeries(intSerie)(intCateg)(0)).Ticks + ((CDate(targetSeriesData(intSerie)(intCateg)(0)).Ticks - CDate(newSeries(intSerie)(intCateg)(0)).Ticks) * nn / 100)), New Date(CDate(newSeries(intSerie)(intCateg)(1)).Ticks + ((CDate(targetSeriesData(intSerie)(intCateg)(1)).Ticks - CDate(newSeries(intSerie)(intCateg)(1)).Ticks) * nn / 100)), newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * nn / 100}

                                    Case Else
                                        If m_lngStyle >= 120 Then
                                            m_arrSeries(intSerie)(intCateg) = New Double() {newSeries(intSerie)(intCateg)(0) + (targetSeriesData(intSerie)(intCateg)(0) - newSeries(intSerie)(intCateg)(0)) * nn / 100, newSeries(intSerie)(intCateg)(1) + (targetSeriesData(intSerie)(intCateg)(1) - newSeries(intSerie)(intCateg)(1)) * nn / 100, newSeries(intSerie)(intCateg)(2) + (targetSeriesData(intSerie)(intCateg)(2) - newSeries(intSerie)(intCateg)(2)) * nn / 100}
                                        Else
                                            If newSeries(intSerie)(intCateg) Is Nothing Then
                                                m_arrSeries(intSerie)(intCateg) = Nothing
                                                m_arrSeriesAcum(intSerie)(intCateg) = Nothing
                                            Else
                                                m_arrSeries(intSerie)(intCateg) = newSeries(intSerie)(intCateg) + (targetSeriesData(intSerie)(intCateg) - newSeries(intSerie)(intCateg)) * nn / 100
                                                m_arrSeriesAcum(intSerie)(intCateg) = newSeriesAcum(intSerie)(intCateg) + ((targetSeriesData(intSerie)(intCateg) - newSeriesAcum(intSerie)(intCateg)) * nn / 100)
                                            End If
                                        End If

                                End Select
                            Next
                        Next

                        m_blnComputedDoublesValid = False
                        m_DoCalc()

                        If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_POINT Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then m_DoCalcAdditional()

                        m_RefreshGraph(True)
                        Application.DoEvents()
                    Next


            End Select

        Catch ex As Exception

        End Try

        ' Assigning through the Series property sets the exact target data, whether the last frame
        ' reached 100 percent or an exception ended the loop.
        Series = targetSeriesData

        ' The flag is cleared first, then one more repaint is made with the final data.
        m_blnAnimating = False
        m_RefreshGraph(True)

    End Sub

End Class
End Namespace
