' Draws four kinds of 3D chart onto the shared Graphics _g inside a given rectangle: a layered
' doughnut for each series, and three box charts drawn with Rectangle3dRenderer. Each method does
' nothing when m_lngNumX is 0. Each reads the series arrays and the precomputed min, max, middle,
' range and sum fields, and gets per-item colours from m_CalculateColorRampFromItem. When values
' or hot spots are on, each drawn item also adds a ValueCaption to m_vcc. The box charts start
' with m_DrawGrid3d_Start and end with m_DrawGrid3d_Box, and an exception on one item is caught so
' drawing moves on to the next.
#Region "Imports"
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Collections
Imports System.Windows.Forms
Imports System.Drawing.Printing
#End Region

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

#Region "Doughnut 3D"
    ''' <summary>
    ''' Draws each series as a doughnut ring extruded downward. Slices run counterclockwise from 90
    ''' degrees, and each slice's sweep is the absolute item value over m_dblSeriesRangeSumY(j), so
    ''' each series fills a full circle.
    ''' </summary>
    Private Sub m_DrawDoughnutGraph3d(ByVal r As Rectangle)
        Dim r2, r3 As Rectangle
        Dim fBottom, fTop, fTop2, fBottom2 As Color
        Dim i As Long
        Dim j As Integer
        Dim sngItemAngle, sngItemAngleEnd As Single
        Dim sngItemStartAngle As Single
        Dim en As IEnumerator
        Dim sf As New StringFormat
        Dim xPos, yPos As Double
        Dim dblMaxCaptWidth, dblValue As Double
        Dim path As New GraphicsPath
        Dim intZ As Integer
        Dim blnSomeItemsHighlighted As Boolean

        ' Any non-empty highlight entry turns on the shrink below, which leaves room for
        ' highlighted slices that are pushed outward.
        If Not (m_lngNumX = 0) Then
            For i = 0 To UBound(m_arrItemsHighlight)
                If Not (m_arrItemsHighlight(i) = "") Then blnSomeItemsHighlighted = True : Exit For
            Next
            ' Reserves m_intDepth pixels of height per series for the extruded layers.
            r = New Rectangle(r.Left, r.Top, r.Width, r.Height - (m_intDepth * (m_arrSeries.Length)))
            If blnSomeItemsHighlighted Then
                'Deflationated original rectangle
                i = Math.Min(r.Width, r.Height) * 0.1
                r = New Rectangle(r.Left + (i / 2), r.Top + (i / 2), r.Width - i, r.Height - i)
            End If
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            ' Widest value text; INSIDE placement compares slice width against it, and
            ' SMART_PLACEMENT uses it as a horizontal margin.
            dblMaxCaptWidth = _g.MeasureString(Me.m_dblSeriesMaxY.ToString("N"), m_ValuesFont).Width

            For j = 0 To m_arrSeries.Length - 1

                ' Both sides of r2 are based on r.Height, and r2 is centred horizontally in r.
                ' Each further series j is moved right by j*slantX/2 and down by (slantX -
                ' slantY)*j/2, and is narrowed by j*slantX in width and j*m_intDepth in height.
                r2 = New Rectangle(r.Left + (r.Width / 2) - (r.Height / 2) + ((Me.m_sngSlantX * j) / 2), r.Top + (Me.m_sngSlantY / 2) - ((Me.m_sngSlantY * j) / 2) + ((Me.m_sngSlantX * j) / 2), r.Height - (Me.m_sngSlantX * j), r.Height - Me.m_sngSlantY - (Me.m_intDepth * j))

                ' Painter's order: the lowest layer (largest intZ, shifted furthest down) is
                ' filled first, and each higher layer covers it, ending with the top face at intZ
                ' 0.
                For intZ = m_intDepth To 0 Step -1
                    i = 0

                    en = m_arrSeries(j).GetEnumerator

                    ' In GDI+, 90 degrees points straight down from the centre; the negative
                    ' sweeps below then lay slices counterclockwise from there.
                    sngItemAngle = 90.0F

                    While en.MoveNext
                        sngItemAngleEnd = 0.0F
                        Try
                            ' Example: a value of -25 in a series whose sum is 100 gives a
                            ' 90-degree sweep; the sign is discarded.
                            sngItemAngleEnd = Math.Abs(en.Current) * 360.0F / m_dblSeriesRangeSumY(j)

                            ' Past the end of the colour array the locals are not recalculated, so
                            ' the previous item's colours are reused.
                            If i <= UBound(m_arrSeriesColor) Then
                                ' Layers within a quarter of m_sngSlantY of the top get the last
                                ' argument ramped from 0 at intZ 0 up to 0.2. Example: slantY 40
                                ' gives a threshold of 10, so intZ 5 passes 0.2 - 0.2*5/10 = 0.1.
                                If intZ < m_sngSlantY * 0.25 Then
                                    m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2 - ((0.2 * (m_sngSlantY * 0.25 - (intZ))) / (m_sngSlantY * 0.25)))
                                Else
                                    m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2)
                                End If
                            End If

                            sngItemStartAngle = sngItemAngle

                            ' Slices under one degree are not drawn and get no caption, but the
                            ' Finally still advances the angle by their sweep.
                            If sngItemAngleEnd >= 1.0F Then
                                path.Reset()
                                path.StartFigure()
                                ' r3 is r2 inset by half the slant on each side and moved down by
                                ' intZ, so each layer is the same ellipse drawn lower.
                                r3 = New Rectangle(r2.Left + (Me.m_sngSlantX / 2), r2.Top + intZ + (Me.m_sngSlantY / 2), r2.Width - Me.m_sngSlantX, r2.Height - Me.m_sngSlantY)
                                If UBound(m_arrItemsHighlight) >= i Then
                                    If Not (m_arrItemsHighlight(i) = "") Then
                                        ' A highlighted slice moves along its bisector by 10% of
                                        ' r3's width and height. Example: start 90 and sweep 60
                                        ' give a 60-degree bisector, so a 200x150 r3 moves by (10,
                                        ' 13).
                                        Dim dblAngle As Double = (sngItemAngle - sngItemAngleEnd / 2) * Math.PI / 180
                                        r3.Offset(CInt(Math.Cos(dblAngle) * r3.Width * 0.1), CInt(Math.Sin(dblAngle) * r3.Height * 0.1))
                                    End If
                                End If
                                path.AddArc(r3, sngItemStartAngle, -sngItemAngleEnd)
                                r3 = New Rectangle(r2.Left + (Me.m_sngSlantX / 2), r2.Top + intZ + (Me.m_sngSlantY / 2), r2.Width - Me.m_sngSlantX, r2.Height - Me.m_sngSlantY)
                                If UBound(m_arrItemsHighlight) >= i Then
                                    If Not (m_arrItemsHighlight(i) = "") Then
                                        Dim dblAngle As Double = (sngItemAngle - sngItemAngleEnd / 2) * Math.PI / 180
                                        r3.Offset(CInt(Math.Cos(dblAngle) * r3.Width * 0.1), CInt(Math.Sin(dblAngle) * r3.Height * 0.1))
                                    End If
                                End If
                                Dim holepath As New GraphicsPath
                                Dim rHole As Rectangle
                                ' The hole is centred in r3, and its width and height are
                                ' m_intHoleSize percent of r3's. Example: size 50 with r3 200x150
                                ' at (0,0) gives a 100x75 hole at (50, 38).
                                rHole = New Rectangle(CInt(r3.Left + r3.Width / 2 - ((r3.Width * m_intHoleSize) / 200)), CInt(r3.Top + r3.Height / 2 - ((r3.Height * m_intHoleSize) / 200)), CInt((r3.Width * m_intHoleSize) / 100), CInt((r3.Height * m_intHoleSize) / 100))
                                ' The inner arc runs clockwise from the slice's end angle to its
                                ' start. The outer arc then runs back counterclockwise;
                                ' GraphicsPath joins the two with a radial line, and CloseFigure
                                ' adds the other radial edge, giving one ring segment.
                                holepath.AddArc(rHole, sngItemStartAngle - sngItemAngleEnd, sngItemAngleEnd)
                                If holepath.PointCount > 0 Then
                                    Dim xStart As Integer = CInt(holepath.PathPoints(0).X)
                                    Dim yStart As Integer = CInt(holepath.PathPoints(0).Y)
                                    Dim xEnd As Integer = CInt(holepath.PathPoints(holepath.PointCount - 1).X)
                                    Dim yEnd As Integer = CInt(holepath.PathPoints(holepath.PointCount - 1).Y)
                                End If
                                holepath.AddArc(r3, sngItemStartAngle, -sngItemAngleEnd)
                                holepath.CloseFigure()
                                ' Side layers use the second colour pair and the top face uses the
                                ' first, each as a vertical gradient across r3.
                                If intZ > 0 Then
                                    Using br As New LinearGradientBrush(r3, fBottom2, fTop2, LinearGradientMode.Vertical)
                                        _g.FillPath(br, holepath)
                                    End Using
                                Else
                                    Using br As New LinearGradientBrush(r3, fBottom, fTop, LinearGradientMode.Vertical)
                                        _g.FillPath(br, holepath)
                                    End Using
                                End If
                                ' Captions come only from the top face, and only when m_intDepth
                                ' is above 0; at depth 0 the single layer equals m_intDepth and
                                ' gets no caption.
                                If intZ <> m_intDepth Then
                                    If intZ = 0 Then
                                        If (Me.m_blnShowValues Or Me.m_blnHotSpots) Then

                                            ' dblValue becomes the horizontal extent of the
                                            ' slice's arc: |cos(start) - cos(end)| * r2.Width/2.
                                            ' Example: start 90, sweep 90 and r2.Width 200 give |0
                                            ' - 1| * 100 = 100.
                                            xPos = Math.Cos(CDbl(sngItemAngle) * Math.PI / 180) * (r2.Width / 2)
                                            dblValue = Math.Cos(CDbl(sngItemAngle - sngItemAngleEnd) * Math.PI / 180) * (r2.Width / 2)
                                            dblValue = Math.Abs(Math.Max(dblValue, xPos) - Math.Min(dblValue, xPos))

                                            ' xPos and yPos are the offset from r3's centre to a
                                            ' point on the bisector, at r3's radii plus 10 pixels.
                                            Dim dblCos As Double = Math.Cos(CDbl(sngItemAngle - sngItemAngleEnd / 2) * Math.PI / 180)
                                            xPos = dblCos * (r3.Width / 2 + 10)
                                            Dim dblSin As Double = Math.Sin(CDbl(sngItemAngle - sngItemAngleEnd / 2) * Math.PI / 180)
                                            yPos = dblSin * (r3.Height / 2 + 10)

                                            Dim str As String
                                            ' Items beyond the legend array are labelled "Item n"
                                            ' from 1. The share is then added, e.g. 25 of 100
                                            ' gives 0.25 formatted with "p".
                                            If UBound(m_arrItemsLegend) >= i Then
                                                str = m_arrItemsLegend(i)
                                            Else
                                                str = "Item " & (i + 1)
                                            End If
                                            Dim dblPercent As Double = Math.Abs(en.Current) / m_dblSeriesRangeSumY(j)
                                            str = str & " (" & (dblPercent).ToString("p") & ")"

                                            Dim vc As ValueCaption = Nothing
                                            ' For any other style vc stays Nothing, and the call
                                            ' below throws.
                                            Select Case Me.m_ValuesLocationStyle
                                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
                                                    ' INSIDE: when the slice is wider than the widest
                                                    ' value text, the caption and its anchor both sit at
                                                    ' 70% of the offset. Otherwise the caption sits at
                                                    ' the full offset and the anchor at 90%.
                                                    If dblValue > dblMaxCaptWidth Then
                                                        vc = New ValueCaption(0, CInt(i), (xPos * 0.7 + r3.Left + r3.Width / 2), (yPos * 0.7 + r3.Top + r3.Height / 2), str, sngItemAngleEnd, (xPos * 0.7 + r3.Left + r3.Width / 2), (yPos * 0.7 + r3.Top + r3.Height / 2), 0.0R, 0.0R)
                                                    Else
                                                        vc = New ValueCaption(0, CInt(i), (xPos + r3.Left + r3.Width / 2), (yPos + r3.Top + r3.Height / 2), str, sngItemAngleEnd, (xPos * 0.9 + r3.Left + r3.Width / 2), (yPos * 0.9 + r3.Top + r3.Height / 2), 0.0R, 0.0R)
                                                    End If
                                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
                                                    ' DEFAULT places the caption and anchor at 90% of
                                                    ' the offset and passes the bisector's cosine and
                                                    ' sine as the last two arguments.
                                                    vc = New ValueCaption(0, CInt(i), (xPos * 0.9 + r3.Left + r3.Width / 2), (yPos * 0.9 + r3.Top + r3.Height / 2), str, sngItemAngleEnd, (xPos * 0.9 + r3.Left + r3.Width / 2), (yPos * 0.9 + r3.Top + r3.Height / 2), dblCos, dblSin)
                                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                                                    ' SMART_PLACEMENT puts a slice whose bisector points
                                                    ' right dblMaxCaptWidth beyond r3's right edge, and
                                                    ' any other slice that far left of its left edge. In
                                                    ' both cases y and the anchor are at 80% of the
                                                    ' offset.
                                                    If xPos > 0.0R Then
                                                        vc = New ValueCaption(0, CInt(i), r3.Left + r3.Width + dblMaxCaptWidth, yPos * 0.8 + r3.Top + r3.Height / 2, str, sngItemAngleEnd, xPos * 0.8 + r3.Left + r3.Width / 2, yPos * 0.8 + r3.Top + r3.Height / 2, 0.0R, 1.0R)
                                                    Else
                                                        vc = New ValueCaption(0, CInt(i), r3.Left - dblMaxCaptWidth, yPos * 0.8 + r3.Top + r3.Height / 2, str, sngItemAngleEnd, xPos * 0.8 + r3.Left + r3.Width / 2, yPos * 0.8 + r3.Top + r3.Height / 2, 0.0R, -1.0R)
                                                    End If
                                            End Select
                                            ' The ring segment just filled is handed to the
                                            ' caption as its zone.
                                            vc.AddZonePath(holepath)

                                            m_vcc.AddCaption(vc)
                                        End If
                                    End If
                                End If
                                ' This condition mirrors the one that creates a caption, so a path
                                ' passed to AddZonePath is left undisposed and every other path is
                                ' released here.
                                If Not (intZ <> m_intDepth AndAlso intZ = 0 AndAlso (Me.m_blnShowValues Or Me.m_blnHotSpots)) Then
                                    holepath.Dispose()
                                End If
                            End If

                        Catch ex As Exception

                        Finally
                            ' The angle and index advance even when an item fails, so later
                            ' slices keep their own angle, colour and caption.
                            sngItemAngle -= sngItemAngleEnd
                            i += 1
                        End Try
                    End While
                Next
            Next

        End If

    End Sub
#End Region

#Region "BarsHorizontal3D"
    ''' <summary>
    ''' Draws one 3D bar per item of each series in m_arrSeriesAcum. The series are staggered in
    ''' depth, and each item is scaled against the accumulated min, middle and range fields.
    ''' </summary>
    Private Sub m_DrawBarGraph3D(ByVal r As Rectangle)
        Dim i, j As Integer
        Dim x1 As Long
        Dim y As Long
        Dim w As Long
        Dim dblWidth As Long
        Dim rf As RectangleF

        Dim fBottom, fTop, fBottom2, fTop2 As Color
        Dim sf As New StringFormat
        Dim sngSeparTopBottom As Single
        Dim sngSeparBackFront As Single

        Dim en As IEnumerator

        If Not (m_lngNumX = 0) Then
            j = UBound(Me.m_arrSeries)
            ' Category width, stored as Long. Example: width 620, slantX 20 and 6 categories give
            ' 100.
            dblWidth = (r.Width - Me.m_sngSlantX) / Me.m_lngNumX

            ' Each series gets an equal share of the slant as its box depth and as its stagger
            ' step.
            sngSeparTopBottom = Me.m_sngSlantX / (j + 1)
            sngSeparBackFront = Me.m_sngSlantY / (j + 1)
            Me.m_DrawGrid3d_Start(r, dblWidth, True)
            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            Dim h As Integer = 0
            ' Two passes: pass 0 draws only negative bars and pass 1 draws the rest.
            ' m_DrawGrid3d_End runs between them, so negative bars are painted before it and
            ' positive bars after it.
            While h < 2
                ' Series go from last to first, so the rear series are painted first and the front
                ' series cover them.
                For j = UBound(Me.m_arrSeries) To 0 Step -1
                    x1 = r.Left + Me.m_sngSlantX
                    ' This reduces to r.Left + j*slantX/(U+1). Example: with two series and slantX
                    ' 20, series 0 starts at r.Left and series 1 at r.Left + 10.
                    x1 = x1 - (UBound(Me.m_arrSeries) - j + 1) * Me.m_sngSlantX / (UBound(Me.m_arrSeries) + 1)

                    ' The baseline is the middle value scaled into the plot height less the slant.
                    ' Series j then drops by (U-j+1)*slantY/(U+1); with two series and slantY 20,
                    ' series 1 drops 10 and series 0 drops 20.
                    y = r.Bottom - Me.m_sngSlantY - Me.m_dblSeriesMiddleYAcum / Me.m_dblSeriesRangeYAcum * (r.Height - Me.m_sngSlantY)
                    y = y + (UBound(Me.m_arrSeries) - j + 1) * Me.m_sngSlantY / (UBound(Me.m_arrSeries) + 1)
                    i = 0
                    en = Me.m_arrSeriesAcum(j).GetEnumerator
                    While en.MoveNext()
                        Try

                            If Not (en.Current Is Nothing) Then
                                m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2)
                                '-- Calculate the height of series items
                                w = ((en.Current - Me.m_dblSeriesMinYAcum) / Me.m_dblSeriesRangeYAcum * (r.Height - Me.m_sngSlantY)) - Me.m_dblSeriesMiddleYAcum / Me.m_dblSeriesRangeYAcum * (r.Height - Me.m_sngSlantY)
                                ' A zero height becomes 1, so a zero item is drawn as a thin
                                ' positive bar in the second pass.
                                If w = 0 Then w = 1
                                If (w < 0 And h = 0) Or (w >= 0 And h > 0) Then

                                    ' A negative bar extends down from the baseline with its
                                    ' colours swapped. Each Rectangle3dRenderer is only
                                    ' constructed and not otherwise used.
                                    If w < 0 Then
                                        rf = New RectangleF(x1, y, dblWidth, -w)
                                        Dim r3d As New Rectangle3dRenderer(Me._g, rf, sngSeparTopBottom, sngSeparBackFront, r, fTop, fBottom)
                                    Else
                                        rf = New RectangleF(x1, y - w, dblWidth, w)
                                        Dim r3d As New Rectangle3dRenderer(Me._g, rf, sngSeparTopBottom, sngSeparBackFront, r, fBottom, fTop)
                                    End If

                                    If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                                        ' rf.Top - w is the bottom of a negative bar, so its
                                        ' caption goes 10 below it; a positive bar's caption goes
                                        ' 10 above its top.
                                        If w < 0 Then
                                            Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                                rf.Left + rf.Width / 2, _
                                                rf.Top - w + 10, _
                                                CType(en.Current, Single)))
                                        Else
                                            Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                                rf.Left + rf.Width / 2, _
                                                rf.Top - 10, _
                                                CType(en.Current, Single)))
                                        End If
                                    End If
                                End If


                            End If
                            ' i and x1 advance for Nothing items too, so later items stay in their
                            ' own category.
                            i += 1
                            x1 = x1 + dblWidth

                        Catch ex As Exception

                        End Try
                    End While
                Next

                h += 1
                If h = 1 Then
                    ' Runs once, after the negative pass and before the positive one.
                    Me.m_DrawGrid3d_End(r)
                End If
            End While

            Me.m_DrawGrid3d_Box(r)

        End If
    End Sub
#End Region


#Region "HorizontalStackedBars3D"
    ''' <summary>
    ''' Stacks each category's items upward from r.Bottom, one box per series across the full
    ''' category width. Heights are magnitudes scaled against m_dblSeriesMaxYAcum, and every box
    ''' uses the full slant as its depth.
    ''' </summary>
    Private Sub m_DrawStackedBarGraph3D(ByVal r As Rectangle)
        Dim i, j As Integer
        Dim dblWidth, dblCurX, dblCurY, dblHeight As Double
        Dim rf As RectangleF

        Dim fBottom, fTop, fBottom2, fTop2 As Color
        Dim sf As New StringFormat
        Dim dblValue As Double
        Dim dblSeparBackFront As Double
        Dim dblSeparTopBottom As Double

        If Not (m_lngNumX = 0) Then
            j = UBound(Me.m_arrSeries)
            dblWidth = (r.Width - Me.m_sngSlantX) / Me.m_lngNumX

            dblSeparTopBottom = Me.m_sngSlantX
            dblSeparBackFront = Me.m_sngSlantY

            Me.m_DrawGrid3d_Start(r, dblWidth, True)
            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            dblCurY = r.Bottom
            dblCurX = r.Left
            For i = 0 To Me.m_lngNumX - 1
                ' Each category's stack starts again from the bottom.
                dblCurY = r.Bottom
                For j = 0 To Me.m_arrSeries.Length - 1
                    Try

                        ' The item is read by index, so a series shorter than m_lngNumX throws
                        ' here, and the Catch skips that item.
                        If Not (Me.m_arrSeries(j)(i) Is Nothing) Then
                            m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2)
                            '-- Calculate the height of series items
                            dblValue = Me.m_arrSeries(j)(i)
                            ' Example: 30 against a max of 120 in a 320 pixel area with slantY 20
                            ' gives 30/120*300 = 75. The sign is dropped, so negative values also
                            ' stack upward.
                            dblHeight = Math.Abs(dblValue / Me.m_dblSeriesMaxYAcum * (r.Height - Me.m_sngSlantY))
                            ' A zero item still takes one pixel and raises the stack by 1.
                            If dblHeight = 0.0R Then dblHeight = 1
                            rf = New RectangleF(dblCurX, dblCurY - dblHeight, dblWidth, dblHeight)

                            Dim r3d As New Rectangle3dRenderer(Me._g, rf, dblSeparTopBottom, dblSeparBackFront, r, fBottom, fTop)

                            If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                                If dblHeight < 0 Then
                                    Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - dblHeight + 10, _
                                        dblValue.ToString(Me.m_strValuesFormat), _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - dblHeight))
                                Else
                                    ' The caption goes 10 above the box top, with the anchor on
                                    ' the top itself; the text uses m_strValuesFormat.
                                    Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - 10, _
                                        dblValue.ToString(Me.m_strValuesFormat), _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top))
                                End If
                            End If
                            ' The next series stacks on top of this box.
                            dblCurY -= dblHeight
                        End If

                    Catch ex As Exception

                    End Try
                Next
                dblCurX = dblCurX + dblWidth
            Next

            Me.m_DrawGrid3d_Box(r)

        End If
    End Sub
#End Region

#Region "HorizontalStackedColumns3D"
    ''' <summary>
    ''' Uses the same stacking as the chart above, but each stack is m_sngCalcThickness(dblWidth)
    ''' wide and centred in its category.
    ''' </summary>
    Private Sub m_DrawStackedColumnGraph3D(ByVal r As Rectangle)
        Dim i, j As Integer
        Dim dblWidth, dblCurX, dblCurY, dblHeight As Double
        Dim dblCalcClusterThickness As Double
        Dim rf As RectangleF
        Dim fBottom, fTop, fBottom2, fTop2 As Color
        Dim sf As New StringFormat
        Dim dblValue As Double

        Dim dblSeparTopBottom As Double
        Dim dblSeparBackFront As Double

        If Not (m_lngNumX = 0) Then
            j = UBound(Me.m_arrSeries)
            dblWidth = (r.Width - Me.m_sngSlantX) / Me.m_lngNumX
            dblCalcClusterThickness = Me.m_sngCalcThickness(dblWidth)

            dblSeparTopBottom = Me.m_sngSlantX
            dblSeparBackFront = Me.m_sngSlantY

            Me.m_DrawGrid3d_Start(r, dblWidth, True)
            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            Dim arrY(m_lngNumX) As Double
            dblCurY = r.Bottom
            ' Centres the stack in the first category. Example: category width 100 and thickness
            ' 60 put it 20 pixels in; each category then moves it one full width right.
            dblCurX = r.Left + dblWidth / 2 - dblCalcClusterThickness / 2
            For i = 0 To Me.m_lngNumX - 1
                dblCurY = r.Bottom
                For j = 0 To Me.m_arrSeries.Length - 1
                    Try

                        If Not (Me.m_arrSeries(j)(i) Is Nothing) Then
                            m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2)
                            '-- Calculate the height of series items
                            dblValue = Me.m_arrSeries(j)(i)
                            ' The magnitude is scaled against the accumulated maximum, as in the
                            ' stacked chart above, and zero becomes one pixel.
                            dblHeight = Math.Abs(dblValue / Me.m_dblSeriesMaxYAcum * (r.Height - Me.m_sngSlantY))
                            If dblHeight = 0.0R Then dblHeight = 1
                            rf = New RectangleF(dblCurX, dblCurY - dblHeight, dblCalcClusterThickness, dblHeight)

                            Dim r3d As New Rectangle3dRenderer(Me._g, rf, dblSeparTopBottom, dblSeparBackFront, r, fBottom, fTop)

                            If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                                If dblHeight < 0 Then
                                    Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - dblHeight + 10, _
                                        dblValue.ToString(Me.m_strValuesFormat), _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - dblHeight))
                                Else
                                    Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top - 10, _
                                        dblValue.ToString(Me.m_strValuesFormat), _
                                        rf.Left + rf.Width / 2, _
                                        rf.Top))
                                End If
                            End If


                            ' Raises the stack base for the next series in this category.
                            dblCurY -= dblHeight
                        End If
                    Catch ex As Exception

                    End Try
                Next
                dblCurX = dblCurX + dblWidth
            Next

            Me.m_DrawGrid3d_Box(r)

        End If
    End Sub

#End Region

#Region "Column3D"
    ''' <summary>
    ''' Draws clustered 3D columns from m_arrSeries, scaled with the non-accumulated min, middle and
    ''' range fields. It uses the two-pass negative/positive order and depth staggering of the bar
    ''' chart above.
    ''' </summary>
    Private Sub m_DrawColumnGraph3D(ByVal r As Rectangle)
        Dim i, j As Integer
        Dim h As Long
        Dim y As Long
        Dim dblWidth, dblCurX, dblCalcClusterThickness As Double
        Dim rf As RectangleF
        Dim fBottom, fTop, fBottom2, fTop2 As Color

        Dim sf As New StringFormat
        Dim dblSeparTopBottom As Double
        Dim dblSeparBackFront As Double

        Dim en As IEnumerator

        If Not (m_lngNumX = 0) Then
            j = UBound(Me.m_arrSeries)
            dblWidth = (r.Width - Me.m_sngSlantX) / Me.m_lngNumX
            dblCalcClusterThickness = Me.m_sngCalcThickness(dblWidth)
            ' Each series gets an equal share of the slant as its depth and as its horizontal
            ' stagger step.
            dblSeparTopBottom = Me.m_sngSlantX / (j + 1)
            dblSeparBackFront = Me.m_sngSlantY / (j + 1)

            ' Passes False as the last argument, where the other three charts pass True.
            Me.m_DrawGrid3d_Start(r, dblWidth, False)
            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            Dim intZ As Integer = 0
            While intZ < 2
                For j = UBound(Me.m_arrSeries) To 0 Step -1

                    ' Together with the next line this gives r.Left + dblWidth/2 - thickness/2 +
                    ' j*dblSeparTopBottom. Example: width 100, thickness 60 and step 10 put series
                    ' 0 at r.Left + 20 and series 2 at r.Left + 40.
                    dblCurX = r.Left + dblWidth / 2 - dblCalcClusterThickness / 2 + UBound(Me.m_arrSeries) * dblSeparTopBottom
                    dblCurX = dblCurX - (UBound(Me.m_arrSeries) - j) * dblSeparTopBottom

                    ' Same baseline and per-series drop as the bar chart, but based on
                    ' m_dblSeriesMiddleY and m_dblSeriesRangeY.
                    y = r.Bottom - Me.m_sngSlantY - Me.m_dblSeriesMiddleY / Me.m_dblSeriesRangeY * (r.Height - Me.m_sngSlantY)
                    y = y + (UBound(Me.m_arrSeries) - j + 1) * Me.m_sngSlantY / (UBound(Me.m_arrSeries) + 1)

                    i = 0
                    en = Me.m_arrSeries(j).GetEnumerator
                    While en.MoveNext()
                        Try

                            If Not (en.Current Is Nothing) Then
                                m_CalculateColorRampFromItem(j, i, fBottom, fTop, fBottom2, fTop2, False, 0.2)
                                '-- Calculate the height of series items
                                h = ((en.Current - Me.m_dblSeriesMinY) / Me.m_dblSeriesRangeY * (r.Height - Me.m_sngSlantY)) - Me.m_dblSeriesMiddleY / Me.m_dblSeriesRangeY * (r.Height - Me.m_sngSlantY)
                                If (h < 0 And intZ = 0) Or (h >= 0 And intZ > 0) Then
                                    If h < 0 Then
                                        rf = New RectangleF(dblCurX, y, dblCalcClusterThickness, -h)
                                        Dim r3d As New Rectangle3dRenderer(Me._g, rf, dblSeparTopBottom, dblSeparBackFront, r, fTop, fBottom)
                                    Else
                                        rf = New RectangleF(dblCurX, y - h, dblCalcClusterThickness, h)
                                        Dim r3d As New Rectangle3dRenderer(Me._g, rf, dblSeparTopBottom, dblSeparBackFront, r, fBottom, fTop)
                                    End If

                                    If Me.m_blnShowValues Or Me.m_blnHotSpots Then
                                        If h < 0 Then
                                            Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                                rf.Left + rf.Width / 2, _
                                                rf.Top - h + 10, _
                                                CType(en.Current, Single)))
                                        Else
                                            Me.m_vcc.AddCaption(New ValueCaption(j, i, _
                                                rf.Left + rf.Width / 2, _
                                                rf.Top - 10, _
                                                CType(en.Current, Single)))
                                        End If
                                    End If

                                End If
                            End If
                            i += 1
                            dblCurX = dblCurX + dblWidth

                        Catch ex As Exception

                        End Try
                    End While
                Next

                ' The counter doubles as the pass index; m_DrawGrid3d_End runs once, between the
                ' negative and positive passes.
                intZ += 1
                If intZ = 1 Then
                    Me.m_DrawGrid3d_End(r)
                End If
            End While
            Me.m_DrawGrid3d_Box(r)

        End If
    End Sub
#End Region

End Class
End Namespace
