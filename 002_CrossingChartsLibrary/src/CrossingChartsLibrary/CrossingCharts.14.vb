Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl

#Region " Private Variables "

    ' Series.
    ' Series Acum.
    ' Acumulated values.
    ' Series Color.
    ' Values.
    ' Num of X values.
    ' Show Values.
    ' HotSpots
    ' Graphics

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Draws each series as a 3D line ribbon, from back to front so that front series paint over
    ''' back ones.
    ''' </summary>
    Private Sub m_DrawLineGraph3d(ByVal r As Rectangle)

        ' Local variables.
        Dim i As Long, j As Long, k As Long, lngX As Long, lngY As Long
        Dim rc As RectangleF
        Dim oColorFrom As Color, oColorTo As Color, oColorBorder As Color, oColorHot As Color
        Dim objValue As Object
        Dim sng3dBackLayerSlantX#, sng3dBackLayerSlantY#
        Dim lng3dBackLayerPrevY As Long, lng3dBackLayerCurrY As Long
        Dim intValuePos As Integer

        ' Create a StringFormat object with the formatting parameters.
        Dim sf As New StringFormat

        ' Calculate the maximum width of the values to show.
        m_intValuesMaxWidth()

        ' Calculate geometric YScale factor.
        If m_lngNumX = 0 Then Exit Sub
        ' j is the last series index, so the depth is split into j + 1 layers.
        j = UBound(m_arrSeries)

        ' Calculate X points.
        k = CLng((r.Width - m_sngSlantX) / Math.Max(m_lngNumX - 1, 1))

        ' Draw 3D Grid With Values.
        m_DrawGrid3d_Start(r, k, False)

        ' Initialize center StringFormat.
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        ' Draw format flags.
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Calculate slant for back layer. The x component is used to draw the x from left to right.
        ' The -y component is used to draw the space between layers from top to bottom.
        sng3dBackLayerSlantX = m_sngSlantX / (j + 1)
        ' Each series gets an equal share of the 3D depth. For example, slant 30 with three series
        ' gives 10 per layer.
        sng3dBackLayerSlantY = m_sngSlantY / (j + 1)

        ' Iterate to each serie from back to front.
        For i = j To 0 Step -1

            ' Calculate initial X position for each serie.
            lngX = CLng(r.Left + m_sngSlantX)
            ' The front series (i = 0) is shifted left by the whole slant and the back series by
            ' one layer. With Left 0, slant 30 and three series, i = 2 starts at 20 and i = 0
            ' starts at 0.
            lngX = CLng(lngX - ((j - i + 1) * m_sngSlantX / (j + 1)))

            ' Calculate center ordinate.
            lng3dBackLayerCurrY = CLng(r.Bottom - m_sngSlantY - m_dblSeriesMiddleY / m_dblSeriesRangeY * (r.Height - m_sngSlantY))

            ' Correct the back level.
            lng3dBackLayerCurrY = CLng(lng3dBackLayerCurrY + ((j - i + 1) * m_sngSlantY / (j + 1)))

            ' Set previous value.
            lng3dBackLayerPrevY = -1

            ' This position is 1-based: captions get it unchanged and the colour ramp gets it
            ' minus one.
            intValuePos = 1

            ' Iterate to each value of the serie.
            For Each objValue In m_arrSeries(i)

                ' An exception for one value is swallowed so the rest of the series still draws.
                Try

                    ' Check if the item is not null.
                    If Not objValue Is Nothing Then

                        ' Calculate first color.
                        m_CalculateColorRampFromItem(i, intValuePos - 1, oColorFrom, oColorTo, oColorBorder, oColorHot, False, 0.2)

                        ' Get Y.
                        lngY = CLng((objValue - m_dblSeriesMinY) / m_dblSeriesRangeY * (r.Height - m_sngSlantY) - (m_dblSeriesMiddleY / m_dblSeriesRangeY * (r.Height - m_sngSlantY)))

                        ' Calculate rectangle.
                        If lng3dBackLayerPrevY <> -1 Then
                            ' The rectangle runs from the previous point (lngX - k,
                            ' lng3dBackLayerCurrY - lng3dBackLayerPrevY) to the current one. Its
                            ' height is negative when the line rises, so rc.Right and rc.Bottom
                            ' always give the current point's screen position.
                            rc = New RectangleF(lngX - k, lng3dBackLayerCurrY - lng3dBackLayerPrevY, k, lng3dBackLayerPrevY - lngY)

                            ' Draw line area.
                            Dim la As New Line3dRenderer(_g, rc, sng3dBackLayerSlantX, sng3dBackLayerSlantY, r, oColorFrom, oColorTo)

                        Else
                            ' The first point has no segment yet. A 1 pixel high rectangle still
                            ' gives rc.Right and rc.Bottom at the point, one pixel below it, for
                            ' the caption.
                            rc = New RectangleF(lngX - k, lng3dBackLayerCurrY - lngY, k, 1)
                        End If

                        ' Draw Values.
                        If m_blnShowValues Or m_blnHotSpots Then
                            ' dY0 is the anchor on the point itself, while dY is where the label
                            ' sits.
                            Dim dY0 As Double = rc.Bottom
                            Dim dY As Double
                            ' A rising line gets its caption 15 px above the point. Otherwise the
                            ' caption goes below it and also clears the full 3D depth m_sngSlantY.
                            If lngY > lng3dBackLayerPrevY Then
                                dY = rc.Bottom - 15
                            Else
                                dY = rc.Bottom + m_sngSlantY + 15
                            End If
                            ' Captions pushed outside r are pulled back 25 px inside its top or
                            ' bottom edge.
                            If dY < r.Top Then
                                dY = r.Top + 25
                            ElseIf dY > r.Bottom Then
                                dY = r.Bottom - 25
                            End If
                            m_vcc.AddCaption(New ValueCaption(i, intValuePos, rc.Right, dY, objValue, rc.Right, dY0))

                        End If

                        ' A null value keeps the previous height but still advances X, so the next
                        ' segment starts at the last non-null height.
                        lng3dBackLayerPrevY = lngY

                    End If

                Catch ex As Exception

                End Try

                ' Increase lngX and intValuePos.
                lngX = lngX + k
                intValuePos = intValuePos + 1

            Next

        Next
        ' Draw 3d grid borders.
        m_DrawGrid3d_End(r)

        ' Draw back 3d grid.
        m_DrawGrid3d_Box(r)

        sf.Dispose()

    End Sub
    ''' <summary>
    ''' Draws the accumulated series as 3D area slices, from back to front.
    ''' </summary>
    Private Sub m_DrawStackedAreaGraph3d(ByVal r As Rectangle)

        ' Local variables.
        Dim i As Long, j As Long, k As Long, lngX As Long, lngY As Long, lngY_prev As Long
        ' lngY_Depth is this series' baseline after the back-layer correction. Heights are
        ' measured upward from it.
        Dim lngY_Depth As Long
        Dim oColorFrom As Color, oColorTo As Color, oColorBorder As Color, oColorHot As Color
        Dim objValue As Object
        Dim sng3dBackLayerSlantX#, sng3dBackLayerSlantY#

        ' Create a StringFormat object with the formatting parameters.
        Dim sf As New StringFormat

        ' Draw grid.
        Dim arrPoints(3) As PointF
        Dim iPos As Long, iValuePos As Long

        ' With no X values nothing is drawn, not even the grid.
        If m_lngNumX = 0 Then Exit Sub
        j = UBound(m_arrSeries)

        ' Calculate X points.
        k = CLng((r.Width - m_sngSlantX) / Math.Max(m_lngNumX - 1, 1))

        ' Draw 3D Grid With Values.
        m_DrawGrid3d_Start(r, k, True)

        ' Initialize center StringFormat.
        sf.Alignment = StringAlignment.Center

        ' Draw format flags.
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Calculate slant for back layer. The x component is used to draw the x from left to right.
        ' The -y component is used to draw the space between layers from top to bottom.
        sng3dBackLayerSlantX = m_sngSlantX / (j + 1)
        sng3dBackLayerSlantY = m_sngSlantY / (j + 1)

        ' Iterate to each serie from back to front.
        For i = j To 0 Step -1

            ' Calculate initial X position for each serie.
            lngX = CLng(r.Left + m_sngSlantX)
            lngX = CLng(lngX - ((j - i + 1) * m_sngSlantX / (j + 1)))

            ' Calculate center ordinate.
            lngY_Depth = CLng(r.Bottom - m_sngSlantY - m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY))

            ' Correct the back level.
            lngY_Depth = CLng(lngY_Depth + ((j - i + 1) * m_sngSlantY / (j + 1)))

            ' Set previous value.
            lngY_prev = -1

            ' Color value.
            iValuePos = 0

            ' Iterate to each value of the serie.
            For Each objValue In m_arrSeriesAcum(i)

                Try

                    ' Check if the item is not null.
                    If Not objValue Is Nothing Then

                        ' Calculate first color.
                        m_CalculateColorRampFromItem(i, iValuePos, oColorFrom, oColorTo, oColorBorder, oColorHot, False, 0.2)

                        ' Get Y.
                        lngY = CLng((objValue - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY) - (m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY)))

                        ' Calculate rectangle.
                        If lngY_prev <> -1 Then

                            ' The quad goes from the baseline up to the previous height, across to
                            ' the current height and back down. Starting at lngX - k - 1 makes it
                            ' overlap the previous slice by one pixel.
                            arrPoints(0) = New PointF(lngX - k - 1, lngY_Depth)
                            arrPoints(1) = New PointF(lngX - k - 1, lngY_Depth - lngY_prev)
                            arrPoints(2) = New PointF(lngX, lngY_Depth - lngY)
                            ' Index 0 only records a height, so the first slice drawn is at index
                            ' 1 and the last at m_lngNumX - 1. These two tests flag those slices
                            ' to the renderer.
                            arrPoints(3) = New PointF(lngX, lngY_Depth)

                            ' Draw line area.
                            Dim la As New Area3dRenderer(_g, arrPoints, sng3dBackLayerSlantX, sng3dBackLayerSlantY _
             , r, oColorFrom, oColorTo, iValuePos = 1, iValuePos = (m_lngNumX - 1))

                        End If

                        ' Draw Values.
                        If m_blnShowValues Or m_blnHotSpots Then
                            iPos = lngY
                            If iPos < 0 Then
                                ' Draws the values over the 3d base plane.
                                m_vcc.AddCaption(New ValueCaption(i, iValuePos, lngX, lngY_Depth - lngY + 10, objValue, lngX, lngY_Depth - lngY))
                            Else
                                ' Draws the values over the 3d series lines.
                                m_vcc.AddCaption(New ValueCaption(i, iValuePos, lngX, lngY_Depth - lngY - 10, objValue, lngX, lngY_Depth - lngY))
                            End If
                        End If

                        ' Null values leave the previous height in place but still advance X.
                        lngY_prev = lngY

                    End If

                    ' Increase lngX and iValuePos.
                    lngX = lngX + k
                    ' Here the position is 0-based, unlike the line chart.
                    iValuePos = iValuePos + 1

                Catch ex As Exception

                End Try

            Next

        Next

        ' Draw 3d grid borders.
        m_DrawGrid3d_End(r)

        ' Draw back 3d grid.
        m_DrawGrid3d_Box(r)

        sf.Dispose()

    End Sub
    ''' <summary>
    ''' Draws the accumulated values as 3D cylinders, with all negative values first and then the
    ''' non-negative ones.
    ''' </summary>
    Private Sub m_DrawCylinderGraph3D(ByVal r As Rectangle)

        ' Local variables.
        Dim h As Integer, i As Integer, j As Integer, k As Long, lngX As Long, lngY As Long, lngY_prev As Long
        Dim intValuePos As Integer
        Dim rc As RectangleF
        Dim oColorFrom As Color, oColorTo As Color, oColorBorder As Color, oColorHot As Color
        Dim objValue As Object

        ' Create a StringFormat object with the formatting parameters.
        Dim sf As New StringFormat

        ' Each cylinder fills one slot, so the width is split by m_lngNumX and not by m_lngNumX -
        ' 1 as in the point charts.
        If m_lngNumX = 0 Then Exit Sub
        j = UBound(m_arrSeries)

        ' Calculate width and X points.
        k = CLng((r.Width - m_sngSlantX) / m_lngNumX)

        ' Draw 3d Grid
        Dim sngThick As Double = m_sngCalcThickness(m_sngSlantX)
        ' This is the per-series depth step, taken from the total vertical slant.
        Dim sngSlantY As Double = m_sngSlantY / (j + 1)
        m_DrawGrid3d_Start(r, k, True)

        ' Initialize center StringFormat.
        sf.Alignment = StringAlignment.Center

        ' Draw format flags.
        sf.FormatFlags = StringFormatFlags.NoWrap

        'Draw two loops. First, draws the negative values. Second, draws the non-negative values.
        For h = 0 To 1

            ' Iterate to each serie from back to front.
            For i = j To 0 Step -1

                ' Calculate initial X position for each serie.
                lngX = CLng(r.Left + m_sngSlantX)
                lngX = CLng(lngX - ((j - i + 1) * m_sngSlantX / (j + 1)))

                ' Calculate center ordinate.
                lngY = CLng(r.Bottom - m_sngSlantY - m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY))

                ' Correct the back level.
                lngY = CLng(lngY + ((j - i + 1) * m_sngSlantY / (j + 1)))

                ' This is reset for every series in both passes.
                intValuePos = 0

                ' Iterate to each value of the serie.
                For Each objValue In m_arrSeriesAcum(i)

                    Try

                        ' Check if the item is not null.
                        If Not objValue Is Nothing Then

                            ' Calculate first color.
                            m_CalculateColorRampFromItem(i, intValuePos, oColorFrom, oColorTo, oColorBorder, oColorHot, False, 0.2)

                            ' Get Y.
                            lngY_prev = CLng((objValue - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY) - (m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum * (r.Height - m_sngSlantY)))

                            ' If the value represent zero, covert attribute to 1.
                            If lngY_prev = 0 Then lngY_prev = 1

                            ' If result is negative or positive.
                            If (lngY_prev < 0 And h = 0) Or (lngY_prev >= 0 And h > 0) Then

                                ' Calculate rectangle.
                                If lngY_prev < 0 Then

                                    ' A negative height grows down from the baseline. A height of
                                    ' -40 covers lngY to lngY + 40, and its caption goes 10 px
                                    ' below that.
                                    rc = New RectangleF(lngX, lngY, k, -lngY_prev)

                                    ' Draw cylinder.
                                    Dim cr As New Cylinder3dRenderer(_g, rc, sngThick, sngSlantY, m_arrSeriesColor(i))

                                Else

                                    ' A non-negative height grows up from the baseline. Zero was
                                    ' raised to 1 above, so a zero value draws a 1 pixel cylinder
                                    ' in the second pass.
                                    rc = New RectangleF(lngX, lngY - lngY_prev, k, lngY_prev)

                                    ' Draw cylinder.
                                    Dim cr As New Cylinder3dRenderer(_g, rc, sngThick, sngSlantY, m_arrSeriesColor(i))

                                End If

                                ' Draw Values.
                                If m_blnShowValues Or m_blnHotSpots Then

                                    ' Define the caption angle and the center of the caption.
                                    If lngY_prev < 0 Then
                                        ' Draws the values below the 3d base plane.
                                        m_vcc.AddCaption(New ValueCaption(i, intValuePos, rc.Left + rc.Width / 2, rc.Top - lngY_prev + 10, CSng(objValue)))
                                    Else
                                        ' Draws the values over the 3d series cylinders.
                                        m_vcc.AddCaption(New ValueCaption(i, intValuePos, rc.Left + rc.Width / 2, rc.Top - 10, CSng(objValue)))
                                    End If

                                End If

                            End If

                        End If

                        ' Increase lngX.
                        lngX = lngX + k

                    Catch ex As Exception
                    End Try

                    ' The position advances even when a value is null or throws, so colours and
                    ' captions stay tied to the item index.
                    intValuePos = intValuePos + 1

                Next

            Next

            ' Draw 3d grid borders.
            If h = 0 Then
                ' This is drawn between the two passes, so grid borders cover the negative
                ' cylinders and the non-negative cylinders cover the borders.
                m_DrawGrid3d_End(r)
            End If

        Next

        ' Draw back 3d grid.
        m_DrawGrid3d_Box(r)

        sf.Dispose()

    End Sub

#End Region

End Class
End Namespace
