' Renders four 3D chart styles for the control: spline ribbons, spline areas, spline areas read
' from the accumulated series, and a layered pie. Each spline routine draws the series from the
' last index to the first, shifting each one left and down by a share of m_sngSlantX and
' m_sngSlantY so that nearer series paint over farther ones. Each spline routine also draws
' between a call to m_DrawGrid3d_Start and one to m_DrawGrid3d_Box. All four read class state
' filled elsewhere (m_arrSeries, the min, middle and range fields, the slant and depth settings).
' When values or hot spots are on, they register points or slices as ValueCaption objects through
' m_vcc.AddCaption, and each exits at once when m_lngNumX is zero.
Option Explicit On
Imports System.Security.Permissions
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Microsoft.Win32

Namespace CrossingChartsLibrary
    Partial Public Class CrossingCharts
        Inherits UserControl
        Implements System.ICloneable

        '-----------------------------------------------
        'EDITOR AND ACTION RELATED PRIVATE MEMBERS
        '-----------------------------------------------
        'Graph Settings
        'For values rendering
        'For 3d and pie
        'Highlight objects
        '
        '


#Region "START CLASSES IN 3D"
        ''' <summary>
        ''' Draws each series as a curved ribbon: the spline through its points plus a copy pushed
        ''' back into depth, joined at both ends into one closed outline. Every point height divides
        ''' by m_dblSeriesRangeY, so the code assumes that range is nonzero.
        ''' </summary>
        Private Sub m_DrawSplineGraph3D(ByVal r As Drawing.Rectangle)
            'AREA VARIABLES
            Dim lngSeries, lngItem, lngNumSerie, lngDeltaX As Long
            Dim addX As Double
            Dim color_one As Color, color_two As Color
            Dim color_one3D As Color, color_two3D As Color
            Dim strItemCaption As String, sf As New StringFormat
            'AREA STEP 1
            If m_lngNumX = 0 Then Exit Sub
            'AREA STEP 2
            lngNumSerie = UBound(m_arrSeries)
            ' Spacing is rounded to whole pixels, so the error builds up across items. With
            ' r.Width 300, m_sngSlantX 40 and four items, 260 / 3 = 86.67 becomes 87, and the last
            ' point lands 1 px past the 260 px span. With a single item the spacing stays 0.
            If m_lngNumX > 1 Then lngDeltaX = CLng((r.Width - m_sngSlantX) / (m_lngNumX - 1))

            'FUNCTION AREA MAIN
            Dim aList As ArrayList, lCount As Long
            Dim lngX As Long, lngY As Long
            Dim lngLastY As Long
            Dim strCaption As String
            Dim i As Long
            ' Both arrays are sized to m_lngNumX and reused for every series: org_pt holds the
            ' front edge of the ribbon and extr_pt holds the back edge in reverse order.
            Dim org_pt(0 To m_lngNumX - 1) As Point, extr_pt(0 To m_lngNumX - 1) As Point
            Dim sngSlantXTemp As Double
            Dim sngSlantYTemp As Double
            Dim aCount As Long

            'AREA STEP 10
            'we go from high to low for control on depth
            'the reason for not letting the user select the order,
            'as in PieCharts, is because we do not want order stacking problems
            sngSlantXTemp = (m_sngSlantX) / (lngNumSerie + 1)
            sngSlantYTemp = (m_sngSlantY) / (lngNumSerie + 1)

            ' Called before any series so the ribbons paint over what it draws; m_DrawGrid3d_Box
            ' runs after the loop and paints over the ribbons.
            Call m_DrawGrid3d_Start(r, lngDeltaX, True) ' MIDDLE TRUE FOR 3d LINES

            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            ' The middle term in lngLastY cancels against the one in lngY, so a value equal to
            ' m_dblSeriesMinY plots at r.Bottom - lngSeries * m_sngSlantY / (lngNumSerie + 1).
            ' With two series and m_sngSlantY 30, series 0 bottoms out on r.Bottom and series 1 15
            ' px higher.
            For lngSeries = lngNumSerie To 0 Step -1
                'INIT OFFSET T FOR FIRST ITEM OF THIS SERIE
                lngLastY = CLng(r.Bottom - m_sngSlantY - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY)))
                ' The current offset for item, it wll be adjusted in the loop from
                'the base configured for item number 0
                lngLastY = CLng(lngLastY + ((lngNumSerie - lngSeries + 1) * m_sngSlantY / (lngNumSerie + 1)))

                lngX = CLng(r.Left + m_sngSlantX)
                ' Series 0 moves left by the full m_sngSlantX and the last series by one share, so
                ' with two series and m_sngSlantX 40 they start at r.Left and r.Left + 20.
                lngX = CLng(lngX - ((lngNumSerie - lngSeries + 1) * m_sngSlantX / (lngNumSerie + 1)))

                aList = CType(m_arrSeries(lngSeries), ArrayList)
                ' lCount keeps the previous item's lngY to decide where the caption goes; starting
                ' at -1 puts the first caption above the point whenever its lngY is zero or more.
                lCount = -1

                aCount = 0
                ' Items are late-bound Objects. An item whose conversion or arithmetic throws is
                ' swallowed by the Catch and skipped without advancing aCount or lngX, so the next
                ' item takes its slot. Items past m_lngNumX overflow org_pt and are dropped the
                ' same way.
                For Each v As Object In aList
                    Try

                        'GET COLORS FOR THIS ITEM
                        Call m_CalculateColorRampFromItem( _
                        lngSeries, aCount, color_one, color_two _
                        , color_one3D, color_two3D _
                        , False, 0.2)

                        ' Height in pixels above the baseline: the (v - min) share of the usable
                        ' height r.Height - m_sngSlantY, minus the middle offset already folded
                        ' into lngLastY. With min 0, range 100, a usable height of 200 and no
                        ' middle offset, v = 50 gives 100 px.
                        lngY = (v - m_dblSeriesMinY) / m_dblSeriesRangeY * (r.Height - m_sngSlantY) - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY))

                        ' Screen Y grows downward, so the point is placed lngY pixels above
                        ' lngLastY.
                        org_pt(aCount) = New Point(CInt(lngX), CInt(lngLastY - lngY))
                        If m_blnShowValues Or m_blnHotSpots Then
                            ' The middle term is the same for every item, so comparing successive
                            ' lngY values is the same as comparing the values themselves. A rising
                            ' point gets its caption 10 px above; a falling or equal one gets it
                            ' 15 px below.
                            If lCount < lngY Then
                                ' The fourth argument is the caption Y and the last two repeat the
                                ' plotted point; the text is CStr of the raw value, without
                                ' m_strValuesFormat.
                                Call m_vcc.AddCaption(New ValueCaption( _
                                lngSeries, aCount, lngX, lngLastY - lngY - 10, CStr(v), lngX, lngLastY - lngY))
                            Else
                                Call m_vcc.AddCaption(New ValueCaption(lngSeries, aCount, lngX, lngLastY - lngY + 15, CStr(v), lngX, lngLastY - lngY))
                            End If
                        End If
                        lCount = lngY
                        aCount += 1
                        lngX = lngX + lngDeltaX
                    Catch ex As System.Exception
                    End Try
                Next
                ' A series shorter than the longest ends its ribbon at its last point.
                For i = Math.Max(aCount, 1) To m_lngNumX - 1
                    ' org_pt is shared across series, so this padding also overwrites points left
                    ' by a longer series drawn earlier. A series with no usable items keeps
                    ' whatever org_pt(0) held, and every entry copies it.
                    org_pt(i) = org_pt(i - 1)
                Next

                ' A new path per series. The outline runs forward along the front curve, across to
                ' the back edge at the last item, back along the rear curve, and across to the
                ' first item.
                Dim gp As New GraphicsPath
                gp.AddCurve(org_pt)
                For aCount = 0 To UBound(org_pt)
                    ' Reversing the order keeps the outline from crossing itself. The offset moves
                    ' each back point right by the ribbon depth and up by its height share.
                    extr_pt(aCount) = org_pt(UBound(org_pt) - aCount)
                    extr_pt(aCount).Offset(CInt(sngSlantXTemp), CInt(-sngSlantYTemp))
                Next
                gp.AddLine(org_pt(m_lngNumX - 1), extr_pt(0))
                gp.AddCurve(extr_pt)
                gp.AddLine(extr_pt(m_lngNumX - 1), org_pt(0))

                ' The brush spans the whole plot rectangle, so the gradient follows screen height
                ' rather than the ribbon. Its colors are those left by the last
                ' m_CalculateColorRampFromItem call in the item loop.
                _g.FillPath(New LinearGradientBrush(r, color_one, color_two, LinearGradientMode.Vertical), gp)
                ' Outline in half-transparent black (alpha 128).
                _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)
            Next lngSeries

            Call m_DrawGrid3d_Box(r)
        End Sub
        ''' <summary>
        ''' Draws each series as a solid spline slab: a top ribbon built as in m_DrawSplineGraph3D,
        ''' a front face dropping from the curve to the series floor, and an end face at the last
        ''' item.
        ''' </summary>
        Private Sub m_DrawSplineArea3D(ByVal r As Drawing.Rectangle)
            'AREA VARIABLES
            Dim lngSeries, lngItem, lngNumSerie As Long
            Dim dblAddX, dblDeltaX As Double
            Dim color_one As Color, color_two As Color
            Dim color_one3D As Color, color_two3D As Color
            Dim strItemCaption As String, sf As New StringFormat
            'AREA STEP 1
            If m_lngNumX = 0 Then Exit Sub
            'AREA STEP 2
            lngNumSerie = UBound(m_arrSeries)
            ' Kept as a Double so item positions do not build up rounding; only the final point
            ' coordinates are rounded.
            If m_lngNumX > 1 Then dblDeltaX = (r.Width - m_sngSlantX) / (m_lngNumX - 1)

            'FUNCTION AREA MAIN
            Dim aList As ArrayList, lCount As Long
            Dim lngY As Long
            Dim lngLastY As Long
            Dim strCaption As String
            Dim i As Long
            Dim org_pt(0 To m_lngNumX - 1) As Point, extr_pt(0 To m_lngNumX - 1) As Point
            Dim sngSlantXTemp As Double
            Dim sngSlantYTemp As Double
            Dim aCount As Long

            'AREA STEP 10
            'we go from high to low for control on depth
            'the reason for not letting the user select the order,
            'as in PieCharts, is because we do not want order stacking problems
            sngSlantXTemp = m_sngSlantX / (lngNumSerie + 1)
            sngSlantYTemp = m_sngSlantY / (lngNumSerie + 1)

            Call m_DrawGrid3d_Start(r, dblDeltaX, True) ' MIDDLE TRUE FOR 3d LINES

            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            ' The baseline and starting X follow the same derivation as in m_DrawSplineGraph3D, so
            ' a value equal to m_dblSeriesMinY plots exactly on the floor y computed after the
            ' item loop.
            For lngSeries = lngNumSerie To 0 Step -1
                'INIT OFFSET T FOR FIRST ITEM OF THIS SERIE
                lngLastY = CLng(r.Bottom - m_sngSlantY - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY)))
                ' The current offset for item, it wll be adjusted in the loop from
                'the base configured for item number 0
                lngLastY = CLng(lngLastY + ((lngNumSerie - lngSeries + 1) * m_sngSlantY / (lngNumSerie + 1)))

                dblAddX = CDbl(r.Left + m_sngSlantX)
                dblAddX = dblAddX - ((lngNumSerie - lngSeries + 1) * m_sngSlantX / (lngNumSerie + 1))

                aList = CType(m_arrSeries(lngSeries), ArrayList)

                aCount = 0
                For Each v As Object In aList
                    Try
                        Call m_CalculateColorRampFromItem( _
                        lngSeries, aCount, color_one, color_two _
                        , color_one3D, color_two3D _
                        , False, 0.2)

                        lngY = (v - m_dblSeriesMinY) / m_dblSeriesRangeY * (r.Height - m_sngSlantY) - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * (r.Height - m_sngSlantY))
                        org_pt(aCount) = New Point(CInt(dblAddX), CInt(lngLastY - lngY))

                        If m_blnShowValues Or m_blnHotSpots Then
                            ' Captions here always sit 10 px above the point and format the value
                            ' with m_strValuesFormat; there is no rise-or-fall test.
                            Call m_vcc.AddCaption(New ValueCaption( _
                            lngSeries, aCount, dblAddX, lngLastY - lngY - 10, CDbl(v).ToString(m_strValuesFormat), dblAddX, lngLastY - lngY))
                        End If

                        aCount += 1
                        dblAddX = dblAddX + dblDeltaX
                    Catch ex As System.Exception
                    End Try
                Next v
                ' A series shorter than the longest ends its ribbon at its last point.
                For i = Math.Max(aCount, 1) To m_lngNumX - 1
                    org_pt(i) = org_pt(i - 1)
                Next

                ' Floor of this slab: r.Bottom less lngSeries shares of m_sngSlantY, the same
                ' height where the minimum value plots. With two series and m_sngSlantY 30, series
                ' 1 floors at r.Bottom - 15.
                Dim y As Integer = CInt(r.Bottom - lngSeries * m_sngSlantY / (lngNumSerie + 1))
                ' X of the first point, used to bring the front face back along the floor before
                ' CloseFigure joins it to the start of the curve.
                Dim pt_up_o As Integer = org_pt(0).X
                Dim gp As New Drawing2D.GraphicsPath
                With gp
                    'the first upper plane
                    For i = 0 To UBound(org_pt)
                        extr_pt(i) = org_pt(UBound(org_pt) - i)
                        extr_pt(i).Offset(CInt(sngSlantXTemp), CInt(-sngSlantYTemp))
                    Next
                    ' Top ribbon, filled with the 3D pair of ramp colors; the front face below
                    ' uses the plain pair and is painted over it.
                    .AddCurve(org_pt)
                    .AddLine(org_pt(m_lngNumX - 1), extr_pt(0))
                    .AddCurve(extr_pt)
                    .AddLine(extr_pt(m_lngNumX - 1), org_pt(0))
                    _g.FillPath(New LinearGradientBrush(r, color_one3D, color_two3D, LinearGradientMode.Vertical), gp)
                    _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)

                    'The side plane.....
                    .Reset()
                    .AddCurve(org_pt)
                    .AddLine(org_pt(m_lngNumX - 1), New Point(org_pt(m_lngNumX - 1).X, y))
                    .AddLine(New Point(org_pt(m_lngNumX - 1).X, y), New Point(pt_up_o, y))
                    .CloseFigure()
                    _g.FillPath(New LinearGradientBrush(r, color_one, color_two, LinearGradientMode.Vertical), gp)
                    _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)

                    'the lower plane.....
                    Dim pt_down_o As Integer = extr_pt(0).X
                    ' End face at the last item. It runs from the front last point to the back
                    ' last point, down by one depth share to the back floor, then across to the
                    ' front floor, and CloseFigure closes the parallelogram.
                    .Reset()
                    .AddLine(org_pt(m_lngNumX - 1), extr_pt(0))
                    .AddLine(extr_pt(0), New Point(pt_down_o, CInt(y - m_sngSlantY / (lngNumSerie + 1))))
                    .AddLine(New Point(pt_down_o, CInt(y - m_sngSlantY / (lngNumSerie + 1))), New Point(org_pt(m_lngNumX - 1).X, y))
                    .CloseFigure()
                    _g.FillPath(New LinearGradientBrush(r, color_one3D, color_two3D, LinearGradientMode.Vertical), gp)
                    _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)
                End With
            Next lngSeries

            Call m_DrawGrid3d_Box(r)
        End Sub

        ''' <summary>
        ''' Same slab drawing as m_DrawSplineArea3D, but each series is read from m_arrSeriesAcum
        ''' and scaled with the matching Acum min, middle and range fields. Captions use the
        ''' rise-or-fall placement of m_DrawSplineGraph3D and show CStr of the m_arrSeriesAcum
        ''' entry.
        ''' </summary>
        Private Sub m_DrawSplineStackedArea3D(ByVal r As Drawing.Rectangle)
            'AREA VARIABLES
            Dim lngSeries, lngItem, lngNumSerie As Long
            Dim dblAddX, dblDeltaX As Double
            Dim color_one As Color, color_two As Color
            Dim color_one3D As Color, color_two3D As Color
            Dim strItemCaption As String, sf As New StringFormat
            'AREA STEP 1
            If m_lngNumX = 0 Then Exit Sub
            'AREA STEP 2
            lngNumSerie = UBound(m_arrSeries)
            If m_lngNumX > 1 Then dblDeltaX = (r.Width - m_sngSlantX) / (m_lngNumX - 1)

            'FUNCTION AREA MAIN
            Dim aList As ArrayList, lCount As Long
            Dim lngY As Long
            Dim lngLastY As Long
            Dim strCaption As String
            Dim i As Long
            Dim org_pt(0 To m_lngNumX - 1) As Point, extr_pt(0 To m_lngNumX - 1) As Point
            Dim sngSlantXTemp As Double
            Dim sngSlantYTemp As Double
            Dim aCount As Long

            'AREA STEP 10
            'we go from high to low for control on depth
            'the reason for not letting the user select the order,
            'as in PieCharts, is because we do not want order stacking problems
            sngSlantXTemp = m_sngSlantX / (lngNumSerie + 1)
            sngSlantYTemp = m_sngSlantY / (lngNumSerie + 1)

            Call m_DrawGrid3d_Start(r, dblDeltaX, True) ' MIDDLE TRUE FOR 3d LINES

            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap

            ' Series are drawn from the last index to the first, so series 0 is painted last and
            ' its faces cover the slabs behind it.
            For lngSeries = lngNumSerie To 0 Step -1
                'INIT OFFSET T FOR FIRST ITEM OF THIS SERIE
                lngLastY = CLng(r.Bottom - m_sngSlantY - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * (r.Height - m_sngSlantY)))
                ' The current offset for item, it wll be adjusted in the loop from
                'the base configured for item number 0
                lngLastY = CLng(lngLastY + ((lngNumSerie - lngSeries + 1) * m_sngSlantY / (lngNumSerie + 1)))
                dblAddX = CDbl(r.Left + m_sngSlantX)
                dblAddX = dblAddX - ((lngNumSerie - lngSeries + 1) * m_sngSlantX / (lngNumSerie + 1))

                ' lCount plays the same rise-or-fall role as in m_DrawSplineGraph3D, restarting at
                ' -1 for each series.
                lCount = -1

                aCount = 0
                For Each v As Object In m_arrSeriesAcum(lngSeries)
                    Try
                        Call m_CalculateColorRampFromItem( _
                        lngSeries, aCount, color_one, color_two _
                        , color_one3D, color_two3D _
                        , False, 0.2)
                        ' Same height formula as the other spline routines but with the Acum
                        ' fields, so a value equal to m_dblSeriesMinYAcum lands on the floor y.
                        lngY = (v - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY) - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * (r.Height - m_sngSlantY))
                        org_pt(aCount) = New Point(CInt(dblAddX), CInt(lngLastY - lngY))

                        If m_blnShowValues Or m_blnHotSpots Then
                            If lCount < lngY Then
                                Call m_vcc.AddCaption(New ValueCaption( _
                                lngSeries, aCount, dblAddX, lngLastY - lngY - 10, CStr(v), dblAddX, lngLastY - lngY))
                            Else
                                Call m_vcc.AddCaption(New ValueCaption( _
                                lngSeries, aCount, dblAddX, lngLastY - lngY + 15, CStr(v), dblAddX, lngLastY - lngY))
                            End If
                        End If
                        lCount = lngY
                        aCount += 1
                        dblAddX = dblAddX + dblDeltaX
                    Catch ex As System.Exception
                    End Try
                Next v
                ' A series shorter than the longest ends its ribbon at its last point.
                For i = Math.Max(aCount, 1) To m_lngNumX - 1
                    org_pt(i) = org_pt(i - 1)
                Next

                ' The floor depends only on r, the slant and the series index, not on the Acum
                ' fields.
                Dim y As Integer = CInt(r.Bottom - lngSeries * m_sngSlantY / (lngNumSerie + 1))

                Dim gp As New Drawing2D.GraphicsPath
                For i = 0 To UBound(org_pt)
                    extr_pt(i) = org_pt(UBound(org_pt) - i)
                    extr_pt(i).Offset(CInt(sngSlantXTemp), CInt(-sngSlantYTemp))
                Next
                gp.AddCurve(org_pt)
                gp.AddLine(org_pt(m_lngNumX - 1), extr_pt(0))
                gp.AddCurve(extr_pt)
                gp.AddLine(extr_pt(m_lngNumX - 1), org_pt(0))

                ' Painting order matches m_DrawSplineArea3D: top ribbon, then front face, then end
                ' face, each over the last.
                _g.FillPath(New LinearGradientBrush(r, color_one3D, color_two3D, LinearGradientMode.Vertical), gp)
                _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)

                'The side plane.....
                Dim pt_up_o As Integer = org_pt(0).X
                gp.Reset()
                gp.AddCurve(org_pt)
                gp.AddLine(org_pt(m_lngNumX - 1), New Point(org_pt(m_lngNumX - 1).X, y))
                gp.AddLine(New Point(org_pt(m_lngNumX - 1).X, y), New Point(pt_up_o, y))
                gp.CloseFigure()
                _g.FillPath(New LinearGradientBrush(r, color_one, color_two, LinearGradientMode.Vertical), gp)
                _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)

                'the lower plane.....
                Dim pt_down_o As Integer = extr_pt(0).X
                gp.Reset()
                gp.AddLine(org_pt(m_lngNumX - 1), extr_pt(0))
                gp.AddLine(extr_pt(0), New Point(pt_down_o, CInt(y - m_sngSlantY / (lngNumSerie + 1))))
                gp.AddLine(New Point(pt_down_o, CInt(y - m_sngSlantY / (lngNumSerie + 1))), New Point(org_pt(m_lngNumX - 1).X, y))
                gp.CloseFigure()
                _g.FillPath(New LinearGradientBrush(r, color_one3D, color_two3D, LinearGradientMode.Vertical), gp)
                _g.DrawPath(New Pen(Color.FromArgb(128, 0, 0, 0)), gp)
            Next lngSeries

            Call m_DrawGrid3d_Box(r)
        End Sub


#End Region
        ''' <summary>
        ''' Draws one pie ring per series, each narrower by m_sngSlantX and shorter by m_intDepth
        ''' than the one before. Each ring gets its thickness by being painted m_intDepth + 1 times,
        ''' from the lowest layer up to the top face. Slices start at 90 degrees and sweep with
        ''' negative angles, and highlighted items are pushed out along their middle angle.
        ''' </summary>
        Private Sub m_DrawPieGraph3d(ByVal r As Drawing.Rectangle)
            Dim White As Color, Black As Color
            Dim Violet As Color, LightBlue As Color
            Dim sngStartAngle As Single, sngSweepAngle As Single, sngSweepAngleOld As Single
            Dim rr, rr3D As Rectangle
            Dim lngSerie, lngItem As Long
            Dim strItemCaption As String
            Dim sf As StringFormat = New StringFormat
            Dim xTo, yTo As Double
            Dim gp As New GraphicsPath
            Dim al As ArrayList
            Dim intSlice As Integer
            Dim blnHasHiglightedSegments As Boolean

            'AREA STEP 1
            If m_lngNumX = 0 Then Exit Sub

            'AREA STEP 2
            For lngItem = 0 To UBound(m_arrItemsHighlight)
                ' Any non-empty entry in m_arrItemsHighlight marks the chart as exploded, which
                ' shrinks the drawing area below.
                If m_arrItemsHighlight(CInt(lngItem)) <> "" Then
                    blnHasHiglightedSegments = True
                    Exit For
                End If
            Next

            '3D EFFECT
            Dim lngBorder As Long
            ' Reserves room for the layered thickness at m_intDepth pixels per series; with r 400
            ' x 300, m_intDepth 10 and two series, the height becomes 280.
            r = New Rectangle(r.Left, r.Top, r.Width, r.Height - (m_intDepth * m_arrSeries.Length))

            If blnHasHiglightedSegments = True Then
                ' Continuing that example with a highlight: lngBorder is 10% of min(400, 280) =
                ' 28, so r is inset by 14 px on each side to 372 x 252. That leaves room for
                ' slices pushed out by 10%.
                lngBorder = CLng(Min(r.Width, r.Height) * 0.1)
                r = New Rectangle(CInt(r.Left + lngBorder / 2), CInt(r.Top + lngBorder / 2), CInt(r.Width - lngBorder), CInt(r.Height - lngBorder))
            End If

            'AREA STEP 4
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            xTo = 0
            yTo = 0

            Dim dblSizeAdd As Double
            ' Width in m_ValuesFont of the widest likely label, the maximum value in
            ' m_strValuesFormat plus " (100%)". Inside captions stay within a slice only when its
            ' horizontal span exceeds this width.
            dblSizeAdd = _g.MeasureString(CDbl(Me.m_dblSeriesMaxY).ToString(Me.m_strValuesFormat) & " (100%)", Me.m_ValuesFont).Width

            For lngSerie = 0 To (m_arrSeries.Length - 1)
                ' Ring k is sized from r.Height: it shifts right by k * m_sngSlantX / 2 and
                ' narrows by k * m_sngSlantX. Its height loses m_sngSlantY plus k * m_intDepth,
                ' and its top moves by m_sngSlantY / 2 + k * (m_sngSlantX - m_sngSlantY) / 2.
                rr = New Rectangle _
                    (CInt(r.Left + (r.Width / 2) - (r.Height / 2) + ((m_sngSlantX * lngSerie) / 2)) _
                    , CInt(r.Top + (m_sngSlantY / 2) - (m_sngSlantY * lngSerie / 2) + ((m_sngSlantX * lngSerie) / 2)) _
                    , CInt(r.Height - (m_sngSlantX * lngSerie)) _
                    , CInt(r.Height - m_sngSlantY - (m_intDepth * lngSerie)))
                ' A ring with no room left is not drawn.
                If rr.Width <= 0 Or rr.Height <= 0 Then Continue For

                ' Layers run from intSlice = m_intDepth, the lowest and drawn first, down to 0,
                ' the top face. Each higher layer covers the one beneath, leaving only the rim of
                ' the lower layers visible.
                For intSlice = m_intDepth To 0 Step -1
                    lngItem = 0
                    sngStartAngle = 90
                    For Each v As Object In m_arrSeries(lngSerie)
                        Dim color_one As Color, color_two As Color
                        Dim color_one3D As Color, color_two3D As Color
                        ' Colors are recomputed only for items that have a color entry; otherwise
                        ' the color variables keep what they already held.
                        If lngItem <= UBound(m_arrSeriesColor) Then
                            ' Near the top face the ramp factor fades from 0.2 to 0. With
                            ' m_sngSlantY 40 the threshold is 10, so intSlice 5 uses 0.2 - 0.2 *
                            ' (10 - 5) / 10 = 0.1 and intSlice 0 uses 0.
                            If intSlice < (m_sngSlantY * 0.25) Then
                                Call m_CalculateColorRampFromItem(lngSerie, CInt(lngItem) _
                                                                     , color_one, color_two, color_one3D, color_two3D _
                                                                     , False, (0.2 - (0.2 * ((m_sngSlantY * 0.25) - intSlice) / (m_sngSlantY * 0.25))))
                            Else
                                Call m_CalculateColorRampFromItem(lngSerie, CInt(lngItem) _
                                                                     , color_one, color_two, color_one3D, color_two3D _
                                                                     , False, 0.2)
                            End If
                        End If

                        ' The sweep is this item's share of the series sum, counting negative
                        ' values by magnitude; v = 30 with a sum of 200 gives 54 degrees.
                        sngSweepAngle = CSng(System.Math.Abs(v) * 360 / Me.m_dblSeriesRangeSumY(lngSerie))
                        sngSweepAngleOld = sngStartAngle

                        gp.Reset()
                        gp.StartFigure()

                        rr3D = New Rectangle(rr.Left, rr.Top, rr.Width, rr.Height)
                        If UBound(m_arrItemsHighlight) >= lngItem AndAlso m_arrItemsHighlight(CInt(lngItem)) <> "" Then
                            Dim dblFactor As Double
                            dblFactor = (sngStartAngle - (sngSweepAngle / 2)) * PI / 180
                            rr3D.Offset( _
                            CInt(Cos(dblFactor) * (rr3D.Width * 0.1)) _
                            , CInt(Sin(dblFactor) * (rr3D.Height * 0.1)) _
                            )
                        End If
                        gp.AddArc(rr3D, sngSweepAngleOld, -sngSweepAngle)

                        'Left Pie Piece
                        rr3D = New Rectangle(rr.Left, (CInt(rr.Top + intSlice)), rr.Width, rr.Height)
                        ' A highlighted slice moves out along its middle angle by 10% of the
                        ' rectangle's width and height. A slice from 90 sweeping 90 degrees has a
                        ' middle angle of 45, so a 200 x 200 rectangle shifts about 14 px right
                        ' and 14 px down.
                        If UBound(m_arrItemsHighlight) >= lngItem AndAlso m_arrItemsHighlight(CInt(lngItem)) <> "" Then
                            Dim dblFactor As Double
                            dblFactor = (sngStartAngle - (sngSweepAngle / 2)) * PI / 180
                            rr3D.Offset( _
                            CInt(Cos(dblFactor) * (rr3D.Width * 0.1)) _
                            , CInt(Sin(dblFactor) * (rr3D.Height * 0.1)) _
                            )
                        End If

                        ' Lower layers use the 3D-to-plain gradient to form the rim; only the top
                        ' face gets the plain ramp.
                        If intSlice > 0 Then
                            _g.FillPie(New LinearGradientBrush(rr3D, color_two3D, color_two, LinearGradientMode.Vertical), rr3D, sngSweepAngleOld, -sngSweepAngle)
                        Else
                            _g.FillPie(New LinearGradientBrush(rr3D, color_one, color_two, LinearGradientMode.Vertical), rr3D, sngSweepAngleOld, -sngSweepAngle)
                        End If

                        ' The border and caption are made once per slice, on the top face, and
                        ' only when values or hot spots are on. The intSlice <> m_intDepth test
                        ' means a depth of 0 yields neither.
                        If intSlice <> m_intDepth AndAlso intSlice = 0 AndAlso (m_blnShowValues Or m_blnHotSpots) Then
                            If m_PieBorderStyle.Color <> Color.Transparent Then   'SB4
                                _g.DrawPie(m_PieBorderStyle, rr3D, sngSweepAngleOld, -sngSweepAngle)  'SB4
                            End If    'SB4

                            ' Rim X of the slice start, relative to the centre; it only feeds xTo2
                            ' before xTo is reassigned below.
                            xTo = Cos(sngStartAngle * PI / 180) * (rr.Width / 2)
                            Dim xTo2 As Double = Cos((sngStartAngle - sngSweepAngle) * PI / 180) * (rr.Width / 2)
                            ' Horizontal distance on the rim between the points at sngStartAngle
                            ' and sngStartAngle - sngSweepAngle. It drives the fit test and the
                            ' smart-placement offset.
                            xTo2 = Abs(Max(xTo2, xTo) - Min(xTo2, xTo))
                            ' mTo and nTo are the cosine and sine of the slice's middle angle. xTo
                            ' and yTo place a point 10 px outside the rim of rr3D in that
                            ' direction, relative to the centre.
                            Dim mTo As Double = Cos((sngStartAngle - (sngSweepAngle / 2)) * PI / 180)
                            xTo = (mTo * (rr3D.Width / 2 + 10))
                            Dim nTo As Double = Sin((sngStartAngle - (sngSweepAngle / 2)) * PI / 180)
                            yTo = (nTo * (rr3D.Height / 2 + 10))

                            Dim strCaption As String
                            ' The caption is the legend entry, or "Item n" counting from 1,
                            ' followed by the rounded percentage; v = 30 of a 200 sum gives "
                            ' (15%)".
                            If UBound(m_arrItemsLegend) >= lngItem Then
                                strCaption = m_arrItemsLegend(CInt(lngItem))
                            Else
                                strCaption = "Item " & (lngItem + 1)
                            End If
                            Dim dblPercent As Double
                            dblPercent = (System.Math.Abs(v) / Me.m_dblSeriesRangeSumY(lngSerie)) * 100
                            strCaption = strCaption & " (" & dblPercent.ToString("0") & "%)"
                            Dim aValueC As ValueCaption = Nothing
                            Select Case Me.m_ValuesLocationStyle
                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
                                    ' A slice wider than the widest label puts the label 70% of
                                    ' the way to the rim point. A narrower one moves the label out
                                    ' to the rim point, while the last coordinate pair stays at
                                    ' 90%.
                                    If xTo2 > dblSizeAdd Then
                                        aValueC = New ValueCaption( _
                                        0, CInt(lngItem) _
                                        , CInt((xTo * 0.7) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.7) + rr.Top + rr.Height / 2) _
                                        , strCaption, sngStartAngle - (sngSweepAngle / 2) _
                                        , CInt((xTo * 0.7) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.7) + rr.Top + rr.Height / 2) _
                                        )
                                    Else
                                        'xTo2 < dblSizeAdd
                                        aValueC = New ValueCaption( _
                                        0, CInt(lngItem) _
                                        , CInt(xTo + rr.Left + rr.Width / 2) _
                                        , CInt(yTo + rr.Top + rr.Height / 2) _
                                        , strCaption, sngStartAngle - (sngSweepAngle / 2) _
                                        , CInt((xTo * 0.9) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.9) + rr.Top + rr.Height / 2) _
                                            )
                                    End If

                                ' Label and anchor both sit at 90% of the rim offset, and the
                                ' middle angle's cosine and sine are passed on.
                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
                                    'default "DISLOCATED PIE LABEL OUTSIDE THE SURFACE"
                                    aValueC = New ValueCaption( _
                                        0, CInt(lngItem) _
                                        , CInt((xTo * 0.9) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.9) + rr.Top + rr.Height / 2) _
                                        , strCaption, sngStartAngle - (sngSweepAngle / 2) _
                                        , CInt((xTo * 0.9) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.9) + rr.Top + rr.Height / 2) _
                                        , mTo _
                                        , nTo _
                                        )

                                ' Labels go beside the ring: right of rr by xTo2 when the slice's
                                ' middle lies right of centre, otherwise left of rr by xTo2. They
                                ' sit at 80% of the vertical offset, and the last argument is 1 or
                                ' -1 by side.
                                Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                                    If xTo > 0 Then
                                        aValueC = New ValueCaption( _
                                        0, CInt(lngItem) _
                                        , CInt((rr.Left + rr.Width) + xTo2) _
                                        , CInt((yTo * 0.8) + rr.Top + rr.Height / 2) _
                                        , strCaption, sngStartAngle - (sngSweepAngle / 2) _
                                        , CInt((xTo * 0.8) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.8) + rr.Top + rr.Height / 2) _
                                        , 0 _
                                        , 1 _
                                        )
                                    Else
                                        aValueC = New ValueCaption( _
                                        0, CInt(lngItem) _
                                        , CInt(rr.Left - xTo2) _
                                        , CInt((yTo * 0.8) + rr.Top + rr.Height / 2) _
                                        , strCaption, sngStartAngle - (sngSweepAngle / 2) _
                                        , CInt((xTo * 0.8) + rr.Left + rr.Width / 2) _
                                        , CInt((yTo * 0.8) + rr.Top + rr.Height / 2) _
                                        , 0 _
                                        , -1 _
                                        )
                                    End If
                            End Select

                            'NOW GET TO ADD VALUE CAPTION
                            aValueC.AddZonePie(rr, sngStartAngle, -sngSweepAngle)

                            'AREA COMMANDCENTER
                            Call m_vcc.AddCaption(aValueC)
                        End If

                        ' The next slice starts where this one ended. lngItem and the start angle
                        ' reset for every layer, so each layer repeats the same slices.
                        sngStartAngle = sngStartAngle - sngSweepAngle
                        lngItem = lngItem + 1 'this is not an external iterator, but an internal one (equal for both)
                    Next v
                Next intSlice
            Next lngSerie
        End Sub
    End Class
End Namespace
