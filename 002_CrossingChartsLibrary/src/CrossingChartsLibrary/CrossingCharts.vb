Option Strict Off
Option Explicit On

Imports CrossingChartsLibrary.COMMON
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Windows.Forms.DataGridView
Imports System.ComponentModel

Namespace CrossingChartsLibrary
<ToolboxBitmap(GetType(CrossingCharts))> _
Partial Public Class CrossingCharts
    Inherits UserControl
    Implements ICloneable

    '---------------------------------------------------------------------------------------------
    ' DECLARATIONS
    '---------------------------------------------------------------------------------------------

    'Drawing representation for first Path (background, cube) of each chart.
    Protected gp As GraphicsPath
    Private m_arrLegendCaptions() As String
    Private m_arrLegendColors() As Brush

    ' Marks an empty value: no datum takes it.
    Private NULL_VALUE As Double = Double.MinValue

    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    '---------------------------------------------------------------------------------------------
    ' CROSSING CHARTS LIBRARY PROPERTIES
    '---------------------------------------------------------------------------------------------

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents m_DataSource As DataGridView

    '---------------------------------------------------------------------------------------------
    ' CROSSING CHARTS LIBRARY VARIABLES
    '---------------------------------------------------------------------------------------------

    '--GENERAL
    ''' <summary>
    ''' There is one ArrayList per series. In gauge mode, the number of series decides the grid
    ''' layout and how many gauges are drawn.
    ''' </summary>
    Friend m_arrSeries() As ArrayList
    Friend m_arrSeriesSum() As Double
    Friend m_arrSeriesAcum() As ArrayList
    Friend m_dblSeriesMaxYAcum As Double
    Friend m_dblSeriesMinYAcum As Double
    Friend m_dblSeriesRangeYAcum As Double
    Friend m_dblSeriesMiddleYAcum As Double
    Friend m_dblSeriesRangeSumY() As Double
    Friend m_dblSeriesRangeSumX() As Double
    Friend m_arrSeriesColor() As Color
    Friend m_arrSeriesLineStyle() As Pen
    Friend m_arrSeriesFillStyle() As Brush
    Friend m_dblSeriesMaxY As Double
    Friend m_dblSeriesMinY As Double
    Friend m_dblSeriesRangeY As Double
    Friend m_dblSeriesMiddleY As Double
    Friend m_dblSeriesMaxX As Double
    Friend m_dblSeriesMinX As Double
    Friend m_dblSeriesRangeX As Double
    Friend m_dblSeriesMiddleX As Double
    Friend m_dblSeriesMaxZ As Double
    Friend m_dblSeriesMinZ As Double
    Friend m_dblSeriesRangeZ As Double
    Friend m_dblSeriesMiddleZ As Double
    Friend m_surface As Bitmap
    Friend m_arrSeriesLegend() As String
    Friend m_arrItemsLegend() As String
    Friend m_lngNumX As Int64
    Friend m_arrCalculation() As Double

    Friend m_YAxisScaleMinimum As Double
    Friend m_YAxisScaleMaximum As Double

    Friend m_XAxisScaleMinimumNumeric As Double
    Friend m_XAxisScaleMaximumNumeric As Double
    Friend m_XAxisScaleMinimumDateTime As DateTime
    Friend m_XAxisScaleMaximumDateTime As DateTime

    Friend m_arrSeriesPictures() As System.Drawing.Image

    Friend m_GridBackgroundImage As System.Drawing.Image
    ''' <summary>
    ''' This is a percentage. The gauge refresh divides it by 100 to scale the alpha of the grid
    ''' background image, and only values above zero take effect.
    ''' </summary>
    Friend m_GridBackgroundImageTransparency As Integer

    '----

    Friend m_intLegendHeight As Integer

    Friend m_vcc As ValueCaptionRenderer
    Friend m_caption As ValueCaption

    Friend _g As CustomGraphics
    Friend m_XAxisMinDateTime As Date
    Friend m_XAxisMaxDateTime As Date

    Friend m_ItemsColor()() As Color
    Friend m_blnItemsLegendSet As Boolean


    'Starting and ending columns to show in data table when scrolling.
    Friend m_DataTableStartIndex_CurrentValue As Integer
    Friend m_DataTableLastIndex_CurrentValue As Integer

    Friend m_lngNumZ As Integer
    Friend m_dblSeriesRangeSumZ() As Double
    Friend m_ZAxisScaleMinimumNumeric As Double
    Friend m_ZAxisScaleMaximumNumeric As Double
    Friend m_dblSeriesMaxXAcum As Double
    Friend m_dblSeriesMinXAcum As Double
    Friend m_dblSeriesRangeXAcum As Double
    Friend m_dblSeriesMiddleXAcum As Double

    Private m_XYZ_minX As Double
    Private m_XYZ_maxX As Double
    Private m_XYZ_minY As Double
    Private m_XYZ_maxY As Double

    Private m_XYZ_cosYAngle As Double
    Private m_XYZ_sinYAngle As Double
    Private m_XYZ_cosXAngle As Double
    Private m_XYZ_sinXAngle As Double
    Private m_XYZ_cosZAngle As Double
    Private m_XYZ_sinZAngle As Double

    Friend m_dblSeriesMaxZAcum As Double
    Friend m_dblSeriesMinZAcum As Double
    Friend m_dblSeriesRangeZAcum As Double
    Friend m_dblSeriesMiddleZAcum As Double

    Friend m_DataTableAdditionalRowTitle As String

    Friend m_MouseLastY As Integer
    Friend m_MouseLastX As Integer
    Friend m_DataSourceMode As DATASOURCE_SCHEME
    Friend m_SeriesLineStyleDefault As Pen

    Private timerZoom As System.Windows.Forms.Timer
    Friend m_ZoomXAxisScaleMinOriginal, m_ZoomXAxisSCaleMaxOriginal, m_ZoomYAxisScaleMinOriginal, m_ZoomYAxisScaleMaxOriginal As Double

    Friend m_ZoomOffsetZ As Double
    Friend m_ZoomTargetOffsetZ As Double
    Friend m_ZoomZAxisScaleMinOriginal, m_ZoomZAxisScaleMaxOriginal As Double
    Private m_XAxisStart As Double
    Private m_YAxisStart As Double
    Private m_ZAxisStart As Double
    Friend m_dragStartSerie, m_dragStartItemIndex As Integer
    Private m_trialX As Integer
    Private m_trialY As Integer
    Private m_trialCounter As Integer

    ' 18/09/2015: precalculamos los valores -complejos de calcular- (el **primer nivel** de acceso a m_arrSeries corresponde a las diferentes series -
    ' el **segundo nivel** corresponde al acceso a los items de una determinada serie; el tercer nivel corresponderia al atomo -X o (X,Y) o (X,Y,Z)- de cada valor de un item)
    Private m_arrDblSeries()()() As Double
    Private m_blnComputedDoublesValid As Boolean

    ' 18/09/2015: controla si hay que calcular todos los parámetros de cara a pintar el gráfico/gauge
    Private m_blnDirtyParameters As Boolean

    Private m_valuesFormattedDict As Dictionary(Of Integer, String)

    Private m_blnYAxisRightSide As Boolean
    Private m_sngYAxisWidth As Single

    Private m_SelectionFromItem, m_SelectionFromSerie, m_SelectionToItem, m_SelectionToSerie As Integer
    Private m_MouseMoveLastItemX As Integer
    Private m_MouseMoveLastItemY As Integer
    Private m_dragSerieLength As Integer
    Private m_dragItemLength As Integer
    Private m_dragSelectionTopped As Boolean
    Private m_DictSelectedItems As Dictionary(Of Integer, ValueCaption)
    Friend quadCache As List(Of Quad)
    Friend m_blnCanRotate As Boolean

    Friend m_arrStrValueCaptions()() As String
    ''' <summary>
    ''' When True, the gauge refresh draws into m_clipRect instead of the rectangle it is given, and
    ''' writes m_clipRect back to the caller.
    ''' </summary>
    Friend m_ClipChartArea As Boolean
    ''' <summary>
    ''' While m_ClipChartArea is False, this is reset to the drawing rectangle on each gauge
    ''' refresh.
    ''' </summary>
    Friend m_clipRect As Rectangle

    '---------------------------------------------------------------------------------------------
    ' CROSSING CHARTS LIBRARY EVENTS
    '---------------------------------------------------------------------------------------------

#Disable Warning BC42309 ' XML comment tag 'see' contains syntax that is not allowed. Use .NET Framework documentation comment syntax (for example, '<see cref='M:System.Char.ToString'/>') to format a reference to a code element.
    ''' <summary>All chart items measurements computed . The events are fired on UI thread.</summary>
    Public Event BeginPaint As BeginPaintEventHandler

    Public Event AfterPaint As AfterPaintEventHandler

    ''' <summary>User has clicked on an value. This event is fired on UI thread.</summary>
    Public Event ValueClick As ValueClickEventHandler
#Enable Warning BC42309 ' XML comment tag 'see' contains syntax that is not allowed. Use .NET Framework documentation comment syntax (for example, '<see cref='M:System.Char.ToString'/>') to format a reference to a code element.
    ''' <summary>Mouse is passing over value. The event is fired on UI thread.</summary>
    Public Event ValueMouseOver As ValueMouseOverEventHandler

#Disable Warning BC42309 ' XML comment tag 'see' contains syntax that is not allowed. Use .NET Framework documentation comment syntax (for example, '<see cref='M:System.Char.ToString'/>') to format a reference to a code element.
    ''' <summary>User holds CTRL and clicks on an value. This event is fired on UI thread.</summary>
    Public Event SelectionMouseAdd As SelectionMouseAddEventHandler

    ''' <summary>User begins drag. This event is fired on UI thread.</summary>
    Public Event SelectionDragStart As SelectionDragStartEventHandler

    ''' <summary>User ends drag. This event is fired on UI thread.</summary>
    Public Event SelectionDragEnd As SelectionDragEndEventHandler
#Enable Warning BC42309 ' XML comment tag 'see' contains syntax that is not allowed. Use .NET Framework documentation comment syntax (for example, '<see cref='M:System.Char.ToString'/>') to format a reference to a code element.

    Private ignoreClick As Integer
    Private al As Boolean
    Friend blnRefreshTraceLine As Boolean

    Private m_ItemsLocked As New Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' This returns False on failure. Because SetLastError is True, Marshal.GetLastWin32Error gives
    ''' the cause right after the call.
    ''' </summary>
    <DllImport("GDI32.DLL", EntryPoint:="BitBlt", _
       SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, _
        ByVal nWidth As Integer, ByVal nHeight As Integer, _
        ByVal hdcSrc As IntPtr, _
        ByVal nXSrc As Integer, ByVal nYSrc As Integer, _
        ByVal dwRop As Integer) As Boolean
    End Function

    ''' <summary>Selects a HGDIOBJ GDI object in the DeviceContext object.</summary>
    <System.Runtime.InteropServices.DllImport("gdi32", EntryPoint:="SelectObject", _
       SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function SelectObject(ByVal hdc As System.IntPtr, ByVal hObject As System.IntPtr) As System.IntPtr
    End Function

    ''' <summary>Delete a logical pen, brush, font, bitmap, region, or palette, freeing all system resources associated with the object. If the object was deleted the return values is nonzero.</summary>
    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteObject", _
       SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function DeleteObject(ByVal hObject As System.IntPtr) As Boolean
    End Function


    Private vcs(,) As Integer
    Private vcsIteration As Integer

    ''' <summary>
    ''' Refreshes the graph gauge (subroutine) 
    ''' </summary>
    Private Sub m_RefreshGraphGauge(ByRef r As Rectangle)
        Dim ColumnCount As Integer
        Dim RowCount As Integer
        Dim ColumnWidth As Integer
        Dim RowHeight As Integer
        Dim GaugeRect As Rectangle
        Dim I As Integer
        Dim J As Integer
        Dim GaugeNum As Integer

        ' r is passed ByRef, so when clipping is on, the caller's rectangle is overwritten with
        ' m_clipRect and the caller sees the clipped area after the call. Otherwise the clip
        ' rectangle is reset to r, so a clip area does not carry into later refreshes once
        ' m_ClipChartArea is off.
        If m_ClipChartArea = True Then
            r = m_clipRect
            m_rectChart = m_clipRect
        Else
            'Stores the current chart rectangle
            m_rectChart = r
            'Initialize clipping rectangle
            m_clipRect = r
        End If


        ' With no series nothing is drawn, not even the background image, but the chart and clip
        ' rectangles above are still updated.
        If Not m_arrSeries Is Nothing Then
            ' A new renderer is built on every refresh, so it always uses the current show-values
            ' minimum and maximum.
            m_vcc = New ValueCaptionRenderer(_g, False, m_dblShowValuesMin, m_dblShowValuesMax)

            'Draws the background image first
            If Not m_GridBackgroundImage Is Nothing Then

                ' Only a positive value goes through the color matrix. Zero or a negative value
                ' draws the image with its own alpha unchanged.
                If m_GridBackgroundImageTransparency > 0 Then
                    Dim values2()() As Single
                    Dim cm As System.Drawing.Imaging.ColorMatrix
                    Dim theImageAttributes As ImageAttributes

                    'define array of values for CM
                    values2 = { _
                    New Single() {1, 0, 0, 0, 0}, _
                    New Single() {0, 1, 0, 0, 0}, _
                    New Single() {0, 0, 1, 0, 0}, _
                    New Single() {0, 0, 0, m_GridBackgroundImageTransparency / 100, 0}, _
                    New Single() {0, 0, 0, 0, 1}}
                    'create CM
                    cm = New System.Drawing.Imaging.ColorMatrix(values2)

                    'create IA and set CM
                    theImageAttributes = New System.Drawing.Imaging.ImageAttributes()
                    ' ColorAdjustType.Bitmap applies the matrix when bitmaps are drawn, which is
                    ' what the DrawImage call below does.
                    theImageAttributes.SetColorMatrix(cm, System.Drawing.Imaging.ColorMatrixFlag.Default, System.Drawing.Imaging.ColorAdjustType.Bitmap)

                    'draw using modified image attributes
                    Try
                        _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, theImageAttributes)
                    Finally
                        theImageAttributes.Dispose()
                    End Try
                Else
                    _g.g.DrawImage(m_GridBackgroundImage, r)
                End If
            End If

            'Depending of the numbers of series we draw 1, 2, 4, 6, 9 or 12 gauges
            Select Case m_arrSeries.Length
                Case 1
                    ColumnCount = 1
                    RowCount = 1
                Case 2
                    ColumnCount = 2
                    RowCount = 1
                Case 3, 4
                    ColumnCount = 2
                    RowCount = 2
                Case 5, 6
                    ColumnCount = 3
                    RowCount = 2
                Case 7, 8, 9
                    ColumnCount = 3
                    RowCount = 3
                Case Else
                    ColumnCount = 4
                    RowCount = 3
            End Select

            ' With Option Strict Off the division is done in Double and rounded to the nearest
            ' Integer on assignment. For example, a width of 500 over 3 columns gives 166.67,
            ' stored as 167, so the three columns span 501 pixels.
            ColumnWidth = r.Width / ColumnCount
            RowHeight = r.Height / RowCount

            'The grid holds at most 12 gauges
            GaugeNum = 0
            For I = 0 To RowCount - 1
                For J = 0 To ColumnCount - 1
                    If GaugeNum < m_arrSeries.Length Then
                        ' m_GaugeMarginFactor is the fraction of the cell left empty on each side.
                        ' For example, a 200 by 150 cell with a factor of 0.1 gives a gauge inset
                        ' by 20 and 15 pixels and sized 160 by 120. A factor of 0.5 or more gives
                        ' zero or negative width and height.
                        GaugeRect = New Rectangle(r.Left + J * ColumnWidth + (ColumnWidth * m_GaugeMarginFactor), r.Top + I * RowHeight + (RowHeight * m_GaugeMarginFactor), _
                                                  ColumnWidth * (1 - (m_GaugeMarginFactor * 2)), _
                                                  RowHeight * (1 - (m_GaugeMarginFactor * 2)))

                        ' GaugeNum is also the series index handed to the gauge drawer, so gauge
                        ' order follows series order.
                        m_DrawGaugeGraph(GaugeRect, GaugeNum)
                        GaugeNum = GaugeNum + 1
                    End If
                Next J
            Next I

        End If


    End Sub

End Class
End Namespace
