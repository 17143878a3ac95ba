' Holds the default settings of a Windows Forms chart control and handles its construction,
' disposal, resizing, horizontal scrolling and mouse clicks. A mouse press decides whether the
' next release counts: a non-left press sets ignoreClick to 2, and only MouseUp counts it down.
' MouseUp then hit-tests the value captions of every chart in m_Charts, raises selection and click
' events, and updates the selection. MouseDown records where a rectangular drag starts and, for 3D
' surface charts, turns off rotation when the press lands on a drawn quad. The resize and
' scrollbar handlers both end in m_RefreshGraph(True).
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary

Partial Public Class CrossingCharts
    Inherits UserControl
    Implements ICloneable

#Region "Fields"
    ' Names in English
    Protected names_English() As String = New String() {"2D Bars", "2D Stacked Bars (proportional)", "2D Stacked Bars (fixed)", "2D Lines", "2D Points", "2D Pie", "2D Stacked Area", "2D CandleStick", "2D High-Low-Close", _
   "2D High-Low", "2D Splines", "2D X/Y", "2D X/Y Spline", "2D Bubbles", "2D Pyramids", "2D Pictures", "2D Doughnut", "2D Cylinders", "2D Rounded Bars", "2D Horizontal Bars", "2D Gauge", _
   "2D X/Y Lines (datetime x-axis)", "2D X/Y (datetime x-axis)", "2D X/Y Spline with error deviation", "2D Radar", "2D X/Y Lines", "2D Stacked Spline Area", "2D Tornado", "2D Horizontal Lines", "3D Stacked Bars", "3D Lines", _
   "3D Stacked Area", "3D Columns", "3D Pie", "3D Doughnut", "3D Cylinders", "3D Splines", "3D Spline Area", "3D Spline Stacked Area", "3D Stacked Bar", "3D Stacked Columns", _
   "3D X/Y/Z Scatter", "3D X/Y/Z Lines", "3D X/Y/Z Mesh", "3D X/Y/Z Surface (quads)", "3D X/Y/Z Surface (tris)"}

    ' Names in Spanish
    Protected names_Spanish() As String = New String() {"2D Barras", "2D Barras apiladas (proporcional)", "2D Barras apiladas (fijo)", "2D Líneas", "2D Puntos", "2D Tarta", "2D Área acumulada", "2D CandleStick", "2D Máximo-Mínimo-Cierre", "2D Máximo-Mínimo", "2D Curvas", _
    "2D X/Y", "2D X/Y Spline", "2D Burbujas", "2D Pirámides", "2D Imágenes", "2D Doughnut", "2D Cilindros", "2D Barras redondeadas", "2D Barras horizontales", "2D Brújula", _
    "2D Líneas (fecha en eje x)", "2D X/Y (fecha en eje x)", "2D X/Y Spline (con desviación de error)", "2D Radar", "2D X/Y Líneas", "2D Curvas apiladas", "2D Tornado", "2D Líneas horizontales", "3D Barras acumuladas", "3D Líneas", _
    "3D Área acumulada", "3D Columnas", "3D Tarta", "3D Doughnut", "3D Cilindros", "3D Curvas", "3D Áreas curvas", "3D Áreas curvas acumuladas", "3D Barras apiladas", "3D Columnas apiladas", _
    "3D X/Y/Z Puntos", "3D X/Y/Z Líneas", "3D X/Y/Z Malla", "3D X/Y/Z Superficie (quads)", "3D X/Y/Z Superficie (tris)"}

    ' Names array actually in use
    Protected names() As String = names_English

    ' Values
    Protected values() As STYLE2D3D = New STYLE2D3D() {STYLE2D3D.STYLE2D_BAR, STYLE2D3D.STYLE2D_ACUM, STYLE2D3D.STYLE2D_ACUM_FIXED, STYLE2D3D.STYLE2D_LINE, STYLE2D3D.STYLE2D_POINT, STYLE2D3D.STYLE2D_PIE, STYLE2D3D.STYLE2D_STACKED_AREA, STYLE2D3D.STYLE2D_CANDLESTICK, _
                                         STYLE2D3D.STYLE2D_HIGHLOWCLOSE, STYLE2D3D.STYLE2D_HIGHLOW, STYLE2D3D.STYLE2D_SPLINE, STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_PYRAMID, STYLE2D3D.STYLE2D_PICTURES, _
                                         STYLE2D3D.STYLE2D_DOUGHNUT, STYLE2D3D.STYLE2D_CYLINDER, STYLE2D3D.STYLE2D_ROUNDED_BAR, STYLE2D3D.STYLE2D_HORIZONTAL_BAR, STYLE2D3D.STYLE2D_GAUGE, STYLE2D3D.STYLE2D_XY_LINE_DATETIME, STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_SPLINE_DEV, STYLE2D3D.STYLE2D_RADAR, STYLE2D3D.STYLE2D_XY_LINE, _
                                         STYLE2D3D.STYLE2D_SPLINE_AREA, STYLE2D3D.STYLE2D_TORNADO, STYLE2D3D.STYLE2D_HORIZONTAL_LINES, STYLE2D3D.STYLE3D_ACUM_BAR, STYLE2D3D.STYLE3D_LINE, STYLE2D3D.STYLE3D_STACKED_AREA, STYLE2D3D.STYLE3D_COLUMN, STYLE2D3D.STYLE3D_PIE, STYLE2D3D.STYLE3D_DOUGHNUT, STYLE2D3D.STYLE3D_CYLINDER, _
                                         STYLE2D3D.STYLE3D_SPLINE, STYLE2D3D.STYLE3D_SPLINE_AREA, STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA, STYLE2D3D.STYLE3D_STACKED_BAR, STYLE2D3D.STYLE3D_STACKED_COLUMN, STYLE2D3D.STYLE3D_XYZ_SCATTER, STYLE2D3D.STYLE3D_XYZ_LINE, STYLE2D3D.STYLE3D_XYZ_MESH, STYLE2D3D.STYLE3D_XYZ_SURFACE, STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE}

    ' Chart dimensions needed for each type
    Protected chartDimensions() As Integer = New Integer() {1, 1, 1, 1, 1, 1, 1, 4, 3, 2, 1, 2, 2, 3, 1, 1,
                                                            1, 1, 1, 1, 1, 2, 2, 3, 1, 2, 1, 1, 1, 1, 1, 1,
                                                            1, 1, 1, 1, 1, 1, 1, 1, 1, 3, 3, 3, 3, 3}

    ' Additional Calculations in English
    Protected additionalCalculations_English() As String = New String() {"None", "Average", "Average (spline)", "Maximum", "Maximum (spline)", "Pareto"}

    ' Additional Calculations in Spanish
    Protected additionalCalculations_Spanish() As String = New String() {"Ninguno", "Media", "Media (spline)", "Maximo", "Maximo (spline)", "Pareto"}

    ' Additional Calculations array actually in use
    Protected additionalCalculations() As String = additionalCalculations_English

    ' Values of additionalCalculations correspondents 
    Protected additionalCalculations_Values() As CALCULATION = New CALCULATION() {CALCULATION.CALCULATION_NONE, CALCULATION.CALCULATION_AVERAGE, CALCULATION.CALCULATION_AVERAGE_SPLINE, CALCULATION.CALCULATION_TOP_LINE, CALCULATION.CALCULATION_TOP_SPLINE, CALCULATION.CALCULATION_PARETO}

    ' Background Styles in English
    Protected backgroundStyles_English() As String = New String() {"Solid color", "Gradient fill", "Gradient fill (inverted)", "Tubular fill", "Tubular fill (inverted)"}

    ' Background Styles in Spanish
    Protected backgroundStyles_Spanish() As String = New String() {"Color sólido", "Gradiente", "Gradiente invertido", "Gradiente tubular", "Gradiente tubular invertido"}

    ' Background Styles array actually in use
    Protected backgroundStyles() As String = backgroundStyles_English

    ' Values of isBackgroundStyleGradient corresponding to each element of backgroundStyles
    Protected backgroundStyles_Values() As STYLEBACKGROUND = New STYLEBACKGROUND() {STYLEBACKGROUND.STYLEBACKGROUND_SOLID, STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT, STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_INVERTED, STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_TUBULAR, STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_TUBULAR_INVERTED}

    ''' <summary>
    ''' The default chart type. MouseDown compares this field with STYLE3D_XYZ_SURFACE to decide
    ''' whether a press inside the surface may rotate the chart.
    ''' </summary>
    Protected m_lngStyle As STYLE2D3D = STYLE2D3D.STYLE2D_BAR

    Protected m_strTitle As String = "Title"
    Protected m_strLegendCaption As String = "Legend"
    Protected m_LegendFont As Font = New Font("Verdana", 12, FontStyle.Regular, GraphicsUnit.Point)
    Protected m_LegendColor As Color = Color.Black

    Protected m_TitleFont As Font = New Font("Verdana", 14, FontStyle.Bold, GraphicsUnit.Point)

    Protected m_ValuesFont As Font = New Font("Verdana", 11, FontStyle.Regular, GraphicsUnit.Point)
    Protected m_ValuesColor As Color = Color.Black
    Protected m_ValuesBackColor As Color = Color.FromArgb(255, 192, 255, 255)

    Protected m_TitleColor As Color = Color.Black
    Protected m_lngNumDividersY As Long = 10
    Protected m_blnShowDividersX As Boolean = False
    Protected m_blnShowValues As Boolean = True
    Protected m_BorderColor As Color = Color.Red
    Protected m_BackColor As Color = Color.White
    Protected m_BackStyle As STYLEBACKGROUND = STYLEBACKGROUND.STYLEBACKGROUND_SOLID
    Protected m_blnShadow As Boolean = True

    Protected m_blnLegend As Boolean = True
    Protected m_blnDataTable As Boolean = True
    Protected m_DataTableFont As Font = New Font("Verdana", 11, FontStyle.Regular, GraphicsUnit.Point)

    Protected m_strDataTableCaption As String = "Data Table"
    Protected m_DataTableColor As Color = Color.Black
    Protected m_lngResolution As Integer = 72
    Protected m_blnSolidColor As Boolean = False
    Protected m_strValuesFormat As String = "N"
    Protected m_ValuesStyle As STYLECAPTION = STYLECAPTION.STYLECAPTION_ROUNDED_SQUARE
    Protected m_sngSlantX As Single = 30
    Protected m_sngSlantY As Single = 30
    Protected m_Quality As SmoothingMode = SmoothingMode.HighQuality
    Protected m_blnSurface As Boolean = True
    Protected m_WallsStyle As STYLEWALLS = STYLEWALLS.STYLEWALLS_WIREFRAME
    Protected m_blnItemsLegend As Boolean = False
    Protected m_blnAutoRefresh As Boolean = False
    Protected m_blnXAxis As Boolean = True
    Protected m_CalculationStyle As CALCULATION = CALCULATION.CALCULATION_NONE
    Protected m_CalculationLineStyle As Pen = New Pen(Color.Blue, 3)
    Protected m_ValuesLocationStyle As STYLECAPTIONLOCATION = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
    Protected m_WallsBackStyle As STYLEWALLBACKGROUND = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS
    Protected m_WallsBackColorPrincipal As Color = Color.FromArgb(255, 228, 249, 255)
    Protected m_WallsBackColorSecondary As Color = Color.FromArgb(255, 201, 243, 255)
    Protected m_DataTableBackColor As Color = Color.White


    Protected m_PointStyle As STYLEPOINT = STYLEPOINT.STYLEPOINT_CIRCLE_FILLED
    Protected m_PointSize As Integer = 4
    Protected m_BubbleMaxRadius As Integer = 100
    Protected m_blnXAxisLabelsRotated As Boolean = False
    Protected m_blnYAxisLabelsRotated As Boolean = False
    Protected m_blnMarkHighest As Boolean = False
    Protected m_blnMarkLowest As Boolean = False
    Protected m_YAxisNumericFormat As String = "N"
    Protected m_YAxisScaleMode As SCALEMODE = SCALEMODE.SCALEMODE_AUTOMATIC
    Protected m_XAxisNumericFormat As String = "N"
    Protected m_XAxisScaleMode As SCALEMODE = SCALEMODE.SCALEMODE_AUTOMATIC
    Protected m_ValuesAlignment As StringAlignment = StringAlignment.Far
    Protected m_YAxisTitle As String = ""
    Protected m_YAxisTitleFont As Font = New Font("Verdana", 11, FontStyle.Bold, GraphicsUnit.Point)
    Protected m_XAxisTitle As String = ""
    Protected m_XAxisTitleFont As Font = New Font("Verdana", 11, FontStyle.Bold, GraphicsUnit.Point)
    Protected m_LegendAlignment As STYLEALIGNMENT = STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_RIGHT
    Protected m_intDepth As Integer = 30
    Protected m_blnShowPoints As Boolean = True
    Protected m_intHoleSize As Integer = 40
    Protected m_sngThickness As Double = 0.85
    Protected m_blnAllowBuiltinDialog As Boolean = True
    Protected m_BultInDialogLanguage As LANGUAGE = LANGUAGE.LANG_ENGLISH
    Protected m_strLicenseeInfo As String = ""

    Protected m_YAxisValuesFont As Font = New Font("Verdana", 11, FontStyle.Regular, GraphicsUnit.Point)
    Protected m_XAxisValuesFont As Font = New Font("Verdana", 11, FontStyle.Regular, GraphicsUnit.Point)

    Protected m_intMarginRight As Integer = 20
    Protected m_intMarginLeft As Integer = 20
    Protected m_intMarginTop As Integer = 20
    Protected m_intMarginBottom As Integer = 20
    Protected m_intXAxisHeight As Integer = 1000
    Protected m_YAxisLocation As STYLEYAXISLOCATION = STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT

    ''' <summary>
    ''' The constructor adds this control itself, so the hit tests in MouseUp and GetMouseHotSpot
    ''' that walk this collection always include this control's own caption renderer.
    ''' </summary>
    Protected m_Charts As New Collection

    Protected m_YAxisLeftWidth As Integer = 0
    Protected m_YAxisRightWidth As Integer = 0
    Protected m_YAxisCurrentWidth As Integer = 0

    ''' <summary>
    ''' Both compositing flags start False.
    ''' </summary>
    Protected m_blnCompositeMode As Boolean = False

    Protected m_blnCompositing As Boolean = False

    Protected m_YAxisColor As Color = Color.Black
    Protected m_XAxisColor As Color = Color.Black
    Protected m_LegendBackColor As Color = Color.White
    Protected m_lngNumDividersX As Long = 0

    Protected m_intShadowOffset As Integer = 5
    Protected m_blnColoredShadows As Boolean = False
    Protected m_blnShadowSmooth As Boolean = True
    Protected m_blnShowDividersY As Boolean = True

    Protected m_blnXAxisLabelsRotated90 As Boolean = False

    Protected m_blnHotSpots As Boolean = True

    Protected m_HotSpotBackColor As Color = Color.FromArgb(220, 255, 255, 64)
    Protected m_HotSpotColor As Color = Color.FromArgb(255, 0, 0, 128)

    Protected m_blnShowLegendInDatatable As Boolean = True

    Protected m_GaugeMarginFactor As Double = 0.1

    Protected m_YAxisTickLength As Integer = 5

    Protected m_HotSpotCross As Boolean = False
    Protected m_HotSpotCrossLineStyle As Pen = New Pen(Color.FromArgb(255, 220, 32, 32))
    Protected m_HotSpotDateTimeFormat As String = "d"
    Protected m_HotSpotNumericFormat As String = "N"

    Protected m_SurfaceBrushStyle As Brush = New SolidBrush(Color.FromArgb(128, 128, 128, 128))

    Protected m_GanttTodayLabel As String = "Today"

    Protected m_DataTableHeight As Long = 0
    Protected m_blnPermisoEscrituraDisco As Boolean = True

    Protected m_GridLineStyle As Pen = New Pen(Color.DarkGray)

    ''' <summary>
    ''' The lower and upper bounds default to the extreme Double values, so the range they form
    ''' starts out covering every finite value.
    ''' </summary>
    Protected m_dblShowValuesMin As Double = Double.MinValue
    Protected m_dblShowValuesMax As Double = Double.MaxValue

    Protected m_PieBorderStyle As Pen = New Pen(Color.Transparent)

    Protected m_DataTableStartIndex As Integer = 0
    Protected m_DataTableLastIndex As Integer = 0

    Protected m_blnShowDividersZ As Boolean = True

    Protected m_ZAxisScaleMode As SCALEMODE = SCALEMODE.SCALEMODE_AUTOMATIC
    Protected m_blnYAxis As Boolean = True
    Protected m_blnZAxis As Boolean = True

    Protected m_XYZ_applyScale As Boolean = False

    ''' <summary>
    ''' 0.6283184885978699 and 0.3141593039035797 are π/5 and π/10 rounded to single precision, then
    ''' widened to Double.
    ''' </summary>
    Protected m_XYZ_YAngle As Double = 0.6283184885978699
    Protected m_XYZ_XAngle As Double = 0.3141593039035797
    Protected m_XYZ_ZAngle As Double = 0

    ''' <summary>
    ''' Each last value starts at -9, which differs from each of the starting angles above (0.628,
    ''' 0.314 and 0), so a current angle never matches its last value at the start.
    ''' </summary>
    Protected m_XYZ_YAngle_LastValue As Double = -9
    Protected m_XYZ_XAngle_LastValue As Double = -9
    Protected m_XYZ_ZAngle_LastValue As Double = -9

    Protected m_XAxisTickLength As Integer = 5
    Protected m_ZAxisTickLength As Integer = 5

    Protected m_lngNumDividersZ As Long = 0
    Protected m_ZAxisNumericFormat As String = "N"
    Protected m_ZAxisValuesFont As Font = New Font("Verdana", 11, FontStyle.Regular, GraphicsUnit.Point)
    Protected m_ZAxisColor As Color = Color.Black
    Protected m_ZAxisTitle As String = ""
    Protected m_ZAxisTitleFont As Font = New Font("Verdana", 11, FontStyle.Bold, GraphicsUnit.Point)
    Protected m_BackgroundImage As Bitmap = Nothing

    Protected m_SeriesPointSize As Integer() = Nothing
    Protected m_SeriesPointStyle As STYLEPOINT() = Nothing
    Protected m_SurfaceBrushMinBrightness As Double = 0.0
    Protected m_SurfaceBrushMaxBrightness As Double = 1.0

    Protected m_sngSeriesGap As Double = 0.25
    Protected m_blnSeriesFillStyleSet As Boolean = False

    Protected m_GaugeTitlesFont As Font = New Font("Verdana", 10)

    Protected m_HotSpotHitTestPrecision As Integer = 3

    Protected m_GaugesScaleMode() As SCALEMODE = Nothing
    Protected m_GaugesScaleMinimum() As Double = Nothing
    Protected m_GaugesScaleMaximum() As Double = Nothing
    Protected m_GaugesNumericFormat() As String = Nothing
    Protected m_GaugesDividersCount() As Integer = Nothing

    Protected m_GaugesMin() As Double = Nothing
    Protected m_GaugesMax() As Double = Nothing
    Protected m_GaugesRange() As Double = Nothing

    Protected m_FrontLayerShow As Boolean = False
    Protected m_FrontLayerColor As Color = Color.White

    Protected m_DataTableAdditionalRowValues As String() = Nothing

    Protected m_blnAnimating As Boolean = False

    Protected m_HotSpotOutlineEnabled As Boolean = True

    ''' <summary>
    ''' Starts as Nothing. MouseUp reads its Count inside a Try whose Catch discards any exception,
    ''' so a click made while it is still Nothing does nothing.
    ''' </summary>
    Protected m_ItemsSelected As ArrayList = Nothing

    Protected m_blnDataSourceUpdating As Boolean = False

    Protected m_blnValueCaptionClickedWasSelected As Boolean = False

    Protected m_blnZAxisLabelsRotated As Boolean = False

    Protected m_SurfaceGradientType As SURFACE_GRADIENT_TYPE = SURFACE_GRADIENT_TYPE.ONE_COLOR

    Protected m_ZoomEnabled As Boolean = False

    ''' <summary>
    ''' The zoom factor and its target both start at 1.0. HScrollBar1_ValueChanged writes the X
    ''' offset and the X target offset together, so a scroll leaves no gap between them.
    ''' </summary>
    Protected m_ZoomFactor As Double = 1.0
    Protected m_ZoomTargetFactor As Double = 1.0

    Protected m_ZoomOffsetX As Single
    Protected m_ZoomOffsetY As Single

    Protected m_ZoomTargetOffsetX As Single
    Protected m_ZoomTargetOffsetY As Single

    Protected m_ZoomInterval As Double = 0.1

    Protected m_ZoomOldChanges As Boolean = False

    Protected m_ZoomMode As ZOOM_MODE = ZOOM_MODE.BOTH_AXIS


    Protected m_XAxisDirection As Integer = 1
    Protected m_YAxisDirection As Integer = 1
    Protected m_ZAxisDirection As Integer = 1

    Protected m_XAxisRotationEnabled As Boolean = True
    Protected m_YAxisRotationEnabled As Boolean = True

    ''' <summary>
    ''' Declared As Object but holds a Boolean. With Option Strict Off, the test If
    ''' (m_blnHasDragged) in MouseUp converts it at run time.
    ''' </summary>
    Protected m_blnHasDragged As Object = False

    ' read-write autoSelect
    Protected m_blnSelectionClearOnMouseClick As Boolean = True

    Protected m_SeriesPointColor As Color() = Nothing

    Protected m_EnableRectangularSelectionOnDrag As Boolean = False
    Protected m_LegendColorChartSteps As Integer = 5
    Protected m_LegendInnerPadding As Integer = 0

    Protected m_HotSpotLabelEnabled As Boolean = True
    Protected m_penBlack As Pen = New Pen(Color.Black)
    Protected m_brushBlack As SolidBrush = New SolidBrush(Color.Black)

    Protected m_HotSpotLabelShadowOffset As Integer = 2
    Protected m_HotSpotLabelShadowColor As Color = Color.Black

    Protected m_HotSpotLabelOffset As PointF = New PointF(0, 0)

    Protected m_XAxisLabelsDockToChart As Boolean = False
    Protected m_ZAxisLabelsDockToChart As Boolean = False

    Protected m_EnableDragItemsWithControl As Boolean = False
    Protected m_EnableDragItems As Boolean = True

    Protected m_blnItemsSelectedDragged As Boolean = False

    Protected m_SelectionAutoHighlight As Boolean = False
    Protected m_SelectionAutoHighlightColor As Color = Color.Yellow
    Protected m_SelectionAutoHighlightLineWidth As Single = 2.0F
    Protected m_SelectionAutoHighlightBounded As Boolean = False

    Protected m_QualityMarkers As SmoothingMode = SmoothingMode.HighQuality

    Protected m_SelectionMaxCount As Integer = 99999999

    Protected m_EnableSelectItemsWithSHIFTKey As Boolean = True
    Protected m_SelectionDisabled As Boolean = False

    Protected m_EnableRotationOnSurfaceArea As Boolean = True

    Protected m_EnableDragItemsWithoutSelection As Boolean = True

    Protected m_SurfaceHideEmptyValues As Boolean = False

    Protected m_ItemsLineWidth As Single = 2.0F

    ' Offset for XAxisTitle in 3D charts
    Protected m_sngXAxisTitlePadding As Single = 0.0F
    Protected m_sngZAxisTitlePadding As Single = 0.0F

    Protected m_traceLineColor As Color = Color.Blue
    Protected m_traceLineWidth As Single = 2.0F

    Protected m_traceLineDuration As Single = 2.0F

    Protected m_traceLineLength As Integer = 30
    Protected m_traceLineMaxStepDistance As Single = 100.0F

#End Region
#Region "Initialize - Constructors"

    ' Constructor
    Public Sub New()
        ' Helper objects, pens and the selection state are set up before InitializeComponent, so
        ' they already exist if creating the child scrollbar raises layout or resize events.
        MyBase.New()

        ' Seeds Visual Basic's Rnd generator from the system timer, so any Rnd calls give a
        ' different sequence in each control instance.
        Randomize()
        m_arrSurfaceGradientColors = New List(Of Color)
        _g = New CustomGraphics()
        timerZoom = New System.Windows.Forms.Timer()

        ' Dash styles cannot be set in a field initializer, so the pens created above are adjusted
        ' here.
        m_HotSpotCrossLineStyle.DashStyle = DashStyle.Dash

        m_GridLineStyle.DashStyle = DashStyle.Dot

        m_HotSpotOutlineStyle = New Pen(Color.Yellow)

        ' The parameters start marked dirty and the formatted-values cache starts empty. The
        ' selection is then cleared before the control is first laid out.
        m_blnDirtyParameters = True
        m_valuesFormattedDict = New Dictionary(Of Integer, String)
        m_SelectionClear()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Applies the default background colour (white) to the base control after the designer
        ' code has run, so the designer's own settings cannot replace it.
        MyBase.BackColor = m_BackColor

        ' Add any initialization after the InitializeComponent() call.
        ' Aqui se agregará el código de inicialización

        m_Charts.Add(Me)

    End Sub

    ''' <summary>
    ''' Handlers are detached only when disposing is True. The base Dispose runs on both paths, so
    ''' it is called even during finalization.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            ' remove event handlers

            ' DataGridView based DataSource
            If Not m_DataSource Is Nothing Then
                ' RemoveHandler with the same AddressOf targets matches the handlers that were
                ' attached. Once removed, the DataGridView no longer holds a reference to this
                ' control through its events.
                RemoveHandler m_DataSource.CellValueChanged, AddressOf m_DataSource_CellValueChanged
                RemoveHandler m_DataSource.SelectionChanged, AddressOf m_DataSource_SelectionChanged
            End If

            ' call base class dispose
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)

    End Sub

#End Region
#Region "Windows Form Designer generated code"

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.SuspendLayout()
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 131)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(512, 15)
        Me.HScrollBar1.TabIndex = 0
        Me.HScrollBar1.Visible = False
        '
        'CrossingCharts
        '
        Me.Controls.Add(Me.HScrollBar1)
        Me.Name = "CrossingCharts"
        Me.Size = New System.Drawing.Size(512, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region
#Region "Class data"

    ' DataGridView

#End Region
#Region "Chart type"

#End Region
#Region "Rotation and misc setting"

    ''' <summary>
    ''' Any change of size, including the first layout, redraws the chart by calling
    ''' m_RefreshGraph(True).
    ''' </summary>
    Private Sub CrossingCharts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        m_RefreshGraph(True)
    End Sub

    ''' <summary>
    ''' The scrollbar starts hidden (see InitializeComponent), so a value change only moves the
    ''' chart while the bar is shown.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If HScrollBar1.Visible Then
            Dim diff As Integer

            diff = CInt(HScrollBar1.Maximum) - CInt(HScrollBar1.Minimum)
            ' Maps the scrollbar position onto an offset centred on the middle of its range. For
            ' example, with Minimum 0, Maximum 100 and Value 30, diff is 100 and the offset is 50
            ' - 30 = 20. Value 50 gives 0, Minimum gives +50 and Maximum gives -50.
            m_ZoomOffsetX = CSng(diff) / 2.0F - (CInt(HScrollBar1.Value) - CInt(HScrollBar1.Minimum))
            ' The target is set equal to the offset, so the view jumps straight to the new
            ' position.
            m_ZoomTargetOffsetX = m_ZoomOffsetX

            m_RefreshGraph(True)
        End If
    End Sub

#End Region
#Region "Windows management"

    ''' <summary>
    ''' Handles clicks. The order is: selection clean-up, the end of a drag, an early exit after a
    ''' drag, then hit testing and selection.
    ''' </summary>
    Private Sub CrossingCharts_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' ignoreClick is set to 2 by a non-left MouseDown, and only this handler counts it down.
        ' For a right click, the right release takes it to 1. The next left press is skipped in
        ' MouseDown, and its release takes it to 0 and returns. So the left click that follows a
        ' non-left press is also ignored.
        If ignoreClick > 0 Then
            ignoreClick -= 1
            Return
        End If

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim needselectionrefresh As Boolean = False

            ' The Catch discards any exception, including one from a Nothing m_ItemsSelected. The
            ' Finally still raises SelectionRefresh when a clear or an add changed the selection.
            Try
                ' Clear selection when only one item was selected and there is no caption being moved or the caption is the selected one.
                If Me.m_ItemsSelected.Count = 1 And Me.m_EnableDragItemsWithoutSelection And (Me.m_caption Is Nothing Or Me.m_ItemsSelected.Contains(Me.m_caption)) Then
                    ' Uses And/Or, which evaluate every operand. A lone selected item is cleared
                    ' only when dragging without selection is enabled and there is either no
                    ' active caption or the active caption is that item.
                    If Me.m_SelectionClear() Then needselectionrefresh = True
                End If

                ' The flag is reset before the event is raised, so SelectionDragEnd fires once per
                ' drag even if a handler throws.
                If Me.m_blnItemsSelectedDragged Then
                    Me.m_blnItemsSelectedDragged = False
                    RaiseEvent SelectionDragEnd(Me._g)
                End If

                ' After a drag, the click is not treated as a selection. Exit Sub inside the Try
                ' still runs the Finally, so a clear made above is still refreshed.
                If (m_blnHasDragged) Then
                    Exit Sub
                End If

                ' The last mouse position is recorded only for clicks that were not drags.
                m_MouseLastX = e.X
                m_MouseLastY = e.Y

                ' Hit testing and selection changes happen only when hot spots are enabled and
                ' selection is not disabled.
                If m_blnHotSpots AndAlso e.Button = Windows.Forms.MouseButtons.Left And Not m_SelectionDisabled Then
                    Dim hs As ValueCaption = m_caption

                    ' No caption being moved, find the first HotSpot under cursor
                    If hs Is Nothing Then
                        ' Walks every chart in m_Charts, using each chart's own caption renderer
                        ' but this control's hit-test precision. The first hit whose
                        ' SelectionMouseAdd is not cancelled is used, and later charts are not
                        ' tested.
                        For Each crt As CrossingCharts In Me.m_Charts
                            Dim vcc As ValueCaptionRenderer = crt.m_vcc

                            If Not vcc Is Nothing Then
                                ' Set the active item or the caption
                                hs = vcc.HitTest(e.X, e.Y, Me.m_HotSpotHitTestPrecision)

                                ' If hit something, exit for
                                If Not hs Is Nothing Then

                                    ' Raise event 
                                    Dim cancel As Boolean = False
                                    ' cancel is read after the event. If it comes back True, the
                                    ' whole handler returns without clearing or adding, and the
                                    ' Finally still runs.
                                    RaiseEvent SelectionMouseAdd(Me._g, hs.seriesIndex, hs.itemIndex, cancel)

                                    If Not cancel Then
                                        Exit For
                                    Else
                                        Return
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' No caption selected, clear selection
                    If (Control.ModifierKeys And Keys.Control) = 0 And ((Control.ModifierKeys And Keys.Shift) = 0 Or Not Me.m_EnableSelectItemsWithSHIFTKey) Then
                        ' Clearing is skipped while Control is held, or while Shift is held and
                        ' SHIFT selection is enabled. A plain click therefore replaces the
                        ' selection, and a Control-click adds to it.
                        If m_blnSelectionClearOnMouseClick And e.Button = Windows.Forms.MouseButtons.Left Then
                            Dim cleared As Boolean = m_SelectionClear()
                            If cleared Then needselectionrefresh = True
                        End If
                    End If

                    ' When hs is the active caption rather than a fresh hit, ValueClick is raised
                    ' without a SelectionMouseAdd before it.
                    If Not hs Is Nothing Then
                        RaiseEvent ValueClick(Me._g, hs.seriesIndex, hs.itemIndex)

                        ' The Boolean result from the add decides whether the Finally raises
                        ' SelectionRefresh.
                        Dim selectionRefresh As Boolean = m_SelectionAddValueCaption(hs, False)
                        If selectionRefresh Then needselectionrefresh = True
                    End If

                End If
            Catch ex As Exception
            Finally
                ' Fire SelectionChanged event
                If needselectionrefresh Then
                    Me.SelectionRefresh()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs the same search as MouseUp but raises no events. It returns the first caption under (x,
    ''' y) across m_Charts, or Nothing when no renderer reports a hit.
    ''' </summary>
    Private Function GetMouseHotSpot(ByVal x As Integer, ByVal y As Integer) As ValueCaption
        Dim hs As ValueCaption = Nothing

        For Each crt As CrossingCharts In Me.m_Charts
            Dim vcc As ValueCaptionRenderer = crt.m_vcc

            If Not vcc Is Nothing Then
                ' Set the active item or the caption
                hs = vcc.HitTest(x, y, Me.m_HotSpotHitTestPrecision)

                ' If hit something, exit for
                If Not hs Is Nothing Then
                    Return hs
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Prepares the state for the matching MouseUp: the drag flag, the ignored-click count, the
    ''' start item of a rectangular drag, and whether the chart may rotate.
    ''' </summary>
    Private Sub CrossingCharts_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Reset before the ignoreClick check, so even an ignored press clears a previous drag.
        m_blnHasDragged = False

        ' Returns without counting down. Only MouseUp lowers ignoreClick.
        If ignoreClick > 0 Then
            Exit Sub
        End If

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            ' Two counts cover this button's own release and the next left click (see MouseUp).
            ignoreClick = 2
            Exit Sub
        End If

        ' Records which series and item a rectangular drag starts on.
        If Me.m_EnableRectangularSelectionOnDrag Then
            Dim vc As ValueCaption

            ' An active caption takes precedence over whatever lies under the cursor.
            If Me.m_caption Is Nothing Then
                vc = GetMouseHotSpot(e.X, e.Y)
            Else
                vc = Me.m_caption
            End If

            If Not vc Is Nothing Then
                Me.m_dragStartSerie = vc.seriesIndex
                Me.m_dragStartItemIndex = vc.itemIndex

                ' Clear selection if no Control is pressed
                If (Control.ModifierKeys And Keys.Control) = 0 Then
                    ' Starting a drag without Control held replaces the existing selection.
                    Me.m_SelectionClear()
                End If
            Else
                Me.m_dragStartSerie = -1 ' Any reentrancy will detected that no drag is being executed
            End If
        End If

        ' if 3D surface, only rotates chart if mouse location inside surface
        ' (easy works for most of cases)
        m_blnCanRotate = True
        ' Applies only to the quad surface style, not to STYLE3D_XYZ_SURFACE_TRIANGLE, and only
        ' when rotation on the surface area is disabled.
        If (Me.m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE) And Not Me.m_EnableRotationOnSurfaceArea Then
            ' If quadCache is Nothing, m_blnCanRotate stays True.
            If Not Me.quadCache Is Nothing Then
                Dim pt1 As New PointF(CSng(e.X), CSng(e.Y))
                ' pt2(4) has five elements (0 to 4). Only indices 0 to 3 are filled, and only
                ' those are read by IsPointInPolygon4.
                Dim pt2(4) As PointF

                ' The loop does not stop at the first hit. Later quads can only set the flag to
                ' False again, so the result is the same.
                For i As Integer = 0 To quadCache.Count - 1
                    Dim q = quadCache(i)
                    pt2(0) = q.p0
                    pt2(1) = q.p1
                    pt2(2) = q.p2
                    pt2(3) = q.p3

                    If IsPointInPolygon4(pt2, pt1) Then
                        m_blnCanRotate = False
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' An even-odd crossing test for a four-vertex polygon. A horizontal ray runs left from
    ''' testPoint, and each edge it crosses flips the result. Example: square
    ''' (0,0),(10,0),(10,10),(0,10) with test (5,5). The horizontal edges fail the Y test. Edge
    ''' (10,0)-(10,10) crosses at x=10, which is not less than 5. Edge (0,10)-(0,0) crosses at x=0,
    ''' which is less than 5, so the result flips once to True.
    ''' </summary>
    Function IsPointInPolygon4(ByVal polygon As PointF(), ByVal testPoint As PointF) As Boolean
        Dim result As Boolean = False
        ' j starts at the last vertex, so the first edge tested is vertex 3 to vertex 0, which
        ' closes the polygon.
        Dim j As Integer = 3
        For i As Integer = 0 To 3
            ' One end is strictly below testPoint.Y and the other at or above it. A vertex lying
            ' exactly on the ray is therefore counted once, and the edge's two Y values always
            ' differ, so the division below is never by zero.
            If (polygon(i).Y < testPoint.Y AndAlso polygon(j).Y >= testPoint.Y OrElse _
                polygon(j).Y < testPoint.Y AndAlso polygon(i).Y >= testPoint.Y) Then
                ' This is the X where the edge meets the horizontal line through testPoint. A
                ' crossing to the left of the point flips the result.
                If (polygon(i).X + (testPoint.Y - polygon(i).Y) / (polygon(j).Y - polygon(i).Y) * (polygon(j).X - polygon(i).X) < testPoint.X) Then
                    result = Not result
                End If
            End If
            j = i
        Next i
        Return result
    End Function

    ''' <summary>
    ''' With m_caption set to Nothing, the next MouseUp or MouseDown finds its item by hit testing
    ''' instead of reusing the active caption.
    ''' </summary>
    Public Sub ClearActiveItem()
        Me.m_caption = Nothing
        Me.m_MouseMoveLastItemX = -99
        Me.m_MouseMoveLastItemY = -99
    End Sub

#End Region
End Class
End Namespace
