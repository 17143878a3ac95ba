Option Strict Off
Option Explicit On

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
  Inherits System.Windows.Forms.UserControl

#Region " Drawing Methods"

  Private Sub m_DrawLineGraph(ByVal r As Rectangle)
    ' ***********************************************
    ' Draws a Line Graph
    ' ***********************************************
    Dim f As StringFormat
    Dim intNumSeg As Long
    Dim intSeries As Long
    Dim en As IEnumerator
    Dim intNumofX As Long
    Dim lngValheight As Long
    Dim dblSegWidth As Double
    Dim lngOldValheight As Long
    Dim lngNull As Long
    Dim dblX, dblOldX As Double
    Dim intTextHeight As Integer

    f = New StringFormat()
    If (Not (m_lngNumX = 0)) Then
      intNumSeg = UBound(m_arrSeries)

      intTextHeight = _g.MeasureString("0", m_ValuesFont).Height

      If (m_lngNumX > 1) Then
        ' With a single x value the width stays 0, so that point sits at r.Left rather than
        ' centred.
        dblSegWidth = (CDbl(r.Width) / CDbl(m_lngNumX))
      End If

      ' Get the bottom line position
      lngNull = r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height

      ' m_dblSeriesRangeY must be nonzero. Otherwise the baseline division gives Infinity or NaN,
      ' and the Long conversion throws outside any Try.
      For intSeries = 0 To intNumSeg
        ' Set up
        dblX = r.Left + dblSegWidth / 2
        dblOldX = dblX
        ' Long.MinValue means no previous point. The first value draws no line, and its caption
        ' goes above because any height exceeds it.
        lngOldValheight = Long.MinValue

        ' Loop through the x-axis
        intNumofX = 0
        en = m_arrSeries(intSeries).GetEnumerator
        Do While en.MoveNext
          Try

            ' A Nothing value leaves its x slot empty but keeps dblOldX and lngOldValheight, so
            ' the next line bridges the gap from the last real point.
            If (Not (en.Current Is Nothing)) Then

              ' Move to center of the segments
              dblX = (r.Left + (dblSegWidth / 2) + (intNumofX * (CDbl(r.Width) / m_lngNumX)))

              ' Gets the pixel value for the data point
              lngValheight = ((en.Current - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Height - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)
              ' Draws the line between the two points
              If (Not (lngOldValheight = Long.MinValue)) Then
                ' The middle offset cancels out: y = r.Bottom - (v - min) / range * r.Height. With
                ' min 0, range 100, height 200, bottom 250 and v 25, y = 200.
                _g.DrawLine(m_arrSeriesLineStyle(intSeries), dblOldX, lngNull - lngOldValheight, dblX, lngNull - lngValheight)
              End If

              dblOldX = dblX

              'Add the data point caption
              If (m_blnShowValues Or m_blnHotSpots) Then
                ' The caption goes above when the value rose from the previous point and below
                ' otherwise. It clears the point size, half the text height and 5 px, so point
                ' size 4 and text height 14 give 16 px.
                If (lngOldValheight < lngValheight) Then
                  m_vcc.AddCaption(New ValueCaption(intSeries, intNumofX, dblX, lngNull - lngValheight - m_PointSize - intTextHeight / 2 - 5, CStr(en.Current), dblX, lngNull - lngValheight))
                Else
                  m_vcc.AddCaption(New ValueCaption(intSeries, intNumofX, dblX, lngNull - lngValheight + m_PointSize + intTextHeight / 2 + 5, CStr(en.Current), dblX, lngNull - lngValheight))
                End If

              End If

              'continue
              lngOldValheight = lngValheight

            End If
            ' Sits inside the Try after the drawing, so an item that throws does not advance the x
            ' slot.
            intNumofX += 1
          Catch e As Exception
          End Try
        Loop
      Next

      ' Points are drawn in a second pass after every series' line, so markers lie on top of all
      ' lines.
      If (m_blnShowPoints) Then
        ' Draw the points on
        For intSeries = 0 To intNumSeg
          ' Set up
          dblX = r.Left + dblSegWidth / 2

          ' Loop through the x-axis
          en = m_arrSeries(intSeries).GetEnumerator
          Do While en.MoveNext
            Try

              If (Not (en.Current Is Nothing)) Then
                ' Gets the pixel value for the data point
                lngValheight = ((en.Current - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Height - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)

                ' Draw the point
                DrawPoint(dblX, lngNull - lngValheight, intSeries)

              End If

              ' Update for the next x-axis data point
              dblX += dblSegWidth
            Catch e As Exception
            End Try
          Loop
        Next
      End If
    End If
  End Sub

  Private Sub m_DrawSplineGraph(ByVal r As Rectangle)
    ' ***********************************************
    ' Draws a Spline Graph
    ' ***********************************************
    Dim f As StringFormat
    Dim intNumSeg As Integer
    Dim intSeriesID As Integer
    Dim en As IEnumerator
    Dim intCount As Integer
    Dim dblSegWidth As Double
    Dim dblX As Double
    Dim lngNull As Long
    Dim lngData, lngOldData As Long
    Dim pntArray() As Point

    f = New StringFormat()
    If (Not (m_lngNumX = 0)) Then
      intNumSeg = UBound(m_arrSeries)

      If (m_lngNumX > 1) Then
        dblSegWidth = (CDbl(r.Width) / CDbl(m_lngNumX))
      End If

      ' Get the bottom line position
      lngNull = r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height

      ' Holds m_lngNumX points and is recreated for every series. DrawCurve receives only the
      ' slots this series filled. An item past m_lngNumX throws and is skipped by the catch.
      For intSeriesID = 0 To intNumSeg
        ReDim pntArray(m_lngNumX - 1)
        lngOldData = -1

        ' Loop through the x-axis
        en = m_arrSeries(intSeriesID).GetEnumerator
        intCount = 0
        Do While en.MoveNext
          Try
            dblX = (r.Left + (dblSegWidth / 2) + (dblSegWidth * intCount))

            ' Gets the pixel value for the data point
            lngData = ((en.Current - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Height - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)
            pntArray(intCount) = New Point(dblX, lngNull - lngData)

            'Add the data point caption
            If (m_blnShowValues Or m_blnHotSpots) Then
              ' lngOldData starts at -1, so the first caption goes above unless its height is
              ' below -1. Captions sit 10 px above a rising point and 15 px below otherwise.
              If (lngOldData < lngData) Then
                m_vcc.AddCaption(New ValueCaption(intSeriesID, intCount, dblX, lngNull - lngData - 10, CStr(en.Current), dblX, lngNull - lngData))
              Else
                m_vcc.AddCaption(New ValueCaption(intSeriesID, intCount, dblX, lngNull - lngData + 15, CStr(en.Current), dblX, lngNull - lngData))
              End If
            End If

            ' Update for the next x-axis data point
            intCount = (intCount + 1)
            lngOldData = lngData
          Catch e As Exception
          End Try
        Loop
        If (intCount > 1) Then
          ReDim Preserve pntArray(intCount - 1)
          _g.DrawCurve(m_arrSeriesLineStyle(intSeriesID), pntArray)
        End If
      Next ' intSeriesID


      If (m_blnShowPoints) Then
        For intSeriesID = 0 To intNumSeg
          intCount = 0

          ' Loop through the x-axis
          en = m_arrSeries(intSeriesID).GetEnumerator
          Do While en.MoveNext
            Try
              dblX = (r.Left + (dblSegWidth / 2) + (dblSegWidth * intCount))

              ' Gets the pixel value for the data point
              lngData = ((en.Current - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Height - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)

              ' Draw the point
              DrawPoint(dblX, lngNull - lngData, intSeriesID)

              intCount = (intCount + 1)
            Catch e As Exception
            End Try
          Loop
        Next
      End If

    End If

  End Sub

  Private Sub m_DrawSplineAreaGraph(ByVal r As Rectangle)
    ' ***********************************************
    ' Draws a Additive Spline Area Graph
    ' ***********************************************
    Dim f As StringFormat
    Dim intNumSeg As Integer
    Dim intSeriesID As Integer
    Dim en As IEnumerator
    Dim intCount As Integer
    Dim dblSegWidth As Double
    Dim dblX As Double
    Dim lngNull As Int64
    Dim lngData, lngOldData As Int64
    Dim pntArray() As Point
    Dim MyGP As System.Drawing.Drawing2D.GraphicsPath

    f = New StringFormat()
    If (Not (m_lngNumX = 0)) Then
      intNumSeg = UBound(m_arrSeries)

      If (m_lngNumX > 1) Then
        dblSegWidth = (CDbl(r.Width) / CDbl(m_lngNumX))
      End If

      ' Get the bottom line position
      lngNull = r.Bottom - (m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height

      ' Series are filled from the highest index down, so each lower index is painted over the
      ' ones drawn before it in the stacked layout.
      For intSeriesID = intNumSeg To 0 Step -1
        ReDim pntArray(m_lngNumX - 1)
        lngOldData = -1

        ' Loop through the x-axis
        en = m_arrSeriesAcum(intSeriesID).GetEnumerator
        ' Starts at -1 and is incremented first, so after the loop it indexes the last filled
        ' point used by the closing lines below. A series of fewer than two points draws no
        ' area.
        intCount = -1
        Do While en.MoveNext
          Try
            intCount = (intCount + 1)
            dblX = (r.Left + (dblSegWidth / 2) + (dblSegWidth * intCount))

            ' Gets the pixel value for the data point
            lngData = ((en.Current - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum) * r.Height - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height)
            pntArray(intCount) = New Point(dblX, lngNull - lngData)

            'Add the data point caption
            If (m_blnShowValues Or m_blnHotSpots) Then
              If (lngOldData < lngData) Then
                m_vcc.AddCaption(New ValueCaption(intSeriesID, intCount, dblX, lngNull - lngData - 10, CStr(en.Current), dblX, lngNull - lngData))
              Else
                m_vcc.AddCaption(New ValueCaption(intSeriesID, intCount, dblX, lngNull - lngData + 15, CStr(en.Current), dblX, lngNull - lngData))
              End If
            End If

            ' Update for the next x-axis data point
            lngOldData = lngData
          Catch e As Exception
          End Try
        Loop

        If (intCount > 0) Then
          ReDim Preserve pntArray(intCount)
          MyGP = New System.Drawing.Drawing2D.GraphicsPath()
          'Create polygon
          MyGP.AddCurve(pntArray)
          ' The area closes down to r.Bottom, not to lngNull, then runs along the bottom back to the
          ' first x.
          MyGP.AddLine(pntArray(intCount), New PointF(pntArray(intCount).X, r.Bottom))
          MyGP.AddLine(New PointF(pntArray(intCount).X, r.Bottom), New PointF(pntArray(0).X, r.Bottom))
          MyGP.CloseFigure()

          _g.FillPath(m_arrSeriesFillStyle(intSeriesID), MyGP)
          _g.DrawCurve(m_arrSeriesLineStyle(intSeriesID), pntArray)
          MyGP.Dispose()
        End If

      Next ' intSeriesID


      ' Markers use the accumulated values and are drawn after all fills, so no area covers them.
      If (m_blnShowPoints) Then
        For intSeriesID = 0 To intNumSeg
          intCount = 0

          ' Loop through the x-axis
          en = m_arrSeriesAcum(intSeriesID).GetEnumerator
          Do While en.MoveNext
            Try
              dblX = (r.Left + (dblSegWidth / 2) + (dblSegWidth * intCount))

              ' Gets the pixel value for the data point
              lngData = ((en.Current - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum) * r.Height - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height)

              ' Draw the point
              DrawPoint(dblX, lngNull - lngData, intSeriesID)

              intCount = (intCount + 1)
            Catch e As Exception
            End Try
          Loop
        Next
      End If
    End If

  End Sub

  Private Sub m_DrawPointGraph(ByVal r As Rectangle)
    ' ***********************************************
    ' Draws a Point Graph
    ' ***********************************************
    Dim f As StringFormat
    Dim intNumSeg As Integer
    Dim intSeries As Integer
    Dim en As IEnumerator
    Dim intNumOfx As Integer
    Dim lngValheight As Long
    Dim dblSegWidth As Double
    Dim dblX As Double
    Dim lngNull As Long

    Dim lightColor, darkColor As System.Drawing.Color

    f = New StringFormat()
    If (Not (m_lngNumX = 0)) Then
      intNumSeg = UBound(m_arrSeries)

      If (m_lngNumX > 1) Then
        dblSegWidth = (CDbl(r.Width) / CDbl(m_lngNumX))
      End If

      ' Get the bottom line position
      lngNull = r.Bottom - (m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height

      For intSeries = 0 To intNumSeg
        ' Set up
        dblX = r.Left + dblSegWidth / 2

        darkColor = System.Windows.Forms.ControlPaint.Dark(m_arrSeriesColor(intSeries), 0.2)
        lightColor = System.Windows.Forms.ControlPaint.Light(m_arrSeriesColor(intSeries), 0.2)

        ' Loop through the x-axis
        intNumofX = 0
        en = m_arrSeries(intSeries).GetEnumerator
        Do While en.MoveNext
          Try
            If (Not (en.Current Is Nothing)) Then
              ' Gets the pixel value for the data point
              lngValheight = ((en.Current - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Height - ((m_dblSeriesMiddleY / m_dblSeriesRangeY) * r.Height)

              DrawPoint(dblX, lngNull - lngValheight, intSeries)

              'Add the data point caption
              If (m_blnShowValues Or m_blnHotSpots) Then
                ' Point graph captions always sit 15 px above the point.
                m_vcc.AddCaption(New ValueCaption(intSeries, intNumofX, dblX, lngNull - lngValheight - 15, CStr(en.Current), dblX, lngNull - lngValheight))
              End If
            End If

            ' Update for the next x-axis data point
            intNumofX = intNumofX + 1
            dblX = dblX + dblSegWidth
          Catch e As Exception
          End Try
        Loop
      Next
    End If
  End Sub

  Private Sub m_DrawAreaGraph(ByVal r As Rectangle)
    ' ***********************************************
    ' Draws a Additive Area Graph
    ' ***********************************************
    Dim f As StringFormat
    Dim intSeries As Integer
    Dim intNumSeries As Integer
    Dim en As IEnumerator
    Dim dblX As Double
    Dim dblSegWidth As Double
    Dim lngNull As Long
    Dim MyGP As System.Drawing.Drawing2D.GraphicsPath
    Dim lngCurValheight, lngOldValheight As Long
    Dim lngValheight As Long
    Dim intCount As Long
    Dim LeftClr, RightClr, LeftDrkClr, RightDrkClr As Color
    Dim pnts(3) As PointF


    f = New StringFormat()
    If (Not (m_lngNumX = 0)) Then
      intNumSeries = UBound(m_arrSeries)

      ' Get the bottom line position
      lngNull = r.Bottom - (m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height

      If (m_lngNumX > 1) Then
        dblSegWidth = (CDbl(r.Width) / CDbl(m_lngNumX))
      End If
      ' As in the spline area, series go from the highest index down over the accumulated values
      ' and their own baseline scale.
      For intSeries = intNumSeries To 0 Step -1
        ' Set up
        MyGP = New Drawing2D.GraphicsPath()
        lngCurValheight = -1
        lngOldValheight = -1
        intCount = -1

        ' Loop through the x-axis
        en = m_arrSeriesAcum(intSeries).GetEnumerator
        Do While en.MoveNext
          Try
            intCount = (intCount + 1)
            Call m_CalculateColorRampFromItem(intSeries, intCount, LeftClr, RightClr, LeftDrkClr, RightDrkClr, True, 0.2)
            dblX = (intCount * dblSegWidth) + r.Left + (dblSegWidth / 2)

            ' Gets the pixel value for the data point
            lngCurValheight = ((en.Current - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum) * r.Height - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height)
            ' -1 means no point has been added yet for this series.
            If (lngOldValheight <> -1) Then
              pnts(0) = New PointF(dblX - dblSegWidth - 1, lngNull)
              pnts(1) = New PointF(dblX - dblSegWidth - 1, lngNull - lngOldValheight)
              pnts(2) = New PointF(dblX, lngNull - lngCurValheight)
              pnts(3) = New PointF(dblX, lngNull)
              ' Passing True joins this one-point path to the current figure, so the whole series
              ' builds a single outline instead of separate pieces.
              MyGP.AddPath(New System.Drawing.Drawing2D.GraphicsPath(New PointF() {New PointF(dblX, lngNull - lngCurValheight)}, New Byte() {Drawing2D.PathPointType.Line}), True)
            Else
              ' The first value opens the figure at the baseline and rises to the point, so the
              ' fill starts at lngNull.
              MyGP.AddPath(New System.Drawing.Drawing2D.GraphicsPath(New PointF() {New PointF(dblX, lngNull), New PointF(dblX, lngNull - lngCurValheight)}, New Byte() {Drawing2D.PathPointType.Start, Drawing2D.PathPointType.Line}), True)
            End If

            'Add the data point caption
            If (m_blnShowValues Or m_blnHotSpots) Then
              If (lngCurValheight < 0) Then
                m_vcc.AddCaption(New ValueCaption(intSeries, intCount, dblX, lngNull - lngCurValheight + 15, CStr(en.Current), dblX, lngNull - lngCurValheight))
              Else
                m_vcc.AddCaption(New ValueCaption(intSeries, intCount, dblX, lngNull - lngCurValheight - 10, CStr(en.Current), dblX, lngNull - lngCurValheight))
              End If
            End If

            ' Update for the next x-axis data point
            lngOldValheight = lngCurValheight
          Catch e As Exception
          End Try
        Loop

        ' Drops back to the baseline at the last x; FillPath closes the figure from here to the
        ' starting point.
        MyGP.AddPath(New System.Drawing.Drawing2D.GraphicsPath(New PointF() {New PointF(dblX, lngNull)}, New Byte() {Drawing2D.PathPointType.Line}), True)
        ' LeftClr and RightClr hold what the color ramp call returned for the last item only, and
        ' the gradient runs from the top to the bottom of the rectangle, not along x.
        Using brFill As New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.PointF(0, r.Top), New System.Drawing.PointF(0, r.Bottom), LeftClr, RightClr)
          _g.FillPath(brFill, MyGP)
        End Using
        _g.DrawPath(m_arrSeriesLineStyle(intSeries), MyGP)
      Next

      If (m_blnShowPoints) Then
        For intSeries = intNumSeries To 0 Step -1

          ' Set up
          intCount = -1

          ' Loop through the x-axis
          en = m_arrSeriesAcum(intSeries).GetEnumerator
          Do While en.MoveNext
            Try
              intCount = (intCount + 1)
              dblX = (intCount * dblSegWidth) + r.Left + (dblSegWidth / 2)

              ' Gets the pixel value for the data point
              lngCurValheight = ((en.Current - m_dblSeriesMinYAcum) / m_dblSeriesRangeYAcum) * r.Height - ((m_dblSeriesMiddleYAcum / m_dblSeriesRangeYAcum) * r.Height)

              ' Draw the point
              DrawPoint(dblX, lngNull - lngCurValheight, intSeries)
            Catch e As Exception
            End Try
          Loop
        Next
      End If
    End If
  End Sub

#End Region


End Class
End Namespace
