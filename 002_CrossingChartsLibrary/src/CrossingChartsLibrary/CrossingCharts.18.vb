Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary

    Partial Public Class CrossingCharts
        Inherits System.Windows.Forms.UserControl
        Implements ICloneable

        'custom graphics object, use it for all drawing operations


        Friend Sub DrawPoint(ByVal p As PointF, ByVal serie As Integer)
            DrawPoint(p.X, p.Y, serie)
        End Sub

        Friend Sub DrawPoint(ByVal posx As Double, ByVal posy As Double, ByVal serie As Integer)

            Dim style As STYLEPOINT = m_PointStyle
            ' The per-series style overrides m_PointStyle only when the array reaches this index.
            If m_SeriesPointStyle IsNot Nothing AndAlso UBound(m_SeriesPointStyle) >= serie Then style = m_SeriesPointStyle(serie)

            'Comprobamos el ancho del punto
            Dim pointsize As Double
            If style = STYLEPOINT.STYLEPOINT_SQUARE Then
                'Al dibujar un punto con forma en el rectangulo, al traducirse, siempre pone dos veces el grosor.
                'Por otro lado, cuando se dibuja el incremento 0, el ancho es de 1, no de 0, y por tanto solo se pone una vez
                pointsize = 1
            Else
                pointsize = m_PointSize
                If Not m_SeriesPointSize Is Nothing AndAlso UBound(m_SeriesPointSize) >= serie Then pointsize = m_SeriesPointSize(serie)
            End If

            'Buscamos el color del punto
            Dim col As Color
            Dim PointFoundColor As Boolean = False
            If Not m_SeriesPointColor Is Nothing AndAlso UBound(m_SeriesPointColor) >= serie Then
                col = m_SeriesPointColor(serie)
                PointFoundColor = True
            End If
            ' And evaluates both sides, so m_arrSeriesColor must be allocated even when a point
            ' colour was already found. If neither array covers serie, col stays the default
            ' Color.
            If Not PointFoundColor And UBound(m_arrSeriesColor) >= serie Then
                col = m_arrSeriesColor(serie)
            End If

            DrawPoint(posx, posy, style, col, pointsize)
        End Sub

        Friend Sub DrawPoint(ByVal posx As Double, ByVal posy As Double, ByVal style As STYLEPOINT, ByVal col As Color, _
                             ByVal pointSize As Double)
            ' Rectangle takes integers, so the half-size corners are rounded. With posx = 10 and
            ' size 5, x = 7.5 rounds to 8. The triangles use PointF and keep fractional corners.
            Dim rect As New Rectangle(posx - pointSize / 2.0, posy - pointSize / 2.0, pointSize, pointSize)
            Select Case style
                Case STYLEPOINT.STYLEPOINT_SQUARE_FILLED
                    Using br As New SolidBrush(col)
                        _g.FillRectangle(br, rect)
                    End Using
                    ' Filled markers get the shared black outline. Outline-only markers below are
                    ' drawn in the series colour.
                    _g.DrawRectangle(m_penBlack, rect)

                Case STYLEPOINT.STYLEPOINT_CIRCLE_FILLED
                    Using br As New SolidBrush(col)
                        _g.FillEllipse(br, rect)
                    End Using
                    _g.DrawEllipse(m_penBlack, rect)

                Case STYLEPOINT.STYLEPOINT_TRIANGLE_FILLED
                    Dim triangulo() As PointF = {New PointF(posx, posy - pointSize / 2.0), _
                                                 New PointF(posx + pointSize / 2.0, posy + pointSize / 2.0), _
                                                 New PointF(posx - pointSize / 2.0, posy + pointSize / 2.0)}
                    Using br As New SolidBrush(col)
                        _g.FillPolygon(br, triangulo)
                    End Using
                    _g.DrawPolygon(m_penBlack, triangulo)

                Case STYLEPOINT.STYLEPOINT_SQUARE
                    Using pen As New Pen(col)
                        _g.DrawRectangle(pen, rect)
                    End Using

                Case STYLEPOINT.STYLEPOINT_CIRCLE
                    Using pen As New Pen(col)
                        _g.DrawEllipse(pen, rect)
                    End Using

                Case STYLEPOINT.STYLEPOINT_TRIANGLE
                    Dim triangulo() As PointF = {New PointF(posx, posy - pointSize / 2.0), _
                                                 New PointF(posx + pointSize / 2.0, posy + pointSize / 2.0), _
                                                 New PointF(posx - pointSize / 2.0, posy + pointSize / 2.0)}
                    Using pen As New Pen(col)
                        _g.DrawPolygon(pen, triangulo)
                    End Using

            End Select
        End Sub

        Friend Function DrawLabel(ByVal label As String, ByVal position As PointF, ByVal font As Font, _
                                  ByVal textColor As Color, ByVal backgroundColor As Color, ByVal outlineColor As Color, _
                                  ByVal shadowOffset As Integer, ByVal shadowColor As Color) As RectangleF
            Return DrawLabel(label, position, 0.0F, 0.0F, font, textColor, backgroundColor, outlineColor, _
                             shadowOffset, shadowColor, 0.0F, 0.0F, StringAlignment.Center, MARKER_LABEL_POSITION.AUTOMATIC)
        End Function

        Friend Function DrawLabel(ByVal label As String, ByVal position As PointF, ByVal offsetX As Single, ByVal offsetY As Single, ByVal font As Font, _
                                  ByVal textColor As Color, ByVal backgroundColor As Color, ByVal outlineColor As Color, _
                                  ByVal shadowOffset As Integer, ByVal shadowColor As Color, _
                                  ByVal minWidth As Single, ByVal maxWidth As Single, _
                                  ByVal textAlignment As StringAlignment, ByVal labelPosition As MARKER_LABEL_POSITION) As RectangleF

            'Calculamos el tamaño del texto
            Dim sf As StringFormat
            sf = New StringFormat
            sf.Alignment = textAlignment
            sf.LineAlignment = StringAlignment.Near

            Dim stringSize As SizeF
            ' A positive maxWidth wraps the text at that width. Otherwise the text is measured on
            ' a single line.
            If maxWidth > 0 Then
                stringSize = _g.MeasureString(label, font, New Size(maxWidth, 200), sf)
            Else
                stringSize = _g.MeasureString(label, font)
            End If
            ' minWidth only widens the box; it never narrows it.
            If stringSize.Width < minWidth Then stringSize.Width = minWidth

            'Poner el marco alrededor
            Dim backSize As New SizeF(stringSize.Width + 4.0F, stringSize.Height + 2.0F)

            'Mover la posición en función del sitio que tengamos
            If labelPosition = MARKER_LABEL_POSITION.AUTOMATIC And _
               position.X + stringSize.Width + offsetX > m_rectChart.Width Or labelPosition = MARKER_LABEL_POSITION.ALWAYS_LEFT Then
                ' This places the box's right edge offsetX left of the anchor. For example, with X
                ' = 300, text width 50 (box 54) and offset 5 in a chart 320 wide, 355 > 320, so X
                ' becomes 241.
                position.X -= backSize.Width + offsetX
            Else
                position.X += offsetX
            End If
            position.Y += offsetY

            'Dibujar la sombra
            If shadowOffset > 0 Then
                Dim rectSombra As New RectangleF(position, backSize)
                rectSombra.Offset(shadowOffset, shadowOffset)
                _g.FillRoundedRectangle(rectSombra, 5, Color.FromArgb(128, shadowColor), shadowColor)
            End If

            'Dibujar el rectangulo
            Dim rectTexto As RectangleF = New RectangleF(position, backSize)
            _g.FillRoundedRectangle(rectTexto, 8, outlineColor, backgroundColor)

            'Dibujar el texto
            Dim rectReal As New RectangleF(position, stringSize)
            If sf.LineAlignment = StringAlignment.Near Then
                ' The 2-pixel offset centres the text horizontally within the 4-pixel padding. The
                ' 2 pixels of extra height all go above the text.
                rectReal.Offset(2, 2)
            Else
                rectReal.Offset(0, 2)
            End If
            Using textBrush As New SolidBrush(textColor)
                _g.DrawString(label, font, textBrush, rectReal, sf)
            End Using

            'Devolvemos esta medida
            Return rectReal
        End Function

        Protected Sub m_CalculateColorRampFromItem(ByRef serieIndex As Integer, ByRef itemIndex As Integer, ByRef c1 As Color, ByRef c2 As Color, ByRef c1a As Color, ByRef c2a As Color, Optional ByRef blnSombraTransparente As Boolean = True, Optional ByRef percentage As Double = 0.2)
            'Buscamos el color base para dibujarlo
            Dim col As Color
            ' Pie and Gantt styles colour by item index when m_arrSeriesColor is long enough.
            ' Otherwise m_arrSeriesColor must hold serieIndex.
            If (m_blnIsPie() Or m_lngStyle = STYLE2D3D.STYLE2D_GANTT) And m_arrSeriesColor.Length > itemIndex Then 'Si es una grafica mixta --> se debe elegir el color de cada item
                col = m_arrSeriesColor(itemIndex)
            Else
                col = m_arrSeriesColor(serieIndex)
            End If
            ' A per-item colour in m_ItemsColor overrides both of the choices above. Missing rows,
            ' short rows and entries that hold no colour (alpha 0) fall back to them.
            If IsArray(m_ItemsColor) Then
                If m_ItemsColor.Length > serieIndex Then
                    If m_ItemsColor(serieIndex) IsNot Nothing Then
                        If m_ItemsColor(serieIndex).Length > itemIndex AndAlso m_ItemsColor(serieIndex)(itemIndex).A > 0 Then
                            col = m_ItemsColor(serieIndex)(itemIndex)
                        End If
                    End If
                End If
            End If

            'Calculamos los colores
            If m_blnSolidColor Or percentage = 0 Then
                c1 = col
                c2 = c1
            Else
                c1 = ControlPaint.Dark(col, percentage)
                c2 = ControlPaint.Light(col, percentage)
            End If

            ' Shadow colours are darkened once more by the same percentage. Their alpha is always
            ' 128 or 255, whatever the base colour's alpha was.
            Dim c1s As Color = ControlPaint.Dark(c1, percentage)
            Dim c2s As Color = ControlPaint.Dark(c2, percentage)
            If blnSombraTransparente Then
                c1a = Color.FromArgb(128, c1s.R, c1s.G, c1s.B)
                c2a = Color.FromArgb(128, c2s.R, c2s.G, c2s.B)
            Else
                c1a = Color.FromArgb(255, c1s.R, c1s.G, c1s.B)
                c2a = Color.FromArgb(255, c2s.R, c2s.G, c2s.B)
            End If
        End Sub

        Protected Sub m_CalculateColorRampFromColor(ByVal color As Color, ByRef c1 As Color, ByRef c2 As Color, ByRef c1a As Color, ByRef c2a As Color, ByVal blnSombraTransparente As Boolean)
            ' This is the same ramp with a fixed 0.2 percentage. Here only m_blnSolidColor
            ' flattens it.
            If m_blnSolidColor Then
                c1 = color
                c2 = c1
            Else
                c1 = ControlPaint.Dark(color, 0.2F)
                c2 = ControlPaint.Light(color, 0.2F)
            End If
            Dim c1s As Color = ControlPaint.Dark(c1, 0.2F)
            Dim c2s As Color = ControlPaint.Dark(c2, 0.2F)
            If blnSombraTransparente Then
                c1a = Color.FromArgb(128, c1s.R, c1s.G, c1s.B)
                c2a = Color.FromArgb(128, c2s.R, c2s.G, c2s.B)
            Else
                c1a = Color.FromArgb(255, c1s.R, c1s.G, c1s.B)
                c2a = Color.FromArgb(255, c2s.R, c2s.G, c2s.B)
            End If
        End Sub


        Friend Sub ToggleQuality(ByVal newQuality As SmoothingMode)
            Dim g As Graphics = _g.g
            'Alternar la calidad de dibujado
            If g.SmoothingMode <> newQuality Then
                g.SmoothingMode = newQuality
            End If
            ' PixelOffsetMode is HighSpeed for every quality. Modes other than the three listed
            ' leave the text and interpolation settings unchanged.
            g.PixelOffsetMode = PixelOffsetMode.HighSpeed

            Select Case newQuality
                Case SmoothingMode.AntiAlias
                    'Cuando tiene antialias, siempre se dibuja todo
                    If g.TextRenderingHint <> System.Drawing.Text.TextRenderingHint.AntiAlias Then g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                    If g.InterpolationMode <> InterpolationMode.HighQualityBilinear Then g.InterpolationMode = InterpolationMode.HighQualityBilinear
                Case SmoothingMode.HighQuality
                    'Cuando tiene calidad alta, el dibujo se realiza sobre la memory.graphic, a baja calidad
                    'Esto quiere decir que el dibujo se realiza a baja calidad
                    'El antialias solamente se pone antes de insertarlo
                    If g.TextRenderingHint <> System.Drawing.Text.TextRenderingHint.ClearTypeGridFit Then g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
                    If g.InterpolationMode <> InterpolationMode.HighQualityBicubic Then g.InterpolationMode = InterpolationMode.HighQualityBicubic
                Case SmoothingMode.HighSpeed
                    If g.TextRenderingHint <> System.Drawing.Text.TextRenderingHint.SystemDefault Then g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
                    If g.InterpolationMode <> InterpolationMode.NearestNeighbor Then g.InterpolationMode = InterpolationMode.NearestNeighbor
            End Select
        End Sub

        <System.ComponentModel.Description("Gestiona todo el dibujado de cada una de las gráficas y compone el bitmap final")> _
        Private Sub m_RefreshComposite()

            'Comprobar que los gráficos están creados antes de nada
            Dim i As Integer, lngMaxYAxisLeft As Integer, lngMaxYAxisRight As Integer
            ' Item 1 of the 1-based collection is skipped both here and in the overlay loop. It
            ' contributes only to the axis-width maximum.
            For i = 2 To m_Charts.Count
                m_Charts(i).ValidateParameters()
            Next

            'Calculamos el tamaño del eje de las Yes para todos los gráficos
            If m_lngStyle < 100 Then
                '- En el modo composite, el eje de las Yes debe ser igual para todos los gráficos
                For i = 1 To m_Charts.Count
                    lngMaxYAxisLeft = Math.Max(CInt(m_Charts(i).YAxisCurrentWidth(STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT)), lngMaxYAxisLeft)
                    lngMaxYAxisRight = Math.Max(CInt(m_Charts(i).YAxisCurrentWidth(STYLEYAXISLOCATION.STYLEYAXISLOCATION_RIGHT)), lngMaxYAxisRight)
                Next
                m_YAxisLeftWidth = lngMaxYAxisLeft
                m_YAxisRightWidth = lngMaxYAxisRight
            End If

            ' This sets m_rectChart, which is copied to every overlay below, so it must run before
            ' the loop.
            m_RefreshGraph(True)
            '- En el modo composite, todos los gráficos internos tienen un tamalo distinto
            Dim lng As CrossingCharts
            For i = 2 To m_Charts.Count 'No podemos poner el numero inicial en otro sitio porque se pondria un bucle infinito
                '- Recalculamos los parámetros de cada gráfico
                lng = CType(m_Charts(i), CrossingCharts)

                ' AutoRefresh is turned off first, so unforced refreshes on the overlay are
                ' skipped while the host's layout, zoom, 3D bounds, angles and margins are copied.
                ' This makes every chart map values onto the same area.
                lng.AutoRefresh = False
                lng.CompositeMode = True
                lng.ChartInnerRectangle = m_rectChart
                lng.m_ZoomEnabled = m_ZoomEnabled
                lng.m_ZoomFactor = m_ZoomFactor
                lng.m_ZoomOffsetX = m_ZoomOffsetX
                lng.m_ZoomOffsetY = m_ZoomOffsetY
                lng.m_ZoomOffsetZ = m_ZoomOffsetZ
                lng.m_XYZ_minX = m_XYZ_minX
                lng.m_XYZ_maxX = m_XYZ_maxX
                lng.m_XYZ_minY = m_XYZ_minY
                lng.m_XYZ_maxY = m_XYZ_maxY
                lng.XAxisAngle = m_XYZ_XAngle
                lng.YAxisAngle = m_XYZ_YAngle
                lng.ZAxisAngle = m_XYZ_ZAngle
                lng.MarginLeft = m_intMarginLeft
                lng.MarginRight = m_intMarginRight
                lng.MarginTop = m_intMarginTop
                lng.MarginBottom = m_intMarginBottom
                ' Overlays never draw a legend of their own.
                lng.m_blnLegend = False
                ' Each overlay draws onto the host's Image, so all charts end up on one bitmap.
                m_Charts(i).RefreshChart(Me.Image)
            Next

            ' The control is repainted once, after every layer has been drawn.
            Me.Invalidate()
        End Sub

        Public Sub RefreshChart(ByVal canvas As Bitmap)
            ' The chart draws through a graphics context prepared for the canvas.
            Image = canvas
            m_RefreshGraph(canvas)
        End Sub

        <System.ComponentModel.Description("Refresco del gráfico; esta función llama a las demás")> _
        Private Sub m_RefreshGraph(Optional ByVal blnForce As Boolean = False)
            '(blnForce = true siempre que se trate de ejecutar desde la propiedad)
            'Procedimiento principal para el refresco de la gráfica sobre la imagen añadida

            'El autorefresh es un parámetro para que no se vuelva a dibujar cuando se están cambiando todos los valores a la vez
            If m_blnAutoRefresh Or blnForce Then
                Try
                    'Buscamos el tamaño del bitmap original
                    Dim width, heigth, w2, h2 As Integer
                    ' Each side is at least its two margins plus 60, so the plot area never
                    ' collapses to zero or a negative size.
                    width = Math.Max(Me.Width, m_intMarginLeft + m_intMarginRight + 60)
                    heigth = Math.Max(Me.Height, m_intMarginTop + m_intMarginBottom + 60)
                    ' Drawing is scaled from 72 dpi to m_lngResolution. For example, a width of
                    ' 400 at 144 gives 800 pixels. The result is rounded to Integer, so 401 at 96
                    ' gives 535.
                    w2 = width * m_lngResolution / 72 'Siempre se está trabajando a 72 dpi, que es el valor por defecto de los applet, y se multiplica por la resolución elegida
                    h2 = heigth * m_lngResolution / 72
                    'Comprobamos si el tamaño que queremos es diferente al que tenemos
                    If m_surface Is Nothing OrElse m_surface.Width <> w2 OrElse m_surface.Height <> h2 Then
                        m_ClipChartArea = False
                        m_surface = New Bitmap(w2, h2, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                        m_surface.SetResolution(m_lngResolution, m_lngResolution)
                        Me.PrepareGraphicsContext()
                    End If
                    m_RefreshGraph(m_surface)

                Catch ex As ApplicationException
                    Exit Sub 'No pintar nada
                End Try
            End If
        End Sub

        Private Sub m_ZoomApply()
            If m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Then
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.YAXIS_ONLY Then
                    ' Zoom narrows each range around its centre by the zoom factor; media is the
                    ' half-span. For example, with min = -10, max = 10, factor 2 and offset 0,
                    ' media = 10 and the range becomes -5..5. The new values overwrite the stored
                    ' range, so repeated calls compound.
                    Dim media As Double = (m_YAxisScaleMaximum - m_YAxisScaleMinimum) / 2.0
                    m_YAxisScaleMinimum = m_YAxisScaleMinimum - m_ZoomOffsetY + media - (media / m_ZoomFactor)
                    m_YAxisScaleMaximum = m_YAxisScaleMaximum - m_ZoomOffsetY - media + (media / m_ZoomFactor)
                End If
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.XAXIS_ONLY Then
                    ' X takes the half-span too. For example, with min = 0, max = 100 and factor
                    ' 2, media = 50 and the range becomes 25..75. The offset shifts both ends by
                    ' the same amount. A factor of 1 leaves only the shift, and a factor of 0
                    ' gives infinite limits.
                    Dim media As Double = (m_XAxisScaleMaximumNumeric - m_XAxisScaleMinimumNumeric) / 2.0
                    m_XAxisScaleMinimumNumeric = m_XAxisScaleMinimumNumeric - m_ZoomOffsetX + media - (media / m_ZoomFactor)
                    m_XAxisScaleMaximumNumeric = m_XAxisScaleMaximumNumeric - m_ZoomOffsetX - media + (media / m_ZoomFactor)
                End If

                m_DoCalc()

            ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Then
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.YAXIS_ONLY Then
                    Dim media As Double = (m_YAxisScaleMaximum - m_YAxisScaleMinimum) / 2.0
                    m_YAxisScaleMinimum = m_YAxisScaleMinimum - m_ZoomOffsetY + media - (media / m_ZoomFactor)
                    m_YAxisScaleMaximum = m_YAxisScaleMaximum - m_ZoomOffsetY - media + (media / m_ZoomFactor)
                End If
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.XAXIS_ONLY Then
                    ' The midpoint is kept in ticks, and each end is pulled toward it by the
                    ' factor. For example, a 10-day span with factor 2 becomes 5 days around the
                    ' same centre.
                    Dim media As Long = (m_XAxisScaleMaximumDateTime.Ticks + m_XAxisScaleMinimumDateTime.Ticks) / 2.0
                    ' One unit of m_ZoomOffsetX moves the dates by 1e12 ticks, which is 100,000
                    ' seconds at 100 ns per tick. New Date throws if the result falls outside the
                    ' Date range.
                    m_XAxisScaleMinimumDateTime = New Date(media - m_ZoomOffsetX * 1000000000000.0 - (media - m_XAxisScaleMinimumDateTime.Ticks) / m_ZoomFactor)
                    m_XAxisScaleMaximumDateTime = New Date(media - m_ZoomOffsetX * 1000000000000.0 + (m_XAxisScaleMaximumDateTime.Ticks - media) / m_ZoomFactor)
                End If

                m_DoCalc()

            ElseIf m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SCATTER Or _
                   m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_LINE Then

                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.YAXIS_ONLY Then
                    ' All three 3D axes use the half-span, the same as the 2D styles. The Z axis
                    ' zooms only in BOTH_AXIS or ZAXIS_ONLY mode.
                    Dim media As Double = (m_YAxisScaleMaximum - m_YAxisScaleMinimum) / 2.0
                    Dim menosMedia As Double = media / m_ZoomFactor
                    m_YAxisScaleMinimum = m_YAxisScaleMinimum - m_ZoomOffsetY + media - menosMedia
                    m_YAxisScaleMaximum = m_YAxisScaleMaximum - m_ZoomOffsetY - media + menosMedia
                End If
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.XAXIS_ONLY Then
                    Dim media As Double = (m_XAxisScaleMaximumNumeric - m_XAxisScaleMinimumNumeric) / 2.0
                    Dim menosMedia As Double = media / m_ZoomFactor
                    m_XAxisScaleMinimumNumeric = m_XAxisScaleMinimumNumeric - m_ZoomOffsetX + media - menosMedia
                    m_XAxisScaleMaximumNumeric = m_XAxisScaleMaximumNumeric - m_ZoomOffsetX - media + menosMedia
                End If
                If m_ZoomMode = ZOOM_MODE.BOTH_AXIS Or m_ZoomMode = ZOOM_MODE.ZAXIS_ONLY Then
                    Dim media As Double = (m_ZAxisScaleMaximumNumeric - m_ZAxisScaleMinimumNumeric) / 2.0
                    Dim menosMedia As Double = media / m_ZoomFactor
                    m_ZAxisScaleMinimumNumeric = m_ZAxisScaleMinimumNumeric - m_ZoomOffsetZ + media - menosMedia
                    m_ZAxisScaleMaximumNumeric = m_ZAxisScaleMaximumNumeric - m_ZoomOffsetZ - media + menosMedia
                End If

                ' Styles not matched by any branch leave every range untouched, and m_DoCalc is
                ' not called for them.
                m_DoCalc()
            End If


        End Sub

    End Class

End Namespace
