' Draws the bars of four two-dimensional chart styles (cylinders, images, pyramids and rounded
' bars) into a given plot rectangle, and draws a radar chart over an optional faded background
' image. The four bar routines share one layout: each horizontal slot is r.Width divided by
' m_lngNumX, each series gets its own bar offset within every slot, and a value's bar grows up or
' down from a baseline pixel derived from m_dblSeriesMinY, m_dblSeriesMiddleY and
' m_dblSeriesRangeY. Routines with shadows paint every shadow in a first pass, so the bars drawn
' in the second pass sit on top of them. When values or hot spots are enabled, each drawn item
' also adds a ValueCaption with its hit zone to m_vcc.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Collections
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.MemoryStream
Imports System.Data.OleDb

#End Region

Namespace CrossingChartsLibrary

Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

#Region " Private Members "


#End Region

#Region " 2D Graphs Support "

    ''' <summary>
    ''' Draws each item as a bar whose horizontal gradient peaks in the middle, giving a cylinder
    ''' look. Bar width comes from m_sngCalcThickness applied to the slot width shared among the
    ''' series.
    ''' </summary>
    Private Sub m_DrawCylinderGraph(ByVal r As Rectangle)

        Dim x As Long
        Dim xItem As Long
        Dim lyItem As Long
        Dim dblWidth As Double
        Dim dblXPosItem As Double
        Dim dblX As Integer
        Dim dblYPosItem As Double
        Dim dblRectWidth As Double
        Dim rct As Rectangle
        Dim colorDark As Color
        Dim colorLight As Color
        Dim clrShadowDark As Color
        Dim clrShadowLight As Color
        Dim shad As Object
        Dim lyZero As Long
        Dim sf As New StringFormat

        ' With no slots there is nothing to place, and returning here also avoids dividing by zero
        ' in the slot width.
        If m_lngNumX = 0 Then Exit Sub

        ' xItem is the highest series index, so there are xItem + 1 series, each of which gets its
        ' own bar in every slot.
        xItem = UBound(m_arrSeries)
        dblWidth = r.Width / m_lngNumX
        dblRectWidth = m_sngCalcThickness(dblWidth / (xItem + 1))
        ' Baseline pixel from which bars grow. Example: r.Bottom 400, r.Height 300, middle 2,
        ' range 10 gives 400 - 2/10*300 = 340.
        lyZero = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Draw Shadows
        If m_blnShadow = True Then
            ' Shadows are drawn for all items before any bar, so no shadow can cover a
            ' neighbouring bar.
            For x = 0 To xItem
                ' Series x starts at the slot's left edge plus an eighth of a slot, then moves
                ' right by one bar width per earlier series, so the series stand side by side.
                dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
                dblX = 0
                ' Items are matched to slots by order: the first item goes in the first slot, the
                ' next one slot to the right, and so on.
                For Each shad In m_arrSeries(x)
                    Try
                        If Not shad Is Nothing Then
                            m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                            ' Height in pixels measured from the baseline rather than from
                            ' r.Bottom. Example: value 7, minimum 0, range 10, middle 2, height
                            ' 300 gives 210 - 60 = 150, so with the baseline at 340 the bar spans
                            ' 190 to 340. Values under the baseline give a negative height.
                            lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                            ' A negative height becomes a bar hanging down from the baseline with
                            ' the positive height -lyItem; the shadow gradient colours are swapped
                            ' compared with bars that rise.
                            If lyItem < 0 Then
                                rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                                m_DrawRectShadow(rct, colorLight, colorDark)
                            Else
                                ' A value lying exactly on the baseline is still given a one-pixel
                                ' bar so it stays visible and has a hit zone.
                                If lyItem = 0 Then lyItem = 1
                                rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                                m_DrawRectShadow(rct, colorDark, colorLight)
                            End If
                        End If
                    Catch ex As Exception
                    Finally
                        ' Runs even when the item is Nothing or its drawing fails, so the item
                        ' counter and the x position stay aligned with the slots.
                        dblX = dblX + 1
                        dblXPosItem = dblXPosItem + dblWidth
                    End Try
                Next shad
            Next x
        End If

        ' Draw Bars
        For x = 0 To xItem
            dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
            dblX = 0
            For Each shad In m_arrSeries(x)
                Try
                    If Not shad Is Nothing Then
                        m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                        lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                        If lyItem < 0 Then
                            rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                            ' SetSigmaBellShape(0.5) puts the light colour at the middle of the
                            ' bar, fading to the dark colour at both edges.
                            Using brush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Horizontal)
                                brush.SetSigmaBellShape(0.5)
                                _g.FillRectangle(brush, rct)
                            End Using
                        Else
                            If lyItem = 0 Then lyItem = 1
                            rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                            Using brush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Horizontal)
                                brush.SetSigmaBellShape(0.5)
                                _g.FillRectangle(brush, rct)
                            End Using
                        End If
                        ' The outline is drawn after the fill so it stays visible over the
                        ' gradient.
                        Using outline As New Pen(Color.Black, 1)
                            _g.DrawRectangle(outline, rct)
                        End Using
                        ' A caption is recorded when either option is set, so hot spots work even
                        ' while values are hidden.
                        If (m_blnShowValues = True Or m_blnHotSpots = True) Then
                            Dim vltCell As ValueCaption
                            ' For a downward bar rct.Top - lyItem is its bottom edge, so the
                            ' caption's first point is 10 pixels below that edge and its second
                            ' point is on it; rising bars use 10 pixels above the top edge
                            ' instead.
                            If lyItem < 0 Then
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - lyItem + 10, shad, rct.Left + rct.Width / 2, rct.Top - lyItem)
                            Else
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - 10, shad, rct.Left + rct.Width / 2, rct.Top)
                            End If
                            ' The bar rectangle becomes the caption's hit zone.
                            vltCell.AddZoneRectangle(rct)
                            m_vcc.AddCaption(vltCell)
                        End If
                    End If
                Catch ex As Exception
                Finally
                    dblX = dblX + 1
                    dblXPosItem = dblXPosItem + dblWidth
                End Try
            Next shad
        Next x

    End Sub


    ''' <summary>
    ''' Draws each item as its series' image drawn into the bar rectangle, with no shadow, gradient
    ''' or outline. A series with no image draws nothing but still records captions and hit zones.
    ''' </summary>
    Private Sub m_DrawPictureGraph(ByVal r As Rectangle)

        Dim x As Long
        Dim xItem As Long
        Dim lyItem As Long
        Dim dblWidth As Double
        Dim dblXPosItem As Double
        Dim dblX As Integer
        Dim dblYPosItem As Double
        Dim dblRectWidth As Double
        Dim rct As Rectangle
        Dim colorDark As Color
        Dim colorLight As Color
        Dim clrShadowDark As Color
        Dim clrShadowLight As Color
        Dim shad As Object
        Dim lyZero As Long
        Dim sf As New StringFormat

        If m_lngNumX = 0 Then Exit Sub

        xItem = UBound(m_arrSeries)
        dblWidth = r.Width / m_lngNumX
        ' The series together fill three quarters of a slot. Example: 600 pixels wide, 4 slots, 3
        ' series gives a slot of 150 and bars 150 * 0.75 / 3 = 37.5 wide, leaving an eighth of a
        ' slot free on each side.
        dblRectWidth = dblWidth * (0.75 / (xItem + 1))
        lyZero = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Draw Bars
        For x = 0 To xItem
            dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
            dblX = 0
            For Each shad In m_arrSeries(x)
                Try
                    If Not shad Is Nothing Then
                        m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                        lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                        If lyItem < 0 Then
                            rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                        Else
                            If lyItem = 0 Then lyItem = 1
                            rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                        End If
                        ' Images are taken per series, so every item of series x uses the same
                        ' image.
                        If Not (m_arrSeriesPictures(x)) Is Nothing Then
                            _g.g.DrawImage(m_arrSeriesPictures(x), rct)
                        End If

                        If (m_blnShowValues = True Or m_blnHotSpots = True) Then
                            Dim vltCell As ValueCaption
                            If lyItem < 0 Then
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - lyItem + 10, shad, rct.Left + rct.Width / 2, rct.Top - lyItem)
                            Else
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - 10, shad, rct.Left + rct.Width / 2, rct.Top)
                            End If
                            vltCell.AddZoneRectangle(rct)
                            m_vcc.AddCaption(vltCell)
                        End If
                    End If
                Catch ex As Exception
                Finally
                    dblX = dblX + 1
                    dblXPosItem = dblXPosItem + dblWidth
                End Try
            Next shad
        Next x

    End Sub

    ''' <summary>
    ''' Draws each item as a triangle filling its bar rectangle: rising values point up, values
    ''' below the baseline point down. Optional shadows are drawn item by item, just before each
    ''' triangle.
    ''' </summary>
    Private Sub m_DrawPyramidGraph(ByVal r As Rectangle)

        Dim x As Long
        Dim xItem As Long
        Dim lyItem As Long
        Dim dblWidth As Double
        Dim dblXPosItem As Double
        Dim dblX As Integer
        Dim dblYPosItem As Double
        Dim dblRectWidth As Double
        Dim rct As Rectangle
        Dim rctc As RectangleF
        Dim pc(2) As PointF
        Dim pcore(2) As PointF
        Dim colorDark As Color
        Dim colorLight As Color
        Dim clrShadowDark As Color
        Dim clrShadowLight As Color
        Dim shad As Object
        Dim lyZero As Long
        Dim sf As New StringFormat

        If m_lngNumX = 0 Then Exit Sub

        xItem = UBound(m_arrSeries)
        dblWidth = r.Width / m_lngNumX
        dblRectWidth = dblWidth * (0.75 / (xItem + 1))
        lyZero = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Draw Bars
        For x = 0 To xItem
            dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
            dblX = 0
            For Each shad In m_arrSeries(x)
                Try
                    If Not shad Is Nothing Then
                        m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                        lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                        ' For a downward value the base lies along the baseline (the rectangle's
                        ' top) and the apex sits at the bottom centre.
                        If lyItem < 0 Then
                            rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                            pc(0) = New PointF(rct.Left, rct.Top)
                            pc(1) = New PointF(rct.Right, rct.Top)
                            pc(2) = New PointF(rct.Left + rct.Width / 2, rct.Bottom)
                            If m_blnShadow = True Then
                                ' The shadow is the same triangle moved 5 pixels right and 5 up,
                                ' filled before the triangle so the triangle covers most of it.
                                pcore(0) = New PointF(pc(0).X + 5, pc(0).Y - 5)
                                pcore(1) = New PointF(pc(1).X + 5, pc(1).Y - 5)
                                pcore(2) = New PointF(pc(2).X + 5, pc(2).Y - 5)
                                rctc = New RectangleF(rct.Left + 5, rct.Top - 5, rct.Width, rct.Height)
                                Using shadowBrush As New LinearGradientBrush(rctc, clrShadowLight, clrShadowDark, LinearGradientMode.Vertical)
                                    _g.FillPolygon(shadowBrush, pcore)
                                End Using
                            End If
                            ' The vertical gradient runs from the dark colour at the rectangle's
                            ' top to the light colour at its bottom.
                            Using fillBrush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Vertical)
                                _g.FillPolygon(fillBrush, pc)
                            End Using
                        Else
                            If lyItem = 0 Then lyItem = 1
                            rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                            ' For a rising value the apex is at the top centre and the base lies
                            ' along the baseline.
                            pc(0) = New PointF(rct.Left + rct.Width / 2, rct.Top)
                            pc(1) = New PointF(rct.Left, rct.Bottom)
                            pc(2) = New PointF(rct.Right, rct.Bottom)
                            If m_blnShadow = True Then
                                pcore(0) = New PointF(pc(0).X + 5, pc(0).Y - 5)
                                pcore(1) = New PointF(pc(1).X + 5, pc(1).Y - 5)
                                pcore(2) = New PointF(pc(2).X + 5, pc(2).Y - 5)
                                rctc = New RectangleF(rct.Left + 5, rct.Top - 5, rct.Width, rct.Height)
                                Using shadowBrush As New LinearGradientBrush(rctc, clrShadowDark, clrShadowLight, LinearGradientMode.Vertical)
                                    _g.FillPolygon(shadowBrush, pcore)
                                End Using
                            End If
                            Using fillBrush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Vertical)
                                _g.FillPolygon(fillBrush, pc)
                            End Using
                        End If
                        ' The 2-pixel outline follows the triangle itself, not its bounding
                        ' rectangle.
                        Using outline As New Pen(Color.Black, 2)
                            _g.DrawPolygon(outline, pc)
                        End Using
                        If (m_blnShowValues = True Or m_blnHotSpots = True) Then
                            Dim vltCell As ValueCaption
                            If lyItem < 0 Then
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - lyItem + 10, shad, rct.Left + rct.Width / 2, rct.Top - lyItem)
                            Else
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - 10, shad, rct.Left + rct.Width / 2, rct.Top)
                            End If
                            ' The hit zone is the triangle, so points in the rectangle's empty
                            ' corners do not hit the item.
                            vltCell.AddZonePolygon(pc)
                            m_vcc.AddCaption(vltCell)
                        End If
                    End If
                Catch ex As Exception
                Finally
                    dblX = dblX + 1
                    dblXPosItem = dblXPosItem + dblWidth
                End Try
            Next shad
        Next x

    End Sub

    ''' <summary>
    ''' Draws each item as a rounded rectangle with a bell-shaped horizontal gradient and a black
    ''' border, after an optional shadow pass that works like the cylinder one.
    ''' </summary>
    Private Sub m_DrawRoundedBarGraph(ByVal r As Rectangle)

        Dim x As Long
        Dim xItem As Long
        Dim lyItem As Long
        Dim dblWidth As Double
        Dim dblXPosItem As Double
        Dim dblX As Integer
        Dim dblYPosItem As Double
        Dim dblRectWidth As Double
        Dim rct As Rectangle
        Dim rr As RoundedRectangle
        Dim colorDark As Color
        Dim colorLight As Color
        Dim clrShadowDark As Color
        Dim clrShadowLight As Color
        Dim shad As Object
        Dim lyZero As Long
        Dim sf As New StringFormat

        If m_lngNumX = 0 Then Exit Sub

        xItem = UBound(m_arrSeries)
        dblWidth = r.Width / m_lngNumX
        ' Unlike the cylinder routine, bar width is fixed at three quarters of the slot, shared
        ' among the series.
        dblRectWidth = dblWidth * (0.75 / (xItem + 1))
        lyZero = r.Bottom - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' Draw Shadows
        If m_blnShadow = True Then
            ' Every shadow is drawn first, so later bars are never covered by an earlier item's
            ' shadow.
            For x = 0 To xItem
                dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
                dblX = 0
                For Each shad In m_arrSeries(x)
                    Try
                        If Not shad Is Nothing Then
                            m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                            lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                            If lyItem < 0 Then
                                rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                                m_DrawRectShadow(rct, colorLight, colorDark)
                            Else
                                If lyItem = 0 Then lyItem = 1
                                rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                                m_DrawRectShadow(rct, colorDark, colorLight)
                            End If
                        End If
                    Catch ex As Exception
                    Finally
                        dblX = dblX + 1
                        dblXPosItem = dblXPosItem + dblWidth
                    End Try
                Next shad
            Next x
        End If

        ' Draw Bars
        For x = 0 To xItem
            dblXPosItem = r.Left + dblRectWidth * x + dblWidth * 0.125
            dblX = 0
            For Each shad In m_arrSeries(x)
                Try
                    If Not shad Is Nothing Then
                        m_CalculateColorRampFromItem(x, dblX, colorLight, colorDark, clrShadowDark, clrShadowLight, True, 0.2)
                        lyItem = (shad - m_dblSeriesMinY) / m_dblSeriesRangeY * r.Height - m_dblSeriesMiddleY / m_dblSeriesRangeY * r.Height
                        If lyItem < 0 Then
                            rct = New Rectangle(dblXPosItem, lyZero, dblRectWidth, -lyItem)
                            Using brush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Horizontal)
                                brush.SetSigmaBellShape(0.5)
                                ' Each item gets its own RoundedRectangle built on rct, and both
                                ' the fill and the border are drawn through its Render call.
                                rr = New RoundedRectangle(_g, rct, 0.7)
                                rr.Render(Color.Black, brush)
                            End Using
                        Else
                            If lyItem = 0 Then lyItem = 1
                            rct = New Rectangle(dblXPosItem, lyZero - lyItem, dblRectWidth, lyItem)
                            Using brush As New LinearGradientBrush(rct, colorDark, colorLight, LinearGradientMode.Horizontal)
                                brush.SetSigmaBellShape(0.5)
                                rr = New RoundedRectangle(_g, rct, 0.7)
                                rr.Render(Color.Black, brush)
                            End Using

                        End If

                        If (m_blnShowValues = True Or m_blnHotSpots = True) Then
                            Dim vltCell As ValueCaption
                            If lyItem < 0 Then
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - lyItem + 10, shad, rct.Left + rct.Width / 2, rct.Top - lyItem)
                            Else
                                vltCell = New ValueCaption(x, dblX, rct.Left + rct.Width / 2, rct.Top - 10, shad, rct.Left + rct.Width / 2, rct.Top)
                            End If
                            ' The caption's hit zone is the rounded shape's path rather than the
                            ' plain rectangle.
                            vltCell.AddZonePath(rr.PATH)
                            m_vcc.AddCaption(vltCell)
                        End If
                    End If
                Catch ex As Exception
                Finally
                    dblX = dblX + 1
                    dblXPosItem = dblXPosItem + dblWidth
                End Try
            Next shad
        Next x

    End Sub

#End Region

#Region " Other Graphs "

    ''' <summary>
    ''' Paints the optional grid background image over r, faded by the transparency setting, then
    ''' draws the radar chart on top of it.
    ''' </summary>
    Private Sub m_RefreshGraphRadar(ByRef r As Rectangle)

        If m_GridBackgroundImage IsNot Nothing Then
            ' Transparency is treated as a percentage; zero or less skips the colour matrix and
            ' draws the image unchanged.
            If m_GridBackgroundImageTransparency > 0 Then
                ' Only the alpha row is scaled, by (100 - transparency) / 100, so transparency 30
                ' draws the image at 70 percent opacity while leaving its colours unchanged.
                Dim ptsArray As Single()() = { _
                   New Single() {1, 0, 0, 0, 0}, _
                   New Single() {0, 1, 0, 0, 0}, _
                   New Single() {0, 0, 1, 0, 0}, _
                   New Single() {0, 0, 0, (100 - m_GridBackgroundImageTransparency) / 100, 0}, _
                   New Single() {0, 0, 0, 0, 1}}

                ' Create a ColorMatrix object 

                Dim objColorMatrix As New ColorMatrix(ptsArray)

                ' Create an ImageAttributes object 
                Dim objImageAttributes As New ImageAttributes

                ' Set the ColorMatrix of the ImageAttributes object  
                ' to the newly created ColorMatrix 
                objImageAttributes.SetColorMatrix(objColorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

                ' Now draw the image with the ImageAttributes object applied. 
                _g.g.DrawImage(m_GridBackgroundImage, r, 0, 0, m_GridBackgroundImage.Width, m_GridBackgroundImage.Height, GraphicsUnit.Pixel, objImageAttributes)
            Else
                ' The image is stretched to fill r without fading.
                _g.g.DrawImage(m_GridBackgroundImage, r)
            End If
        End If
        ' The radar is drawn last so the background image stays behind it.
        Me.m_DrawRadarGraph(r)

    End Sub

#End Region

End Class

End Namespace
