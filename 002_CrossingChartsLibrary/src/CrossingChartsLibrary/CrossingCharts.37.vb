Option Explicit On
Option Strict On
Imports System.Math
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable


    ''' <summary>
    ''' Handlers receive the series index and the index of the item within that series.
    ''' </summary>
    Delegate Sub ValueClickEventHandler(ByVal g As CustomGraphics, ByVal serie As Integer, ByVal itemIndex As Integer)
    Delegate Sub ValueMouseOverEventHandler(ByVal g As CustomGraphics, ByVal serie As Integer, ByVal itemIndex As Integer)

    Delegate Sub AfterPaintEventHandler(ByVal g As CustomGraphics)

    Delegate Sub BeginPaintEventHandler(ByVal g As CustomGraphics)
    Delegate Sub SelectionDragEndEventHandler(ByVal g As CustomGraphics)
    Delegate Sub SelectionDragStartEventHandler(ByVal g As CustomGraphics)
    ''' <summary>
    ''' cancel is ByRef, so a value set by the handler reaches the code that raised the event.
    ''' </summary>
    Delegate Sub SelectionMouseAddEventHandler(ByVal g As CustomGraphics, ByVal serie As Integer, ByVal itemIndex As Integer, ByRef cancel As Boolean)


    '' Array de colecciones de valores numéricos.
    '' La primera dimensión almacena las colecciones de valores, y la segunda dimensión
    '' cada dato numérico en una colección determinada.

    ' del chart se refrescan automáticamente cuando son asignadas.

    '' Dibuja método de animación: Un método de animación que puede ser simplemente dando un
    '' giro a la figura

    '' The second holds item index in Series
    '' The third holds actual data values
    '' NOTE: all arrays contain three values. In case there is no Z value, 0 is
    '' applied.

    '' the tooltip is shown. should be refreshed on repaints

    ''' <summary>
    ''' Builds a random demo chart. A negative index picks one of the 20 styles at random; any other
    ''' index wraps with Mod 20, so 23 selects case 3 (cylinder).
    ''' </summary>
    Public Sub SampleChart(ByVal chartStyleIndex As Integer)
        ' Auto refresh is held off while the style and properties below are set, then restored
        ' before the single RefreshChart call at the end.
        Dim b As Boolean = m_blnAutoRefresh
        m_blnAutoRefresh = False

        Dim i As Integer
        Dim q As Integer
        If chartStyleIndex < 0 Then
            ' Rnd() returns a value in [0,1), so Int(Rnd()*20) is 0 to 19, one value per Case
            ' below.
            q = CInt(Int(Rnd() * 20))
        Else
            q = chartStyleIndex Mod 20
        End If

        Select Case q
            Case 0
                Style = STYLE2D3D.STYLE2D_ACUM
            Case 1
                Style = STYLE2D3D.STYLE2D_ACUM_FIXED
            Case 2
                Style = STYLE2D3D.STYLE2D_BAR
            Case 3
                Style = STYLE2D3D.STYLE2D_CYLINDER
            Case 4
                Style = STYLE2D3D.STYLE2D_LINE
            Case 5
                Style = STYLE2D3D.STYLE2D_PYRAMID
            Case 6
                Style = STYLE2D3D.STYLE2D_ROUNDED_BAR
            Case 7
                Style = STYLE2D3D.STYLE2D_STACKED_AREA
            Case 8
                Style = STYLE2D3D.STYLE3D_STACKED_BAR
            Case 9
                Style = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA
            Case 10
                Style = STYLE2D3D.STYLE3D_STACKED_AREA
            Case 11
                Style = STYLE2D3D.STYLE2D_PIE
            Case 12
                Style = STYLE2D3D.STYLE2D_DOUGHNUT
            Case 13
                Style = STYLE2D3D.STYLE2D_SPLINE_AREA
            Case 14
                Style = STYLE2D3D.STYLE3D_STACKED_COLUMN
            Case 15
                Style = STYLE2D3D.STYLE2D_RADAR
            Case 16
                Style = STYLE2D3D.STYLE2D_POINT
            Case 17
                Style = STYLE2D3D.STYLE2D_HORIZONTAL_BAR
            Case 18
                Style = STYLE2D3D.STYLE3D_XYZ_SURFACE
            Case 19
                Style = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE

        End Select

        SampleData()
        ' One legend entry and one colour per series that SampleData produced; three series give s
        ' = 2 and arrays of three.
        Dim s As Integer = m_arrSeries.Length - 1
        Dim legendArr(s) As String
        Dim colorArr(s) As Color
        Dim r As Integer
        Dim v As Integer
        Dim b1 As Integer
        For i = 0 To s
            legendArr(i) = "Product " & CStr(i)
            colorArr(i) = Color.FromArgb(255, CInt(Rnd() * 255), CInt(Rnd() * 255), CInt(Rnd() * 255))
        Next

        Title = "Random chart"
        SeriesLegend = legendArr
        SeriesColor = colorArr
        ItemsLegend = New String() {"Item 1", "Item 2", "Item 3", "Item 4", "Item 5"}
        ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
        Calculation = CALCULATION.CALCULATION_AVERAGE_SPLINE
        CastShadows = True
        ShadowSmooth = True
        ShadowOffset = 5
        ShowDataTable = False
        ShowLegend = False
        ' Channels fall between 190 and 254, which keeps the values background light.
        ValuesBackColor = Color.FromArgb(255, CInt(Rnd() * 64 + 190), CInt(Rnd() * 64 + 190), CInt(Rnd() * 64 + 190))
        BackStyle = STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_TUBULAR
        ' Background channels fall between 223 and 255. The border reuses them at half strength
        ' with alpha 128, so 240 becomes 120.
        r = CInt(Rnd() * 32 + 223)
        v = CInt(Rnd() * 32 + 223)
        b1 = CInt(Rnd() * 32 + 223)
        BackColor = Color.FromArgb(255, r, v, b1)

        BorderColor = Color.FromArgb(128, CInt(r * 0.5), CInt(v * 0.5), CInt(b1 * 0.5))

        ' Channels 0 to 64 keep the title dark against the light background.
        TitleColor = Color.FromArgb(255, CInt(Rnd() * 64), CInt(Rnd() * 64), CInt(Rnd() * 64))
        HotSpotsEnabled = True

        m_blnAutoRefresh = b
        RefreshChart()
    End Sub

    ''' <summary>
    ''' Styles numbered 120 and above rotate, with a 0.1 radian step. All other styles animate from
    ''' 0 to 100 in steps of 2.
    ''' </summary>
    Public Sub Animate()
        If m_lngStyle >= 120 Then
            Animate(0.1)
        Else
            Animate(2)
        End If
    End Sub

    Public Sub Animate(ByVal stepping As Double)
        Call ValidateParameters()
        If m_lngStyle >= 120 Then
            Call m_AnimateXYZ(stepping)
        Else
            If Rnd() <= 0.5 Then
                Call m_AnimateOne(0, 100, STYLEANIMATION.STYLEANIMATION_RISE, stepping)
            Else
                Call m_AnimateOne(0, 100, STYLEANIMATION.STYLEANIMATION_WAVE, stepping)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the XYZ chart one full turn and repaints synchronously on every frame, so the call
    ''' blocks until the turn ends. A stepping of 0.1 gives 63 frames. stepping must be positive: a
    ''' negative value runs no frames, and zero never ends the loop. Afterwards the angle stays at
    ''' its last step instead of returning to the start.
    ''' </summary>
    Friend Sub m_AnimateXYZ(ByVal stepping As Double)
        Dim i As Double = m_XYZ_YAngle
        Dim f As Double = m_XYZ_YAngle + PI * 2
        Dim j As Double

        j = stepping

        For i = m_XYZ_YAngle To f Step j
            m_XYZ_YAngle = i
            m_RefreshGraph(True)
            ' Refresh paints immediately instead of queuing the paint, so each angle is shown
            ' before the next one.
            Me.Refresh()
        Next
    End Sub


    Public Sub Animate(ByVal style As STYLEANIMATION, ByVal stepping As Integer)
        Call ValidateParameters()
        Call m_AnimateOne(0, 100, style, stepping)
    End Sub

    Public Sub AnimateTo(ByVal style As STYLEANIMATION, ByVal stepping As Integer, ByVal targetSeriesData() As ArrayList)
        Call ValidateParameters()
        Call m_AnimateTo(style, stepping, targetSeriesData)
    End Sub

    ''' <summary>
    ''' Each call returns a new factory bound to this control.
    ''' </summary>
    Public Function Settings() As SettingsFactory
        Return New SettingsFactory(Me)
    End Function

    Public WriteOnly Property SettingsFromString() As String
        Set(ByVal value As String)

            Dim sets As New SettingsFactory(Me)
            sets.Apply(value, True)
        End Set
    End Property

    Public Property DataSource() As DataGridView
        Get
            Return m_DataSource
        End Get
        Set(ByVal value As DataGridView)
            ' Handlers come off the old grid first, so its edits and selections stop reaching this
            ' chart.
            If Not (m_DataSource Is Nothing) Then
                RemoveHandler m_DataSource.CellValueChanged, AddressOf m_DataSource_CellValueChanged
                RemoveHandler m_DataSource.SelectionChanged, AddressOf m_DataSource_SelectionChanged
            End If


            m_DataSource = value
            If (value IsNot Nothing) Then


                ' Data is loaded before the handlers are subscribed. Assigning Nothing only
                ' detaches the grid and leaves the current series in place.
                DataSourceReload()
                AddHandler value.CellValueChanged, AddressOf m_DataSource_CellValueChanged
                AddHandler value.SelectionChanged, AddressOf m_DataSource_SelectionChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the mode re-reads the grid at once. With no grid, or with mode NONE, the reload does
    ''' nothing.
    ''' </summary>
    Public Property DataSourceMode() As DATASOURCE_SCHEME
        Get
            Return m_DataSourceMode
        End Get
        Set(ByVal value As DATASOURCE_SCHEME)
            '' DataMining source mode. This mode when setting tells the control how to process the data

            m_DataSourceMode = value

            '' reload datastource
            DataSourceReload()
        End Set
    End Property

    ''' <summary>
    ''' Changing this re-reads the grid, because empty cells are mapped to a value only during
    ''' loading.
    ''' </summary>
    Public Property SurfaceHideEmptyValues() As Boolean
        Get
            Return m_SurfaceHideEmptyValues
        End Get
        Set(ByVal value As Boolean)
            m_SurfaceHideEmptyValues = value
            DataSourceReload()
        End Set
    End Property


    ''' <summary>
    ''' Rebuilds Series from the grid. Does nothing when there is no grid or the mode is NONE.
    ''' </summary>
    Public Sub DataSourceReload()
        If m_DataSource Is Nothing Or m_DataSourceMode = DATASOURCE_SCHEME.NONE Then Exit Sub

        Dim sf As New SeriesFactory

        ' Empty cells become NULL_VALUE when surfaces hide empty values, and 0 otherwise.
        sf.nullValue = CDbl(IIf(m_SurfaceHideEmptyValues, NULL_VALUE, 0))

        sf.AddDataFromSource(m_DataSource, m_DataSourceMode)
        ' The mesh is built only if the style is already SURFACE_TRIANGLE when the reload runs.
        If m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Then
            sf.GenerateMesh()
        End If

        Series = sf.Series
        ' Cached doubles are marked stale before m_DoCalc, so positions are computed from the new
        ' series.
        m_blnComputedDoublesValid = False
        Call m_DoCalc()
        Call DataSourceShowSelected()

        sf = Nothing
    End Sub

    Public Function GetScreenPositionByIndexes(ByVal serieIndex As Integer, ByVal itemIndex As Integer) As Point
        '' CrossingCharts.GetScreenPositionByIndexes

        '' Dado un indice de serie y un indice de elemento (itemIndex), retorna la posicion
        '' en pantalla correspondiente.

        '' Parámetros:
        '' serieIndex  = indice de serie
        '' itemIndex   = iundice de elemento

        '' Valor de retorno:
        '' la posición en pantalla o (-1,-1) en caso de que haya alguna condición de error,
        '' como indices que se salen de rango, grafico no correctamente inicializado, etc.

        Try
            ' Negative indices or missing arrays throw inside the Try and also end up returning
            ' (-1,-1).
            If m_arrSeries Is Nothing OrElse serieIndex >= m_arrDblSeries.Length OrElse itemIndex >= m_arrDblSeries(serieIndex).Length Then
                Return New Point(-1, -1)
            End If

            '' recuperamos primeramente la posicion X/Y/Z
            Dim x, y, z As Double
            x = m_arrDblSeries(serieIndex)(itemIndex)(0)
            y = m_arrDblSeries(serieIndex)(itemIndex)(1)
            z = m_arrDblSeries(serieIndex)(itemIndex)(2)

            Return GetScreenPositionByXYZValues(x, y, z)
        Catch ex As Exception
            Return New Point(-1, -1)
        End Try
    End Function


    Public Function GetScreenPositionByXYZValues(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Point
        '' CrossingCharts.GetScreenPositionByXYZValues

        '' Dado unos valores para x/y/z, retorna la ubicación en pantalla correspondiente
        '' (no tiene en cuenta los Scrolls de los Panels).

        '' Parámetros:
        '' x = valor de x
        '' y = valor de y
        '' z = valor de z

        '' Valor de retorno:
        '' the position on the screen or (-1000, -1000) in case of some error conditions,
        '' such as no charts yet calculated.

        '' primero calculamos las posicion de los puntos
        '' buscamos los porcentajes
        '' setup values
        Dim xpos As Double
        Dim ypos As Double
        Dim zpos As Double

        ' A zero range on any axis returns the sentinel instead of dividing by zero. This includes
        ' a chart that has not been calculated yet.
        If m_dblSeriesRangeX = 0 Or m_dblSeriesRangeY = 0 Or m_dblSeriesRangeZ = 0 Then
            Return New Point(-1000, -1000)
        End If

        ' Example: start 50, direction 1, min 0, range 100, width 400 and x = 25 give 50 +
        ' 25/100*400 = 150. Direction -1 mirrors the axis. Z is scaled by the width as well.
        xpos = m_XAxisStart + (m_XAxisDirection * (x - m_dblSeriesMinX) / m_dblSeriesRangeX * m_rectChart.Width)
        ypos = m_YAxisStart + (m_YAxisDirection * (y - m_dblSeriesMinY) / m_dblSeriesRangeY * m_rectChart.Height)
        zpos = m_ZAxisStart + (m_ZAxisDirection * (z - m_dblSeriesMinZ) / m_dblSeriesRangeZ * m_rectChart.Width)

        ' The flag stays set after this call returns.
        m_XYZ_applyScale = True

        ' Arguments are passed in the order z, y, x; keep that order when editing.
        Dim pt As PointF = m_transformToXY(m_rectChart, zpos, ypos, xpos)

        ' CInt rounds to the nearest integer, with halves going to the even value.
        Return New Point(CInt(pt.X), CInt(pt.Y))
    End Function


    ''' <summary>
    ''' Throws unless the style is SURFACE_TRIANGLE. Items itemIndex to itemIndex+2 of series 0 are
    ''' read as one triangle; indexes past the end throw.
    ''' </summary>
    Public Function GetTriSurfaceColorByIndexes(ByVal seriesIndex As Integer, ByVal itemIndex As Integer) As Color
        '' CrossingCharts.GetTriSurfaceColorByIndexes

        '' Returns the Color for a Surface Triangle given by its item index.
        '' Actually just takes the middle value of all three coords, so that could not be accurate
        '' on some cases.

        '' This is used to associate another GUI element or object to the surface with a given color

        '' should check whether it is a surface triangle

        If m_lngStyle <> STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Then
            Throw New Exception("GetTriSurfaceColorByIndexes() can only be called on SURFACE_TRIANGLE chart types")
        End If

        '' obtiene estructura de colores
        Dim znum As Integer
        Dim z1, z2 As Color
        Dim c1, c2 As HsbColorUtil
        c1 = Nothing
        c2 = Nothing
        GetBoundColorsForSurface(z1, z2, c1, c2, znum)

        '' now find average Y for given values
        Dim y1, y2, y3, ya As Double
        y1 = m_arrDblSeries(0)(itemIndex)(1)
        y2 = m_arrDblSeries(0)(itemIndex + 1)(1)
        y3 = m_arrDblSeries(0)(itemIndex + 2)(1)

        ' Mean height scaled to 0..1. For example, heights 10, 20 and 30 with min 0 and range 60
        ' give 20/60 = 0.33.
        ya = ((y1 + y2 + y3) / 3 - m_dblSeriesMinY) / m_dblSeriesRangeY

        '' now retrieve item color from value
        Return GetColorForSurfaceValue01(ya, z1, z2, c2, c1)
    End Function



    ''' <summary>
    ''' Orders quads by descending z, because comparing q2 to q1 reverses the natural order.
    ''' </summary>
    Private Class SurfaceQuadComparerClass
        Implements System.Collections.Generic.IComparer(Of Quad)

        Public Function Compare(ByVal q1 As Quad, ByVal q2 As Quad) As Integer Implements System.Collections.Generic.IComparer(Of Quad).Compare
            '' CrossingCharts.SurfaceQuadComparerClass.Compare

            Compare = q2.z.CompareTo(q1.z)
        End Function
    End Class
End Class
End Namespace
