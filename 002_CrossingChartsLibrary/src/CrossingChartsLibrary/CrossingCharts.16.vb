' Paints the chart control and lays out its horizontal chart styles. The background override
' copies the cached surface m_surface to the screen. When the resolution differs from 72, the
' surface is stretched with an interpolation mode picked from the smoothing setting; otherwise it
' is blitted through GDI device contexts. The other routines draw through _g: background fills by
' style, a front layer, shadows under rectangles, and the horizontal chart. The horizontal refresh
' shrinks the plot rectangle in steps for labels and titles, then passes the final rectangle to
' the graph, border, calculation overlay and value captions in that order.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
  Inherits Windows.Forms.UserControl
  Implements System.ICloneable


  ''' <summary>
  ''' Nothing is painted until a surface exists; for SmoothingMode values not listed below, the
  ''' Graphics keeps its current interpolation mode.
  ''' </summary>
  Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    If m_surface Is Nothing = False Then
      If m_lngResolution <> 72 Then

        Select Case m_Quality
          Case SmoothingMode.HighQuality
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
          Case SmoothingMode.AntiAlias
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBilinear
          Case SmoothingMode.Default
            e.Graphics.InterpolationMode = InterpolationMode.High
          Case SmoothingMode.HighSpeed
            e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        End Select

        ' The surface is stretched to the control's current size, so a surface rendered at another
        ' resolution still fills the control exactly.
        e.Graphics.DrawImage(m_surface, 0, 0, Me.Width, Me.Height)
      Else
        ' At resolution 72 the surface matches the control pixel for pixel, so it is copied
        ' without scaling.
        DrawImageFast(e.Graphics, _g.g, m_surface)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Gets device contexts from both Graphics objects and a GDI bitmap handle from the bitmap,
  ''' selects the handle into the source context, blits, then releases both contexts and deletes the
  ''' handle. GetHdc locks each Graphics until ReleaseHdc, so no GDI+ drawing may happen on either
  ''' one in between. GetHbitmap creates a new handle on every call, which is why DeleteObject must
  ''' follow.
  ''' </summary>
  Friend Sub DrawImageFast(destination As Graphics, sourceGraphics As Graphics, sourceBitmap As Bitmap)

    Dim HDCDest As IntPtr, _
        HDCSrc As IntPtr, _
        hBmp As IntPtr

    HDCDest = destination.GetHdc()
    HDCSrc = sourceGraphics.GetHdc()
    hBmp = sourceBitmap.GetHbitmap()

    Call SelectObject(HDCSrc, hBmp)

    ' When clipping, only the chart-area rectangle is copied, at the same coordinates in source
    ' and destination; otherwise the whole client area is copied.
    If m_ClipChartArea = True Then
      Call BitBlt(HDCDest, m_clipRect.Left, m_clipRect.Top, m_clipRect.Width, m_clipRect.Height, HDCSrc, m_clipRect.Left, m_clipRect.Top, 13369376)
    Else
      Call BitBlt(HDCDest, 0, 0, Me.Width, Me.Height, HDCSrc, 0, 0, 13369376)
    End If

    sourceGraphics.ReleaseHdc(HDCSrc)
    destination.ReleaseHdc(HDCDest)

    Call DeleteObject(hBmp)
  End Sub


  ''' <summary>
  ''' Fills the background according to m_BackStyle. With clipping the rectangle grows by one pixel
  ''' on each side, so a clip of (10, 20, 100, 50) becomes (9, 19, 102, 52). A width or height of
  ''' zero or less skips all drawing.
  ''' </summary>
  Private Sub m_DrawBackground()
    Dim tempColor1 As Color, tempColor2 As Color
    Dim r As Rectangle

    If m_ClipChartArea Then
      r = New Rectangle(m_clipRect.Left - 1, m_clipRect.Top - 1, m_clipRect.Width + 2, m_clipRect.Height + 2)
    Else
      r = New Rectangle(0, 0, Me.Width, Me.Height)
    End If

    If r.Width > 0 And r.Height > 0 Then
      Select Case m_BackStyle
        Case STYLEBACKGROUND.STYLEBACKGROUND_IMAGE
          If Not m_BackgroundImage Is Nothing Then
            _g.g.DrawImage(m_BackgroundImage, r)
          End If
        Case STYLEBACKGROUND.STYLEBACKGROUND_SOLID
          If m_ClipChartArea Then
            ' SourceCopy writes the colour, alpha included, over the existing pixels instead of
            ' blending with them. The mode is set back to SourceOver so that later drawing blends
            ' again.
            _g.g.CompositingMode = CompositingMode.SourceCopy
            _g.FillRectangle(New SolidBrush(m_BackColor), r)
            _g.g.CompositingMode = CompositingMode.SourceOver
          Else
            ' Clear fills the entire surface, so it is only used when the background is not
            ' clipped.
            _g.g.Clear(m_BackColor)
          End If
        Case STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT
          ' Dark and Light with 0.01 give colours only slightly off the back colour, and alpha is
          ' forced to 255 so the gradient is opaque. Vertical mode runs from the first colour at
          ' the top to the second at the bottom.
          tempColor1 = ControlPaint.Dark(m_BackColor, 0.01!)
          tempColor2 = ControlPaint.Light(m_BackColor, 0.01!)
          tempColor1 = Color.FromArgb(255, tempColor1.R, tempColor1.G, tempColor1.B)
          tempColor2 = Color.FromArgb(255, tempColor2.R, tempColor2.G, tempColor2.B)
          _g.FillRectangle(New LinearGradientBrush(r, tempColor1, tempColor2, LinearGradientMode.Vertical), r)
        Case STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_INVERTED
          ' Same pair of colours as the plain gradient, with the ends swapped.
          tempColor2 = ControlPaint.Dark(m_BackColor, 0.01!)
          tempColor1 = ControlPaint.Light(m_BackColor, 0.01!)
          tempColor1 = Color.FromArgb(255, tempColor1.R, tempColor1.G, tempColor1.B)
          tempColor2 = Color.FromArgb(255, tempColor2.R, tempColor2.G, tempColor2.B)
          _g.FillRectangle(New LinearGradientBrush(r, tempColor1, tempColor2, LinearGradientMode.Vertical), r)
        Case STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_TUBULAR
          tempColor2 = ControlPaint.Dark(m_BackColor, 0.01!)
          tempColor1 = ControlPaint.Light(m_BackColor, 0.01!)
          tempColor1 = Color.FromArgb(255, tempColor1.R, tempColor1.G, tempColor1.B)
          tempColor2 = Color.FromArgb(255, tempColor2.R, tempColor2.G, tempColor2.B)

          Dim lgb As New LinearGradientBrush(r, tempColor1, tempColor2, LinearGradientMode.Vertical)
          ' SetSigmaBellShape(0.5) places the end colour at the middle and fades back to the start
          ' colour at both edges. This branch therefore has light edges and a dark centre; the
          ' inverted branch below swaps the brush colours.
          lgb.SetSigmaBellShape(0.5!)
          _g.FillRectangle(lgb, r)
        Case STYLEBACKGROUND.STYLEBACKGROUND_GRADIENT_TUBULAR_INVERTED
          tempColor2 = ControlPaint.Dark(m_BackColor, 0.01!)
          tempColor1 = ControlPaint.Light(m_BackColor, 0.01!)
          tempColor1 = Color.FromArgb(255, tempColor1.R, tempColor1.G, tempColor1.B)
          tempColor2 = Color.FromArgb(255, tempColor2.R, tempColor2.G, tempColor2.B)

          Dim lgb As New LinearGradientBrush(r, tempColor2, tempColor1, LinearGradientMode.Vertical)
          lgb.SetSigmaBellShape(0.5!)
          _g.FillRectangle(lgb, r)
        Case STYLEBACKGROUND.STYLEBACKGROUND_TRANSPARENT
          ' No fill is drawn for this style; the control's Visible flag is toggled off and back on
          ' instead.
          Me.Visible = False
          Me.Visible = True
      End Select
    End If

  End Sub

  Private Sub m_DrawFrontLayer()
    If m_FrontLayerShow Then
      ' Covers the whole control, one pixel short in width and height, with m_FrontLayerColor,
      ' over whatever has already been drawn.
      Dim r As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
      _g.FillRectangle(New SolidBrush(m_FrontLayerColor), r)
    End If
  End Sub

  ''' <summary>
  ''' The shadow is offset right by m_intShadowOffset and up by 0.8 times it. With an offset of 5,
  ''' the rectangle moves 5 right and 4 up, and alpha is 128 - 20 = 108. An offset of 32 or more
  ''' gives alpha 0, so the shadow is invisible.
  ''' </summary>
  Protected Sub m_DrawRectShadow(ByVal r0 As RectangleF, ByVal c1 As Color, ByVal c2 As Color)

    Dim r As New Rectangle(CInt(r0.Left + m_intShadowOffset), CInt(r0.Top - m_intShadowOffset * 0.8), CInt(r0.Width), CInt(r0.Height))

    If Not m_blnColoredShadows Then
      c1 = Color.DimGray
      c2 = c1
    End If


    Dim alpha As Integer = Math.Max(128 - m_intShadowOffset * 4, 0)
    c1 = Color.FromArgb(alpha, c1.R, c1.G, c1.B)
    c2 = Color.FromArgb(alpha, c2.R, c2.G, c2.B)

    ' In a path gradient, position 0 is the outline and 1 is the centre. The smooth shadow is
    ' therefore transparent at the edge, c1 at 20 % inward and c2 in the middle.
    If m_blnShadowSmooth Then
      Dim myGP As New GraphicsPath
      myGP.AddRectangle(r)

      Dim myBrush As New PathGradientBrush(myGP)
      Dim myBlend As New ColorBlend(3)
      myBlend.Colors = New Color() {Color.Transparent, c1, c2}
      myBlend.Positions = New Single() {0.0F, 0.2F, 1.0F}
      myBrush.InterpolationColors = myBlend
      myBrush.WrapMode = WrapMode.Clamp
      _g.FillBlurredPath(myBrush, myGP)
    Else
      _g.FillRectangle(New LinearGradientBrush(r, c1, c2, LinearGradientMode.Vertical), r)
    End If
  End Sub

  ''' <summary>
  ''' Draws the calculation as straight segments, one point per row. Each row is r.Height /
  ''' m_lngNumX tall, and the first point sits half a row down. The x offset is the value's position
  ''' minus x1, so x1 + x2 lands at r.Left + (value - min) / range * width. Example: left 0, width
  ''' 200, min 0, range 100, middle 50 gives x1 = 100; a value of 75 gives x2 = 50, drawn at 150.
  ''' For other styles the row height stays 0, so every point shares one Y.
  ''' </summary>
  Private Sub m_DrawCalculationAverageHorizontal(ByVal r As Rectangle)
    If m_lngNumX <> 0 Then

      Dim i As Integer, dblMemoryY As Double, dblValuesHeight As Double
      Dim lngRects As Long
      Dim x1 As Long, x2 As Long, dblPreviousValue As Long
      Dim dblPreviousY As Double

      lngRects = UBound(m_arrSeries, 1)

      x1 = CLng(r.Left + m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width)

      If m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
        dblValuesHeight = r.Height / m_lngNumX
        dblMemoryY = r.Top + dblValuesHeight / 2
      End If


      ' The value -1 means no point has been placed yet, so the first valid entry only records its
      ' position.
      dblPreviousValue = -1

      For i = 0 To UBound(m_arrCalculation, 1)
        Try

          ' Entries equal to Double.MinValue are skipped but still advance Y, so the line joins
          ' the nearest valid rows on either side.
          If m_arrCalculation(i) > Double.MinValue Then
            x2 = CLng(((m_arrCalculation(i) - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Width - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width)

            If dblPreviousValue <> -1 Then
              'pen, (x1, y1, x2, y2)
              _g.DrawLine(m_CalculationLineStyle, CSng(x1 + dblPreviousValue), CSng(dblPreviousY), CSng(x1 + x2), CSng(dblMemoryY))
            End If
            'x2 is our new x1
            dblPreviousValue = x2
            ' Keeps this point so the next valid entry draws its segment from here.
            dblPreviousY = dblMemoryY
          End If

          dblMemoryY += dblValuesHeight

        Catch ex As Exception
        End Try
      Next

    End If
  End Sub

  ''' <summary>
  ''' Uses the same point positions as the straight version, but collects them first and draws one
  ''' cardinal spline through all of them.
  ''' </summary>
  Private Sub m_DrawCalculationAverageSplineHorizontal(ByVal r As Rectangle)
    If m_lngNumX <> 0 Then

      Dim i As Integer, x1 As Long, yVal As Long, dblMemoryY As Double, dblValuesHeight As Double
      Dim lngRects As Long

      lngRects = UBound(m_arrSeries, 1)

      x1 = CLng(r.Left + m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width)

      If m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
        dblValuesHeight = r.Height / m_lngNumX
        dblMemoryY = r.Top + dblValuesHeight / 2
      End If

      ' The array holds one point per valid calculation entry, in row order.
      Dim monitor(UBound(m_arrCalculation, 1)) As Point
      Dim n As Integer = 0

      For i = 0 To UBound(m_arrCalculation, 1)
        Try
          If m_arrCalculation(i) > Double.MinValue Then
            yVal = CLng(((m_arrCalculation(i) - m_dblSeriesMinY) / m_dblSeriesRangeY) * r.Width - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Width)
            monitor(n) = New Point(CInt(x1 + yVal), CInt(dblMemoryY))
            n += 1
          End If
          dblMemoryY += dblValuesHeight
        Catch ex As Exception
        End Try
      Next

      ' DrawCurve needs at least two points. ReDim Preserve trims the unused slots so that default
      ' (0, 0) points are not included in the curve.
      If n > 1 Then
        ReDim Preserve monitor(n - 1)
        _g.DrawCurve(m_CalculationLineStyle, monitor)
      End If

    End If
  End Sub

  Private Sub m_DrawCalculationHorizontal(ByVal r As Rectangle)
    ' PARETO, TOP_LINE and AVERAGE share the straight-line drawing; any other calculation style
    ' draws nothing here.
    Select Case m_CalculationStyle
      Case CALCULATION.CALCULATION_PARETO, CALCULATION.CALCULATION_TOP_LINE, CALCULATION.CALCULATION_AVERAGE
        m_DrawCalculationAverageHorizontal(r)
      Case CALCULATION.CALCULATION_TOP_SPLINE, CALCULATION.CALCULATION_AVERAGE_SPLINE
        m_DrawCalculationAverageSplineHorizontal(r)
    End Select
  End Sub

  ''' <summary>
  ''' Because r is ByRef, the caller receives the plot area left after every reservation below.
  ''' </summary>
  Private Sub m_RefreshGraphHorizontal(ByRef r As Rectangle)

    If m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or _
       m_lngStyle = STYLE2D3D.STYLE2D_TORNADO Or _
       m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES Then
      m_vcc = New ValueCaptionRenderer(_g, True, m_dblShowValuesMin, m_dblShowValuesMax)
    Else
      ' For non-horizontal styles an INSIDE caption location is permanently rewritten in the field
      ' as SMART_PLACEMENT.
      If m_ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
        m_ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
      End If
      m_vcc = New ValueCaptionRenderer(_g, True, m_dblShowValuesMin, m_dblShowValuesMax)
    End If

    Dim c As Integer, sf As StringFormat, r2 As RectangleF, height As Integer, width As Integer

    ' leftBox is the width of the formatted maximum Y value plus 10, reserved later on the left
    ' for the Y divider labels.
    Dim leftBox As Long = CLng(_g.MeasureString(m_dblSeriesMaxY.ToString(m_YAxisNumericFormat), m_YAxisValuesFont).Width + 10)

    If m_lngNumDividersY > 0 Then
      If YAxisLabelsRotated Then
        Dim tempWidth As Integer

        tempWidth = CInt(_g.MeasureString(SeriesMaxY.ToString(YAxisNumericFormat), m_YAxisValuesFont).Width)

        ' Rotated labels reserve their width / 1.1415 plus 30 at the bottom. A 40-pixel label
        ' reserves about 35 + 30 = 65 pixels.
        r = New Rectangle(r.Left, r.Top, r.Width, CInt(r.Height - tempWidth / 1.1415 - 30))
      Else
        Dim tempHeight As Integer
        tempHeight = CInt(_g.MeasureString(CStr(SeriesMaxY), m_YAxisValuesFont).Height)
        r = New Rectangle(r.Left, r.Top, r.Width, r.Height - tempHeight - 30)
      End If
    End If

    If Not m_ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE Then
      ' Captions placed outside the bars need 20 pixels on the right.
      r = New Rectangle(r.Left, r.Top, r.Width - 20, r.Height)
    End If

    If m_XAxisTitle <> "" And Not m_blnIsPie() Then

      sf = New StringFormat
      sf.Alignment = StringAlignment.Center
      sf.LineAlignment = StringAlignment.Center

      width = CInt(_g.MeasureString(m_XAxisTitle, m_XAxisTitleFont, New SizeF(1000, 1000), sf).Width + 20)
      height = CInt(_g.MeasureString(m_XAxisTitle, m_XAxisTitleFont, New SizeF(1000, 1000), sf).Height)
      ' Rotating 90 degrees clockwise swings a box of height h into the range -h to 0 along x.
      ' Starting at r.Left + height therefore puts the title between r.Left and r.Left + height,
      ' centred vertically on r.
      r2 = New RectangleF(r.Left + height, _
                          CSng(r.Top + r.Height / 2 - width / 2), _
                          width, _
                          height)


      _g.TranslateTransform(r2.Left, r2.Top)
      _g.RotateTransform(90)
      r2 = New RectangleF(0, 0, r2.Width, r2.Height)
      _g.DrawString(m_XAxisTitle, m_XAxisTitleFont, New SolidBrush(m_XAxisColor), r2, sf)
      ' Clears the translate and rotate so that later drawing is not affected by them.
      _g.ResetTransform()

      ' The area used by the X title is removed from the left of the plot.
      r = New Rectangle(r.Left + height, r.Top, r.Width - height, r.Height)
    End If

    If m_lngNumDividersY > 0 Then
      r = New Rectangle(CInt(r.Left + leftBox), r.Top, CInt(r.Width - leftBox), r.Height)
    End If

    If m_YAxisTitle <> "" And Not m_blnIsPie() Then

      sf = New StringFormat
      sf.Alignment = StringAlignment.Center
      sf.LineAlignment = StringAlignment.Near

      c = CInt(_g.MeasureString(m_YAxisTitle, m_YAxisTitleFont).Height)
      r2 = New RectangleF(r.Left, r.Bottom - c, r.Width, c)
      _g.DrawString(m_YAxisTitle, m_YAxisTitleFont, New SolidBrush(m_YAxisColor), r2, sf)

      ' The Y title sits on the bottom edge, and the plot loses its height plus 40 more pixels.
      r = New Rectangle(r.Left, r.Top, r.Width, r.Height - c - 40)

    End If

    height = 0

    ' Category labels are only measured when there is more than one legend item. The base height
    ' is the first label's text height. With 90-degree rotation it becomes the widest label plus
    ' 10; with 45-degree rotation, the widest label divided by the square root of 2, so 70 pixels
    ' gives 49. The result is capped at m_intXAxisHeight and taken from the left.
    If m_blnXAxis And UBound(m_arrItemsLegend, 1) > 0 Then
      height = CInt(_g.MeasureString(m_arrItemsLegend(0), m_XAxisValuesFont).Height)

      If m_blnXAxisLabelsRotated90 Then
        Dim tempHeight As Long
        Dim g As Integer
        For g = 0 To UBound(m_arrItemsLegend, 1)
          tempHeight = CLng(_g.MeasureString(m_arrItemsLegend(g), m_XAxisValuesFont).Width + 10)

          If tempHeight > height Then
            height = CInt(tempHeight)
          End If
        Next
      ElseIf m_blnXAxisLabelsRotated Then
        Dim tempHeight As Long
        Dim g As Integer
        For g = 0 To UBound(m_arrItemsLegend, 1)
          tempHeight = CLng(_g.MeasureString(m_arrItemsLegend(g), m_XAxisValuesFont).Width / 1.4142135623731)

          If tempHeight > height Then
            height = CInt(tempHeight)
          End If
        Next
      End If

      height = Math.Min(m_intXAxisHeight, height)
      r = New Rectangle(r.Left + height, r.Top, r.Width - height, r.Height)
    End If

    If Not m_arrSeries Is Nothing Then

      If Not m_GridBackgroundImage Is Nothing Then

        If m_GridBackgroundImageTransparency > 0 Then

          ' The matrix multiplies the image alpha by (100 - the setting) / 100; 30 draws the grid
          ' image at 70 % of its own alpha. Values of 0 or less draw it unchanged.
          Dim colorMatrixElements As Single()() = { _
             New Single() {1, 0, 0, 0, 0}, _
             New Single() {0, 1, 0, 0, 0}, _
             New Single() {0, 0, 1, 0, 0}, _
           New Single() {0, 0, 0, CSng((100 - m_GridBackgroundImageTransparency) / 100), 0}, _
             New Single() {0, 0, 0, 0, 1}}

          Dim colorMatrix As New ColorMatrix(colorMatrixElements)

          ' Create an ImageAttributes object and set its color matrix. 
          Dim imageAtt As New ImageAttributes()
          imageAtt.SetColorMatrix(colorMatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

          _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, imageAtt)

        Else
          _g.g.DrawImage(m_GridBackgroundImage, r)
        End If
      End If

      ' Horizontal graphs are drawn only for one-dimensional series.
      If SeriesDimensions = 1 Then
        Select Case m_lngStyle
          Case STYLE2D3D.STYLE2D_HORIZONTAL_BAR
            m_DrawHorizontalBarGraph(r)
          Case STYLE2D3D.STYLE2D_TORNADO
            m_DrawTornadoGraph(r)
          Case STYLE2D3D.STYLE2D_HORIZONTAL_LINES
            m_DrawHorizontalLinesGraph(r)
        End Select
      End If

      ' For styles below 101 the plot border is drawn with the top and bottom edges in the Y axis
      ' colour and the left and right edges in the X axis colour.
      If m_lngStyle < 101 And Not m_blnIsPie() And m_lngNumDividersY > 0 Then
        Dim pYVline As New Pen(m_YAxisColor)
        _g.DrawLine(pYVline, r.Left, r.Top, r.Right, r.Top)
        _g.DrawLine(pYVline, r.Left, r.Bottom, r.Right, r.Bottom)
        pYVline.Dispose()

        pYVline = New Pen(m_XAxisColor)
        _g.DrawLine(pYVline, r.Left, r.Top, r.Left, r.Bottom)
        _g.DrawLine(pYVline, r.Right, r.Top, r.Right, r.Bottom)
        pYVline.Dispose()
      End If
    End If

    ' The calculation overlay comes after the bars so that it lies on top of them.
    If m_CalculationStyle <> 0 And
       (m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_BAR Or
       m_lngStyle = STYLE2D3D.STYLE2D_HORIZONTAL_LINES) Then
      m_DrawCalculationHorizontal(r)
    End If

    If m_blnShowValues Then
      ' Value captions are drawn last, over everything else, inside the final plot rectangle.
      m_vcc.Render(False, r, m_ItemsSelected, Me)

    End If

  End Sub

End Class
End Namespace
