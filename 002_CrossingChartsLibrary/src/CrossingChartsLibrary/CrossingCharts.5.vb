' Draws the high-low bar chart and the XY scatter variants (markers, spline, straight lines,
' spline with error bars, and DateTime x-axis) onto the shared _g surface inside the plot
' rectangle r. Each routine walks m_arrSeries series by series, maps each point's values to pixels
' using the m_dblSeriesMin/Range/Middle scaling fields, and draws the point. When values or hot
' spots are on, it also adds a ValueCaption to m_vcc. The routines rely on _g and the scaling
' fields already being set, and all of them return early when m_lngNumX is zero. A series item
' that is not an array ends the whole drawing call, while any other error on a point is swallowed
' and that point is skipped.
Imports System.Drawing.Drawing2D
Imports System.Math

Namespace CrossingChartsLibrary
	Partial Public Class CrossingCharts
		Inherits System.Windows.Forms.UserControl
		Implements ICloneable


		'
		'Charts drawing code'
		'



		''
		''DateTime scatter-graph
		''

		'General graph code
#Region "Points and Lines"


#Region "High Low Close"

		''' <summary>
		''' Draws each point's two values as a vertical gradient bar spanning them, with the series
		''' side by side in each sample slot. It runs two passes over the data: the first fills the
		''' bars and their shadows, and the second refills the bars, draws borders over the shadows
		''' and records captions, so both passes must place every bar identically.
		''' </summary>
		Private Sub m_DrawHighLow(ByVal r As Rectangle)
			Dim lngCount As Long, lngCountSeries As Long
			Dim dblPointY1 As Double
			Dim dblPointY2 As Double
			Dim dblWidthPerSample As Double
			Dim dblPointX As Double
			Dim dblBarWidth As Double
			Dim p As Pen
			Dim Format As New StringFormat
			Dim dblBarTopY As Double
			Dim dblBarHeight As Double
			Dim rectBar As Rectangle
			Dim c As Color, c1 As Color
			Dim shadow1 As Color, shadow2 As Color


			If Me.m_lngNumX = 0 Then Exit Sub

			' UBound gives the last series index, so there are lngCountSeries + 1 series.
			lngCountSeries = UBound(Me.m_arrSeries, 1)

			dblWidthPerSample = r.Width / Me.m_lngNumX
			' The bars of all series together take three quarters of a slot. E.g. width 400 with
			' 10 samples gives 40 px slots; with two series each bar is 40 * 0.75 / 2 = 15 px
			' wide.
			dblBarWidth = dblWidthPerSample * (3 / 4) / (lngCountSeries + 1)

			' Pixel y of the value m_dblSeriesMiddleY; bar tops are measured upward from here.
			dblBarTopY = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

			p = New Pen(Color.Black, 2)

			'The 3D
			' (Probably best not to have a border - looks sharper!)
			'
			For lngCount = 0 To lngCountSeries

				' The leftover quarter of the slot is split, so the first bar starts an eighth of
				' a slot in, and each later series shifts one bar width right. With the numbers
				' above, series 1 starts at r.Left + 15 + 5.
				dblPointX = r.Left + dblBarWidth * lngCount + dblWidthPerSample / 8

				'Loop through the layers:
				Dim layer As Integer
				layer = 0
				' layer is the point's index within the series and picks its colour ramp. It and
				' dblPointX only advance at the end of the Try, so a point that throws leaves its
				' slot to the next point.
				For Each arrPointSeries In m_arrSeries(lngCount)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If

						m_CalculateColorRampFromItem(lngCount, layer, c, c1, shadow1, shadow2, True, 0.2)

						' Pixel height of the first value above dblBarTopY; together the Min and
						' Middle terms put the value m_dblSeriesMiddleY at zero.
						dblPointY1 = (arrPointSeries(0) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
						dblPointY2 = (arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

							' Keeps dblPointY2 as the higher end, so the bar top is dblBarTopY -
							' dblPointY2 whichever value is larger, and the height is their
							' difference.
							If dblPointY1 < dblPointY2 Then
								dblBarHeight = dblPointY2 - dblPointY1
							Else
								dblBarHeight = dblPointY1 - dblPointY2
								dblPointY2 = dblPointY1
							End If

							' A bar whose two values are equal still shows as one pixel.
							If dblBarHeight < 1 Then dblBarHeight = 1
							' Centred on the middle of the series' bar slot, with the width
							' m_sngCalcThickness returns; Rectangle takes integers, so the
							' coordinates become whole pixels.
							rectBar = New Rectangle(dblPointX + (dblBarWidth) / 2 - m_sngCalcThickness(dblBarWidth) / 2, dblBarTopY - dblPointY2, m_sngCalcThickness(dblBarWidth), dblBarHeight)

							Using brBar As New LinearGradientBrush(rectBar, c, c1, LinearGradientMode.Vertical)
								_g.FillRectangle(brBar, rectBar)
							End Using
							m_DrawRectShadow(rectBar, shadow1, shadow2)
							layer += 1
							' Moves to the same series' position in the next sample slot.
							dblPointX += (dblWidthPerSample)
					Catch ex As Exception
					End Try

				Next

			Next

			'The lines. Draw these again at the end so that they over-lap the 3D effect.
			Format.LineAlignment = StringAlignment.Center
			Format.FormatFlags = StringFormatFlags.NoWrap
			Format.Alignment = StringAlignment.Center

			For lngCount = 0 To lngCountSeries
				' Must repeat the first pass's start and per-point steps exactly so that borders
				' and captions land on the filled bars.
				dblPointX = r.Left + dblBarWidth * lngCount + dblWidthPerSample / 8


				'Loop through the layers:
				Dim layer As Integer
				layer = 0
				For Each arrPointSeries In m_arrSeries(lngCount)


					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If

						m_CalculateColorRampFromItem(lngCount, layer, c, c1, shadow1, shadow2, True, 0.2)


					dblPointY1 = (arrPointSeries(0) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
					dblPointY2 = (arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height


						If dblPointY1 < dblPointY2 Then
							dblBarHeight = dblPointY2 - dblPointY1
						Else
							dblBarHeight = dblPointY1 - dblPointY2
							dblPointY2 = dblPointY1
						End If
						If dblBarHeight < 1 Then dblBarHeight = 1
						rectBar = New Rectangle(dblPointX + (dblBarWidth) / 2 - m_sngCalcThickness(dblBarWidth) / 2, dblBarTopY - dblPointY2, m_sngCalcThickness(dblBarWidth), dblBarHeight)
						Using brBar As New LinearGradientBrush(rectBar, c, c1, LinearGradientMode.Vertical)
							_g.FillRectangle(brBar, rectBar)
						End Using

						' Each series' border is drawn over the shadow left by the first pass.
						Me._g.DrawRectangle(m_arrSeriesBorderStyle(lngCount), rectBar)


						'
						'Values:
						'
						If (m_blnShowValues Or m_blnHotSpots) Then
							Dim VC As ValueCaption
							' The caption reads "first / second" value in m_strValuesFormat,
							' anchored 10 px above the bar top, and the bar rectangle is
							' registered as its zone.
							VC = New ValueCaption(lngCount, _
									layer, _
									dblPointX + (dblBarWidth / 2), _
									dblBarTopY - dblPointY2 - 10, _
										Val(arrPointSeries(0)).ToString(Me.m_strValuesFormat) & " / " & _
										Val(arrPointSeries(1)).ToString(Me.m_strValuesFormat), _
									0, _
									dblPointX + dblBarWidth / 2, _
										dblBarTopY - dblPointY2)
							VC.AddZoneRectangle(rectBar)
							m_vcc.AddCaption(VC)

						End If
						layer += 1
						dblPointX += (dblWidthPerSample)
					Catch ex As Exception
					End Try

				Next

			Next

		End Sub
#End Region


#Region "Scatter Graph"

		''' <summary>
		''' Plots each point as a marker at its x and y values, with an "x:y" caption when values or
		''' hot spots are on.
		''' </summary>
		Private Sub m_DrawScatterGraph(ByVal r As Rectangle)
			Dim lngCountSeries As Integer

			Dim dblPointY As Double
			Dim dblPointX As Double

			Dim intX0 As Long, intY0 As Long

			If Me.m_lngNumX = 0 Then Exit Sub

			' The loop below reuses this variable as its own counter; a For bound is evaluated
			' once when the loop starts, so every series up to this index is still visited.
			lngCountSeries = UBound(Me.m_arrSeries, 1)

			' Pixel position of the values m_dblSeriesMiddleX and m_dblSeriesMiddleY; stored as
			' Long, so rounded to whole pixels.
			intX0 = r.Left + m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width
			intY0 = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

			'
			'Draw points
			'
			For lngCountSeries = 0 To lngCountSeries
				'Loop through the layers:
				Dim layer As Integer
				layer = 0
				For Each arrPointSeries In m_arrSeries(lngCountSeries)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If
						' The Middle terms cancel against intX0, leaving r.Left + (x - minX) /
						' rangeX * width, up to the rounding of intX0. E.g. minX 0, range 100,
						' width 400 and left 10 map x = 25 to 110.
						dblPointX = (arrPointSeries(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width - m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width + intX0
						' In the same way this reduces to r.Bottom - (y - minY) / rangeY * height,
						' so larger values sit higher.
						dblPointY = intY0 - ((arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

						DrawPoint(dblPointX, dblPointY, lngCountSeries)


						'
						'Values:
						'
						If (m_blnShowValues Or m_blnHotSpots) Then
							m_vcc.AddCaption(New ValueCaption(lngCountSeries, layer, dblPointX, dblPointY - 15, CDbl(arrPointSeries(0)).ToString(Me.m_strValuesFormat) & ":" & CDbl(arrPointSeries(1)).ToString(Me.m_strValuesFormat), 0, dblPointX, dblPointY))
						End If

						layer += 1

					Catch ex As Exception
					End Try
				Next
			Next

		End Sub
#End Region

#Region "Scatter Spline Graph"
		''' <summary>
		''' Draws each series as a smooth spline through its points in data order, with optional
		''' markers and captions.
		''' </summary>
		Private Sub m_DrawScatterSplineGraph(ByVal r As Rectangle)

			Dim lngCountSeries As Integer
			Dim lngCountSeriesData As Integer
			Dim lngNumPoints As Integer


			'Draw a line
			Dim dblPointY As Double
			Dim dblPointX As Double
			Dim apntDrawn() As Point

			Dim intX0 As Long, intY0 As Long

			If Me.m_lngNumX = 0 Then Exit Sub

			lngCountSeries = UBound(Me.m_arrSeries, 1)

			intX0 = r.Left + m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width
			intY0 = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height


			'
			'Draw points
			'
			For lngCountSeries = 0 To lngCountSeries

				'Densely pack the sample points

				lngNumPoints = m_arrSeries(lngCountSeries).Count - 1


				' Sized for every item in the series, then trimmed to the points that were
				' actually stored.
				ReDim apntDrawn(0 To lngNumPoints)
				'Initialise:
				lngCountSeriesData = 0

				For Each arrPointSeries In m_arrSeries(lngCountSeries)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If
						dblPointX = (arrPointSeries(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width - m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width + intX0
						dblPointY = intY0 - ((arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

						If m_blnShowPoints Then
							DrawPoint(dblPointX, dblPointY, lngCountSeries)
						End If

						' Point takes integers, so the pixel position is rounded here.
						apntDrawn(lngCountSeriesData) = New Point(dblPointX, dblPointY)


						'
						'Values:
						'
						If (m_blnShowValues Or m_blnHotSpots) Then
							' Unlike the other scatter routines, this passes the y value as the
							' caption's numeric value.
							m_vcc.AddCaption(New ValueCaption(lngCountSeries, lngCountSeriesData, dblPointX, dblPointY - 15, CDbl(arrPointSeries(0)).ToString(Me.m_strValuesFormat) & ":" & CDbl(arrPointSeries(1)).ToString(m_strValuesFormat), CDbl(arrPointSeries(1)), dblPointX, dblPointY))
						End If

						lngCountSeriesData += 1

					Catch ex As Exception
					End Try


				Next
				'
				'Draw the lines
				'
				If lngCountSeriesData > 1 Then
					' Drops slots left unused by skipped points; DrawCurve needs at least two
					' points, hence the check.
					ReDim Preserve apntDrawn(0 To lngCountSeriesData - 1)
					_g.DrawCurve(Me.m_arrSeriesLineStyle(lngCountSeries), apntDrawn)

				End If

			Next

		End Sub
#End Region

#End Region


#Region "Lines"



#Region "Scatter Lines"

		''' <summary>
		''' Same as the spline routine, but the stored points are joined by straight segments in
		''' data order into one path.
		''' </summary>
		Private Sub m_DrawScatterLines(ByVal r As Rectangle)

			Dim lngCountSeries As Integer
			Dim lngCountSeriesData As Integer
			Dim lngNumPoints As Integer


			'Draw a line
			Dim dblPointY As Double
			Dim dblPointX As Double
			Dim apntDrawn() As Point

			Dim intX0 As Long, intY0 As Long

			If Me.m_lngNumX = 0 Then Exit Sub

			lngCountSeries = UBound(Me.m_arrSeries, 1)

			intX0 = r.Left + m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width
			intY0 = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

			For lngCountSeries = 0 To lngCountSeries
				'
				'Draw points
				'

				'Densely pack the sample points
				lngNumPoints = m_arrSeries(lngCountSeries).Count - 1

				ReDim apntDrawn(0 To lngNumPoints)
				'Initialise:
				lngCountSeriesData = 0

				For Each arrPointSeries In m_arrSeries(lngCountSeries)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If

						dblPointX = (arrPointSeries(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width - m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width + intX0
						dblPointY = intY0 - ((arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

						If m_blnShowPoints Then
							DrawPoint(dblPointX, dblPointY, lngCountSeries)
						End If

						apntDrawn(lngCountSeriesData) = New Point(dblPointX, dblPointY)

						'
						'Values:
						'
						If (m_blnShowValues Or m_blnHotSpots) Then
							m_vcc.AddCaption(New ValueCaption(lngCountSeries, lngCountSeriesData, dblPointX, dblPointY - 15, CDbl(arrPointSeries(0)).ToString(Me.m_strValuesFormat) & ":" & CDbl(arrPointSeries(1)).ToString(Me.m_strValuesFormat), 0, dblPointX, dblPointY))
						End If

						lngCountSeriesData += 1
					Catch ex As Exception
					End Try


				Next

				'
				'Draw the lines
				'
				If lngCountSeriesData > 1 Then
					ReDim Preserve apntDrawn(0 To lngCountSeriesData - 1)
					Using myPath As New GraphicsPath
						myPath.AddLines(apntDrawn)
						_g.DrawPath(Me.m_arrSeriesLineStyle(lngCountSeries), myPath)
					End Using
				End If
			Next

		End Sub
#End Region

#Region "Scatter Spline Dev Graph"
		''' <summary>
		''' Each point carries x, y and a deviation as its third value. The routine draws an error
		''' bar at each point, then a spline through the centres, then the markers on top.
		''' </summary>
		Private Sub m_DrawScatterSplineDevGraph(ByVal r As Rectangle)

			Dim lngCountSeries As Integer
			Dim lngCountSeriesData As Integer


			'Draw a line
			Dim dblPointY As Double
			Dim dblPointX As Double
			' Holds at most m_lngNumX points per series; a point beyond that fails the store, is
			' caught, and stays out of the curve.
			Dim apntDrawn(0 To m_lngNumX - 1) As Point

			Dim intX0 As Long, intY0 As Long
			Dim dblDeviationY As Double

			If Me.m_lngNumX = 0 Then Exit Sub

			lngCountSeries = UBound(Me.m_arrSeries, 1)

			intX0 = r.Left + m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width
			intY0 = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

			For lngCountSeries = 0 To lngCountSeries
				'
				'Draw points

				'

				ReDim apntDrawn(0 To m_lngNumX - 1)
				lngCountSeriesData = 0

				For Each arrPointSeries In m_arrSeries(lngCountSeries)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If
						dblPointX = (arrPointSeries(0) - m_dblSeriesMinX) / m_dblSeriesRangeX * r.Width - m_dblSeriesMiddleX / m_dblSeriesRangeX * r.Width + intX0
						dblPointY = intY0 - ((arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)
						' The deviation is a length, so it is scaled by the range alone, without
						' the minY offset.
						dblDeviationY = arrPointSeries(2) / m_dblSeriesRangeY * r.Height


						'
						'Draw error bar
						'

						Using penDev As New Pen(m_arrSeriesColor(lngCountSeries))
							' The vertical bar covers y plus and minus the deviation; the cap
							' lines extend m_PointSize + 1 px on each side.
							_g.DrawLine(penDev, dblPointX, dblPointY + dblDeviationY, dblPointX, dblPointY - dblDeviationY)
							_g.DrawLine(penDev, dblPointX - m_PointSize - 1, dblPointY + dblDeviationY, dblPointX + m_PointSize + 1, dblPointY + dblDeviationY)
							_g.DrawLine(penDev, dblPointX - m_PointSize - 1, dblPointY - dblDeviationY, dblPointX + m_PointSize + 1, dblPointY - dblDeviationY)
						End Using

						apntDrawn(lngCountSeriesData) = New Point(dblPointX, dblPointY)

						'
						'Values:
						'
						If (m_blnShowValues Or m_blnHotSpots) Then
							m_vcc.AddCaption(New ValueCaption(lngCountSeries, lngCountSeriesData, dblPointX, dblPointY - 15, CDbl(arrPointSeries(0)).ToString(Me.m_HotSpotNumericFormat) & ": " & CDbl(arrPointSeries(1)).ToString(Me.m_HotSpotNumericFormat) & " +/- " & CDbl(arrPointSeries(2)).ToString(Me.m_HotSpotNumericFormat), 0, dblPointX, dblPointY))
						End If
						lngCountSeriesData += 1


					Catch ex As Exception
					End Try

				Next

				'
				'Draw the lines
				'
				ReDim Preserve apntDrawn(0 To lngCountSeriesData - 1)
				' With no stored points the ReDim above leaves an empty array, so the curve is
				' drawn only for two or more points.
				If lngCountSeriesData > 1 Then
					_g.DrawCurve(Me.m_arrSeriesLineStyle(lngCountSeries), apntDrawn)
				End If

				'
				'Draw points
				'
				If Me.m_blnShowPoints Then
					' Markers are drawn after the curve so they sit on top of it, using the stored
					' whole-pixel positions.
					For n As Integer = 0 To lngCountSeriesData - 1
						dblPointX = apntDrawn(n).X
						dblPointY = apntDrawn(n).Y
						DrawPoint(dblPointX, dblPointY, lngCountSeries)
					Next
				End If


			Next

		End Sub
#End Region


		''' <summary>
		''' Scatter plot whose x values are dates, scaled between m_XAxisMinDateTime and
		''' m_XAxisMaxDateTime; it draws markers only, with no connecting line.
		''' </summary>
		Private Sub m_DrawScatterDateTimeGraph(ByVal r As Rectangle)

			Dim lngCountSeriesData As Integer
			Dim lngCountSeries As Integer

			'Draw a line
			Dim dblPointY As Double
			Dim dblPointX As Double
			Dim lngTicks As Long
			Dim lngY0 As Long

			' Width of the date axis in ticks, the divisor for every x position.
			lngTicks = CLng(m_XAxisMaxDateTime.Ticks - m_XAxisMinDateTime.Ticks)

			If Me.m_lngNumX = 0 Then Exit Sub

			lngCountSeries = UBound(Me.m_arrSeries, 1)

			lngY0 = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

			'
			'Draw points
			'

			For lngCountSeries = 0 To lngCountSeries

				lngCountSeriesData = 0

				For Each arrPointSeries In m_arrSeries(lngCountSeries)

					Try
						'Catch errors on overloaded points:
						If Not IsArray(arrPointSeries) Then
							'Max. Zoom in.
							Exit Sub
						End If

						' Points without a y value are skipped, but lngCountSeriesData still
						' advances below, so caption indices stay aligned with positions in the
						' series.
						If Not arrPointSeries(1) Is Nothing Then


							' The point's share of the time span times the width. E.g. on a
							' one-day axis, a point at noon with width 400 and left 10 lands at x
							' = 210. The first value must be a Date, since .Ticks is read
							' late-bound.
							dblPointX = (arrPointSeries(0).Ticks - m_XAxisMinDateTime.Ticks) / lngTicks * r.Width + r.Left
							dblPointY = lngY0 - ((arrPointSeries(1) - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height)

							DrawPoint(dblPointX, dblPointY, lngCountSeries)


							'
							'Values:
							'
							If (m_blnShowValues Or m_blnHotSpots) Then
								Dim VC As ValueCaption
								' The caption text set here is replaced at once by "date:value" in
								' the hot-spot date and number formats.
								VC = New ValueCaption(lngCountSeries, lngCountSeriesData, dblPointX, dblPointY - 15, CStr(arrPointSeries(1)), dblPointX, dblPointY)
								VC.Caption = CDate(arrPointSeries(0)).ToString(Me.m_HotSpotDateTimeFormat) & ":" & CDbl(arrPointSeries(1)).ToString(Me.m_HotSpotNumericFormat)
								m_vcc.AddCaption(VC)
							End If
						End If

						lngCountSeriesData += 1

					Catch ex As Exception
					End Try
				Next

			Next

		End Sub
#End Region
	End Class


End Namespace
