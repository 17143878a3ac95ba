' Exposes the chart control's appearance and data settings as properties, and adds export and
' child-chart helpers to the same partial class. Nearly every setter stores its value in a backing
' field that the drawing code reads, then calls m_RefreshGraph: False for ordinary changes, True
' on the hot-spot disable, rotation reset and width paths. Setters that affect derived data first
' set m_blnDirtyParameters or clear m_blnComputedDoublesValid, and the Y and Z axis value arrays
' run m_DoCalc before the redraw. A group of hot-spot, trace-line, selection and layout setters
' only store their value, so it takes effect at the next redraw. PDF export re-encodes an Image as
' PNG and places it on one PdfSharp page, while SVG export redraws with svgMode on in the graphics
' helper.
Option Explicit On

Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic

Imports System.Collections.Generic

Imports CrossingChartsLibrary.Compression.Zip.Streams


Imports MathParser

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

    Private m_SurfaceGradientSmooth As Boolean
    Public Property SurfaceGradientSmooth() As Boolean
        Get
            Return m_SurfaceGradientSmooth
        End Get
        Set(ByVal Value As Boolean)
            m_SurfaceGradientSmooth = Value
            ' Unlike the gradient colour and hue setters, this one does not set
            ' m_blnDirtyParameters; it only asks for a redraw.
            m_RefreshGraph(False)
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out the stored List itself, so adding or removing colours through it
    ''' changes the chart's list without passing through the setter, and no dirty flag or redraw
    ''' follows.
    ''' </summary>
    Private m_arrSurfaceGradientColors As List(Of Color)
    Public Property SurfaceGradientColors() As List(Of Color)
        Get
            Return m_arrSurfaceGradientColors
        End Get
        Set(ByVal Value As List(Of Color))
            m_arrSurfaceGradientColors = Value
            ' The dirty flag is set before m_RefreshGraph runs, so the redraw already sees the
            ' parameters marked as changed.
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    ''' <summary>
    ''' Start and end hue objects bound the surface gradient; both setters follow the same
    ''' flag-then-redraw order as the colour list.
    ''' </summary>
    Private m_SurfaceGradientHueStart As HsbColorUtil
    Public Property SurfaceGradientHueStart() As HsbColorUtil
        Get
            Return m_SurfaceGradientHueStart
        End Get
        Set(ByVal Value As HsbColorUtil)
            m_SurfaceGradientHueStart = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    Private m_SurfaceGradientHueEnd As HsbColorUtil
    Public Property SurfaceGradientHueEnd() As HsbColorUtil
        Get
            Return m_SurfaceGradientHueEnd
        End Get
        Set(ByVal Value As HsbColorUtil)
            m_SurfaceGradientHueEnd = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_SurfaceWireOnly As Boolean
    Public Property SurfaceWireOnly() As Boolean
        Get
            Return m_SurfaceWireOnly
        End Get
        Set(ByVal Value As Boolean)
            m_SurfaceWireOnly = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' The minimum is stored without any check against the current maximum.
    ''' </summary>
    Public Property SurfaceBrushMinBrightness() As Double
        Get
            Return m_SurfaceBrushMinBrightness
        End Get
        Set(ByVal Value As Double)
            m_SurfaceBrushMinBrightness = Value
            m_RefreshGraph(False)
        End Set
    End Property
    Public Property SurfaceBrushMaxBrightness() As Double
        Get
            Return m_SurfaceBrushMaxBrightness
        End Get
        Set(ByVal Value As Double)
            ' Values below the current minimum are dropped: nothing is stored and no redraw
            ' happens. With a minimum of 0.3, setting 0.2 leaves the maximum as it was. Because
            ' only this setter checks, change the minimum first when lowering both bounds.
            If Value >= m_SurfaceBrushMinBrightness Then
                m_SurfaceBrushMaxBrightness = Value
                m_RefreshGraph(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dim at class level declares a private field; it holds the date that the Gantt today marker
    ''' is placed at.
    ''' </summary>
    Dim m_GanttTodayDate As Date
    Public Property GanttSetToday() As Date
        Get
            Return m_GanttTodayDate
        End Get
        Set(ByVal Value As Date)
            m_GanttTodayDate = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property


    ''' <summary>
    ''' The label drawn with the today marker; like the date, it marks parameters dirty and redraws.
    ''' </summary>
    Public Property GanttSetTodayLabel() As String
        Get
            Return m_GanttTodayLabel
        End Get
        Set(ByVal Value As String)
            m_GanttTodayLabel = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property HotSpotNumericFormat() As String
        Get
            Return m_HotSpotNumericFormat
        End Get
        Set(ByVal Value As String)
            m_HotSpotNumericFormat = Value
            m_blnDirtyParameters = True
            ' Both the parameters and the computed values are invalidated, but no redraw is
            ' requested here, so the new numeric format shows only when something else refreshes
            ' the chart.
            m_blnComputedDoublesValid = False
        End Set
    End Property


    Public Property HotSpotDateTimeFormat() As String
        Get
            Return m_HotSpotDateTimeFormat
        End Get
        Set(ByVal Value As String)
            m_HotSpotDateTimeFormat = Value
            ' Only the dirty flag is set: the computed values stay valid and no redraw is
            ' requested.
            m_blnDirtyParameters = True
        End Set
    End Property


    Public Property HotSpotShowCross() As Boolean
        Get
            Return m_HotSpotCross
        End Get
        Set(ByVal Value As Boolean)
            m_HotSpotCross = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property HotSpotCrossLineStyle() As Pen
        Get
            Return m_HotSpotCrossLineStyle
        End Get
        Set(ByVal Value As Pen)
            m_HotSpotCrossLineStyle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' An array of ArrayLists that holds the hot-spot tooltips.
    ''' </summary>
    Private m_HotSpotToolTips() As ArrayList
    Public Property HotSpotTooltips() As ArrayList()
        Get
            Return m_HotSpotToolTips
        End Get
        Set(ByVal Value As ArrayList())
            ' The flag is set before the new tooltips are stored, and no redraw is requested.
            m_blnDirtyParameters = True
            m_HotSpotToolTips = Value
        End Set
    End Property

    Private m_ValuesCaptions() As String
    Public Property ValuesCaptions() As String()
        Get
            Return m_ValuesCaptions
        End Get
        Set(ByVal Value As String())
            m_ValuesCaptions = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_YAxisIndicators() As YAXIS_INDICATORS
    Public Property YAxisIndicators() As YAXIS_INDICATORS()
        Get
            Return m_YAxisIndicators
        End Get
        Set(ByVal Value As YAXIS_INDICATORS())
            m_YAxisIndicators = Value
            ' This setter does not touch m_blnDirtyParameters, unlike the caption and gauge style
            ' setters around it.
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property GaugeMarginFactor() As Double
        Get
            Return m_GaugeMarginFactor
        End Get
        Set(ByVal Value As Double)
            m_GaugeMarginFactor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' The gauge style arrays below are stored by reference; replacing the whole array through the
    ''' setter marks parameters dirty and redraws, but changing one element in place does neither.
    ''' </summary>
    Private m_GaugeNeedleStyle() As Pen
    Public Property GaugeNeedleStyle() As Pen()
        Get
            Return m_GaugeNeedleStyle
        End Get
        Set(ByVal Value() As Pen)
            m_GaugeNeedleStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_GaugeBigTickStyle() As Pen
    Public Property GaugeBigTickStyle() As Pen()
        Get
            Return m_GaugeBigTickStyle
        End Get
        Set(ByVal Value() As Pen)
            m_GaugeBigTickStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    Private m_GaugeSmallTickStyle() As Pen
    Public Property GaugeSmallTickStyle() As Pen()
        Get
            Return m_GaugeSmallTickStyle
        End Get
        Set(ByVal Value() As Pen)
            m_GaugeSmallTickStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_GaugeBackStyle() As SolidBrush
    Public Property GaugeBackStyle() As SolidBrush()
        Get
            Return m_GaugeBackStyle
        End Get
        Set(ByVal Value() As SolidBrush)
            m_GaugeBackStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    Private m_GaugeBorderStyle() As Pen
    Public Property GaugeBorderStyle() As Pen()
        Get
            Return m_GaugeBorderStyle
        End Get
        Set(ByVal Value() As Pen)
            m_GaugeBorderStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    ''' <summary>
    ''' An array of ArrayLists with the gauge range colours; the same by-reference rule applies.
    ''' </summary>
    Private m_GaugeRangeColors() As ArrayList
    Public Property GaugeRangeColors() As ArrayList()
        Get
            Return m_GaugeRangeColors
        End Get
        Set(ByVal Value() As ArrayList)
            m_GaugeRangeColors = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    Private m_GaugeTitles() As String
    Public Property GaugeTitles() As String()
        Get
            Return m_GaugeTitles
        End Get
        Set(ByVal Value() As String)
            m_GaugeTitles = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' A single font shared by all gauge titles, unlike the per-item arrays above.
    ''' </summary>
    Public Property GaugeTitlesFont() As Font
        Get
            Return m_GaugeTitlesFont
        End Get
        Set(ByVal Value As Font)
            m_GaugeTitlesFont = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property


    Private m_GaugeCentralCircleRadius() As Double
    Public Property GaugeCentralCircleRadius() As Double()
        Get
            Return m_GaugeCentralCircleRadius
        End Get
        Set(ByVal Value() As Double)
            m_GaugeCentralCircleRadius = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_GaugeCentralCircleBackStyle() As SolidBrush
    Public Property GaugeCentralCircleBackStyle() As SolidBrush()
        Get
            Return m_GaugeCentralCircleBackStyle
        End Get
        Set(ByVal Value() As SolidBrush)
            m_GaugeCentralCircleBackStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property
    Private m_GaugeCentralCircleBorderStyle() As Pen
    Public Property GaugeCentralCircleBorderStyle() As Pen()
        Get
            Return m_GaugeCentralCircleBorderStyle
        End Get
        Set(ByVal Value() As Pen)
            m_GaugeCentralCircleBorderStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' The legend font setter redraws without setting the dirty flag.
    ''' </summary>
    Public Property LegendFont() As Font
        Get
            Return m_LegendFont
        End Get
        Set(ByVal Value As Font)
            m_LegendFont = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' The colour setters here and the other hot-spot label settings below only store their value;
    ''' none of them calls m_RefreshGraph.
    ''' </summary>
    Public Property HotSpotColor() As Color
        Get
            Return m_HotSpotColor
        End Get
        Set(ByVal Value As Color)
            m_HotSpotColor = Value
        End Set
    End Property

    Public Property HotSpotBackColor() As Color
        Get
            Return m_HotSpotBackColor
        End Get
        Set(ByVal Value As Color)
            m_HotSpotBackColor = Value
        End Set
    End Property


    ''' <summary>
    ''' Turning outlines on only stores the flag. Turning them off also drops the current selection
    ''' and forces a full refresh.
    ''' </summary>
    Public Property HotSpotOutlineEnabled() As Boolean
        Get
            Return m_HotSpotOutlineEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_HotSpotOutlineEnabled = Value
            If Value = False Then
                ' The selection is cleared before the refresh, so the redraw runs with no selected
                ' items left to outline.
                SelectionClear()
                m_RefreshGraph(True)
            End If
        End Set
    End Property

    Public Property HotSpotLabelEnabled() As Boolean
        Get
            Return m_HotSpotLabelEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_HotSpotLabelEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Label style, shadow offset, shadow colour, label offset and outline pen below are plain
    ''' stores with no redraw.
    ''' </summary>
    Private m_HotSpotLabelStyle As HOTSPOT_LABEL_STYLE
    Public Property HotSpotLabelStyle() As HOTSPOT_LABEL_STYLE
        Get
            Return m_HotSpotLabelStyle

        End Get
        Set(ByVal Value As HOTSPOT_LABEL_STYLE)
            m_HotSpotLabelStyle = Value
        End Set
    End Property

    Public Property HotSpotLabelShadowOffset() As Integer
        Get
            Return m_HotSpotLabelShadowOffset
        End Get
        Set(ByVal Value As Integer)
            m_HotSpotLabelShadowOffset = Value
        End Set
    End Property

    Public Property HotSpotLabelShadowColor() As Color
        Get
            Return m_HotSpotLabelShadowColor
        End Get
        Set(ByVal Value As Color)
            m_HotSpotLabelShadowColor = Value
        End Set
    End Property

    Public Property HotSpotLabelOffset() As PointF
        Get
            Return m_HotSpotLabelOffset
        End Get
        Set(ByVal Value As PointF)
            m_HotSpotLabelOffset = Value
        End Set
    End Property

    Private m_HotSpotOutlineStyle As Pen
    Public Property HotSpotOutlineStyle() As Pen
        Get
            Return m_HotSpotOutlineStyle
        End Get
        Set(ByVal Value As Pen)
            m_HotSpotOutlineStyle = Value
        End Set
    End Property


    ''' <summary>
    ''' Enabling only stores the flag; disabling also discards m_caption and forces a full refresh.
    ''' </summary>
    Public Property HotSpotsEnabled() As Boolean
        Get
            Return m_blnHotSpots
        End Get
        Set(ByVal Value As Boolean)
            m_blnHotSpots = Value
            If Value = False Then
                ' Dropping the caption before the refresh means the redraw runs with m_caption set
                ' to Nothing.
                m_caption = Nothing
                m_RefreshGraph(True)
            End If
        End Set
    End Property


    Private m_XAxisLabelsRotated90 As Boolean
    Public Property XAxisLabelsRotated90() As Boolean
        Get
            ' The property reads and writes m_blnXAxisLabelsRotated90, not the field declared just
            ' above it.
            Return m_blnXAxisLabelsRotated90
        End Get
        Set(ByVal Value As Boolean)
            m_blnXAxisLabelsRotated90 = Value
            ' Setting the 90-degree option, to either value, also clears m_blnXAxisLabelsRotated,
            ' so after this setter the other rotation flag is always off.
            m_blnXAxisLabelsRotated = False
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ShadowSmooth() As Boolean
        Get
            Return m_blnShadowSmooth
        End Get
        Set(ByVal Value As Boolean)
            m_blnShadowSmooth = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property ShadowColored() As Boolean
        Get
            Return m_blnColoredShadows
        End Get
        Set(ByVal Value As Boolean)
            m_blnColoredShadows = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ShadowOffset() As Integer
        Get
            Return m_intShadowOffset
        End Get
        Set(ByVal Value As Integer)
            m_intShadowOffset = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property LegendBackColor() As Color
        Get
            Return m_LegendBackColor
        End Get
        Set(ByVal Value As Color)
            m_LegendBackColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisColor() As Color
        Get
            Return m_XAxisColor
        End Get
        Set(ByVal Value As Color)
            m_XAxisColor = Value
            m_RefreshGraph(False)
        End Set
    End Property


    ''' <summary>
    ''' The three axis angles are kept in m_XYZ_XAngle, m_XYZ_YAngle and m_XYZ_ZAngle, and each
    ''' setter redraws with False.
    ''' </summary>
    Public Property XAxisAngle() As Double
        Get
            Return m_XYZ_XAngle
        End Get
        Set(ByVal Value As Double)
            m_XYZ_XAngle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisAngle() As Double
        Get
            Return m_XYZ_YAngle
        End Get
        Set(ByVal Value As Double)
            m_XYZ_YAngle = Value
            m_RefreshGraph(False)
        End Set
    End Property


    ''' <summary>
    ''' Puts the three rotation angles back to fixed starting values, with Z at 0, and redraws with
    ''' True, while the individual angle setters pass False.
    ''' </summary>
    Public Sub RotationReset()
        m_XYZ_YAngle = 0.6283184885978699
        m_XYZ_XAngle = 0.3141593039035797
        m_XYZ_ZAngle = 0
        Me.m_RefreshGraph(True)
    End Sub
    Public Property ZAxisAngle() As Double
        Get
            Return m_XYZ_ZAngle
        End Get
        Set(ByVal Value As Double)
            m_XYZ_ZAngle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ZAxisValuesFont() As Font
        Get
            Return m_ZAxisValuesFont
        End Get
        Set(ByVal Value As Font)
            m_ZAxisValuesFont = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Setting the Z values runs in order: store, invalidate computed values, recalculate with
    ''' m_DoCalc, then redraw.
    ''' </summary>
    Private m_ZAxisValues() As Double
    Public Property ZAxisValues() As Double()
        Get
            Return m_ZAxisValues
        End Get
        Set(ByVal Value() As Double)
            m_ZAxisValues = Value
            ' The flag is cleared before m_DoCalc, so it is already false during that calculation
            ' and the redraw after it.
            m_blnComputedDoublesValid = False
            m_DoCalc()
            m_RefreshGraph(False)
        End Set
    End Property
    Public Property ZAxisNumericFormat() As String
        Get
            Return m_ZAxisNumericFormat
        End Get
        Set(ByVal Value As String)
            m_ZAxisNumericFormat = Value
            ' A format of exactly one space hides the ticks by setting the tick length to 0; any
            ' other string sets it to 5. Either way, this replaces a length set earlier through
            ' ZAxisTickLength.
            If Value = " " Then
                ' no ticks
                m_ZAxisTickLength = 0
            Else
                m_ZAxisTickLength = 5
            End If
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisColor() As Color
        Get
            Return m_YAxisColor
        End Get
        Set(ByVal Value As Color)
            m_YAxisColor = Value
            m_RefreshGraph(False)
        End Set
    End Property
    Public Property ZAxisColor() As Color
        Get
            Return m_ZAxisColor
        End Get
        Set(ByVal Value As Color)
            m_ZAxisColor = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ' control where chart is drawn.
    ' to calculate these rectangles is computationally expensive for maps.
    ' to share them between charts we use this global variable
    Public Property CompositeMode() As Boolean
        Get
            Return m_blnCompositeMode
        End Get
        Set(ByVal Value As Boolean)
            ' Only the flag is stored; no redraw follows.
            m_blnCompositeMode = Value
        End Set
    End Property
    ''' <summary>
    ''' The inner chart rectangle; the setter stores it without a redraw, so a value set here is in
    ''' place when the next redraw runs.
    ''' </summary>
    Private m_rectChart As Rectangle
    Public Property ChartInnerRectangle() As Rectangle
        Get
            Return m_rectChart
        End Get
        Set(ByVal Value As Rectangle)
            m_rectChart = Value
        End Set
    End Property

    ''' <summary>
    ''' Left and right Y axis widths both redraw with False after storing.
    ''' </summary>
    Public Property YAxisLeftWidth() As Integer
        Get
            Return m_YAxisLeftWidth
        End Get
        Set(ByVal Value As Integer)
            m_YAxisLeftWidth = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisRightWidth() As Integer
        Get
            Return m_YAxisRightWidth
        End Get
        Set(ByVal Value As Integer)
            m_YAxisRightWidth = Value
            m_RefreshGraph(False)
        End Set
    End Property


    ' internal, set by DoCalc after all layout calculations are done
    ' from that point on, it may be used by the integrator for tricks involving composites

    ' note this is internal as used in DoCalc(), but the Property get Or set are 
    ' public Default so can be accessed as FC(XXX.Left,XXX.Right) that Is the only
    ' public members.
    ''' <summary>
    ''' Default property, so callers can write chart(STYLEYAXISLOCATION value). The getter answers
    ''' only for the side that matches YAxisLocation. For any other side the Get ends without a
    ''' Return, which in Visual Basic yields 0. A stored width of 0 forces a full refresh first, so
    ''' the width is computed before it is returned.
    ''' </summary>
    Public Default Property YAxisCurrentWidth(ByVal whichYAxis As STYLEYAXISLOCATION) As Integer
        Get
            If whichYAxis = m_YAxisLocation Then
                If m_YAxisCurrentWidth = 0 Then
                    ' The full refresh is asked for only while the stored width is 0; if the width
                    ' is still 0 after it, 0 is returned.
                    m_RefreshGraph(True)
                End If
                Return m_YAxisCurrentWidth
            End If
        End Get
        Set(ByVal Value As Integer)
            ' The setter ignores whichYAxis and overwrites the single stored width whatever side
            ' is passed.
            m_YAxisCurrentWidth = Value
        End Set
    End Property

    Public Property YAxisTickLength() As Integer
        Get
            Return m_YAxisTickLength
        End Get
        Set(ByVal Value As Integer)
            m_YAxisTickLength = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisTickLength() As Integer
        Get
            Return m_XAxisTickLength
        End Get
        Set(ByVal Value As Integer)
            m_XAxisTickLength = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ZAxisTickLength() As Integer
        Get
            Return m_ZAxisTickLength
        End Get
        Set(ByVal Value As Integer)
            m_ZAxisTickLength = Value
            m_RefreshGraph(False)
        End Set
    End Property
    ''' <summary>
    ''' The Z divider count is a Long and is stored without a range check.
    ''' </summary>
    Public Property ZAxisDividersCount() As Long
        Get
            Return m_lngNumDividersZ
        End Get
        Set(ByVal Value As Long)
            m_lngNumDividersZ = Value
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Draws the chart once more with svgMode on and reads the SVG text from _g. The order matters:
    ''' the mode must be on before RefreshChart and still on when svgText runs. It is switched
    ''' off only at the end.
    ''' </summary>
    Public Function CreateSVG(ByVal scaleToFit As Boolean) As String
        ' Activate SVG export mode
        _g.svgMode = True
        Me.RefreshChart()
        ' scaleToFit is passed unchanged to svgText, which produces the returned string.
        CreateSVG = _g.svgText(scaleToFit)
        _g.svgMode = False
    End Function

    ''' <summary>
    ''' Builds a one-page PDF in memory and returns its bytes. The image is saved as PNG into a
    ''' MemoryStream that PdfSharp reads back as an XImage. Landscape is done by rotating the
    ''' drawing on the page, not by changing the page size, so in that branch the page height is the
    ''' space across the image and the page width is the space down it.
    ''' </summary>
    Private Function m_CreatePDF(ByVal myImage As Image, ByVal orientation As STYLE_ORIENTATION, ByVal margin As Integer, ByVal center As Boolean) As Byte()

        Dim pdf As New PdfSharp.Pdf.PdfDocument

        Dim page As PdfSharp.Pdf.PdfPage = pdf.AddPage

        Dim pngStream As New MemoryStream
        myImage.Save(pngStream, Imaging.ImageFormat.Png)
        Dim img As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(pngStream)

        Dim g As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)

        Dim left, top, width, height As Integer

        If orientation = STYLE_ORIENTATION.ORIENTATION_LANDSCAPE Then
            ' Moving the origin to the right edge and then rotating by 90 degrees makes the
            ' drawing's x axis run down the page, so left, top, width and height below are in that
            ' rotated frame.
            g.TranslateTransform(page.Width, 0)
            g.RotateTransform(90)

            left = margin
            ' The image fills the rotated width less two margins, at least 100 points, and its
            ' height keeps the aspect ratio. For a page 595 wide and 842 high with margin 36 and
            ' an 800 by 600 image: width 770, height CInt(577.5) = 578.
            width = Math.Max(CInt(page.Height) - left * 2, 100)
            height = CInt(myImage.Height * width / myImage.Width)

            ' If the scaled height does not fit, the height is clamped and the width and left are
            ' recomputed to keep the ratio and center across. In the example 578 > 523, so height
            ' becomes 523, width CInt(697.33) = 697 and left CInt(72.5) = 72.
            If height > CInt(page.Width) - margin * 2 Then
                height = CInt(page.Width) - margin * 2
                width = CInt(myImage.Width * height / myImage.Height)
                left = CInt((CInt(page.Height) / 2 - width / 2))
            End If

            'centered?
            If center = True Or height > CInt(page.Width) - margin * 2 Then
                ' Integer division centers the image in the available height: 595 \ 2 - 523 \ 2 =
                ' 297 - 261 = 36.
                top = CInt(page.Width) \ 2 - height \ 2
            Else
                top = margin
            End If

            g.DrawImage(img, left, top, width, height)
        Else
            left = margin
            width = Math.Max(CInt(page.Width) - left * 2, 100)
            ' For the same page, margin and image: width 523 and height CInt(392.25) = 392, which
            ' is within 842 - 72 = 770, so no clamp happens.
            height = CInt(myImage.Height * width / myImage.Width)

            If height > CInt(page.Height) - margin * 2 Then
                height = CInt(page.Height) - margin * 2
                width = CInt(myImage.Width * height / myImage.Height)
                left = CInt((CInt(page.Width) / 2 - width / 2))
            End If

            'centered?
            If center = True Or height > CInt(page.Height) - margin * 2 Then
                ' Centered placement then gives top = 421 - 196 = 225; when center is False the
                ' image sits at the margin, 36.
                top = CInt(page.Height) \ 2 - height \ 2
            Else
                top = margin
            End If

            g.DrawImage(img, left, top, width, height)

        End If

        Dim pdfStream As New MemoryStream

        pdf.Save(pdfStream)

        ' ToArray returns the written PDF as a new byte array, so the returned buffer does not
        ' depend on the stream afterwards.
        Dim buffer As Byte() = pdfStream.ToArray
        ' Only the local reference is cleared; buffer holds a copy of the written bytes.
        pdfStream = Nothing

        Return buffer

    End Function

    ''' <summary>
    ''' Creates PDF with Data table and legend
    ''' </summary>
    Public Function CreatePDF_ReportSheet(ByVal margin As Integer) As Byte()

        ' All changes below go to the object returned by Clone, not to Me.
        Dim tempGraph As CrossingCharts = CType(Clone(), CrossingCharts)

        With tempGraph

            ' Automatic refresh is turned off first, so the chart is drawn only by the two
            ' explicit RefreshChart calls that follow.
            .AutoRefresh = False
            .ShowDataTable = True
            .ShowLegend = True

            .LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_TOP_CENTER

            .RefreshChart()
            ' DataTableHeight is read after the first refresh and before the second, and the
            ' height becomes the old height plus DataTableHeight plus 50, e.g. 400 + 120 + 50 =
            ' 570. The second refresh draws at that size.
            .Height = CInt(.Height + .DataTableHeight + 50)
            .RefreshChart()

            ' The report sheet is always portrait and top-aligned at the margin, whatever the
            ' caller would pass to CreatePDF.
            CreatePDF_ReportSheet = m_CreatePDF(tempGraph.Image, STYLE_ORIENTATION.ORIENTATION_PORTRAIT, margin, False)
        End With

    End Function

    Public Function CreatePDF(ByVal orientation As STYLE_ORIENTATION, ByVal margin As Integer, ByVal center As Boolean) As Byte()

        ' Uses this control's current Image as it stands; no redraw is made before export.
        CreatePDF = m_CreatePDF(Me.Image, orientation, margin, center)

    End Function

    Public Function ChartCount() As Integer
        Return m_Charts.Count
    End Function

    Public Sub ChartAddNew()
        ' Adds a fresh CrossingCharts with default settings through the same path as ChartAdd.
        ChartAdd(New CrossingCharts)
    End Sub

    Friend Property ItemsSelected() As ArrayList
        Get
            Return m_ItemsSelected
        End Get
        Set(ByVal Value As ArrayList)
            ' The new list is stored before the lookup is rebuilt, and the lookup is cleared
            ' first, so it holds only the new items, keyed by dictIndex.
            m_ItemsSelected = Value
            m_DictSelectedItems.Clear()
            ' Each element is cast to ValueCaption, so any element of another type makes the loop
            ' throw after the list has already been replaced.
            For Each element As ValueCaption In Value
                m_DictSelectedItems.Add(element.dictIndex, element)
            Next
            ' With automatic refresh off, the selection is stored but not redrawn until a later
            ' refresh.
            If m_blnAutoRefresh Then
                SelectionRefresh()
            End If

        End Set
    End Property

    Public Sub ChartAdd(ByVal oChart As CrossingCharts)
        ' The chart is added with no key and no before or after position, so it goes to the end.
        m_Charts.Add(oChart, Nothing, Nothing, Nothing)
    End Sub

    Public Function ChartItem(ByVal index As Integer) As CrossingCharts
        ' DirectCast requires the stored item to be a CrossingCharts; any other type throws.
        Return DirectCast(m_Charts.Item(index), CrossingCharts)
    End Function

    Public Sub ChartRemove(ByVal index As Integer)
        ' Indexes of 1 or less are ignored without error, so the first item always stays in the
        ' collection.
        If index > 1 Then m_Charts.Remove(index)
    End Sub

    ''' <summary>
    ''' This value also decides which side the default YAxisCurrentWidth property answers for.
    ''' </summary>
    Public Property YAxisLocation() As STYLEYAXISLOCATION
        Get
            Return m_YAxisLocation
        End Get
        Set(ByVal Value As STYLEYAXISLOCATION)
            m_YAxisLocation = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisHeight() As Integer
        Get
            Return m_intXAxisHeight
        End Get
        Set(ByVal Value As Integer)
            m_intXAxisHeight = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisValuesFont() As Font
        Get
            Return m_YAxisValuesFont
        End Get
        Set(ByVal Value As Font)
            m_YAxisValuesFont = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Private m_YAxisValues() As Double
    Public Property YAxisValues() As Double()
        Get
            Return m_YAxisValues
        End Get
        Set(ByVal Value As Double())
            ' The Y values run m_DoCalc before the redraw but, unlike the Z setter, leave
            ' m_blnComputedDoublesValid as it is.
            m_YAxisValues = Value
            m_DoCalc()
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisValuesFont() As Font
        Get
            Return m_XAxisValuesFont
        End Get
        Set(ByVal Value As Font)
            m_XAxisValuesFont = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Private m_XAxisValues() As Double
    Public Property XAxisValues() As Double()
        Get
            Return m_XAxisValues
        End Get
        Set(ByVal Value As Double())
            ' The X values are stored and redrawn with no m_DoCalc call and no flag changes.
            m_XAxisValues = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisDirection() As Integer
        Get
            Return m_XAxisDirection
        End Get
        Set(ByVal Value As Integer)
            ' must be either 1 or -1
            If Value = -1 Or Value = 1 Then m_XAxisDirection = Value
        End Set
    End Property

    Public Property XAxisLabelsDockToChart() As Boolean
        Get
            Return m_XAxisLabelsDockToChart
        End Get
        Set(ByVal Value As Boolean)
            m_XAxisLabelsDockToChart = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisDirection() As Integer
        Get
            Return m_YAxisDirection
        End Get
        Set(ByVal Value As Integer)
            ' must be either 1 or -1
            If Value = -1 Or Value = 1 Then m_YAxisDirection = Value
        End Set
    End Property

    Public Property ZAxisLabelsDockToChart() As Boolean
        Get
            Return m_ZAxisLabelsDockToChart
        End Get
        Set(ByVal Value As Boolean)
            m_ZAxisLabelsDockToChart = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ZAxisDirection() As Integer
        Get
            Return m_ZAxisDirection
        End Get
        Set(ByVal Value As Integer)
            ' must be either 1 or -1
            If Value = -1 Or Value = 1 Then m_ZAxisDirection = Value
        End Set
    End Property

    Public Property YAxisRotationEnabled() As Boolean
        Get
            Return m_YAxisRotationEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_YAxisRotationEnabled = Value
        End Set
    End Property

    Public Property XAxisRotationEnabled() As Boolean
        Get
            Return m_XAxisRotationEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_XAxisRotationEnabled = Value
        End Set
    End Property


    Public ReadOnly Property SeriesDimensions() As Integer
        Get
            Try
                ' When m_arrSeries is not an array, the dimension count comes from the chart style
                ' instead of the data.
                If Not IsArray(m_arrSeries) Then
                    ' simple
                    Dim i As Integer
                    Dim max As Integer
                    ' values and chartDimensions are read as parallel arrays: the first entry in
                    ' values equal to m_lngStyle gives the index into chartDimensions. An empty
                    ' values array, or no match, returns 0.
                    max = values.Length
                    For i = 1 To max
                        If values(i - 1) = m_lngStyle Then
                            Return chartDimensions(i - 1)
                        End If
                    Next i
                    Return 0
                Else
                    ' Otherwise the shape of the first element of the first series decides: a
                    ' missing first series gives 0, a plain value gives 1, and an array element
                    ' gives its length, e.g. 3 for a three-element array.
                    If m_arrSeries(0) Is Nothing Then Return 0
                    If Not IsArray(m_arrSeries(0)(0)) Then
                        ' 2D Array
                        Return 1
                    Else
                        ' 3D Array
                        Return CInt(m_arrSeries(0)(0).length)
                    End If
                End If
            Catch

                ' Any exception while probing the data, such as an empty array or a late-bound
                ' length call that fails, is reported as 0 dimensions.
                Return 0
            End Try
        End Get
    End Property

    Private m_arrSeriesBorderStyle() As Pen
    Public Property SeriesBorderStyle() As Pen()
        Get
            Return m_arrSeriesBorderStyle
        End Get
        Set(ByVal Value As Pen())
            m_arrSeriesBorderStyle = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property BuiltinDialogAllowed() As Boolean
        Get
            Return m_blnAllowBuiltinDialog
        End Get
        Set(ByVal Value As Boolean)
            m_blnAllowBuiltinDialog = Value
            ' Allowing the dialog rebuilds the context menu; forbidding it removes the menu from
            ' the control altogether.
            If Value = True Then
                m_RefreshContextualMenu()
            Else
                Me.ContextMenu = Nothing
            End If
        End Set
    End Property


    Public Property BuiltinDialogLanguage() As LANGUAGE
        Get
            Return m_BultInDialogLanguage
        End Get
        Set(ByVal Value As LANGUAGE)
            m_BultInDialogLanguage = Value

            ' Swaps the name, calculation and background text tables. For any language other than
            ' these two, the tables from the previous language stay in use.
            Select Case Value
                Case LANGUAGE.LANG_ENGLISH
                    names = names_English
                    additionalCalculations = additionalCalculations_English
                    backgroundStyles = backgroundStyles_English

                Case LANGUAGE.LANG_SPANISH
                    names = names_Spanish
                    additionalCalculations = additionalCalculations_Spanish
                    backgroundStyles = backgroundStyles_Spanish

            End Select
            ' The menu is rebuilt only when the dialog is allowed, so the new language shows at
            ' once; otherwise the tables are picked up when the dialog is next allowed.
            If m_blnAllowBuiltinDialog Then Me.m_RefreshContextualMenu()
        End Set
    End Property


    Private m_AdditionalMarkersManager As AdditionalMarkersManager

    Public ReadOnly Property AdditionalMarkersManager() As AdditionalMarkersManager
        Get
            ' Created on first access with this chart as its owner, and the same instance is
            ' returned afterwards.
            If m_AdditionalMarkersManager Is Nothing Then m_AdditionalMarkersManager = New AdditionalMarkersManager(Me)
            Return m_AdditionalMarkersManager
        End Get
    End Property

    ''' <summary>
    ''' Trace-line colour, width, length, duration and step distance below are plain stores with no
    ''' redraw.
    ''' </summary>
    Public Property TraceLineColor() As Color
        Get
            Return m_traceLineColor
        End Get
        Set(ByVal Value As Color)
            m_traceLineColor = Value
        End Set
    End Property

    Public Property TraceLineWidth() As Single
        Get
            Return m_traceLineWidth
        End Get
        Set(ByVal Value As Single)
            m_traceLineWidth = Value
        End Set
    End Property

    Public Property TraceLineLength() As Integer
        Get
            Return m_traceLineLength
        End Get
        Set(ByVal Value As Integer)
            m_traceLineLength = Value
        End Set
    End Property

    Public Property TraceLineDuration() As Single
        Get
            Return m_traceLineDuration
        End Get
        Set(ByVal Value As Single)
            m_traceLineDuration = Value
        End Set
    End Property

    Public Property TraceLineMaxStepDistance() As Single
        Get
            Return m_traceLineMaxStepDistance
        End Get
        Set(ByVal Value As Single)
            m_traceLineMaxStepDistance = Value
        End Set
    End Property


    ''' <summary>
    ''' Turning the trace line on or off only stores the flag.
    ''' </summary>
    Private m_traceLineEnabled As Boolean
    Public Property TraceLineEnabled() As Boolean
        Get
            Return m_traceLineEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_traceLineEnabled = Value
        End Set
    End Property

    ' ReadOnly, used internally
    Private ReadOnly Property m_sngCalcThickness(ByVal maxWidth As Double) As Double
        Get
            Dim th As Double
            ' if thickness>1 then treat as pixels instead of %
            If m_sngThickness > 1 Then th = m_sngThickness Else th = maxWidth * m_sngThickness
            Return th
        End Get
    End Property
    Public Property Thickness() As Double
        Get
            Return m_sngThickness
        End Get
        Set(ByVal Value As Double)
            m_sngThickness = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property SeriesGap() As Double
        Get
            Return m_sngSeriesGap
        End Get
        Set(ByVal Value As Double)
            m_sngSeriesGap = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property HoleSize() As Integer
        Get
            Return m_intHoleSize
        End Get
        Set(ByVal Value As Integer)
            ' The value is clamped to the range 5 to 95 before it is stored: 2 becomes 5, 120
            ' becomes 95, and 50 is kept.
            m_intHoleSize = System.Math.Min(System.Math.Max(Value, 5), 95)
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ShowPoints() As Boolean
        Get
            Return m_blnShowPoints
        End Get
        Set(ByVal Value As Boolean)
            m_blnShowPoints = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property LegendAlignment() As STYLEALIGNMENT
        Get
            Return m_LegendAlignment
        End Get
        Set(ByVal Value As STYLEALIGNMENT)
            m_LegendAlignment = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisTitle() As String
        Get
            Return m_YAxisTitle
        End Get
        Set(ByVal Value As String)
            m_YAxisTitle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property YAxisTitleFont() As Font
        Get
            Return m_YAxisTitleFont
        End Get
        Set(ByVal Value As Font)
            m_YAxisTitleFont = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisTitle() As String
        Get
            Return m_XAxisTitle
        End Get
        Set(ByVal Value As String)
            m_XAxisTitle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property XAxisTitlePadding() As Single
        Get
            Return m_sngXAxisTitlePadding
        End Get
        Set(ByVal Value As Single)
            m_sngXAxisTitlePadding = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ZAxisTitlePadding() As Single
        Get
            Return m_sngZAxisTitlePadding
        End Get
        Set(ByVal Value As Single)
            m_sngZAxisTitlePadding = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property XAxisTitleFont() As Font
        Get
            Return m_XAxisTitleFont
        End Get
        Set(ByVal Value As Font)
            m_XAxisTitleFont = Value
            m_RefreshGraph(False)
        End Set
    End Property


    Public Property ZAxisTitle() As String
        Get
            Return m_ZAxisTitle
        End Get
        Set(ByVal Value As String)
            m_ZAxisTitle = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ZAxisTitleFont() As Font
        Get
            Return m_ZAxisTitleFont
        End Get
        Set(ByVal Value As Font)
            m_ZAxisTitleFont = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property ValuesAlignment() As StringAlignment
        Get
            Return m_ValuesAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            m_ValuesAlignment = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property LegendText() As String
        Get
            Return m_strLegendCaption
        End Get
        Set(ByVal Value As String)
            m_strLegendCaption = Value
            m_RefreshGraph(False)
        End Set
    End Property

    Private m_arrItemsHighlight() As String
    <System.ComponentModel.Description("Makes items differentiate from others. Effect depends on chart type. Currently used in pie charts to explode items and add optional text.")>
    Public Property ItemsHighlight As String()
        Get
            Return m_arrItemsHighlight
        End Get
        Set(value As String())
            ' The array is stored by reference, marked dirty and redrawn; changing its elements in
            ' place later does none of this.
            m_arrItemsHighlight = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    <System.ComponentModel.Description("When set to true, any selection will be highlighted. Effect depends on chart type. Currently used in XYX Quad surface charts.")>
    Public Property SelectionAutoHighlight As Boolean
        Get
            Return m_SelectionAutoHighlight
        End Get
        Set(value As Boolean)
            ' The auto-highlight flag, colour and line width are stored without any redraw.
            m_SelectionAutoHighlight = value
        End Set
    End Property

    <System.ComponentModel.Description("Default color for items highlighted using SelectionAutoHighlight. You may also use SetItemColor to specify individual colors.")>
    Public Property SelectionAutoHighlightColor As Color
        Get
            Return m_SelectionAutoHighlightColor
        End Get
        Set(value As Color)
            m_SelectionAutoHighlightColor = value
        End Set
    End Property

    <System.ComponentModel.Description("Line width for items highlighted using SelectionAutoHighlight.")>
    Public Property SelectionAutoHighlightLineWidth As Single
        Get
            Return m_SelectionAutoHighlightLineWidth
        End Get
        Set(value As Single)
            m_SelectionAutoHighlightLineWidth = value
        End Set
    End Property

End Class
End Namespace
