' Keeps a list of extra markers placed at chart data coordinates, draws them with optional labels
' over the chart image, and leaves a fading trace line behind markers flagged for it. SetMarker
' fills and grows the list. DrawAdditionalMarkers snapshots the chart image into a buffer, and
' QuickRefresh later repaints from that buffer and redraws only the markers, so markers can move
' without a full chart refresh. Each draw stores every visible marker's screen position, which
' MouseMoveTest hit-tests to raise enter and exit events. Trace points go into a fixed-size ring
' of timestamped points, and each segment fades with age and with distance from the newest point.
Imports System.ComponentModel

Namespace CrossingChartsLibrary
    ''' <summary>
    ''' One marker in chart data coordinates; a New instance has visible False and size zero, so the
    ''' filler entries that SetMarker adds are not drawn.
    ''' </summary>
    Public Class AdditionalMarker
        Public x, y, z As Double
        Public style As STYLEPOINT
        Public color As Color
        Public size As Single
        Public visible As Boolean

        ''' <summary>
        ''' Written by m_DrawAdditionalMarkers on each draw and read by MouseMoveTest as the centre
        ''' of the hit circle.
        ''' </summary>
        <Description("Gets the position of the marker once it has been drawn. Only available after marker has been drawn.")> Public screenPosition As Point

        ' Label
        Public labelFont As Font
        Public labelOffset As Point
        Public labelVisible As Boolean
        Public labelTextColor As Color
        Public labelBackgrounColor As Color
        Public labelOutlineColor As Color
        Public label As String
        Public labelShadowOffset As Integer
        Public labelShadowColor As Color
        Public labelMaxWidth, labelMinWidth As Integer
        Public labelAlignment As StringAlignment = StringAlignment.Center
        Public labelPosition As MARKER_LABEL_POSITION = MARKER_LABEL_POSITION.AUTOMATIC

        <Description("Gets the rectangle of the label once it has been drawn. Only available after label has been drawn.")> Public labelScreenRect As RectangleF

        ''' <summary>
        ''' A point is only recorded while the chart's TraceLineEnabled is also set.
        ''' </summary>
        <Description("Set to true to make the trace line follow this marker")> Public traceLine As Boolean

        ''' <summary>
        ''' Sets every label field except the width limits, alignment and position, and turns
        ''' labelVisible on, so the label shows on the next draw at the offset from the marker's
        ''' screen point.
        ''' </summary>
        Public Sub SetLabel(ByVal text As String, ByVal font As System.Drawing.Font, ByVal offsetX As Integer, ByVal offsetY As Integer, ByVal textColor As System.Drawing.Color, ByVal backgroundColor As System.Drawing.Color, ByVal outlineColor As System.Drawing.Color, ByVal shadowOffset As Integer, ByVal shadowColor As System.Drawing.Color)
            label = text
            labelFont = font
            labelOffset = New Point(offsetX, offsetY)
            labelVisible = True
            labelTextColor = textColor
            labelBackgrounColor = backgroundColor
            labelOutlineColor = outlineColor
            labelShadowOffset = shadowOffset
            labelShadowColor = shadowColor
        End Sub
    End Class

    ''' <summary>
    ''' Owns the marker list and the trace-line ring for one chart, and draws both onto that chart's
    ''' graphics.
    ''' </summary>
    Public Class AdditionalMarkersManager
        Private m_arrAdditionalMarkers As List(Of AdditionalMarker)
        Public chart As CrossingCharts

        Public Event OnMouseEnterAdditionalMarker(ByRef marker As AdditionalMarker, ByVal g As CustomGraphics)
        Public Event OnMouseExitAdditionalMarker(ByRef marker As AdditionalMarker, ByVal g As CustomGraphics)

        Private bufferBitmap As Bitmap
        Private isGettingBufferedImage As Boolean

        ''' <summary>
        ''' The ring is sized from TraceLineLength here, and TraceLineAddPoint resizes it later if
        ''' that length changes.
        ''' </summary>
        Public Sub New(ByVal chart As CrossingCharts)
            Me.chart = chart
            'CREAR ARRAY DE POSICIONES PARA TRAZO DE LINEA
            ReDim traceLinePoints(chart.TraceLineLength - 1)

            ' Clean
            TraceLineClear()
        End Sub


        ''' <summary>
        ''' Replacing the whole list refreshes the chart at once, while Clear and SetMarker change
        ''' markers without a redraw.
        ''' </summary>
        Property AdditionalMarkers() As List(Of AdditionalMarker)
            Get
                Return m_arrAdditionalMarkers
            End Get
            Set(ByVal value As List(Of AdditionalMarker))
                m_arrAdditionalMarkers = value
                chart.RefreshChart()
            End Set
        End Property

        ''' <summary>
        ''' Places a marker on an existing data item by copying the item's first three values as x,
        ''' y and z, then passing them to the coordinate overload.
        ''' </summary>
        Public Function SetMarker(ByVal markerIndex As Integer, ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal style As STYLEPOINT, ByVal color As Color, ByVal size As Single, ByVal visible As Boolean) As AdditionalMarker
            Dim x, y, z As Double
            x = chart.Series(serieIndex)(itemIndex)(0)
            y = chart.Series(serieIndex)(itemIndex)(1)
            z = chart.Series(serieIndex)(itemIndex)(2)

            Return SetMarker(markerIndex, x, y, z, style, color, size, visible)
        End Function

        Public Sub Clear()
            If Not m_arrAdditionalMarkers Is Nothing Then
                m_arrAdditionalMarkers.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Grows the list with default, invisible markers until markerIndex exists, then overwrites
        ''' only position and appearance, so label settings and traceLine on a reused marker are
        ''' kept. For example, markerIndex 3 on an empty list adds four markers and returns the
        ''' fourth. The returned instance is the stored one, so later changes to it show on the next
        ''' draw.
        ''' </summary>
        Public Function SetMarker(ByVal markerIndex As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal style As STYLEPOINT, ByVal color As Color, ByVal size As Single, ByVal visible As Boolean) As AdditionalMarker
            'INICIALIZAMOS EL ARRAY
            If m_arrAdditionalMarkers Is Nothing Then
                m_arrAdditionalMarkers = New List(Of AdditionalMarker)
            End If

            While markerIndex >= m_arrAdditionalMarkers.Count
                m_arrAdditionalMarkers.Add(New AdditionalMarker)
            End While

            Dim m As AdditionalMarker = m_arrAdditionalMarkers(markerIndex)

            'ACTUALIZAR VALORES
            m.x = x
            m.y = y
            m.z = z
            m.style = style
            m.color = color
            m.size = size
            m.visible = visible

            Return m
        End Function

        ''' <summary>
        ''' Disposes the old buffer and replaces it with a copy of the current chart image before
        ''' drawing markers, so QuickRefresh can restore this background instead of refreshing the
        ''' chart.
        ''' </summary>
        Public Sub DrawAdditionalMarkers()
            ClearBufferBitmap()
            bufferBitmap = CType(chart.Image.Clone, Bitmap)
            m_DrawAdditionalMarkers()
        End Sub

        ''' <summary>
        ''' The visible marker under the pointer at the last mouse move, Nothing when there was none.
        ''' </summary>
        Private mouseOverMarker As AdditionalMarker

        ''' <summary>
        ''' Called on each mouse move of the chart. A visible marker is under the pointer within half
        ''' its size of its screen position. Leaving a marker raises OnMouseExitAdditionalMarker and
        ''' coming onto one raises OnMouseEnterAdditionalMarker, once each, with the chart's graphics.
        ''' </summary>
        Friend Sub MouseMoveTest(ByVal x As Integer, ByVal y As Integer)
            Dim hit As AdditionalMarker = Nothing
            If m_arrAdditionalMarkers IsNot Nothing Then
                For Each m As AdditionalMarker In m_arrAdditionalMarkers
                    Dim dx As Single = m.screenPosition.X - x, dy As Single = m.screenPosition.Y - y
                    ' Squared distances avoid a square root: size 10 gives a limit of 25, so a
                    ' pointer 3 and 4 pixels away (9 + 16) still hits. When markers overlap, the
                    ' first in list order wins.
                    If m.visible AndAlso dx * dx + dy * dy <= m.size * m.size / 4 Then hit = m : Exit For
                Next
            End If
            ' Staying on the same marker, or on none, raises nothing and skips the repaint.
            If hit Is mouseOverMarker Then Exit Sub
            If mouseOverMarker IsNot Nothing Then RaiseEvent OnMouseExitAdditionalMarker(mouseOverMarker, chart._g)
            mouseOverMarker = hit
            If hit IsNot Nothing Then RaiseEvent OnMouseEnterAdditionalMarker(hit, chart._g)
            chart.Invalidate()
        End Sub

        ''' <summary>
        ''' Disposing before dropping the reference frees the bitmap's GDI+ resources at once, not
        ''' at garbage collection.
        ''' </summary>
        Private Sub ClearBufferBitmap()
            If (Not bufferBitmap Is Nothing) Then
                bufferBitmap.Dispose()
                bufferBitmap = Nothing
            End If
        End Sub

#Region "Trace line"
        ''' <summary>
        ''' Ring of trace points; tlPointIndex is the next slot to write, which is also the oldest
        ''' entry once the ring has wrapped.
        ''' </summary>
        Dim traceLinePoints() As TraceLinePoint
        Dim tlPointIndex As Integer
        ''' <summary>
        ''' The last point added, used to drop repeats when a traced marker has not moved.
        ''' </summary>
        Dim traceLineLastPoint As PointF

        ''' <summary>
        ''' startTime drives the fade, and valid marks slots written since the last TraceLineClear.
        ''' </summary>
        Public Structure TraceLinePoint
            Public p As PointF
            Public startTime As DateTime
            Public valid As Boolean
        End Structure

#End Region

        ''' <summary>
        ''' Draws the selection highlight first, then the trace line, then markers on top of it.
        ''' With no list, or while QuickRefresh is capturing its buffer, only the highlight is
        ''' drawn, so that snapshot holds no markers.
        ''' </summary>
        Public Sub m_DrawAdditionalMarkers()
            chart.DrawHighlightSelection()

            If (Not m_arrAdditionalMarkers Is Nothing) AndAlso (Not isGettingBufferedImage) Then

                'DIBUJAR LINEA DE VUELO (SI ES NECESARIO)
                If chart.blnRefreshTraceLine Then
                    ' The flag stays True while the last trace draw found visible segments or a
                    ' traced marker added a point, so a fully faded line is no longer drawn.
                    m_DrawTraceLine()
                End If

                'DIBUJAR MARCADORES ADICIONALES
                Dim i As Integer, j As Integer
                Dim currMarker As AdditionalMarker
                Dim pt As Point
                j = m_arrAdditionalMarkers.Count - 1

                Dim traceLineEn As Boolean = chart.TraceLineEnabled

                For i = 0 To j
                    currMarker = m_arrAdditionalMarkers(i)
                    If currMarker.visible Then
                        ' The screen point is recomputed on every draw from the marker's data
                        ' values.
                        pt = chart.GetScreenPositionByXYZValues(currMarker.x, currMarker.y, currMarker.z)
                        chart.DrawPoint(pt.X, pt.Y, currMarker.style, currMarker.color, currMarker.size)
                        currMarker.screenPosition = pt

                        'DrawLabel
                        If currMarker.labelVisible Then
                            currMarker.labelScreenRect = chart.DrawLabel(currMarker.label, pt, currMarker.labelOffset.X, currMarker.labelOffset.Y, currMarker.labelFont, currMarker.labelTextColor, currMarker.labelBackgrounColor, currMarker.labelOutlineColor, currMarker.labelShadowOffset, currMarker.labelShadowColor, currMarker.labelMinWidth, currMarker.labelMaxWidth, currMarker.labelAlignment, currMarker.labelPosition)
                        End If

                        ' The point is added after the line was drawn, so it appears on the next
                        ' draw, and setting the flag makes that next draw paint the line.
                        If traceLineEn And currMarker.traceLine Then
                            TraceLineAddPoint(pt)
                            chart.blnRefreshTraceLine = True
                        End If

                    End If
                Next

            End If
        End Sub

        Public Sub QuickRefresh()

            ' The first call refreshes the chart with markers suppressed and keeps a clone as the
            ' background. Later calls only blit that clone, so just markers, selection and tooltip
            ' are redrawn.
            If bufferBitmap Is Nothing Then
                isGettingBufferedImage = True
                chart.RefreshChart()
                isGettingBufferedImage = False
                bufferBitmap = CType(chart.Image.Clone, Bitmap)
            Else
                chart._g.g.DrawImageUnscaled(bufferBitmap, 0, 0)
            End If

            ' Markers are drawn at QualityMarkers, and the chart's own quality is restored before
            ' Invalidate repaints the control.
            chart.ToggleQuality(chart.QualityMarkers)

            'TAL CUAL SE DIBUJA EL MARCADOR ADICIONAL
            m_DrawAdditionalMarkers()

            chart.RefreshSelectionAndTooltip()

            chart.ToggleQuality(chart.Quality)
            chart.Invalidate()
        End Sub

        ''' <summary>
        ''' Only marks slots invalid. The write index and last point are kept, so a marker that has
        ''' not moved adds no new point until it moves.
        ''' </summary>
        Public Sub TraceLineClear()
            Dim i As Integer
            For i = 0 To traceLinePoints.Length - 1
                traceLinePoints(i).valid = False
            Next
        End Sub

        Public Sub TraceLineAddPoint(ByVal point As PointF)
            ' PointF equality compares both coordinates exactly, so any movement records a point.
            If Not point = traceLineLastPoint Then
                traceLineLastPoint = point
                ' If TraceLineLength changed, ReDim Preserve keeps the slots that still fit and
                ' writing restarts at slot 0, so ring order is not kept across a resize.
                If traceLinePoints.Length <> chart.TraceLineLength Then
                    'REDIMENSIONAR 
                    ReDim Preserve traceLinePoints(chart.TraceLineLength - 1)
                    tlPointIndex = 0
                End If
                traceLinePoints(tlPointIndex).p = point
                traceLinePoints(tlPointIndex).startTime = Now
                traceLinePoints(tlPointIndex).valid = True
                tlPointIndex += 1
                ' Wrapping overwrites the oldest point; with length 5 the sixth point goes to slot
                ' 0.
                If tlPointIndex >= traceLinePoints.Length Then
                    tlPointIndex = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Walks the ring from oldest to newest and draws a segment between each pair of valid
        ''' neighbouring slots, with an alpha made from its age and its position in the ring.
        ''' </summary>
        Public Sub m_DrawTraceLine()
            Dim i As Integer, max As Integer
            max = traceLinePoints.Length - 1

            Dim pen As New Pen(chart.TraceLineColor, chart.TraceLineWidth)
            Dim anyVisiblePointFound As Boolean = False

            Dim sq As Single = chart.TraceLineMaxStepDistance * chart.TraceLineMaxStepDistance

            ' With tlPointIndex 3 and length 10 (max 9), i = 1 joins slots 3 and 4, and i = 9
            ' gives p1 = 12 - 10 = 2 and p0 = 1, the newest pair. A length of 1 draws nothing.
            For i = 1 To max
                Dim p1 As Integer = tlPointIndex + i
                Dim p0 As Integer
                If p1 >= traceLinePoints.Length Then
                    p1 = p1 - traceLinePoints.Length
                End If
                p0 = p1 - 1
                If p0 < 0 Then p0 = max

                If traceLinePoints(p1).valid AndAlso traceLinePoints(p0).valid Then

                    Dim dif As TimeSpan = Now - traceLinePoints(p1).startTime
                    Dim seconds As Single = CSng(dif.TotalSeconds)
                    If seconds < chart.TraceLineDuration Then
                        ' Opacity falls linearly with age and with distance from the newest
                        ' segment: with TraceLineDuration 2 s, age 0.5 s and i = max it is 0.75
                        ' (alpha CInt(191.25) = 191), and the same age at i = 3 of 9 gives 0.25.
                        Dim opacity As Single = 1.0! - (seconds / chart.TraceLineDuration)
                        opacity *= CSng(i) / CSng(max)
                        If opacity >= 0.01! Then
                            anyVisiblePointFound = True

                            ' A TraceLineMaxStepDistance of zero turns off the jump check.
                            ' Otherwise a segment longer than that distance is left out, but it
                            ' still counts as visible, so the line keeps refreshing.
                            If sq > 0 Then
                                Dim dx As Single = traceLinePoints(p1).p.X - traceLinePoints(p0).p.X
                                Dim dy As Single = traceLinePoints(p1).p.Y - traceLinePoints(p0).p.Y
                                If ((dx * dx) + (dy * dy)) > sq Then
                                    Continue For
                                End If
                            End If

                            ' Only alpha changes; the RGB comes from the pen, which started as
                            ' TraceLineColor.
                            pen.Color = Color.FromArgb(CInt(opacity * 255), CInt(pen.Color.R), CInt(pen.Color.G), CInt(pen.Color.B))
                            chart._g.g.DrawLine(pen, traceLinePoints(p1).p, traceLinePoints(p0).p)
                        End If
                    End If
                End If

            Next

            pen.Dispose()
            ' False once every segment has faded below 0.01, which stops trace-line redraws until
            ' a traced marker adds a point.
            chart.blnRefreshTraceLine = anyVisiblePointFound

        End Sub

    End Class
End Namespace
