' Collects the value captions of a chart, lays them out and draws them, doing all measuring and
' drawing through one shared CustomGraphics object. AddCaption keeps only captions whose value
' lies in the constructor's range. Each kept caption goes into a list, whose order is both the
' layout order and the paint order, and into a dictionary keyed by dictIndex for lookup by item.
' The same step tracks the highest and lowest kept value so Render can mark them. Render can first
' run an iterative pass that pushes overlapping captions apart and keeps the layout with the
' fewest collisions, then paints every caption in the chart's location style. HitTest,
' GetByItemIndex and HighlightSelection map screen points and item indices back to the stored
' captions, so all of them see only captions added before they are called.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace CrossingChartsLibrary
    <ComponentModel.Description("Esta clase proporciona funcionalidad para la colección de etiquetas y su renderizado según parámetros de estilo establecidos.")> _
    Public Class ValueCaptionRenderer

        ''' <summary>
        ''' Captions in insertion order, or z order after SortByZ. Render pairs position i in this
        ''' list with chart.ValuesCaptions(i), so reordering the list also changes which custom
        ''' caption template a caption receives.
        ''' </summary>
        Private m_colVC As New List(Of ValueCaption)
        ''' <summary>
        ''' Lookup table keyed by each caption's dictIndex. Two captions with the same key both stay
        ''' in the list, but only the later one can be found here.
        ''' </summary>
        Private m_colVC_Dict As New Dictionary(Of Integer, ValueCaption)

        ''' <summary>
        ''' Set in the constructor to center text both ways inside its rectangle. Every DrawString
        ''' call in Render uses it.
        ''' </summary>
        Private m_sf As New StringFormat
        Private m_locStyle As STYLECAPTIONLOCATION

        ''' <summary>
        ''' Starts at the most negative Single value so the first accepted caption replaces it.
        ''' Render compares values with this field for exact equality to pick the bold font and the
        ''' highlight colors.
        ''' </summary>
        Private m_dblMax As Double = Single.MinValue
        Private m_dblMin As Double = Single.MaxValue
        ''' <summary>
        ''' Selects the axis that INSIDE captions follow. When this is False, INSIDE captions are
        ''' drawn rotated along vertical bars.
        ''' </summary>
        Private m_blnHorizontalChart As Boolean = False
        Private _g As CustomGraphics

        ''' <summary>
        ''' The two range arguments set the inclusive bounds that AddCaption uses to accept
        ''' captions.
        ''' </summary>
        Public Sub New(ByVal g As CustomGraphics, ByVal blnHorizontalChart As Boolean, ByVal minValue As Double, ByVal maxValue As Double)
            m_blnHorizontalChart = blnHorizontalChart
            m_dblMinValue = minValue
            m_dblMaxValue = maxValue
            Me._g = g

            m_sf.Alignment = StringAlignment.Center
            m_sf.LineAlignment = StringAlignment.Center
        End Sub

        'Ordena las etiquetas en la colección m_colVC en función de la coordenada Z,
        'lo que determina el orden en que se renderizarán las etiquetas en el gráfico.

        Public Sub SortByZ()
            ' Ascending z, so captions with lower z are painted first and higher ones paint over
            ' them. List.Sort is not stable, so captions with equal z may change their relative
            ' order.
            m_colVC.Sort(Function(vc1 As ValueCaption, vc2 As ValueCaption) vc1.z.CompareTo(vc2.z))
        End Sub
        'Añade una nueva etiqueta a la colección m_colVC. 
        'Si el valor numérico de la etiqueta está dentro del rango definido, 
        'también se agrega a un diccionario m_colVC_Dict para facilitar el acceso rápido.
        Public Sub AddCaption(ByVal vc As ValueCaption)
            ' The bounds are inclusive. With a range of 0 to 100, a value of 100 is kept and 100.5
            ' is dropped. A dropped caption is not stored in the list or the dictionary and does
            ' not affect the min or max. NaN fails both comparisons and is dropped too.
            If vc.ValueNumeric >= m_dblMinValue And vc.ValueNumeric <= m_dblMaxValue Then
                m_colVC.Add(vc)
                ' Because vc is not Nothing here, this call stores vc in the dictionary under
                ' vc.dictIndex.
                GetOrAddValueCaptionBySerieAndIndex(vc.seriesIndex, vc.itemIndex, vc)

                If vc.ValueNumeric > m_dblMax Then m_dblMax = vc.ValueNumeric
                If vc.ValueNumeric < m_dblMin Then m_dblMin = vc.ValueNumeric
            End If
        End Sub
        'Determina si dos etiquetas (vc1 y vc2) se solapan. 
        'Si se solapan, calcula el desplazamiento vertical necesario (yDisp) 
        'para evitar el solapamiento y devuelve ese valor.
        Private Function m_intCollide(ByRef vc1 As ValueCaption, ByRef vc2 As ValueCaption, ByRef strValueFormat As String, ByRef fnt As Font, ByRef yDisp As Integer) As Integer
            ' A caption is measured only while its Size is still unset. The result is stored on
            ' the caption itself, so later collision checks reuse it instead of measuring again.
            If vc1.Size = Nothing Then
                vc1.Size = _g.MeasureString(vc1(strValueFormat), fnt)
            End If
            Dim intWidth As Integer
            Dim intHeight As Integer
            Dim rect1 As Rectangle
            With vc1.Size
                ' The width is padded by 10% to keep a small horizontal gap between neighbours.
                ' Text 40 wide gives a box 44 wide, centered on X.
                intWidth = CInt(.Width * 1.1)
                intHeight = CInt(.Height)
                ' The box is centered on (X, Y + yDisp). This lets m_blnSafeMove test a vertical
                ' shift without actually moving the caption.
                rect1 = New Rectangle(CInt(vc1.X - intWidth / 2), CInt(vc1.Y - intHeight / 2 + yDisp), intWidth, intHeight)
            End With
            'Medimos la segunda etiqueta con la fuente del gráfico:
            If vc2.Size = Nothing Then
                vc2.Size = _g.MeasureString(vc2(strValueFormat), fnt)
            End If
            Dim rectTemp2 As RectangleF
            With vc2.Size
                Dim intWidth2 As Integer = CInt(.Width * 1.1)
                Dim intHeight2 As Integer = CInt(.Height)
                ' The second box is always tested at its current position, with no shift.
                rectTemp2 = New RectangleF(CSng(vc2.X - intWidth2 / 2), CSng(vc2.Y - intHeight2 / 2), intWidth2, intHeight2)
            End With
            ' On overlap the result is the larger of the two edge distances plus 5. Example: rect1
            ' spans Y 100 to 120 and rect2 spans Y 110 to 130, giving |120-110| = 10 and |130-100|
            ' = 30, so 35 is returned. Callers treat any result other than 0 as a collision and
            ' use the number as the size of the shift.
            If rectTemp2.IntersectsWith(rect1) Then
                '¡COLISIÓN!
                'Estimamos el desplazamiento:
                intHeight = CInt(Math.Abs(rect1.Bottom - rectTemp2.Top))
                intWidth = CInt(Math.Abs(rectTemp2.Bottom - rect1.Top))
                If intWidth > intHeight Then intHeight = intWidth
                Return intHeight + 5
            Else
                ' No overlap gives 0, which callers read as "no collision".
                Return 0
            End If
        End Function
        'Intenta mover la etiqueta en el índice vcIndex fuera de colisiones con otras etiquetas. 
        'Devuelve True si se logra mover sin colisiones; de lo contrario, devuelve False.
        Private Function m_blnSafeMove(ByRef vcIndex As Integer, ByRef strValueFormat As String, ByRef fnt As Font, ByRef yDisp As Integer) As Boolean
            ' Tests the caption at vcIndex, shifted by yDisp, against every other caption and
            ' stops at the first collision. Only overlap with other captions is checked, not the
            ' chart bounds. With fewer than two captions it returns True. A side effect is that it
            ' caches Size on any caption not yet measured.
            For i As Integer = 0 To m_colVC.Count - 1
                If i <> vcIndex Then
                    If m_intCollide(m_colVC.Item(vcIndex), m_colVC.Item(i), strValueFormat, fnt, yDisp) <> 0 Then
                        Return False
                    End If
                End If
            Next i

            Return True
        End Function
        ''' <summary>
        ''' Returns the live list typed as Object. Callers must cast it, and any change they make
        ''' affects later layout and drawing.
        ''' </summary>
        Public ReadOnly Property ValueCaptions() As Object
            Get
                Return m_colVC
            End Get
        End Property

        ''' <summary>
        ''' These defaults are replaced by the constructor arguments before AddCaption ever runs.
        ''' </summary>
        Private m_dblMinValue As Double = Double.MinValue
        Private m_dblMaxValue As Double = Double.MaxValue

        ''' <summary>
        ''' When vc is given, assigning through Item adds it or overwrites any caption already
        ''' stored under vc.dictIndex; Add would throw on a duplicate instead. The same object is
        ''' returned.
        ''' </summary>
        Private Function GetOrAddValueCaptionBySerieAndIndex(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByRef vc As ValueCaption) As ValueCaption
            If vc Is Nothing Then
                m_colVC_Dict.TryGetValue(vc.dictIndex, vc)
                Return vc
            Else
                m_colVC_Dict.Item(vc.dictIndex) = vc
                Return vc
            End If
        End Function


        ''' <summary>
        ''' Black pen used to outline the filled markers in HighlightSelection. It is owned by this
        ''' renderer.
        ''' </summary>
        Private m_penBlack As New Pen(Color.Black)
        ''' <summary>
        ''' For each selected item, finds this renderer's own caption for the same series and item
        ''' and draws over it. A caption with a shape (RECT width not 0) gets its PATH outlined with
        ''' the chart's hot-spot pen. A point caption gets its marker redrawn in the selection
        ''' color. Selected entries that are Nothing or have no stored caption are skipped, and a
        ''' PointStyle not listed below draws nothing.
        ''' </summary>
        Public Sub HighlightSelection(ByVal chart As CrossingCharts)
            Dim selColor = chart.HotSpotOutlineStyle.Color

            For Each vc As ValueCaption In chart.ItemsSelected
                If vc Is Nothing Then Continue For
                Dim vc2 = GetByItemIndex(vc.seriesIndex, vc.itemIndex)

                If vc2 Is Nothing Then Continue For
                ' A RECT width of 0 means the caption belongs to a point rather than a bar or
                ' other shape.
                If vc2.RECT.Width <> 0 Then
                    _g.DrawPath(chart.HotSpotOutlineStyle, vc2.PATH)
                Else
                    'Punto:
                    Select Case chart.PointStyle
                        ' The marker box is PointSize + 2 on each side, centered on the hot spot,
                        ' which leaves a 1 px margin around the normal marker. With PointSize 8 at
                        ' (50, 50), the box starts at (45, 45) and is 10 by 10.
                        Case STYLEPOINT.STYLEPOINT_SQUARE_FILLED
                            'Cuadrado:
                            Dim rect As New Rectangle(vc2.X_HotSpot - chart.PointSize / 2 - 1, vc2.Y_HotSpot - chart.PointSize / 2 - 1, chart.PointSize + 2, chart.PointSize + 2)
                            ' A new brush is created for each marker and disposed right after
                            ' filling. Only the shared black pen outlives the call.
                            Dim br As New SolidBrush(selColor)
                            _g.FillRectangle(br, rect)
                            _g.DrawRectangle(m_penBlack, rect)
                            br.Dispose()
                        Case STYLEPOINT.STYLEPOINT_CIRCLE_FILLED
                            'Circulo:
                            Dim rect As New Rectangle(vc2.X_HotSpot - chart.PointSize / 2 - 1, vc2.Y_HotSpot - chart.PointSize / 2 - 1, chart.PointSize + 2, chart.PointSize + 2)
                            Dim br As New SolidBrush(selColor)
                            _g.FillEllipse(br, rect)
                            _g.DrawEllipse(m_penBlack, rect)
                            br.Dispose()
                        ' The apex is half a PointSize above the hot spot and the base is half a
                        ' PointSize below it. With PointSize 8 at (50, 50), the vertices are (50,
                        ' 46), (54, 54) and (46, 54).
                        Case STYLEPOINT.STYLEPOINT_TRIANGLE_FILLED
                            'Triangulo:
                            Dim tri() As PointF = {New PointF(vc2.X_HotSpot, vc2.Y_HotSpot - chart.PointSize / 2), _
                                                   New PointF(vc2.X_HotSpot + chart.PointSize / 2, vc2.Y_HotSpot + chart.PointSize / 2), _
                                                   New PointF(vc2.X_HotSpot - chart.PointSize / 2, vc2.Y_HotSpot + chart.PointSize / 2)}
                            Dim br As New SolidBrush(selColor)
                            _g.FillPolygon(br, tri)
                            _g.DrawPolygon(m_penBlack, tri)
                            br.Dispose()
                        ' The outline-only styles draw just a pen in the selection color and get
                        ' no black border.
                        Case STYLEPOINT.STYLEPOINT_CIRCLE
                            'Circulo:
                            Dim rect As New Rectangle(vc2.X_HotSpot - chart.PointSize / 2 - 1, vc2.Y_HotSpot - chart.PointSize / 2 - 1, chart.PointSize + 2, chart.PointSize + 2)
                            Dim p As New Pen(selColor)
                            _g.DrawEllipse(p, rect)
                            p.Dispose()

                        Case STYLEPOINT.STYLEPOINT_TRIANGLE
                            'Triangulo:
                            Dim tri() As PointF = {New PointF(vc2.X_HotSpot, vc2.Y_HotSpot - chart.PointSize / 2), _
                                                   New PointF(vc2.X_HotSpot + chart.PointSize / 2, vc2.Y_HotSpot + chart.PointSize / 2), _
                                                   New PointF(vc2.X_HotSpot - chart.PointSize / 2, vc2.Y_HotSpot + chart.PointSize / 2)}
                            Dim p As New Pen(selColor)
                            _g.DrawPolygon(p, tri)
                            p.Dispose()
                        Case STYLEPOINT.STYLEPOINT_SQUARE
                            'Cuadrado:
                            Dim rect As New Rectangle(vc2.X_HotSpot - chart.PointSize / 2 - 1, vc2.Y_HotSpot - chart.PointSize / 2 - 1, chart.PointSize + 2, chart.PointSize + 2)
                            Dim p As New Pen(selColor)
                            _g.DrawRectangle(p, rect)
                            p.Dispose()
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs in two phases. If the location style is smart placement, captions are first moved
        ''' apart over up to 50 passes, and the layout with the fewest collisions is restored at the
        ''' end. Then every caption with non-empty text is measured, placed according to the
        ''' location style, given a background and colors, and drawn.
        ''' </summary>
        Public Sub Render(ByVal blnShowDisplacementLine As Boolean, ByVal rectChart As Rectangle, ByVal itemsSelected As ArrayList, ByRef chart As CrossingCharts)
            Dim vc As ValueCaption
            Dim i As Integer
            Dim rectSingleCaption As RectangleF

            Dim sngXDisp As Single
            Dim strValueCaption As String
            Dim fntCurrValueCaption As Font
            Dim blnShouldCheck As Boolean
            Dim lWidth As Single
            Dim lHeight As Single

            ' Fewest collisions seen in any pass. It starts at Integer.MaxValue so the first pass
            ' is always recorded as the best.
            Dim intBestSoFar As Integer = Integer.MaxValue
            ' Dashed pen for the leader line from a moved caption back to its hot spot.
            Dim penLine As New Pen(Color.Black)

            penLine.DashStyle = Drawing2D.DashStyle.Dash

            ' Writes the new style to the chart itself, so a pie chart stays on smart placement
            ' after this call, and the draw phase below also takes the smart-placement branch.
            If chart.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE And chart.IsPie Then
                chart.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
            End If

            If chart.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT Then
                Dim intEnd As Integer
                Dim bExit As Boolean
                Dim intColls As Integer

                Dim intIter As Integer
                intIter = 0
                ' The height of "0" in the regular font serves as one line height for the bottom
                ' clamp in every pass.
                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Regular)
                With _g.MeasureString("0", fntCurrValueCaption)
                    lHeight = .Height
                End With 'With _g.MeasureString("0", fntCurrValueCaption)

                ' Each pass checks every pair (i, j) with j > i, resolves each collision by moving
                ' one caption, and counts the collisions in intEnd. The loop repeats while the
                ' last pass saw any collision, for at most 50 passes.
                Do
                    intEnd = 0
                    Dim mcolCaptionsToCheck As New Collection

                    bExit = False
                    intIter = intIter + 1

                    ' The positions at the start of the pass are saved. The collision count of
                    ' this pass is gathered from this starting layout, so these saved positions,
                    ' not the moved ones, are what get recorded as the best layout.
                    For i = 0 To m_colVC.Count - 1
                        m_colVC.Item(i).X_Old = m_colVC.Item(i).X
                        m_colVC.Item(i).Y_Old = m_colVC.Item(i).Y
                    Next i

                    'RECORREMOS TODAS LAS ETIQUETAS:
                    For i = 0 To m_colVC.Count - 1
                        'CARGAMOS EN UNA VARIABLE LA ETIQUETA A PROCESAR
                        vc = m_colVC.Item(i)
                        ' Calling the caption's default member with the format gives the text. A
                        ' non-empty entry at the same index in chart.ValuesCaptions replaces it,
                        ' with $$ replaced by the formatted value, so "Total: $$" with the value
                        ' 42 becomes "Total: 42".
                        strValueCaption = vc(chart.ValuesFormat)

                        If chart.ValuesCaptions.Length > i AndAlso chart.ValuesCaptions(i).Length > 0 Then
                            strValueCaption = chart.ValuesCaptions(i).Replace("$$", strValueCaption)
                        End If

                        ' Captions with empty text never act as caption i here, but they can still
                        ' be the partner j in a collision check.
                        If strValueCaption <> "" Then
                            ' A caption above the chart top gets direction +1, meaning it moves
                            ' toward larger Y. A caption too close to the bottom is clamped. With
                            ' Bottom 300, lHeight 14 and PointSize 6, any Y above 286 is set to
                            ' 275 and the direction becomes -1.
                            If vc.Y < rectChart.Top Then
                                vc.sngYDisplacementDirection = 1
                            ElseIf vc.Y > rectChart.Bottom - lHeight Then
                                vc.Y = rectChart.Bottom - lHeight - chart.PointSize - 5
                                vc.sngYDisplacementDirection = -1
                            End If
                            'RECORREMOS EL RESTO DE LAS ETIQUETAS
                            For j As Integer = i + 1 To m_colVC.Count - 1
                                'COMPROBAMOS LA COLISION CON LA ETIQUETA ACTUAL:
                                intColls = m_intCollide(vc, m_colVC(j), chart.ValuesFormat, fntCurrValueCaption, 0)

                                If intColls <> 0 Then
                                    intEnd = intEnd + 1
                                    bExit = True 'Si hubo una colision entonces entramos a reordenar.
                                    ' Three fallbacks, tried in order. First, if caption i moves
                                    ' toward larger Y and its shifted box is free, move it.
                                    ' Second, if partner j moves toward smaller Y and its shifted
                                    ' box is free, move j. Otherwise, move caption i anyway, along
                                    ' its own Y direction, with random horizontal jitter.
                                    If vc.sngYDisplacementDirection > 0 And m_blnSafeMove(i, chart.ValuesFormat, fntCurrValueCaption, intColls) Then
                                        'Desplazamos la etiqueta hacia arriba:
                                        vc.MoveTo(vc.X, vc.Y + intColls)
                                        ' Marks the caption as moved so the draw phase may draw a
                                        ' leader line to its hot spot.
                                        vc.ShowDisplacementLine = True

                                        ' X is kept inside the chart horizontally. Y is then
                                        ' checked again, and the direction may flip just as in the
                                        ' check before the j loop.
                                        If vc.X < rectChart.Left Then
                                            vc.X = rectChart.Left
                                        ElseIf vc.X > rectChart.Right Then
                                            vc.X = rectChart.Right
                                        End If

                                        If vc.Y < rectChart.Top Then
                                            vc.sngYDisplacementDirection = 1
                                        ElseIf vc.Y > rectChart.Bottom - lHeight Then
                                            vc.Y = rectChart.Bottom - lHeight - chart.PointSize - 5
                                            vc.sngYDisplacementDirection = -1
                                        End If
                                    Else
                                        'Desplazamos la etiqueta hacia abajo:
                                        If m_colVC.Item(j).sngYDisplacementDirection < 0 And m_blnSafeMove(j, chart.ValuesFormat, fntCurrValueCaption, -intColls) Then
                                            'Solo desplazamos la otra etiqueta hacia abajo:
                                            m_colVC.Item(j).MoveTo(m_colVC.Item(j).X, m_colVC.Item(j).Y - intColls)
                                            ' Marks the partner caption as moved, so the same
                                            ' leader-line and clamping rules apply to it.
                                            m_colVC.Item(j).ShowDisplacementLine = True

                                            If m_colVC.Item(j).X < rectChart.Left Then
                                                m_colVC.Item(j).X = rectChart.Left
                                            ElseIf m_colVC.Item(j).X > rectChart.Right Then
                                                m_colVC.Item(j).X = rectChart.Right
                                            End If

                                            If m_colVC.Item(j).Y < rectChart.Top Then
                                                m_colVC.Item(j).sngYDisplacementDirection = 1
                                            ElseIf m_colVC.Item(j).Y > rectChart.Bottom - lHeight Then
                                                m_colVC.Item(j).Y = rectChart.Bottom - lHeight - chart.PointSize - 5
                                                m_colVC.Item(j).sngYDisplacementDirection = -1
                                            End If
                                        Else
                                            'Desplazamos la etiqueta ACTUAL:
                                            If vc.sngXDisplacementDirection > 0 Then sngXDisp = Rnd() * 10
                                            If vc.sngXDisplacementDirection < 0 Then sngXDisp = -Rnd() * 10

                                            'Si tiene salida por arriba, la desplazamos hacia arriba
                                            If vc.sngYDisplacementDirection > 0 Then
                                                ' In this fallback the move is made without a safety
                                                ' check, so it may create new overlaps that the next
                                                ' pass then counts.
                                                vc.MoveTo(vc.X + sngXDisp, vc.Y + intColls)
                                            Else
                                                'Si no la desplazamos hacia abajo
                                                vc.MoveTo(vc.X + sngXDisp, vc.Y - intColls)
                                            End If

                                            ' A caption moved by the fallback is also marked for a
                                            ' leader line.
                                            vc.ShowDisplacementLine = True

                                            If vc.X < rectChart.Left Then
                                                vc.X = rectChart.Left
                                            ElseIf vc.X > rectChart.Right Then
                                                vc.X = rectChart.Right
                                            End If

                                            If vc.Y < rectChart.Top Then
                                                vc.sngYDisplacementDirection = 1
                                            ElseIf vc.Y > rectChart.Bottom - lHeight Then
                                                vc.Y = rectChart.Bottom - lHeight - chart.PointSize - 5
                                                vc.sngYDisplacementDirection = -1
                                            End If
                                        End If
                                    End If
                                End If
                            Next j
                        End If
                    Next i 'RECORREMOS TODAS LAS ETIQUETAS:

                    'Tenemos que tener en cuenta que si hay dos colisiones simultáneas 
                    'podemos eliminar una para desplazar la otra, pero resulta que al 
                    'desplazar la que queremos desplazar provoca la colisión de la que si o 
                    'desplazamos provocando más colisiones. Esto es un proceso interminable 
                    'por eso es mejor guardar la mejor posición y restaurarla finalmente:
                    If intEnd < intBestSoFar Then
                        'Ya que no es la mejor posición nos la guardamos en la mejor:
                        intBestSoFar = intEnd
                        ' Only a strictly smaller count replaces the best. For passes with 4, 2
                        ' and 3 collisions, the layout that pass 2 started from is kept, and pass
                        ' 3 does not replace it.
                        For i = 0 To m_colVC.Count - 1
                            m_colVC.Item(i).X_BestSoFar = m_colVC.Item(i).X_Old
                            m_colVC.Item(i).Y_BestSoFar = m_colVC.Item(i).Y_Old
                        Next i
                    End If

                    'Si ha entrado 50 veces a fuerza salimos: 
                    'Esto lo hacemos ya que las reordenaciones pueden ser infinitas.
                    'por ejemplo podemos encontrarnos este caso: 
                    '1) Se desplaza ABAJO.          bExit=SI; intEnd=1; intBestSoFar=Integer.MaxValue
                    '2) Se desplaza ARRIBA.         bExit=SI; intEnd=1; intBestSoFar=1 . Deshacemos los 2 cambios y la mejor = 1.
                    '3) Se desplaza ABAJO.          bExit=SI; intEnd=1; intBestSoFar=1 . NO SE MODIFICA.
                    '4) Se desplaza ARRIBA.         bExit=SI; intEnd=1; intBestSoFar=1 . REPETICION.
                Loop While bExit And intIter < 50

                'Finalmente guardamos la mejor posición de todas:
                For i = 0 To m_colVC.Count - 1
                    ' Restores the best layout found, which discards the moves of any later, worse
                    ' passes. If the first pass found no collisions, this is simply the original
                    ' layout and the loop has already stopped.
                    m_colVC.Item(i).X = m_colVC.Item(i).X_BestSoFar
                    m_colVC.Item(i).Y = m_colVC.Item(i).Y_BestSoFar
                Next i
                ' The measuring font is disposed here; the draw phase creates its own fonts.
                fntCurrValueCaption.Dispose()
            End If '--> If chart.ValuesLocationStyle = _..SMART_PLACEMENT

            'RECORREMOS TODAS LAS ETIQUETAS .VALUES (Después del arte de magia):
            For i = 0 To m_colVC.Count - 1
                ' Draw phase: runs for every location style, using the positions left by the
                ' layout phase.
                vc = m_colVC.Item(i)
                strValueCaption = vc(chart.ValuesFormat)

                'Give preference to the array of captions set by the user as a property of the chart in the design environment:
                If chart.ValuesCaptions.Length > i AndAlso chart.ValuesCaptions(i).Length > 0 Then
                    ' Same caption override as in the layout phase, so the text measured there
                    ' matches the text drawn here.
                    strValueCaption = chart.ValuesCaptions(i).Replace("$$", strValueCaption)
                End If

                If strValueCaption <> "" Then
                    ' INSIDE uses italic text. On vertical charts the rectangle is built with
                    ' width and height swapped around X because the text is drawn rotated. For a
                    ' positive value, the text starts 5 px below the bar top. If it does not fit,
                    ' it goes above the bar: with Top 100, Bottom 130 and text 40 wide, 100 + 5 +
                    ' 40 = 145 > 130, so the rectangle's top becomes 100 - 5 - 40 = 55.
                    Select Case chart.ValuesLocationStyle
                        Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
                            fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Italic)
                            With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                                lWidth = .Width
                                lHeight = .Height
                            End With 'With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                            If Not (m_blnHorizontalChart) Then
                                If vc.ValueNumeric >= 0 Then
                                    If vc.RECT.Top + 5 + lWidth > vc.RECT.Bottom Then
                                        'Pintamos por dentro pero fuera del rectangulo:
                                        rectSingleCaption = New RectangleF(vc.X - lHeight / 2, vc.RECT.Top - 5 - lWidth, lWidth, lHeight)
                                    Else
                                        rectSingleCaption = New RectangleF(vc.X - lHeight / 2, vc.RECT.Top + 5, lWidth, lHeight)
                                    End If
                                Else
                                    If vc.RECT.Bottom - 5 - lWidth < vc.RECT.Top Then
                                        'Pintamos por dentro pero fuera del rectangulo:
                                        rectSingleCaption = New RectangleF(vc.X - lHeight / 2, vc.RECT.Bottom + 5, lWidth, lHeight)
                                    Else
                                        rectSingleCaption = New RectangleF(vc.X - lHeight / 2, vc.RECT.Bottom - 5 - lWidth, lWidth, lHeight)
                                    End If
                                End If

                                'Lo opuesto pintaremos para que salga por encima de cada area de cada caption:
                                blnShouldCheck = True
                            Else
                                ' For horizontal bars, a positive value ends 5 px inside the right
                                ' edge, and a negative value starts 5 px inside the left edge. If
                                ' the bar is too short, the text moves outside that edge.
                                If vc.ValueNumeric >= 0 Then
                                    If vc.RECT.Right - 5 - lWidth < vc.RECT.Left Then
                                        'Pintamos por dentro pero fuera del rectangulo:
                                        rectSingleCaption = New RectangleF(vc.RECT.Right + 5, vc.Y - lHeight / 2, lWidth, lHeight)
                                    Else
                                        rectSingleCaption = New RectangleF(vc.RECT.Right - 5 - lWidth, vc.Y - lHeight / 2, lWidth, lHeight)
                                    End If
                                Else
                                    If vc.RECT.Left + 5 + lWidth > vc.RECT.Right Then
                                        'Pintamos por dentro pero fuera del rectangulo:
                                        rectSingleCaption = New RectangleF(vc.RECT.Left - 5 - lWidth, vc.Y - lHeight / 2, lWidth, lHeight)
                                    Else
                                        rectSingleCaption = New RectangleF(vc.RECT.Left + 5, vc.Y - lHeight / 2, lWidth, lHeight)
                                    End If
                                End If
                            End If
                        Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                            ' The highest and lowest values, when marked, get a bold font. The
                            ' rectangle is centered on X with its bottom edge at Y, so the caption
                            ' sits above its anchor point.
                            If chart.MarkHighest And vc.ValueNumeric = m_dblMax Then
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Bold)
                            ElseIf chart.MarkLowest And vc.ValueNumeric = m_dblMin Then
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Bold)
                            Else
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Regular)
                            End If
                            With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                                lWidth = (.Width * 1.1)
                                lHeight = (.Height)
                            End With 'With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                            rectSingleCaption = New RectangleF(vc.X - lWidth / 2, vc.Y - lHeight, lWidth, lHeight)
                            ' A leader line is drawn only when the caption has moved more than 15
                            ' from its hot spot and either the caller or the layout phase asked
                            ' for one.
                            If vc.Displacement > 15 And (blnShowDisplacementLine Or vc.ShowDisplacementLine) Then
                                _g.DrawLine(penLine, vc.X_HotSpot, vc.Y_HotSpot, vc.X, vc.Y)
                            End If
                        ' Any other style centers the caption on (X, Y) and draws no leader line.
                        Case Else
                            If chart.MarkHighest And vc.ValueNumeric = m_dblMax Then
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Bold)
                            ElseIf chart.MarkLowest And vc.ValueNumeric = m_dblMin Then
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Bold)
                            Else
                                fntCurrValueCaption = New Font(chart.ValuesFont, FontStyle.Regular)
                            End If
                            With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                                lWidth = (.Width * 1.1)
                                lHeight = (.Height)
                            End With 'With _g.MeasureString(strValueCaption, fntCurrValueCaption)
                            rectSingleCaption = New RectangleF(vc.X - lWidth / 2, vc.Y - lHeight / 2, lWidth, lHeight)
                    End Select

                    Dim backc As Color
                    Dim forec As Color

                    ' The highest value is checked first. If every value is equal, then m_dblMax
                    ' equals m_dblMin and the caption gets the highest-value colors.
                    If chart.MarkHighest And vc.ValueNumeric = m_dblMax Then
                        backc = Color.Yellow
                        forec = Color.Blue
                    ElseIf chart.MarkLowest And vc.ValueNumeric = m_dblMin Then
                        backc = Color.Red
                        forec = Color.Yellow
                    Else
                        backc = Color.FromArgb(chart.ValuesBackColor.A, chart.ValuesBackColor.R, chart.ValuesBackColor.G, chart.ValuesBackColor.B)
                        forec = Color.FromArgb(chart.ValuesColor.A, chart.ValuesColor.R, chart.ValuesColor.G, chart.ValuesColor.B)
                    End If

                    ' For a rotated caption, the rounded box is given the rectangle with width and
                    ' height swapped. That matches the area the rotated text covers in screen
                    ' coordinates.
                    If chart.ValuesStyle = STYLECAPTION.STYLECAPTION_ROUNDED_SQUARE Then
                        Dim rr As RoundedRectangle
                        If Not (m_blnHorizontalChart) And chart.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
                            rr = New RoundedRectangle(_g, New RectangleF(rectSingleCaption.Left, rectSingleCaption.Top, rectSingleCaption.Height, rectSingleCaption.Width), 0.5)
                        Else
                            rr = New RoundedRectangle(_g, rectSingleCaption, 0.5)
                        End If
                        rr.Render(forec, backc)
                    End If

                    ' Moves the origin to the rectangle's corner and turns the drawing by -90
                    ' degrees, so the text reads bottom to top along a vertical bar.
                    If Not (m_blnHorizontalChart) And chart.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
                        _g.TranslateTransform(rectSingleCaption.Left, rectSingleCaption.Top)
                        _g.RotateTransform(-90)

                        If m_blnHorizontalChart Then
                            rectSingleCaption = New RectangleF(0, 0, rectSingleCaption.Width, rectSingleCaption.Height)
                        Else
                            ' In rotated coordinates, the box from -Width to 0 across and 1 to 1 +
                            ' Height down lands on screen at the corner, Height wide and Width
                            ' tall, which is the area of the rounded box above.
                            rectSingleCaption = New RectangleF(-rectSingleCaption.Width, 1, rectSingleCaption.Width, rectSingleCaption.Height)
                        End If
                    End If

                    ' The shadow copy is drawn first, offset 1 px right and down in the background
                    ' color, so the main text paints over it.
                    If chart.ValuesStyle = STYLECAPTION.STYLECAPTION_SHADOWED Then
                        Dim RectangleShadow As RectangleF = New RectangleF(rectSingleCaption.Left + 1, rectSingleCaption.Top + 1, rectSingleCaption.Width, rectSingleCaption.Height)
                        Using brShadow As New SolidBrush(backc)
                            _g.DrawString(strValueCaption, fntCurrValueCaption, brShadow, RectangleShadow, m_sf)
                        End Using
                    End If

                    Using brText As New SolidBrush(forec)
                        _g.DrawString(strValueCaption, fntCurrValueCaption, brText, rectSingleCaption, m_sf)
                    End Using
                    ' Each caption's font is created and disposed within the same loop step.
                    fntCurrValueCaption.Dispose()

                    ' ResetTransform clears the whole transform on _g, including any the caller
                    ' had set, not only the rotation added above.
                    If blnShouldCheck = True Then
                        _g.ResetTransform()
                    End If
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Captions with a shape match only when they contain the point, and the first such caption
        ''' in list order wins. Point captions match when their squared distance is below precision
        ''' squared. With precision 0 they can never match. A non-negative precision returns the
        ''' first match in list order. A negative precision returns the nearest match: with
        ''' precision -5 the limit is 25, and of points at squared distances 16 and 9, the one at 9
        ''' is returned.
        ''' </summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer, ByVal precision As Integer) As ValueCaption
            Dim dist As Integer = Integer.MaxValue
            Dim valueCaption As ValueCaption = Nothing
            Dim pre As Integer = precision * precision
            For i As Integer = 0 To m_colVC.Count - 1
                Dim vc = m_colVC(i)
                If vc.HasShape Then
                    ' For RECT --> shapes
                    If vc.Contains(x, y) Then
                        Return vc
                    Else
                        Continue For
                    End If
                End If
                Dim dist2 = (vc.X_HotSpot - x) * (vc.X_HotSpot - x) + (vc.Y_HotSpot - y) * (vc.Y_HotSpot - y)
                If dist2 < pre Then
                    If precision >= 0 Then
                        Return vc
                    Else
                        If dist2 < dist Then
                            dist = dist2
                            valueCaption = vc
                        End If
                    End If
                End If
            Next i
            If precision >= 0 Then
                Return Nothing
            Else
                Return valueCaption
            End If
        End Function

        Public Function GetByItemIndex(ByVal seriesIndex As Integer, ByVal itemIndex As Integer) As ValueCaption
            ' The series goes into the upper 16 bits and the item into the lower 16. Series 2,
            ' item 5 gives 2 × 65536 + 5 = 131077. itemIndex must stay within 0 to 65535 for keys
            ' of different series to stay distinct.
            Dim key As Integer = (seriesIndex << 16) + itemIndex
            Dim ret As ValueCaption = Nothing
            m_colVC_Dict.TryGetValue(key, ret)
            Return ret
        End Function

        Public Function GetByItemIndex(ByVal dictIndex As Object) As ValueCaption
            Dim ret As ValueCaption = Nothing
            ' CInt converts the argument to the key type. An argument that cannot be converted to
            ' an Integer throws before any lookup, and a missing key returns Nothing.
            m_colVC_Dict.TryGetValue(CInt(dictIndex), ret)
            Return ret
        End Function

    End Class 'Public Class ValueCaptionRenderer

End Namespace 'Namespace CrossingChartsLibrary
