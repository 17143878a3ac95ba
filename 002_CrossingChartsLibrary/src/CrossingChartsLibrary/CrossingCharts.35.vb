' Exposes the chart control's configuration as properties whose setters store a field and then
' request a redraw through m_RefreshGraph. Setters that change scales, data or chart style also
' clear m_blnComputedDoublesValid and call m_DoCalc before redrawing, so recalculated values exist
' before drawing starts. Setters for legends, pictures, line and fill styles, series and style set
' m_blnDirtyParameters. The read-only ...Calculated properties return the series extents held in
' the m_dblSeriesMin/Max fields. Per-item colors live in the jagged array m_ItemsColor, shared by
' ItemColorSet, ItemColorGet and ItemColorRemove, where Color.Transparent means no color is
' assigned.
Imports System.ComponentModel

Namespace CrossingChartsLibrary
Partial Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

    ''' <summary>
    ''' Only stores the flag; unlike most setters in this class it does not call m_RefreshGraph.
    ''' </summary>
    <Description("When true, highlighted lines will be limited to the bounded area of the selection.")>
    Public Property SelectionAutoHighlightBounded() As Boolean
        Get
            Return m_SelectionAutoHighlightBounded
        End Get
        Set(value As Boolean)
            m_SelectionAutoHighlightBounded = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the flag with no redraw, so it changes nothing already drawn.
    ''' </summary>
    <Description("When true, disables any user selection over the chart with mouse.")>
    Public Property SelectionDisabled() As Boolean
        Get
            Return m_SelectionDisabled
        End Get
        Set(value As Boolean)
            m_SelectionDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' Flag only, with no redraw.
    ''' </summary>
    <Description("When false, prevents rotation of chart with mouse if user clicked over the surface, meaning that rotation will only occur if user clicks and drag outside the surface/chart area.")>
    Public Property EnableRotationOnSurfaceArea() As Boolean
        Get
            Return m_EnableRotationOnSurfaceArea
        End Get
        Set(value As Boolean)
            m_EnableRotationOnSurfaceArea = value
        End Set
    End Property

    ''' <summary>
    ''' Marks parameters dirty before the redraw, as the other per-series array setters (legends,
    ''' fills, line styles) do.
    ''' </summary>
    Public Property SeriesPictures() As System.Drawing.Image()
        Get
            Return m_arrSeriesPictures
        End Get
        Set(value As System.Drawing.Image())
            m_arrSeriesPictures = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Runs no equality guard, so every assignment triggers a redraw.
    ''' </summary>
    Public Property YAxisNumericFormat() As String
        Get
            Return m_YAxisNumericFormat
        End Get
        Set(value As String)
            m_YAxisNumericFormat = value
            ' A single-space format zeroes both the left axis width and the tick length. Any other
            ' value only sets the tick length back to 5 and leaves m_YAxisLeftWidth unchanged.
            If value = " " Then
                m_YAxisLeftWidth = 0
                m_YAxisTickLength = 0
            Else
                m_YAxisTickLength = 5
            End If
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Only the Y scale setters also clear the matching m_Gauges... field, here m_GaugesScaleMode.
    ''' </summary>
    Public Property YAxisScaleMode() As SCALEMODE
        Get
            Return m_YAxisScaleMode
        End Get
        Set(value As SCALEMODE)
            ' The equality guard skips recalculation and redraw when the same mode is assigned
            ' again.
            If m_YAxisScaleMode <> value Then
                m_YAxisScaleMode = value
                m_GaugesScaleMode = Nothing
                ' Cleared before m_DoCalc runs, so the calculation that follows does not treat the
                ' cached computed values as current.
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' Setting a new minimum also overwrites the zoom baseline m_ZoomYAxisScaleMinOriginal, so the
    ''' stored zoom origin matches the value set most recently.
    ''' </summary>
    Public Property YAxisScaleMinimum() As Double
        Get
            Return m_YAxisScaleMinimum
        End Get
        Set(value As Double)
            If m_YAxisScaleMinimum <> value Then
                m_YAxisScaleMinimum = value
                m_ZoomYAxisScaleMinOriginal = value
                ' Clears the gauge minimum so it stops holding its own value separate from the new
                ' axis minimum.
                m_GaugesScaleMinimum = Nothing
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

   
    ''' <summary>
    ''' Same pattern as YAxisScaleMinimum: the guard on change, then the zoom baseline, the gauge
    ''' reset, cache invalidation, recalculation and redraw, in that order.
    ''' </summary>
    Public Property YAxisScaleMaximum() As Double
        Get
            Return m_YAxisScaleMaximum
        End Get
        Set(value As Double)
            If m_YAxisScaleMaximum <> value Then
                m_YAxisScaleMaximum = value
                m_ZoomYAxisScaleMaxOriginal = value
                m_GaugesScaleMaximum = Nothing
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

   
    ''' <summary>
    ''' Same as YAxisScaleMode, but no gauge field is involved.
    ''' </summary>
    Public Property ZAxisScaleMode() As SCALEMODE
        Get
            Return m_ZAxisScaleMode
        End Get
        Set(value As SCALEMODE)
            If m_ZAxisScaleMode <> value Then
                m_ZAxisScaleMode = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' The guard compares through the ZAxisScaleMinimum getter, which reads
    ''' m_ZAxisScaleMinimumNumeric, so it behaves the same as a direct field comparison.
    ''' </summary>
    Public Property ZAxisScaleMinimum() As Double
        Get
            Return m_ZAxisScaleMinimumNumeric
        End Get
        Set(value As Double)
            If ZAxisScaleMinimum <> value Then
                m_ZAxisScaleMinimumNumeric = value
                m_ZoomZAxisScaleMinOriginal = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' Keeps the zoom baseline m_ZoomZAxisScaleMaxOriginal equal to each new maximum before
    ''' recalculating.
    ''' </summary>
    Public Property ZAxisScaleMaximum() As Double
        Get
            Return m_ZAxisScaleMaximumNumeric
        End Get
        Set(value As Double)
            If m_ZAxisScaleMaximumNumeric <> value Then
                m_ZAxisScaleMaximumNumeric = value
                m_ZoomZAxisScaleMaxOriginal = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Redraws on every assignment, even when the value does not change.
    ''' </summary>
    Public Property ZAxisLabelsRotated() As Boolean
        Get
            Return m_blnZAxisLabelsRotated
        End Get
        Set(value As Boolean)
            m_blnZAxisLabelsRotated = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' The guard on change avoids a redraw when the same format string is assigned again.
    ''' </summary>
    Public Property XAxisNumericFormat() As String
        Get
            Return m_XAxisNumericFormat
        End Get
        Set(value As String)
            If m_XAxisNumericFormat <> value Then
                m_XAxisNumericFormat = value
                m_RefreshGraph(False)
            End If
        End Set
    End Property

   
    ''' <summary>
    ''' Changing the X scale mode invalidates the computed values and recalculates before the
    ''' redraw.
    ''' </summary>
    Public Property XAxisScaleMode() As SCALEMODE
        Get
            Return m_XAxisScaleMode
        End Get
        Set(value As SCALEMODE)
            If m_XAxisScaleMode <> value Then
                m_XAxisScaleMode = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' Updates the numeric X minimum and its zoom baseline together, then recalculates.
    ''' </summary>
    Public Property XAxisScaleMinimum() As Double
        Get
            Return m_XAxisScaleMinimumNumeric
        End Get
        Set(value As Double)
            If m_XAxisScaleMinimumNumeric <> value Then
                m_XAxisScaleMinimumNumeric = value
                m_ZoomXAxisScaleMinOriginal = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' The date-time bounds only redraw. Unlike the numeric bounds they do not call m_DoCalc or
    ''' touch the zoom baselines.
    ''' </summary>
    Public Property XAxisScaleMinimumDateTime() As Date
        Get
            Return m_XAxisScaleMinimumDateTime
        End Get
        Set(value As Date)
            m_XAxisScaleMinimumDateTime = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Returns m_dblSeriesMaxX as it stands. Nothing in this file writes it, so the value reflects
    ''' whatever last filled that field.
    ''' </summary>
    Public ReadOnly Property XAxisScaleMaximumCalculated() As Double
        Get
            Return m_dblSeriesMaxX
        End Get
    End Property

    
    ''' <summary>
    ''' Returns the stored series minimum on X without any recalculation.
    ''' </summary>
    Public ReadOnly Property XAxisScaleMinimumCalculated() As Double
        Get
            Return m_dblSeriesMinX
        End Get
    End Property

    
    ''' <summary>
    ''' Returns the same field as the Friend SeriesMaxY property below.
    ''' </summary>
    Public ReadOnly Property YAxisScaleMaximumCalculated() As Double
        Get
            Return m_dblSeriesMaxY
        End Get
    End Property

    
    ''' <summary>
    ''' Returns the same field as the Friend SeriesMinY property.
    ''' </summary>
    Public ReadOnly Property YAxisScaleMinimumCalculated() As Double
        Get
            Return m_dblSeriesMinY
        End Get
    End Property

    
    ''' <summary>
    ''' Returns the stored Z maximum extent.
    ''' </summary>
    Public ReadOnly Property ZAxisScaleMaximumCalculated() As Double
        Get
            Return m_dblSeriesMaxZ
        End Get
    End Property

    
    ''' <summary>
    ''' Returns the stored Z minimum extent.
    ''' </summary>
    Public ReadOnly Property ZAxisScaleMinimumCalculated() As Double
        Get
            Return m_dblSeriesMinZ
        End Get
    End Property

   
    ''' <summary>
    ''' Mirrors XAxisScaleMinimum for the upper bound, writing the baseline field
    ''' m_ZoomXAxisSCaleMaxOriginal.
    ''' </summary>
    Public Property XAxisScaleMaximum() As Double
        Get
            Return m_XAxisScaleMaximumNumeric
        End Get
        Set(value As Double)
            If m_XAxisScaleMaximumNumeric <> value Then
                m_XAxisScaleMaximumNumeric = value
                m_ZoomXAxisSCaleMaxOriginal = value
                m_blnComputedDoublesValid = False
                m_DoCalc()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' Like XAxisScaleMinimumDateTime, this only redraws.
    ''' </summary>
    Public Property XAxisScaleMaximumDateTime() As Date
        Get
            Return m_XAxisScaleMaximumDateTime
        End Get
        Set(value As Date)
            m_XAxisScaleMaximumDateTime = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' The margin setters take any integer with no range check and redraw.
    ''' </summary>
    Public Property MarginTop() As Integer
        Get
            Return m_intMarginTop
        End Get
        Set(ByVal value As Integer)
            m_intMarginTop = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property MarginLeft() As Integer
        Get
            Return m_intMarginLeft
        End Get
        Set(ByVal value As Integer)
            m_intMarginLeft = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property MarginRight() As Integer
        Get
            Return m_intMarginRight
        End Get
        Set(ByVal value As Integer)
            m_intMarginRight = value
            m_RefreshGraph(False)
        End Set
    End Property

   
    Public Property MarginBottom() As Integer
        Get
            Return m_intMarginBottom
        End Get
        Set(ByVal value As Integer)
            m_intMarginBottom = value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Friend accessor for the same Y maximum that YAxisScaleMaximumCalculated returns publicly.
    ''' </summary>
    Friend ReadOnly Property SeriesMaxY() As Double
        Get
            Return m_dblSeriesMaxY
        End Get
    End Property

   
    Friend ReadOnly Property SeriesMinY() As Double
        Get
            Return m_dblSeriesMinY
        End Get
    End Property

    
    ''' <summary>
    ''' Toggles marking of the highest value, then redraws.
    ''' </summary>
    Public Property MarkHighest() As Boolean
        Get
            Return m_blnMarkHighest
        End Get
        Set(ByVal Value As Boolean)
            m_blnMarkHighest = Value
            m_RefreshGraph(False)
        End Set
    End Property

   
    Public Property MarkLowest() As Boolean
        Get
            Return m_blnMarkLowest
        End Get
        Set(ByVal Value As Boolean)
            m_blnMarkLowest = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Redraws on every assignment.
    ''' </summary>
    Public Property YAxisLabelsRotated() As Boolean
        Get
            Return m_blnYAxisLabelsRotated
        End Get
        Set(ByVal Value As Boolean)
            m_blnYAxisLabelsRotated = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Setting either rotation value clears m_blnXAxisLabelsRotated90, so that flag ends up False
    ''' after any assignment here.
    ''' </summary>
    Public Property XAxisLabelsRotated() As Boolean
        Get
            Return m_blnXAxisLabelsRotated
        End Get
        Set(ByVal Value As Boolean)
            m_blnXAxisLabelsRotated = Value
            m_blnXAxisLabelsRotated90 = False
            m_RefreshGraph(False)
        End Set
    End Property


    
    ''' <summary>
    ''' No bounds check is applied, and the value takes effect on the redraw.
    ''' </summary>
    Public Property BubbleMaxRadius() As Integer
        Get
            Return m_BubbleMaxRadius
        End Get
        Set(ByVal value As Integer)
            m_BubbleMaxRadius = value
            m_RefreshGraph(False)
        End Set
    End Property

    

    
    ''' <summary>
    ''' Chart-wide point style. SeriesPointStyle holds a separate array with one entry per series.
    ''' </summary>
    Public Property PointStyle() As STYLEPOINT
        Get
            Return m_PointStyle
        End Get
        Set(value As STYLEPOINT)
            m_PointStyle = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Chart-wide point size, separate from the per-series SeriesPointSize array.
    ''' </summary>
    Public Property PointSize() As Integer
        Get
            Return m_PointSize
        End Get
        Set(ByVal value As Integer)
            m_PointSize = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property DataTableColor() As System.Drawing.Color
        Get
            Return m_DataTableColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_DataTableColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property DataTableBackColor() As System.Drawing.Color
        Get
            Return m_DataTableBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_DataTableBackColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Negative values are silently ignored. For example, assigning -1 keeps the previous start
    ''' index and skips the redraw.
    ''' </summary>
    Public Property DataTableStartIndex() As Integer
        Get
            Return m_DataTableStartIndex
        End Get
        Set(ByVal value As Integer)
            If value >= 0 Then
                m_DataTableStartIndex = value
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    ''' <summary>
    ''' Same rule as DataTableStartIndex: only values of 0 or more are stored and redrawn. No check
    ''' ties the last index to the start index.
    ''' </summary>
    Public Property DataTableLastIndex() As Integer
        Get
            Return m_DataTableLastIndex
        End Get
        Set(ByVal value As Integer)
            If value >= 0 Then
                m_DataTableLastIndex = value
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    Public Property DataTableFont() As System.Drawing.Font
        Get
            Return m_DataTableFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_DataTableFont = value
            m_RefreshGraph(False)
        End Set
    End Property

   
    Public Property ShowLegendInDataTable() As Boolean
        Get
            Return m_blnShowLegendInDatatable
        End Get
        Set(ByVal value As Boolean)
            m_blnShowLegendInDatatable = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property DataTableText() As String
        Get
            Return m_strDataTableCaption
        End Get
        Set(ByVal Value As String)
            m_strDataTableCaption = Value
            m_RefreshGraph(False)
        End Set
    End Property

   
    ''' <summary>
    ''' The array is stored as given and then redrawn.
    ''' </summary>
    Public Property DataTableAdditionalRowValues() As String()
        Get
            Return m_DataTableAdditionalRowValues
        End Get
        Set(ByVal Value As String())
            m_DataTableAdditionalRowValues = Value
            m_RefreshGraph(False)
        End Set
    End Property

   
    Public Property DataTableAdditionalRowTitle() As String
        Get
            Return m_DataTableAdditionalRowTitle
        End Get
        Set(ByVal Value As String)
            m_DataTableAdditionalRowTitle = Value
            m_RefreshGraph(False)
        End Set
    End Property

   
    ''' <summary>
    ''' Choosing the solid style copies the principal wall color into the secondary color, so both
    ''' wall colors match.
    ''' </summary>
    Public Property WallsBackStyle() As STYLEWALLBACKGROUND
        Get
            Return m_WallsBackStyle
        End Get
        Set(ByVal value As STYLEWALLBACKGROUND)
            m_WallsBackStyle = value
            If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID Then m_WallsBackColorSecondary = m_WallsBackColorPrincipal
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Setting the principal color always rewrites the secondary color. Set the secondary color
    ''' after the principal color, or the custom secondary is overwritten.
    ''' </summary>
    Public Property WallsBackColorPrincipal() As System.Drawing.Color
        Get
            Return m_WallsBackColorPrincipal
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_WallsBackColorPrincipal = Value
            If m_WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID Then
                m_WallsBackColorSecondary = Value
            Else
                ' For non-solid styles the secondary color becomes ControlPaint.LightLight of the
                ' principal, a much lighter shade of the same color.
                m_WallsBackColorSecondary = System.Windows.Forms.ControlPaint.LightLight(m_WallsBackColorPrincipal)
            End If
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Assigning this directly overrides the value derived by WallsBackColorPrincipal until the
    ''' principal color is set again.
    ''' </summary>
    Public Property WallsBackColorSecondary() As System.Drawing.Color
        Get
            Return m_WallsBackColorSecondary
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_WallsBackColorSecondary = Value
            m_RefreshGraph(False)
        End Set
    End Property

  
    ''' <summary>
    ''' Stores the string only, with no redraw or validation.
    ''' </summary>
    <Description("Unique licensee identifier.")> _
    Public Property LicenseeIdentifier() As String
        Get
            Return m_strLicenseeInfo
        End Get
        Set(ByVal value As String)
            m_strLicenseeInfo = value
        End Set
    End Property

    
    ''' <summary>
    ''' The pen is stored as given and then redrawn.
    ''' </summary>
    Public Property CalculationLineStyle() As System.Drawing.Pen
        Get
            Return m_CalculationLineStyle
        End Get
        Set(ByVal Value As System.Drawing.Pen)
            m_CalculationLineStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Calls m_DoCalcAdditional instead of the full m_DoCalc, so changing the calculation does not
    ''' clear m_blnComputedDoublesValid.
    ''' </summary>
    Public Property Calculation() As CALCULATION
        Get
            Return m_CalculationStyle
        End Get
        Set(ByVal Value As CALCULATION)
            m_CalculationStyle = Value
            m_DoCalcAdditional()
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Runs Statistics.CalculateLinearRegression2D on the given series each time it is read. No
    ''' result is cached, and the index goes straight into Series.
    ''' </summary>
    Public ReadOnly Property CalculationTrendLine(serieIndex As Integer) As Trendline
        Get
            Return Statistics.CalculateLinearRegression2D(Me.Series(serieIndex))
        End Get
    End Property

    
    Public Property ShowXAxis() As Boolean
        Get
            Return m_blnXAxis
        End Get
        Set(ByVal Value As Boolean)
            m_blnXAxis = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property ShowYAxis() As Boolean
        Get
            Return m_blnYAxis
        End Get
        Set(ByVal Value As Boolean)
            m_blnYAxis = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property ShowZAxis() As Boolean
        Get
            Return m_blnZAxis
        End Get
        Set(ByVal Value As Boolean)
            m_blnZAxis = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Exposes the control's HScrollBar1 instance directly, so callers can change it.
    ''' </summary>
    Public ReadOnly Property XAxisScrollBar() As HScrollBar
        Get
            Return HScrollBar1
        End Get
    End Property

    
    ''' <summary>
    ''' When enabling, RefreshChart runs before m_blnAutoRefresh is set, so during that refresh the
    ''' flag still holds its previous value. Disabling only stores the flag.
    ''' </summary>
    Public Property AutoRefresh() As Boolean
        Get
            Return m_blnAutoRefresh
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then RefreshChart()
            m_blnAutoRefresh = Value
        End Set
    End Property

   
    Public Property ShowItemsLegend() As Boolean
        Get
            Return m_blnItemsLegend
        End Get
        Set(value As Boolean)
            m_blnItemsLegend = value
            m_RefreshGraph(False)
        End Set
    End Property

     
    ''' <summary>
    ''' The caption colors, style and location setters each store their value and then redraw, with
    ''' no guard on change.
    ''' </summary>
    Public Property ValuesColor() As System.Drawing.Color
        Get
            Return m_ValuesColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ValuesColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ValuesBackColor() As System.Drawing.Color
        Get
            Return m_ValuesBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ValuesBackColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ValuesStyle() As STYLECAPTION
        Get
            Return m_ValuesStyle
        End Get
        Set(ByVal Value As STYLECAPTION)
            m_ValuesStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ValuesLocationStyle() As STYLECAPTIONLOCATION
        Get
            Return m_ValuesLocationStyle
        End Get
        Set(ByVal Value As STYLECAPTIONLOCATION)
            m_ValuesLocationStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Clears m_valuesFormattedDict before the redraw, so no entry built under the previous format
    ''' string stays in it.
    ''' </summary>
    Public Property ValuesFormat() As String
        Get
            Return m_strValuesFormat
        End Get
        Set(ByVal Value As String)
            m_strValuesFormat = Value
            m_valuesFormattedDict.Clear()
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Discards m_surface, the bitmap that Image returns, and redraws with True, as the BackColor
    ''' setter also does.
    ''' </summary>
    Public Property Resolution() As Integer
        Get
            Return m_lngResolution
        End Get
        Set(ByVal Value As Integer)
            m_lngResolution = Value
            m_surface = Nothing
            m_RefreshGraph(True)
        End Set
    End Property

    
    ''' <summary>
    ''' Redraws on every assignment.
    ''' </summary>
    Public Property ShowSurface() As Boolean
        Get
            Return m_blnSurface
        End Get
        Set(ByVal Value As Boolean)
            m_blnSurface = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ShowSolidColors() As Boolean
        Get
            Return m_blnSolidColor
        End Get
        Set(ByVal Value As Boolean)
            m_blnSolidColor = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property ShowDataTable() As Boolean
        Get
            Return m_blnDataTable
        End Get
        Set(ByVal Value As Boolean)
            m_blnDataTable = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Marks parameters dirty so the new legend array is picked up on the redraw.
    ''' </summary>
    Public Property SeriesLegend() As String()
        Get
            Return m_arrSeriesLegend
        End Get
        Set(ByVal Value As String())
            m_arrSeriesLegend = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Same dirty-then-redraw order as SeriesLegend.
    ''' </summary>
    Public Property ItemsLegend() As String()
        Get
            Return m_arrItemsLegend
        End Get
        Set(ByVal Value As String())
            m_arrItemsLegend = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted, with a redraw.
    ''' </summary>
    <Description("Additional inner margin between the legend and the chart. Useful for 3D charts.")> _
    Public Property LegendInnerPadding() As Integer
        Get
            Return m_LegendInnerPadding
        End Get
        Set(ByVal value As Integer)
            m_LegendInnerPadding = value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Stored without checking, so zero or negative step counts reach the redraw unchanged.
    ''' </summary>
    <Description("Specify the number of rows/ranges of the legend for XYZ Surface charts")> _
    Public Property LegendColorChartSteps() As Integer
        Get
            Return m_LegendColorChartSteps
        End Get
        Set(ByVal value As Integer)
            m_LegendColorChartSteps = value
            m_RefreshGraph(False)
        End Set
    End Property

    

    Public Property LegendColor() As System.Drawing.Color
        Get
            Return m_LegendColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_LegendColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    

    ''' <summary>
    ''' Long-typed accessor over m_DataTableHeight, which has no setter here.
    ''' </summary>
    Protected ReadOnly Property DataTableHeight() As Long
        Get
            Return m_DataTableHeight
        End Get
    End Property


    
    Public Property ShowLegend() As Boolean
        Get
            Return m_blnLegend
        End Get
        Set(ByVal Value As Boolean)
            m_blnLegend = Value
            m_RefreshGraph(False)
        End Set
    End Property

   
    Public Property CastShadows() As Boolean
        Get
            Return m_blnShadow
        End Get
        Set(ByVal Value As Boolean)
            m_blnShadow = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' A non-Nothing array sets m_blnSeriesFillStyleSet to True, and assigning Nothing clears it.
    ''' The SeriesColor setter also clears this flag.
    ''' </summary>
    Public Property SeriesFillStyle() As System.Drawing.Brush()
        Get
            Return m_arrSeriesFillStyle
        End Get
        Set(ByVal Value As System.Drawing.Brush())
            m_arrSeriesFillStyle = Value
            m_blnSeriesFillStyleSet = (Value IsNot Nothing)
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

   

    
    ''' <summary>
    ''' Marks parameters dirty and redraws, unlike SetAllSeriesLineStyle.
    ''' </summary>
    Public Property SeriesLineStyle() As System.Drawing.Pen()
        Get
            Return m_arrSeriesLineStyle
        End Get
        Set(ByVal Value As System.Drawing.Pen())
            m_arrSeriesLineStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Puts one default pen in m_SeriesLineStyleDefault and drops the per-series pen array. It
    ''' marks parameters dirty but does not redraw, so the change shows on the next refresh.
    ''' </summary>
    Public Sub SetAllSeriesLineStyle(ByVal p As Pen)
        m_SeriesLineStyleDefault = p
        m_arrSeriesLineStyle = Nothing
        m_blnDirtyParameters = True
    End Sub

    
    ''' <summary>
    ''' Stores an explicit color for one item of one series. The item index is checked against the
    ''' item count of series 0 for every series.
    ''' </summary>
    Public Sub ItemColorSet(ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal color As Color)
        ' Out-of-range indices return without any change. With Or, all four comparisons are
        ' evaluated rather than short-circuited.
        If serieIndex < 0 Or serieIndex >= m_arrSeries.Length Or itemIndex < 0 Or itemIndex >= m_arrSeries(0).Count Then Exit Sub
        If m_ItemsColor Is Nothing OrElse m_ItemsColor.Length < m_arrSeries.Length Then
            ' ReDim with upper bound m_arrSeries.Length gives Length + 1 rows and keeps existing
            ' rows. For example, 2 series produce rows 0 to 2.
            ReDim Preserve m_ItemsColor(m_arrSeries.Length)
            For i As Integer = 0 To m_ItemsColor.Length - 1
                If m_ItemsColor(i) Is Nothing Then
                    ' Each missing row is created with bounds 0 to m_lngNumX. For example, with
                    ' m_lngNumX of 10 a row holds 11 colors, all initially the default Color
                    ' value.
                    ReDim m_ItemsColor(i)(0 To CInt(m_lngNumX))
                End If
            Next
        End If
        ' Grows a row that is too short so it ends exactly at itemIndex. With 11 entries and
        ' itemIndex 14, the row becomes 15 entries and the existing colors are kept.
        If m_ItemsColor(serieIndex).Length <= itemIndex Then
            ReDim Preserve m_ItemsColor(serieIndex)(0 To itemIndex)
        End If
        m_ItemsColor(serieIndex)(itemIndex) = color
    End Sub

    
    ''' <summary>
    ''' Returns Color.Transparent whenever no array, row or entry exists for the indices, so a
    ''' missing color and a removed color look the same to callers.
    ''' </summary>
    Public Function ItemColorGet(ByVal serieIndex As Integer, ByVal itemIndex As Integer) As Color
        If IsArray(m_ItemsColor) AndAlso m_ItemsColor.Length > serieIndex AndAlso m_ItemsColor(serieIndex) IsNot Nothing AndAlso m_ItemsColor(serieIndex).Length > itemIndex Then
            Return m_ItemsColor(serieIndex)(itemIndex)
        Else
            Return Color.Transparent
        End If
    End Function

    
    ''' <summary>
    ''' Applies the same bounds rule as ItemColorSet.
    ''' </summary>
    Public Sub ItemColorRemove(ByVal serieIndex As Integer, ByVal itemIndex As Integer)
        If serieIndex < 0 Or serieIndex >= m_arrSeries.Length Or itemIndex < 0 Or itemIndex >= m_arrSeries(0).Count Then Exit Sub
        ' Removal overwrites the entry with Color.Transparent instead of shrinking the array, so
        ' ItemColorGet then reports it as unset.
        If m_ItemsColor IsNot Nothing AndAlso m_ItemsColor.Length >= m_arrSeries.Length AndAlso m_ItemsColor(serieIndex).Length > itemIndex Then
            m_ItemsColor(serieIndex)(itemIndex) = Color.Transparent
        End If
    End Sub

   

    ''' <summary>
    ''' The getter returns the m_arrSeries reference itself.
    ''' </summary>
    Public Property Series() As System.Collections.ArrayList()
        Get
            Return m_arrSeries
        End Get
        Set(ByVal Value As System.Collections.ArrayList())
            m_caption = Nothing

            ' The selection is cleared only when no data source is attached. With a data source in
            ' place, the existing selection is kept across the new data.
            If m_DataSource Is Nothing Then SelectionClear()

            m_arrSeries = Value
            ' The cache is invalidated and parameters are marked dirty before m_DoCalc, so the
            ' calculation runs on the new series. After that come the redraw and the context menu
            ' refresh.
            m_blnComputedDoublesValid = False
            m_blnDirtyParameters = True
            m_DoCalc()
            m_RefreshGraph(False)
            m_RefreshContextualMenu()
        End Set
    End Property

   
    ''' <summary>
    ''' Parses text such as "1,2,3;4,5" into two series of 3 and 2 items: semicolons separate series
    ''' and commas separate values.
    ''' </summary>
    Public WriteOnly Property SeriesFromString() As String
        Set(ByVal Value As String)
            Dim arrayOfSeries As String() = Value.Split(";"c)
            ' The array is sized by upper bound arrayOfSeries.Length - 1, giving exactly one slot
            ' per semicolon-separated group.
            Dim arrayOfComputedSeries As System.Collections.ArrayList() = New System.Collections.ArrayList(arrayOfSeries.Length - 1) {}
            For iIndexSeries As Integer = 1 To arrayOfSeries.Length
                Dim arrayOfSeriesData As String() = arrayOfSeries(iIndexSeries - 1).Split(","c)
                arrayOfComputedSeries(iIndexSeries - 1) = New System.Collections.ArrayList
                For iIndexSeriesData As Integer = 1 To arrayOfSeriesData.Length
                    Try
                        ' Val reads the leading numeric part of each piece, so "12abc" gives 12
                        ' and an empty piece gives 0. An empty input string therefore yields one
                        ' series holding a single 0.
                        arrayOfComputedSeries(iIndexSeries - 1).Add(Val(arrayOfSeriesData(iIndexSeriesData - 1)))
                    Catch
                        arrayOfComputedSeries(iIndexSeries - 1).Add(0)
                    End Try
                Next
            Next
            ' Assigns through the Series property, so the parsed data goes through the same
            ' selection, recalculation and redraw steps.
            Series = arrayOfComputedSeries
        End Set
    End Property

    
    Public Property ShowDividersY() As Boolean
        Get
            Return m_blnShowDividersY
        End Get
        Set(ByVal Value As Boolean)
            m_blnShowDividersY = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Read-only alias that returns the same field as ShowDividersY.
    ''' </summary>
    <System.Obsolete("Use ShowDividersY instead.")>
    Public ReadOnly Property YAxisShowDividers As Boolean
        Get
            Return m_blnShowDividersY
        End Get
    End Property

    
    ''' <summary>
    ''' Shares m_blnShowDividersZ with ShowDividersZ, so the two properties always read and write
    ''' the same value.
    ''' </summary>
    Public Property ZAxisShowDividers() As Boolean
        Get
            Return m_blnShowDividersZ
        End Get
        Set(ByVal Value As Boolean)
            m_blnShowDividersZ = Value
            m_RefreshGraph(False)
        End Set
    End Property

   

    ''' <summary>
    ''' Per-series point styles, stored as given and then redrawn.
    ''' </summary>
    Public Property SeriesPointStyle() As STYLEPOINT()
        Get
            Return m_SeriesPointStyle
        End Get
        Set(ByVal Value As STYLEPOINT())
            m_SeriesPointStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property SeriesPointSize() As Integer()
        Get
            Return m_SeriesPointSize
        End Get
        Set(ByVal Value As Integer())
            m_SeriesPointSize = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property SeriesPointColor() As System.Drawing.Color()
        Get
            Return m_SeriesPointColor
        End Get
        Set(ByVal Value As System.Drawing.Color())
            m_SeriesPointColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Clears m_blnSeriesFillStyleSet and rebuilds any existing fill and line arrays from the new
    ''' colors.
    ''' </summary>
    Public Property SeriesColor() As System.Drawing.Color()
        Get
            Return m_arrSeriesColor
        End Get
        Set(ByVal Value As System.Drawing.Color())
            m_arrSeriesColor = Value
            m_blnSeriesFillStyleSet = False
            m_blnDirtyParameters = True

            If IsArray(m_arrSeriesFillStyle) Then
                ' Only the overlapping range is rebuilt. With 3 colors and 2 brushes, brushes 0
                ' and 1 become solid brushes of colors 0 and 1, and color 2 gets no brush.
                For i As Integer = 0 To Math.Min(m_arrSeriesColor.Length, m_arrSeriesFillStyle.Length) - 1
                    m_arrSeriesFillStyle(i) = New SolidBrush(m_arrSeriesColor(i))
                Next
            End If
            If IsArray(m_arrSeriesLineStyle) Then
                For i As Integer = 0 To Math.Min(m_arrSeriesColor.Length, m_arrSeriesLineStyle.Length) - 1
                    ' Existing pens keep their width when recolored. Nothing entries get a new pen
                    ' of the default width.
                    If m_arrSeriesLineStyle(i) IsNot Nothing Then
                        m_arrSeriesLineStyle(i) = New Pen(m_arrSeriesColor(i), m_arrSeriesLineStyle(i).Width)
                    Else
                        m_arrSeriesLineStyle(i) = New Pen(m_arrSeriesColor(i))
                    End If
                Next
            End If

            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Any count is accepted and redrawn, with no validation.
    ''' </summary>
    Public Property YAxisDividersCount() As Long
        Get
            Return m_lngNumDividersY
        End Get
        Set(ByVal Value As Long)
            m_lngNumDividersY = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property XAxisDividersCount() As Long
        Get
            Return m_lngNumDividersX
        End Get
        Set(ByVal Value As Long)
            m_lngNumDividersX = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(value As Color)
            m_BorderColor = value
            m_RefreshGraph(False)
        End Set
    End Property

    

    ''' <summary>
    ''' Redraws on every assignment.
    ''' </summary>
    Public Property ShowValues() As Boolean
        Get
            Return m_blnShowValues
        End Get
        Set(ByVal value As Boolean)
            m_blnShowValues = value
            m_RefreshGraph(False)
        End Set
    End Property

    

    Public Property ShowDividersX() As Boolean
        Get
            Return m_blnShowDividersX
        End Get
        Set(ByVal Value As Boolean)
            m_blnShowDividersX = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property ShowDividersZ() As Boolean
        Get
            Return m_blnShowDividersZ
        End Get
        Set(ByVal Value As Boolean)
            m_blnShowDividersZ = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Changing the style resets the three rotation angles to fixed defaults and clears the caption
    ''' and the selection, then recalculates. After that the context menu and the drawing are
    ''' refreshed.
    ''' </summary>
    Public Property Style() As STYLE2D3D
        Get
            Return m_lngStyle
        End Get
        Set(ByVal Value As STYLE2D3D)
            If m_lngStyle <> Value Then
                m_lngStyle = Value
                m_caption = Nothing
                ' Angles are set before m_DoCalc runs, so the calculation sees the default
                ' orientation.
                m_XYZ_YAngle = 0.6283185F
                m_XYZ_XAngle = 0.3141593F
                m_XYZ_ZAngle = 0
                m_blnDirtyParameters = True
                m_blnComputedDoublesValid = False
                m_SelectionClear()
                m_DoCalc()
                m_RefreshContextualMenu()
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    
    Public Property Title() As String
        Get
            Return m_strTitle
        End Get
        Set(ByVal value As String)
            m_strTitle = value
            m_RefreshGraph(False)
        End Set
    End Property

      
    Public Property TitleFont() As System.Drawing.Font
        Get
            Return m_TitleFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_TitleFont = value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ValuesFont() As System.Drawing.Font
        Get
            Return m_ValuesFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_ValuesFont = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property TitleColor() As Color
        Get
            Return m_TitleColor
        End Get
        Set(ByVal value As Color)
            m_TitleColor = value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' The guard returns early when the mode is unchanged, avoiding a needless redraw.
    ''' </summary>
    <Description("Sets the quality of the chart rendering. See also QualityMarkers.")>
    Public Property Quality() As System.Drawing.Drawing2D.SmoothingMode
        Get
            Return m_Quality
        End Get
        Set(value As System.Drawing.Drawing2D.SmoothingMode)
            If m_Quality = value Then Exit Property
            m_Quality = value
            m_RefreshGraph(False)
        End Set
    End Property

    <Description("Limit redraw to data area of chart. Ignores legend, titles and axis.")>
    Public Property ClipChartArea As Boolean
        Get
            Return m_ClipChartArea
        End Get
        Set(value As Boolean)
            ' Stores the flag only and requests no redraw.
            If value = m_ClipChartArea Then Exit Property
            m_ClipChartArea = value
        End Set
    End Property

    ''' <summary>
    ''' Same early-return guard as Quality.
    ''' </summary>
    <Description("Sets the quality of selection, markers and highlight rendering.")>
    Public Property QualityMarkers() As System.Drawing.Drawing2D.SmoothingMode
        Get
            Return m_QualityMarkers
        End Get
        Set(ByVal value As System.Drawing.Drawing2D.SmoothingMode)
            If m_QualityMarkers = value Then Exit Property
            m_QualityMarkers = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    Public Property WallStyle() As STYLEWALLS
        Get
            Return m_WallsStyle
        End Get
        Set(value As STYLEWALLS)
            m_WallsStyle = value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Depth is stored as given and redrawn.
    ''' </summary>
    Public Property Depth() As Integer
        Get
            Return m_intDepth
        End Get
        Set(ByVal Value As Integer)
            m_intDepth = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Values below 5 are raised to 5 and stored as Single. For example, 2 becomes 5 and 12.7 stays
    ''' 12.7.
    ''' </summary>
    Public Property SlantX() As Double
        Get
            Return m_sngSlantX
        End Get
        Set(ByVal Value As Double)
            m_sngSlantX = CSng(Math.Max(5, Value))
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Same lower limit of 5 as SlantX.
    ''' </summary>
    Public Property SlantY() As Double
        Get
            Return m_sngSlantY
        End Get
        Set(ByVal Value As Double)
            m_sngSlantY = CSng(Math.Max(5, Value))
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Keeps m_BackColor and the base control's BackColor in step, then redraws with True.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal Value As Color)
            m_BackColor = Value
            MyBase.BackColor = Value
            m_RefreshGraph(True)
        End Set
    End Property

    
    Public Property BackStyle() As STYLEBACKGROUND
        Get
            Return m_BackStyle
        End Get
        Set(ByVal Value As STYLEBACKGROUND)
            m_BackStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' The image is stored as given and redrawn. Its transparency is set separately through
    ''' GridBackgroundImageTransparency.
    ''' </summary>
    Public Property GridBackgroundImage() As System.Drawing.Image
        Get
            Return m_GridBackgroundImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            m_GridBackgroundImage = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' No range check is applied to the transparency value.
    ''' </summary>
    Public Property GridBackgroundImageTransparency() As Integer
        Get
            Return m_GridBackgroundImageTransparency
        End Get
        Set(ByVal Value As Integer)
            m_GridBackgroundImageTransparency = Value
            m_RefreshGraph(False)
        End Set
    End Property

    
    ''' <summary>
    ''' Get and set both work on m_surface directly. Setting it calls PrepareGraphicsContext for the
    ''' new bitmap and then Invalidate to queue a repaint, without m_RefreshGraph.
    ''' </summary>
    Public Property Image() As System.Drawing.Bitmap
        Get
            Return m_surface
        End Get
        Set(ByVal value As System.Drawing.Bitmap)
            m_surface = value
            PrepareGraphicsContext()
            Invalidate()
        End Set
    End Property
End Class
End Namespace
