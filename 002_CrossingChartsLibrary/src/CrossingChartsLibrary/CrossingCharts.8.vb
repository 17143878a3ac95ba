' Draws the pie and doughnut charts for the first series onto the shared _g graphics object, and
' records in m_vcc one caption with a hit zone for each slice. Both routines fit a square into the
' given rectangle and shrink it when any item is highlighted, so that exploded slices stay inside.
' Each routine can paint a translucent shadow pass shifted up and to the right before it paints
' the slices themselves. A slice's sweep is its absolute value's share of m_dblSeriesRangeSumY(0),
' taken out of 360 degrees, and the angles accumulate in item order. Colors, highlight flags and
' legend text are matched to slices by index, so m_arrItemsHighlight, m_arrItemsLegend and
' m_arrSeriesColor must already be arrays.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary

Partial Public Class CrossingCharts
	Inherits System.Windows.Forms.UserControl

	' transient pie, and doughnut chart variables
	
	' internal graphics object for caption values
	
	' internal transient graphics object to simplify drawing calls
	
	Private Sub m_DrawPieGraph(ByVal r As Rectangle)
		' Paints the first series as a pie that starts at 12 o'clock. It makes an optional shadow
		' pass and then a colored pass, and each slice of the colored pass queues a value caption
		' whose hit zone is the slice's pie sector.
		Dim intAngle As Double
		Dim rectPieArea As Rectangle
		Dim rectCalcPieArea As Rectangle
		Dim rectShadowArea As Rectangle
		Dim sf As New StringFormat
		Dim clrShadowStart As Color
		Dim clrShadowEnd As Color
		Dim clrColorStart As Color
		Dim clrColorEnd As Color
		Dim I As Long
		Dim oEnum As System.Collections.IEnumerator
		' With no categories nothing is drawn and no captions are queued.
		If m_lngNumX = 0 Then Exit Sub
		sf.Alignment = StringAlignment.Center
		sf.LineAlignment = StringAlignment.Center
		' Centers the largest square that fits. For example, r = 400x300 at (0,0) gives a 300x300
		' square at left 50, top 0.
		If r.Width > r.Height Then
			rectCalcPieArea = New Rectangle(r.Left + r.Width / 2 - r.Height / 2, r.Top, r.Height, r.Height)
		Else
			rectCalcPieArea = New Rectangle(r.Left, r.Top + r.Height / 2 - r.Width / 2, r.Width, r.Width)
		End If

		Dim lngBound As Long
		lngBound = UBound(m_arrItemsHighlight)
		' If no highlight entry is non-empty, the loop ends with I = lngBound + 1, and the test
		' below fails.
		For I = 0 To lngBound
			If CStr(m_arrItemsHighlight(I)) <> "" Then Exit For
		Next I
		If I <= UBound(m_arrItemsHighlight) Then
			I = rectCalcPieArea.Width * 0.1
			rectCalcPieArea = New Rectangle(rectCalcPieArea.Left + I / 2, rectCalcPieArea.Top + I / 2, rectCalcPieArea.Width - I, rectCalcPieArea.Height - I)
		End If
		
		
		' The shadow square sits 5 px right of and 5 px above the pie square.
		rectShadowArea = New Rectangle(rectCalcPieArea.Left + 5, rectCalcPieArea.Top - 5, rectCalcPieArea.Width, rectCalcPieArea.Height)
		
        Dim dblLeft, sngRadius As Double
        Dim intVal As Integer
        Dim intSweep As Double
        Dim intRadians As Double
        Dim intCos As Double
        Dim ValueDisplay As String
        Dim intWidth As Double

		' determine the caption width when displaying caption and hotspots
		intWidth = 0
		' Sizes captions for a worst-case two-digit percent. The widest result is later compared
		' with the room inside a slice and is used to push side captions clear of the pie.
		For I = 0 To UBound(m_arrItemsLegend)
			Dim strCaption As String = m_arrItemsLegend(I)
			If strCaption <> "" Then
				strCaption = strCaption & " (99%)"
			Else
				strCaption = "99%"
			End If
			intCos = _g.MeasureString(strCaption, m_ValuesFont).Width
			If intCos > intWidth Then intWidth = intCos
		Next I
		' This fallback width applies when the legend holds only one empty entry.
		If intWidth = 0 Then intWidth = _g.MeasureString("Item 9 100%", m_ValuesFont).Width
		' GDI+ measures angles clockwise from 3 o'clock, so -90 starts the first slice at the top.
		intAngle = -90
		If m_blnShadow Then
			I = 0
			oEnum = m_arrSeries(0).GetEnumerator
			Do While oEnum.MoveNext
				Try
					' Slices beyond the end of the color array keep the previous slice's colors.
					If I <= UBound(m_arrSeriesColor) Then
						If m_blnSolidColor Then
							clrColorStart = m_arrSeriesColor(I)
							clrColorEnd = clrColorStart
						Else
							clrColorStart = ControlPaint.Dark(m_arrSeriesColor(I), 0.2)
							clrColorEnd = ControlPaint.Light(m_arrSeriesColor(I), 0.2)
						End If
						' Alpha 100 makes the shadow a translucent copy of the slice gradient.
						clrShadowStart = Color.FromArgb(100, clrColorStart.R, clrColorStart.G, clrColorStart.B)
						clrShadowEnd = Color.FromArgb(100, clrColorEnd.R, clrColorEnd.G, clrColorEnd.B)
					End If
					' With values 1 and 3 and a sum of 4, the sweeps are 90 and 270 degrees.
					intSweep = Abs(oEnum.Current) * 360.0F / m_dblSeriesRangeSumY(0)
					rectPieArea = rectShadowArea
					If UBound(m_arrItemsHighlight) >= I Then
						If CStr(m_arrItemsHighlight(I)) <> "" Then
							' Pushes a highlighted slice outward along its middle angle by 10% of
							' the square. For the 90-degree first slice in a 270 px square, the
							' middle is -45 degrees, so the slice moves about 19 px right and 19
							' px up.
							intRadians = (intAngle + intSweep / 2) * PI / 180
							rectPieArea.Offset(System.Math.Cos(intRadians) * rectPieArea.Width * 0.1, System.Math.Sin(intRadians) * rectPieArea.Height * 0.1)
						End If
					End If
					_g.FillPie(New LinearGradientBrush(rectPieArea, clrShadowStart, clrShadowEnd, LinearGradientMode.Vertical), rectPieArea, intAngle, intSweep)
					intAngle = intAngle + intSweep
					I = I + 1
				Catch ex As Exception
				End Try
			Loop
		End If
		I = 0
		oEnum = m_arrSeries(0).GetEnumerator
		intAngle = -90
		Do While oEnum.MoveNext
			Try
				' The slice rectangle is copied fresh from the square for each slice, so the
				' previous slice's offset does not carry over.
				rectPieArea = rectCalcPieArea
				intSweep = Abs(oEnum.Current) * 360.0F / m_dblSeriesRangeSumY(0)
				If UBound(m_arrItemsHighlight) >= I Then
					If CStr(m_arrItemsHighlight(I)) <> "" Then
						intRadians = (intAngle + intSweep / 2) * PI / 180
						rectPieArea.Offset(System.Math.Cos(intRadians) * rectCalcPieArea.Width * 0.1, System.Math.Sin(intRadians) * rectPieArea.Height * 0.1)
					End If
				End If
                ' Once fill brushes have been set, they replace the gradients. A slice without a
                ' brush in m_arrSeriesFillStyle is left unfilled, but it still gets a border and a
                ' caption.
                If m_blnSeriesFillStyleSet Then
                    If IsArray(m_arrSeriesFillStyle) Then
						If UBound(m_arrSeriesFillStyle) >= I Then
                            _g.FillPie(m_arrSeriesFillStyle(I), rectPieArea, intAngle, intSweep)
						End If
					End If
				Else
					If I <= UBound(m_arrSeriesColor) Then
						If m_blnSolidColor Then
							clrColorStart = m_arrSeriesColor(I)
							clrColorEnd = clrColorStart
						Else
							clrColorStart = ControlPaint.Dark(m_arrSeriesColor(I), 0.2)
							clrColorEnd = ControlPaint.Light(m_arrSeriesColor(I), 0.2)
						End If
						' These translucent colors are computed in this pass only to feed the
						' fallback border pen below.
						clrShadowStart = Color.FromArgb(100, clrColorStart.R, clrColorStart.G, clrColorStart.B)
						clrShadowEnd = Color.FromArgb(100, clrColorEnd.R, clrColorEnd.G, clrColorEnd.B)
					End If
                    _g.FillPie(New LinearGradientBrush(rectPieArea, clrColorStart, clrColorEnd, LinearGradientMode.Vertical), rectPieArea, intAngle, intSweep)
				End If
				Dim pnBorder As Pen
                ' A transparent configured border means each slice is outlined with its own
                ' translucent color instead.
                If m_PieBorderStyle.Color <> Color.Transparent Then
                    pnBorder = m_PieBorderStyle
                Else
                    pnBorder = New Pen(clrShadowStart)
                End If
                ' When the configured pen is used, its LineJoin is changed on that shared pen
                ' itself.
                pnBorder.LineJoin = LineJoin.Bevel
                _g.DrawPie(pnBorder, rectPieArea, intAngle, intSweep)
				If m_blnShowValues Or m_blnHotSpots Then
					If UBound(m_arrItemsLegend) >= I Then
						ValueDisplay = m_arrItemsLegend(I)
					Else
						ValueDisplay = "Item " & CStr(I + 1)
					End If
					' The Double percent is rounded into an Integer using banker's rounding. For
					' example, 1 out of 8 gives 12.5, which becomes 12.
					intVal = Abs(oEnum.Current) * 100 / m_dblSeriesRangeSumY(0)
					If CStr(ValueDisplay) <> "" Then
						ValueDisplay = ValueDisplay & " (" & intVal.ToString("0") & " %)"
					Else
						ValueDisplay = intVal.ToString("0") & " %"
					End If
					' intCos becomes the horizontal distance between the slice's start and end
					' points on the unexploded circle, a rough measure of room for the caption. A
					' slice from -90 to 0 degrees on a 270 px square gives |135 - 0| = 135.
					dblLeft = Cos(intAngle * PI / 180) * (rectCalcPieArea.Width / 2)
					intCos = Cos((intAngle + intSweep) * PI / 180) * (rectCalcPieArea.Width / 2)
                    intCos = Abs(Math.Max(intCos, dblLeft) - Math.Min(intCos, dblLeft))
                    ' dblLeft and sngRadius now hold the x and y offsets of the slice's middle
                    ' point on the rim of the possibly exploded slice rectangle.
                    dblLeft = Cos((intAngle + intSweep / 2) * PI / 180) * (rectPieArea.Width / 2)
                    sngRadius = Sin((intAngle + intSweep / 2) * PI / 180) * (rectPieArea.Height / 2)
                    Dim vcTemp As ValueCaption = Nothing
                    Select Case m_ValuesLocationStyle
                        Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
                            ' When the slice is wider than the widest caption, the caption goes at
                            ' 70% of the radius. Otherwise it sits on the rim, with its second
                            ' point at 90%.
                            If intCos > intWidth Then
                                vcTemp = New ValueCaption(0, I, (dblLeft * 0.7) + rectPieArea.Left + rectPieArea.Width / 2, (sngRadius * 0.7) + rectPieArea.Top + rectPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.7) + rectPieArea.Left + rectPieArea.Width / 2, (sngRadius * 0.7) + rectPieArea.Top + rectPieArea.Height / 2, 0, 0)
                            Else
                                vcTemp = New ValueCaption(0, I, dblLeft + rectPieArea.Left + rectPieArea.Width / 2, sngRadius + rectPieArea.Top + rectPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectPieArea.Left + rectPieArea.Width / 2, (sngRadius * 0.9) + rectPieArea.Top + rectPieArea.Height / 2, 0, 0)
                            End If
                        Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
                            vcTemp = New ValueCaption(0, I, dblLeft + rectPieArea.Left + rectPieArea.Width / 2, sngRadius + rectPieArea.Top + rectPieArea.Height / 2, ValueDisplay, intSweep)
                        Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                            ' Slices whose middle lies in the right half put their caption 5 px
                            ' right of the pie, and the others 5 px to the left, offset by half
                            ' the caption width. The final argument, 1 or -1, records that side.
                            If dblLeft > 0 Then
                                vcTemp = New ValueCaption(0, I, rectPieArea.Right + 5 + intWidth / 2, (sngRadius * 0.9) + rectPieArea.Top + rectPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectPieArea.Left + rectPieArea.Width / 2, (sngRadius * 0.9) + rectPieArea.Top + rectPieArea.Height / 2, 0, 1)
                            Else
                                vcTemp = New ValueCaption(0, I, rectPieArea.Left - 5 - intWidth / 2, (sngRadius * 0.9) + rectPieArea.Top + rectPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectPieArea.Left + rectPieArea.Width / 2, (sngRadius * 0.9) + rectPieArea.Top + rectPieArea.Height / 2, 0, -1)
                            End If
                    End Select
                    ' The caption's hit zone is the drawn sector, including its highlight offset.
                    vcTemp.AddZonePie(rectPieArea, intAngle, intSweep)
                    m_vcc.AddCaption(vcTemp)
                End If
                intAngle = intAngle + intSweep
                I = I + 1
            Catch ex As Exception
            End Try
        Loop
    End Sub
	
	Private Sub m_DrawDoughnutGraph(ByVal r As Rectangle)

		' Paints the first series as a ring of segments starting at 3 o'clock, with a hole of
		' radius m_intHoleSize. A caption is queued for each segment of at least 1 degree, and its
		' hit zone is that segment's path.
		Dim intAngle As Single
		Dim intRadians, dblLeft, sngRadius As Double
		Dim intCos As Integer
		Dim intSweep As Single
		Dim rectPieArea As Rectangle
		Dim rectCalcPieArea As Rectangle
		Dim Center, Aspect As Rectangle
		Dim sf As New StringFormat
		Dim clrShadowStart As Color
		Dim clrShadowEnd As Color
		Dim clrColorStart As Color
		Dim clrColorEnd As Color
		Dim I As Long
		Dim oEnum As System.Collections.IEnumerator
		Dim Path As Drawing2D.GraphicsPath
		Dim ValueDisplay As String
		' With no categories nothing is drawn and no captions are queued.
		If m_lngNumX = 0 Then Exit Sub

		sf.Alignment = StringAlignment.Center
		sf.LineAlignment = StringAlignment.Center
		' The same square fitting and highlight shrink as in the pie are used here.
		If r.Width > r.Height Then
			rectCalcPieArea = New Rectangle(r.Left + r.Width / 2 - r.Height / 2, r.Top, r.Height, r.Height)
		Else
			rectCalcPieArea = New Rectangle(r.Left, r.Top + r.Height / 2 - r.Width / 2, r.Width, r.Width)
		End If
		
		Dim lngBound As Long
		lngBound = UBound(m_arrItemsHighlight)
		For I = 0 To lngBound
			If CStr(m_arrItemsHighlight(I)) <> "" Then Exit For
		Next I
		If I <= UBound(m_arrItemsHighlight) Then
			I = rectCalcPieArea.Width * 0.1
			rectCalcPieArea = New Rectangle(rectCalcPieArea.Left + I / 2, rectCalcPieArea.Top + I / 2, rectCalcPieArea.Width - I, rectCalcPieArea.Height - I)
		End If
		
		Dim intWidth As Single
		' Here rectPieArea serves as the shadow square, 5 px right of and 5 px above the ring.
		rectPieArea = New Rectangle(rectCalcPieArea.Left + 5, rectCalcPieArea.Top - 5, rectCalcPieArea.Width, rectCalcPieArea.Height)
		
        ' Unlike the pie, caption width is estimated from the largest Y value in the values format
        ' plus " (100%)".
        intWidth = _g.MeasureString(CStr(m_dblSeriesMaxY.ToString(m_strValuesFormat)) & " (100%)", m_ValuesFont).Width
		
        ' intAngle is never assigned before this pass, so the shadow also starts at angle 0.
        If m_blnShadow Then
			I = 0
			oEnum = m_arrSeries(0).GetEnumerator
			Do While oEnum.MoveNext
				Try
					If I <= UBound(m_arrSeriesColor) Then
						If m_blnSolidColor Then
							clrColorStart = m_arrSeriesColor(I)
							clrColorEnd = clrColorStart
						Else
							clrColorStart = ControlPaint.Dark(m_arrSeriesColor(I), 0.2)
							clrColorEnd = ControlPaint.Light(m_arrSeriesColor(I), 0.2)
						End If
						clrShadowStart = Color.FromArgb(100, clrColorStart.R, clrColorStart.G, clrColorStart.B)
						clrShadowEnd = Color.FromArgb(100, clrColorEnd.R, clrColorEnd.G, clrColorEnd.B)
					End If
					intSweep = Abs(oEnum.Current) * 360.0F / m_dblSeriesRangeSumY(0)
					' Aspect saves the square because Offset changes it in place. It is restored
					' after each segment.
					Aspect = rectPieArea
					If UBound(m_arrItemsHighlight) >= I Then
						If CStr(m_arrItemsHighlight(I)) <> "" Then
							intRadians = (intAngle + intSweep / 2) * PI / 180
							rectPieArea.Offset(System.Math.Cos(intRadians) * rectPieArea.Width * 0.1, System.Math.Sin(intRadians) * rectPieArea.Height * 0.1)
						End If
					End If
					' Builds a ring segment: the outer arc runs clockwise, the arc of the hole
					' runs back the opposite way, and CloseFigure joins their ends. For example,
					' with a hole size of 40 the inner arc lies on an 80x80 square centered in the
					' slice rectangle.
					Path = New Drawing2D.GraphicsPath
                    Path.AddArc(rectPieArea, intAngle, intSweep)
					Center = New Rectangle(CInt(rectPieArea.Left + rectPieArea.Width / 2 - m_intHoleSize), CInt(rectPieArea.Top + rectPieArea.Height / 2 - m_intHoleSize), CInt(m_intHoleSize * 2), CInt(m_intHoleSize * 2))
					Path.AddArc(Center, intAngle + intSweep, -intSweep)
					Path.CloseFigure()
					_g.FillPath(New LinearGradientBrush(rectPieArea, clrShadowStart, clrShadowEnd, LinearGradientMode.Vertical), Path)
					
					rectPieArea = Aspect
					intAngle = intAngle + intSweep
					I = I + 1
				Catch ex As Exception
				End Try
			Loop
		End If
		
        I = 0
		oEnum = m_arrSeries(0).GetEnumerator
		' The colored pass also starts at 3 o'clock, so it lines up with the shadow.
		intAngle = 0
		Do While oEnum.MoveNext
			Try
				If I <= UBound(m_arrSeriesColor) Then
					If m_blnSolidColor Then
						clrColorStart = m_arrSeriesColor(I)
						clrColorEnd = clrColorStart
					Else
						clrColorStart = ControlPaint.Dark(m_arrSeriesColor(I), 0.2)
						clrColorEnd = ControlPaint.Light(m_arrSeriesColor(I), 0.2)
					End If
					clrShadowStart = Color.FromArgb(100, clrColorStart.R, clrColorStart.G, clrColorStart.B)
					clrShadowEnd = Color.FromArgb(100, clrColorEnd.R, clrColorEnd.G, clrColorEnd.B)
				End If
				Aspect = rectCalcPieArea
				intSweep = Abs(oEnum.Current) * 360.0F / m_dblSeriesRangeSumY(0)
				
                ' Segments under 1 degree are neither drawn nor captioned, but the angle still
                ' advances past them. For example, 0.2 out of 100 is 0.72 degrees.
                If intSweep >= 1 Then
					If UBound(m_arrItemsHighlight) >= I Then
						If CStr(m_arrItemsHighlight(I)) <> "" Then
							intRadians = (intAngle + intSweep / 2) * PI / 180
							rectCalcPieArea.Offset(CInt(System.Math.Cos(intRadians) * rectCalcPieArea.Width * 0.1), CInt(System.Math.Sin(intRadians) * rectCalcPieArea.Height * 0.1))
						End If
					End If
					Path = New Drawing2D.GraphicsPath
					Path.AddArc(rectCalcPieArea, intAngle, intSweep)
					Center = New Rectangle(CInt(rectCalcPieArea.Left + rectCalcPieArea.Width / 2 - m_intHoleSize), CInt(rectCalcPieArea.Top + rectCalcPieArea.Height / 2 - m_intHoleSize), CInt(m_intHoleSize * 2), CInt(m_intHoleSize * 2))
					Path.AddArc(Center, intAngle + intSweep, -intSweep)
					Path.CloseFigure()
					_g.FillPath(New LinearGradientBrush(rectCalcPieArea, clrColorStart, clrColorEnd, LinearGradientMode.Vertical), Path)
					' The segment is outlined in its own translucent color.
					_g.DrawPath(New Pen(clrShadowStart), Path)
					
					
					' Restoring the square here means captions are placed on the unexploded ring,
					' while Path keeps the exploded shape.
					rectCalcPieArea = Aspect
					
					If m_blnShowValues Or m_blnHotSpots Then
						If UBound(m_arrItemsLegend) >= I Then
							ValueDisplay = m_arrItemsLegend(I)
						Else
							ValueDisplay = "Item " & CStr(I + 1)
						End If
						' The percent is derived back from the sweep and shown in the values
						' format. A 90-degree segment gives 25.
						ValueDisplay = ValueDisplay & " (" & (intSweep * 100 / 360).ToString(m_strValuesFormat) & "%)"
						dblLeft = Cos(intAngle * PI / 180) * (rectCalcPieArea.Width / 2)
						' Because intCos is an Integer, both of these results are rounded to whole
						' pixels.
						intCos = CInt(Cos((intAngle + intSweep) * PI / 180) * (rectCalcPieArea.Width / 2))
						intCos = CInt(Abs(Math.Max(intCos, dblLeft) - Math.Min(intCos, dblLeft)))
						dblLeft = Cos((intAngle + intSweep / 2) * PI / 180) * (rectCalcPieArea.Width / 2)
                        sngRadius = Sin((intAngle + intSweep / 2) * PI / 180) * (rectCalcPieArea.Height / 2)
                        Dim vcTemp As ValueCaption = Nothing
                        Select Case m_ValuesLocationStyle
                            Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
                                If intCos > intWidth Then
                                    vcTemp = New ValueCaption(0, I, (dblLeft * 0.7) + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, (sngRadius * 0.7) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.7) + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, (sngRadius * 0.7) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, 0, 0)
                                Else
                                    vcTemp = New ValueCaption(0, I, dblLeft + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, sngRadius + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, (sngRadius * 0.9) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, 0, 0)
                                End If
                            Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
                                vcTemp = New ValueCaption(0, I, dblLeft + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, sngRadius + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, ValueDisplay, intSweep)
                            Case STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
                                If dblLeft > 0 Then
                                    ' Side captions here sit a full caption width beyond the
                                    ' square's right or left edge, measured from the edge, with no
                                    ' 5 px gap.
                                    vcTemp = New ValueCaption(0, I, rectCalcPieArea.Left + rectCalcPieArea.Width + intWidth, (sngRadius * 0.9) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, (sngRadius * 0.9) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, 0, 1)
                                Else
                                    vcTemp = New ValueCaption(0, I, rectCalcPieArea.Left - intWidth, (sngRadius * 0.9) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, ValueDisplay, intSweep, (dblLeft * 0.9) + rectCalcPieArea.Left + rectCalcPieArea.Width / 2, (sngRadius * 0.9) + rectCalcPieArea.Top + rectCalcPieArea.Height / 2, 0, -1)
                                End If
                        End Select
                        ' The hit zone is the exploded ring-segment path that was just drawn.
                        vcTemp.AddZonePath(Path)
                        m_vcc.AddCaption(vcTemp)
                    End If
				End If
				intAngle = intAngle + intSweep
				I = I + 1
			Catch ex As Exception
				' A failing segment is skipped, and pending window messages are processed before
				' the loop moves to the next value.
				System.Windows.Forms.Application.DoEvents()
			End Try
		Loop
	End Sub
End Class

End Namespace
