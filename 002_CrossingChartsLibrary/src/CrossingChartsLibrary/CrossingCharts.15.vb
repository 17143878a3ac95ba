' Plays a chart's entry animation by overwriting the control's live series data with values part
' way between a baseline and each true value, and redrawing once per step. m_AnimateOne first
' snapshots m_arrSeries and m_arrSeriesAcum into fresh lists. Each frame then rebuilds every point
' from that snapshot, so frames never build on one another. The rise mode scales every point by
' the same percentage, while the wave mode sweeps across point positions so earlier points finish
' before later ones start. Baselines come from fields such as m_dblSeriesMinY, m_dblSeriesMiddleX
' and m_XAxisMinDateTime as they stand at call time, and m_blnAnimating is held True until the
' snapshot is swapped back in.
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.ComponentModel.Design.ComponentDesigner
Imports System.ComponentModel.Design

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl

#Region "Declarations15"
#End Region

#Region "Methods15"

#Region "Animations"

    ''' <summary>
    ''' Animates the chart by rewriting m_arrSeries and m_arrSeriesAcum in place with scaled values,
    ''' redrawing after each step, then putting back the snapshot taken at the start. intStart,
    ''' intEnd and intStep are percentages. intStep must be non-zero and point from intStart toward
    ''' intEnd, or the loop never ends or never runs. With 0 to 100 step 30 the frames are 0, 30, 60
    ''' and 90 percent, and the full data appears only through the restore at the end. With
    ''' blnRedrawRestored False the restored data is not redrawn, so the image keeps the last frame.
    ''' </summary>
    Private Sub m_AnimateOne(ByVal intStart As Double, ByVal intEnd As Double, ByVal style As STYLEANIMATION, ByVal intStep As Double, Optional ByVal blnRedrawRestored As Boolean = True)

        Dim sngSlantXGrow As Double
        Dim sngSlantYGrow As Double

        sngSlantXGrow = m_sngSlantX
        sngSlantYGrow = m_sngSlantY

        ' The caption is cleared before the first frame and is not set again here, so it stays
        ' Nothing after the animation ends.
        m_caption = Nothing
        ' Stays True for every frame and is only cleared once the snapshot is back in place.
        m_blnAnimating = True

        'Crear copias de los series para calcularles animación rápidamente entre pasos
        Dim arrSeriesHere() As ArrayList
        ' The snapshot is indexed by series number up to UBound(m_arrSeries), so m_arrSeriesAcum
        ' must have at least as many entries as m_arrSeries.
        Dim arrSeriesAcumHere() As ArrayList

        ReDim arrSeriesHere(UBound(m_arrSeries))
        ReDim arrSeriesAcumHere(UBound(m_arrSeriesAcum))

        Dim intPointSerie As Integer
        For intSerie As Integer = 0 To UBound(m_arrSeries)

            arrSeriesHere(intSerie) = New ArrayList
            arrSeriesAcumHere(intSerie) = New ArrayList

            ' Each point is copied in the shape its style expects: two Doubles for XY, XY line,
            ' spline and high-low; three for high-low-close, spline with deviation, bubble and 3D;
            ' four for candlestick; and Object arrays for Gantt and date-time points so their
            ' DateTime fields keep their type. Array points become new arrays, so later writes
            ' into m_arrSeries never reach the snapshot.
            For intPointSerie = 0 To m_arrSeries(intSerie).Count - 1
                Select Case m_lngStyle
                    Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE, STYLE2D3D.STYLE2D_HIGHLOW
                        arrSeriesHere(intSerie).Add(New Double() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Double), CType(m_arrSeries(intSerie)(intPointSerie)(1), Double)})
                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV, STYLE2D3D.STYLE2D_BUBBLE
                        arrSeriesHere(intSerie).Add(New Double() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Double), CType(m_arrSeries(intSerie)(intPointSerie)(1), Double), CType(m_arrSeries(intSerie)(intPointSerie)(2), Double)})
                    Case STYLE2D3D.STYLE2D_CANDLESTICK
                        arrSeriesHere(intSerie).Add(New Double() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Double), CType(m_arrSeries(intSerie)(intPointSerie)(1), Double), CType(m_arrSeries(intSerie)(intPointSerie)(2), Double), CType(m_arrSeries(intSerie)(intPointSerie)(3), Double)})
                    Case STYLE2D3D.STYLE2D_GANTT
                        arrSeriesHere(intSerie).Add(New Object() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Object), CType(m_arrSeries(intSerie)(intPointSerie)(1), Object), CType(m_arrSeries(intSerie)(intPointSerie)(2), Object)})
                    Case STYLE2D3D.STYLE2D_GAUGE
                        ' Gauge points are kept as the element itself, and the frames below assign
                        ' a new value to the slot instead of changing that element.
                        arrSeriesHere(intSerie).Add(CType(m_arrSeries(intSerie)(intPointSerie), Object))
                    Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                        arrSeriesHere(intSerie).Add(New Object() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Object), CType(m_arrSeries(intSerie)(intPointSerie)(1), Object)})
                    Case Else
                        If m_lngStyle >= 120 Then '3DXY
                            arrSeriesHere(intSerie).Add(New Double() {CType(m_arrSeries(intSerie)(intPointSerie)(0), Double), CType(m_arrSeries(intSerie)(intPointSerie)(1), Double), CType(m_arrSeries(intSerie)(intPointSerie)(2), Double)})
                        Else
                            ' Plain-value points are kept as the element itself, alongside the
                            ' matching accumulated value.
                            arrSeriesHere(intSerie).Add(CType(m_arrSeries(intSerie)(intPointSerie), Object))
                            ' Only this branch fills the accumulated copy, and for every other
                            ' style its lists are left empty.
                            arrSeriesAcumHere(intSerie).Add(CType(m_arrSeriesAcum(intSerie)(intPointSerie), Object))
                        End If
                End Select
            Next intPointSerie
        Next intSerie

        ' Any exception ends the frames early, but execution still reaches the restore below, so
        ' the data and m_blnAnimating are put back even when a frame fails.
        Try
            Select Case style

                Case STYLEANIMATION.STYLEANIMATION_RISE
                    ' j is the frame's percentage. With intStart 0, intEnd 100 and intStep 25 the
                    ' frames are 0, 25, 50, 75 and 100, so the last frame here already shows the
                    ' full data.
                    For j As Double = intStart To intEnd Step intStep
                        For intSerie As Integer = 0 To m_arrSeries.Length - 1
                            For i As Integer = 0 To m_arrSeries(intSerie).Count - 1
                                Select Case m_lngStyle
                                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV, STYLE2D3D.STYLE2D_BUBBLE
                                        ' The whole point is first replaced with a new array so
                                        ' the snapshot's array is never written. Only the third
                                        ' field then moves, from the first field toward its own
                                        ' value: with fields 10 and 30 at j 50 it becomes 20.
                                        m_arrSeries(intSerie)(i) = New Double() {CType(arrSeriesHere(intSerie)(i)(0), Double), CType(arrSeriesHere(intSerie)(i)(1), Double), CType(arrSeriesHere(intSerie)(i)(2), Double)}
                                        m_arrSeries(intSerie)(i)(2) = arrSeriesHere(intSerie)(i)(0) + ((j * (arrSeriesHere(intSerie)(i)(2) - arrSeriesHere(intSerie)(i)(0))) / 100)
                                    Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE
                                        m_arrSeries(intSerie)(i) = New Double() {CType(arrSeriesHere(intSerie)(i)(0), Double), CType(arrSeriesHere(intSerie)(i)(1), Double)}
                                        ' Both coordinates move out from the middle point. With
                                        ' m_dblSeriesMiddleX 50, x 90 and j 25, x becomes 50 + 25
                                        ' * 40 / 100 = 60.
                                        m_arrSeries(intSerie)(i)(0) = m_dblSeriesMiddleX + ((j * (arrSeriesHere(intSerie)(i)(0) - m_dblSeriesMiddleX)) / 100)
                                        m_arrSeries(intSerie)(i)(1) = m_dblSeriesMiddleY + ((j * (arrSeriesHere(intSerie)(i)(1) - m_dblSeriesMiddleY)) / 100)
                                    Case STYLE2D3D.STYLE2D_HIGHLOW
                                        m_arrSeries(intSerie)(i) = New Double() {CType(arrSeriesHere(intSerie)(i)(0), Double), CType(arrSeriesHere(intSerie)(i)(1), Double)}
                                        ' High and low both grow up from m_dblSeriesMinY, so each
                                        ' bar stretches from one shared baseline.
                                        m_arrSeries(intSerie)(i)(0) = m_dblSeriesMinY + ((j * (arrSeriesHere(intSerie)(i)(0) - m_dblSeriesMinY)) / 100)
                                        m_arrSeries(intSerie)(i)(1) = m_dblSeriesMinY + ((j * (arrSeriesHere(intSerie)(i)(1) - m_dblSeriesMinY)) / 100)

                                    Case STYLE2D3D.STYLE2D_CANDLESTICK
                                        m_arrSeries(intSerie)(i) = New Double() {CType(arrSeriesHere(intSerie)(i)(0), Double), CType(arrSeriesHere(intSerie)(i)(1), Double), CType(arrSeriesHere(intSerie)(i)(2), Double), CType(arrSeriesHere(intSerie)(i)(3), Double)}
                                        ' Only the fourth field grows, starting from the third.
                                        ' The first two fields keep their true values in every
                                        ' frame.
                                        m_arrSeries(intSerie)(i)(3) = arrSeriesHere(intSerie)(i)(2) + ((j * (arrSeriesHere(intSerie)(i)(3) - arrSeriesHere(intSerie)(i)(2))) / 100)
                                    Case STYLE2D3D.STYLE2D_GANTT
                                        m_arrSeries(intSerie)(i) = New Object() {CType(arrSeriesHere(intSerie)(i)(0), Object), CType(arrSeriesHere(intSerie)(i)(1), Object), CType(arrSeriesHere(intSerie)(i)(2), Object)}
                                        ' Start and end dates grow from m_XAxisMinDateTime by
                                        ' scaling their tick offsets. A date ten days after the
                                        ' minimum sits three days after it at j 30. The third
                                        ' field scales from zero.
                                        m_arrSeries(intSerie)(i)(0) = New DateTime(m_XAxisMinDateTime.Ticks + ((CType(arrSeriesHere(intSerie)(i)(0), DateTime).Ticks - m_XAxisMinDateTime.Ticks) * (j / 100)))
                                        m_arrSeries(intSerie)(i)(1) = New DateTime(m_XAxisMinDateTime.Ticks + ((CType(arrSeriesHere(intSerie)(i)(1), DateTime).Ticks - m_XAxisMinDateTime.Ticks) * (j / 100)))
                                        m_arrSeries(intSerie)(i)(2) = (j * (arrSeriesHere(intSerie)(i)(2))) / 100
                                    Case STYLE2D3D.STYLE2D_GAUGE
                                        ' Each series uses the minimum of its own gauge scale as
                                        ' the baseline, so a needle sweeps up from that scale's
                                        ' start.
                                        m_arrSeries(intSerie)(i) = GaugesScaleMinimum(intSerie) + (j * (arrSeriesHere(intSerie)(i) - GaugesScaleMinimum(intSerie))) / 100
                                    Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                                        m_arrSeries(intSerie)(i) = New Object() {CType(arrSeriesHere(intSerie)(i)(0), Object), CType(arrSeriesHere(intSerie)(i)(1), Object)}
                                        ' Only the Y value moves toward the middle, and the
                                        ' DateTime X value is kept so each point stays in its time
                                        ' slot.
                                        m_arrSeries(intSerie)(i)(1) = m_dblSeriesMiddleY + ((j * (arrSeriesHere(intSerie)(i)(1) - m_dblSeriesMiddleY)) / 100)
                                    Case Else
                                        If m_lngStyle >= 120 Then
                                            ' Styles numbered 120 and above carry three
                                            ' coordinates, and each grows from its own series
                                            ' minimum.
                                            m_arrSeries(intSerie)(i) = New Double() {CType(arrSeriesHere(intSerie)(i)(0), Double), CType(arrSeriesHere(intSerie)(i)(1), Double), CType(arrSeriesHere(intSerie)(i)(2), Double)}
                                            m_arrSeries(intSerie)(i)(0) = m_dblSeriesMinX + ((j * (arrSeriesHere(intSerie)(i)(0) - m_dblSeriesMinX)) / 100)
                                            m_arrSeries(intSerie)(i)(1) = m_dblSeriesMinY + ((j * (arrSeriesHere(intSerie)(i)(1) - m_dblSeriesMinY)) / 100)
                                            m_arrSeries(intSerie)(i)(2) = m_dblSeriesMinZ + ((j * (arrSeriesHere(intSerie)(i)(2) - m_dblSeriesMinZ)) / 100)
                                        Else
                                            ' Empty points stay Nothing in both the series and the
                                            ' accumulated list, so gaps remain gaps in every
                                            ' frame.
                                            If Not (arrSeriesHere(intSerie)(i) Is Nothing) Then
                                                ' When m_dblSeriesMinY is not negative, values grow
                                                ' up from it: minimum 10, value 50 and j 30 give 10
                                                ' + 30 * 40 / 100 = 22. The accumulated list grows
                                                ' the same way from m_dblSeriesMinYAcum.
                                                If m_dblSeriesMinY >= 0 Then
                                                    m_arrSeries(intSerie)(i) = m_dblSeriesMinY + ((j * (arrSeriesHere(intSerie)(i) - m_dblSeriesMinY)) / 100)
                                                    m_arrSeriesAcum(intSerie)(i) = m_dblSeriesMinYAcum + ((j * (arrSeriesAcumHere(intSerie)(i) - m_dblSeriesMinYAcum)) / 100)
                                                Else
                                                    ' With a negative minimum, values scale from zero
                                                    ' instead, so negative bars grow downward: -20 at j
                                                    ' 50 gives -10.
                                                    m_arrSeries(intSerie)(i) = (j * (arrSeriesHere(intSerie)(i))) / 100
                                                    m_arrSeriesAcum(intSerie)(i) = (j * (arrSeriesAcumHere(intSerie)(i))) / 100
                                                End If
                                            Else
                                                m_arrSeries(intSerie)(i) = Nothing
                                                m_arrSeriesAcum(intSerie)(i) = Nothing
                                            End If
                                        End If
                                End Select
                            Next i
                        Next intSerie
                        ' For these bar-like styles m_DoCalcAdditional runs on each frame's scaled
                        ' values before the redraw, and other styles skip it.
                        If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_POINT Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
                            m_DoCalcAdditional()
                        End If
                        ' Cleared on every frame after the data is rewritten and before the redraw
                        ' is requested.
                        m_blnComputedDoublesValid = False
                        Me.m_RefreshGraph(True)
                        ' Lets the window paint the frame and handle input between steps. Any
                        ' handler that runs here sees m_arrSeries holding scaled values, not the
                        ' real data.
                        Application.DoEvents()
                    Next j
                Case STYLEANIMATION.STYLEANIMATION_WAVE
                    Dim dblRoot As Double
                    Dim intLower As Integer
                    Dim j As Double

                    Dim percentSerie As Integer

                    For j = intStart To intEnd Step intStep
                        ' dblRoot is how far the front has moved across the m_lngNumX positions.
                        ' With m_lngNumX 10 and j 35 it is 3.5, so intLower is 3. Points 0 to 2
                        ' then show fully, point 3 shows at 50 percent, and points 4 onward sit at
                        ' their baselines.
                        dblRoot = m_lngNumX * j / 100
                        intLower = Floor(dblRoot)

                        ' Point positions are counted from series 0, so every other series must
                        ' have at least as many points as the first.
                        For intPointSerie = 0 To m_arrSeries(0).Count - 1
                            If intPointSerie > intLower Then
                                percentSerie = 0
                            ElseIf intPointSerie < intLower Then
                                percentSerie = 100
                            Else
                                ' CInt rounds the fraction to a whole percent, so the point at the
                                ' front moves in steps of no less than one percent.
                                percentSerie = CInt((dblRoot - intLower) * 100)
                            End If

                            For intSerie As Integer = 0 To m_arrSeries.Length - 1
                                Select Case m_lngStyle
                                    Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV, STYLE2D3D.STYLE2D_BUBBLE
                                        ' Every case here uses the same formula as the rise mode,
                                        ' with the point's own percentSerie in place of j.
                                        m_arrSeries(intSerie)(intPointSerie) = New Double() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(2), Double)}
                                        m_arrSeries(intSerie)(intPointSerie)(2) = arrSeriesHere(intSerie)(intPointSerie)(0) + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(2) - arrSeriesHere(intSerie)(intPointSerie)(0))) / 100)
                                    Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE
                                        m_arrSeries(intSerie)(intPointSerie) = New Double() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Double)}
                                        m_arrSeries(intSerie)(intPointSerie)(0) = m_dblSeriesMiddleX + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(0) - m_dblSeriesMiddleX)) / 100)
                                        m_arrSeries(intSerie)(intPointSerie)(1) = m_dblSeriesMiddleY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(1) - m_dblSeriesMiddleY)) / 100)
                                    Case STYLE2D3D.STYLE2D_HIGHLOW
                                        m_arrSeries(intSerie)(intPointSerie) = New Double() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Double)}
                                        m_arrSeries(intSerie)(intPointSerie)(0) = m_dblSeriesMinY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(0) - m_dblSeriesMinY)) / 100)
                                        m_arrSeries(intSerie)(intPointSerie)(1) = m_dblSeriesMinY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(1) - m_dblSeriesMinY)) / 100)
                                    Case STYLE2D3D.STYLE2D_CANDLESTICK
                                        m_arrSeries(intSerie)(intPointSerie) = New Double() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(2), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(3), Double)}
                                        m_arrSeries(intSerie)(intPointSerie)(3) = arrSeriesHere(intSerie)(intPointSerie)(2) + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(3) - arrSeriesHere(intSerie)(intPointSerie)(2))) / 100)
                                    Case STYLE2D3D.STYLE2D_GANTT
                                        m_arrSeries(intSerie)(intPointSerie) = New Object() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Object), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Object), CType(arrSeriesHere(intSerie)(intPointSerie)(2), Object)}
                                        ' percentSerie / 100 is floating division, so a front
                                        ' point at 50 percent places its dates halfway between
                                        ' m_XAxisMinDateTime and their true values.
                                        m_arrSeries(intSerie)(intPointSerie)(0) = New DateTime(m_XAxisMinDateTime.Ticks + ((CType(arrSeriesHere(intSerie)(intPointSerie)(0), DateTime).Ticks - m_XAxisMinDateTime.Ticks) * (percentSerie / 100)))
                                        m_arrSeries(intSerie)(intPointSerie)(1) = New DateTime(m_XAxisMinDateTime.Ticks + ((CType(arrSeriesHere(intSerie)(intPointSerie)(1), DateTime).Ticks - m_XAxisMinDateTime.Ticks) * (percentSerie / 100)))
                                        m_arrSeries(intSerie)(intPointSerie)(2) = (percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(2))) / 100
                                    Case STYLE2D3D.STYLE2D_GAUGE
                                        ' Unlike the rise mode, gauge values here scale from zero
                                        ' rather than from the gauge's scale minimum.
                                        m_arrSeries(intSerie)(intPointSerie) = (percentSerie * (arrSeriesHere(intSerie)(intPointSerie))) / 100
                                    Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                                        m_arrSeries(intSerie)(intPointSerie) = New Object() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Object), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Object)}
                                        m_arrSeries(intSerie)(intPointSerie)(1) = m_dblSeriesMiddleY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(1) - m_dblSeriesMiddleY)) / 100)
                                    Case Else
                                        If m_lngStyle >= 120 Then
                                            m_arrSeries(intSerie)(intPointSerie) = New Double() {CType(arrSeriesHere(intSerie)(intPointSerie)(0), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(1), Double), CType(arrSeriesHere(intSerie)(intPointSerie)(2), Double)}
                                            m_arrSeries(intSerie)(intPointSerie)(0) = m_dblSeriesMinX + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(0) - m_dblSeriesMinX)) / 100)
                                            m_arrSeries(intSerie)(intPointSerie)(1) = m_dblSeriesMinY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(1) - m_dblSeriesMinY)) / 100)
                                            m_arrSeries(intSerie)(intPointSerie)(2) = m_dblSeriesMinZ + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie)(2) - m_dblSeriesMinZ)) / 100)
                                        Else
                                            ' Nothing entries are carried through unchanged, as in
                                            ' the rise mode.
                                            If Not (arrSeriesHere(intSerie)(intPointSerie) Is Nothing) Then
                                                If m_dblSeriesMinY >= 0 Then
                                                    ' Points ahead of the front get percentSerie 0 and
                                                    ' so sit exactly on m_dblSeriesMinY until the wave
                                                    ' reaches them.
                                                    m_arrSeries(intSerie)(intPointSerie) = m_dblSeriesMinY + ((percentSerie * (arrSeriesHere(intSerie)(intPointSerie) - m_dblSeriesMinY)) / 100)
                                                    m_arrSeriesAcum(intSerie)(intPointSerie) = m_dblSeriesMinYAcum + ((percentSerie * (arrSeriesAcumHere(intSerie)(intPointSerie) - m_dblSeriesMinYAcum)) / 100)
                                                Else
                                                    m_arrSeries(intSerie)(intPointSerie) = (percentSerie * (arrSeriesHere(intSerie)(intPointSerie))) / 100
                                                    m_arrSeriesAcum(intSerie)(intPointSerie) = (percentSerie * (arrSeriesAcumHere(intSerie)(intPointSerie))) / 100
                                                End If
                                            Else
                                                m_arrSeries(intSerie)(intPointSerie) = Nothing
                                                m_arrSeriesAcum(intSerie)(intPointSerie) = Nothing
                                            End If
                                        End If
                                End Select
                            Next intSerie
                        Next intPointSerie

                        ' Bar-like styles again get m_DoCalcAdditional once per frame, after every
                        ' point position has been rewritten.
                        If m_lngStyle = STYLE2D3D.STYLE2D_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_POINT Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Or m_lngStyle = STYLE2D3D.STYLE2D_PYRAMID Or m_lngStyle = STYLE2D3D.STYLE2D_CYLINDER Or m_lngStyle = STYLE2D3D.STYLE2D_ROUNDED_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
                            m_DoCalcAdditional()
                        End If
                        m_blnComputedDoublesValid = False
                        Me.m_RefreshGraph(True)
                        ' Pumps messages after each wave frame, with the same exposure of scaled
                        ' data to handlers as in the rise mode.
                        Application.DoEvents()
                    Next j
            End Select
        Catch ex As Exception
        End Try

        ' The snapshot becomes the live data again and the scaled lists are dropped. Array points
        ' now hold the Double or Object arrays built during the copy rather than the arrays first
        ' passed in.
        m_arrSeries = arrSeriesHere
        m_arrSeriesAcum = arrSeriesAcumHere

        ' Cleared before the final redraw, so the real data is drawn with m_blnAnimating False.
        m_blnAnimating = False
        If blnRedrawRestored Then Me.m_RefreshGraph(True)
    End Sub

#End Region

#End Region

End Class
End Namespace
