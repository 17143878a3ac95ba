' Draws each chart primitive on a GDI+ Graphics and, while svgMode is on, first mirrors the same
' call into an SVG document, so one drawing pass yields both a bitmap and SVG text. Prepare must
' run before any other call, since it sets the target Graphics, creates the SVG and clears the
' transform state; svgText then reads the accumulated XML. Rotation and translation are kept in
' fields and applied on the SVG side only around text, while GDI+ keeps its own matrix.
' MeasureString and Clear touch only the Graphics.
Imports System.Drawing.Drawing2D

''' <summary>
''' A class that extends the normal Graphics object so that GDI+ commands are also
''' sent to an SVG object.  Should be used as a substitute for the Graphics object.
''' </summary>
Public Class CustomGraphics

#Region "Private Fields"

    ''' <summary>
    ''' Is the graphics in svg mode?
    ''' </summary>
    Private _svgMode As Boolean = False

    ''' <summary>
    ''' An instance of a normal GDI+ Graphics object.
    ''' </summary>
    Private _g As Graphics

    ''' <summary>
    ''' An instance of our SVG class used to store rendered text.
    ''' </summary>
    Private _svg As SVG

    ''' <summary>
    ''' True once a rotate or translate has been recorded in svgMode; DrawString then wraps SVG text
    ''' in the stored transform. Prepare and ResetTransform clear it, and ScaleTransform never sets
    ''' it.
    ''' </summary>
    Private _transform As Boolean = False

    ''' <summary>
    ''' Last rotation recorded in svgMode. Each call overwrites the value rather than composing with
    ''' it: rotating by 30 then by 15 turns _g by 45 in total but leaves 15 here.
    ''' </summary>
    Private _angle As Single
    Private _dx As Single
    Private _dy As Single
    Private _sx As Single
    Private _sy As Single

    ''' <summary>
    ''' Canvas size from Prepare; svgMode reuses it when it starts a fresh SVG.
    ''' </summary>
    Private _width As Integer
    Private _height As Integer

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Must run before any drawing or svgText, because _svg is first created here. Each call
    ''' discards earlier SVG content and transform state, but svgMode keeps its value.
    ''' </summary>
    Public Sub Prepare(ByVal g As Graphics, ByVal width As Integer, ByVal height As Integer)
        _g = g
        _svg = New SVG(width, height)
        _transform = False
        _angle = 0
        _dx = 0
        _dy = 0
        _sx = 0
        _sy = 0
        _width = width
        _height = height
    End Sub

    Public ReadOnly Property width() As Integer
        Get
            Return _width
        End Get
    End Property

    Public ReadOnly Property height() As Integer
        Get
            Return _height
        End Get
    End Property

    ''' <summary>
    ''' Property to expose our internal Graphics object.
    ''' </summary>
    Public Property Graphics() As Graphics
        Get
            Return _g
        End Get
        Set(ByVal value As Graphics)
            ' Replacing the Graphics keeps the current SVG content and the stored transform
            ' values.
            _g = value
        End Set
    End Property


    ''' <summary>
    ''' Should the GDI commands be sent to the internal svg object as well? Switching it on
    ''' starts a new, empty SVG document.
    ''' </summary>
    Public Property svgMode() As Boolean
        Get
            Return _svgMode
        End Get
        Set(ByVal value As Boolean)
            ' Only an off-to-on switch starts a fresh SVG sized from Prepare. Setting True again
            ' keeps the content, and switching off leaves the document readable through svgText.
            If value And Not _svgMode Then _svg = New SVG(_width, _height)
            _svgMode = value
        End Set
    End Property

    ''' <summary>
    ''' Get the current generated SVG text.
    ''' </summary>
    Default Public ReadOnly Property svgText(ByVal scaleToFit As Boolean) As String
        Get
            ' Needs Prepare or svgMode to have created _svg first; otherwise _svg is Nothing and
            ' this throws. As the default property it can be read as cg(True).
            Return _svg.GetXml(scaleToFit)
        End Get
    End Property


    Public Sub FillRectangle(ByVal brush As Brush, ByVal r As RectangleF)
        ' CInt rounds each edge to the nearest integer, with halves going to the even value: Left
        ' 1.5 becomes 2 and Right 10.5 becomes 10. The width can therefore differ from r.Width by
        ' a pixel, here 8 instead of 9.
        FillRectangle(brush, Rectangle.FromLTRB(CInt(r.Left), CInt(r.Top), CInt(r.Right), CInt(r.Bottom)))
    End Sub

    Public Sub FillRectangle(ByVal brush As Brush, ByVal r As Rectangle)
        ' In each mirrored method the SVG copy is written first, and then the same call goes to _g
        ' whatever the mode.
        If _svgMode Then
            _svg.FillRectangle(Nothing, brush, r)
        End If
        _g.FillRectangle(brush, r)
    End Sub

    ''' <summary>
    ''' Used by every DrawString call that has integer coordinates and no format; one instance
    ''' serves the object's whole lifetime.
    ''' </summary>
    Private ReadOnly _defaultStringFormat As StringFormat = New StringFormat()


    Public Sub DrawString(ByVal text As String, ByVal font As Font, ByVal brush As SolidBrush, ByVal x As Integer, ByVal y As Integer)
        DrawString(text, font, brush, x, y, _defaultStringFormat)
    End Sub

    Public Sub DrawString(ByVal text As String, ByVal font As Font, ByVal brush As SolidBrush, ByVal rf As RectangleF, ByVal sf As StringFormat)
        If _svgMode Then
            ' The stored rotation and offset are applied to this one text element only and reset
            ' right after. Shapes drawn later are not transformed in the SVG, even though _g stays
            ' transformed.
            If _transform Then
                _svg.TransformApply(_angle, _dx, _dy)
                _svg.DrawText(text, font, brush.Color, rf, sf)
                _svg.TransformReset()
            Else
                _svg.DrawText(text, font, brush.Color, rf, sf)
            End If
        End If
        _g.DrawString(text, font, brush, rf, sf)
    End Sub

    Public Sub DrawString(ByVal text As String, ByVal font As Font, ByVal brush As SolidBrush, ByVal x As Integer, ByVal y As Integer, ByVal sf As StringFormat)
        If _svgMode Then
            If _transform Then
                _svg.TransformApply(_angle, _dx, _dy)
                _svg.DrawText(text, font, brush.Color, x, y, sf)
                _svg.TransformReset()
            Else
                _svg.DrawText(text, font, brush.Color, x, y, sf)
            End If
        End If
        _g.DrawString(text, font, brush, x, y, sf)
    End Sub

    Public Sub DrawLine(ByVal pen As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        ' A fully transparent pen draws nothing, so the call returns before either output.
        ' DrawLine, DrawRectangle, DrawPath and DrawCurve skip this way, while DrawPie,
        ' DrawPolygon and DrawEllipse do not check.
        If (pen.Color.A = 0) Then
            Return
        End If
        If _svgMode Then
            ' SVG receives coordinates rounded with CInt, while _g gets the exact Single values.
            _svg.DrawLine(pen, CInt(x1), CInt(y1), CInt(x2), CInt(y2))
        End If
        _g.DrawLine(pen, x1, y1, x2, y2)
    End Sub

    Public Sub DrawLine(ByVal pen As Pen, ByVal p1 As PointF, ByVal p2 As PointF)
        If (pen.Color.A = 0) Then
            Return
        End If
        If _svgMode Then
            _svg.DrawLine(pen, CInt(p1.X), CInt(p1.Y), CInt(p2.X), CInt(p2.Y))
        End If
        _g.DrawLine(pen, p1, p2)
    End Sub

    Public Sub DrawRectangle(ByVal pen As Pen, ByVal r As Rectangle)
        If (pen.Color.A = 0) Then
            Return
        End If
        If _svgMode Then
            _svg.DrawRectangle(pen, r)
        End If
        _g.DrawRectangle(pen, r)
    End Sub


    Public Sub FillBlurredPath(ByVal brush As PathGradientBrush, ByVal path As GraphicsPath)
        If _svgMode Then
            ' The SVG gets the path's bounding box, rounded as in FillRectangle, as a blurred
            ' rectangle, while _g fills the true path shape.
            Dim r As RectangleF = path.GetBounds()
            _svg.DrawRectangleBlurred(brush, Rectangle.FromLTRB(CInt(r.Left), CInt(r.Top), CInt(r.Right), CInt(r.Bottom)))
        End If
        _g.FillPath(brush, path)
    End Sub

    Public Sub DrawPath(ByVal pen As Pen, ByVal path As GraphicsPath)
        If (pen.Color.A = 0) Then
            Return
        End If
        If _svgMode Then
            _svg.DrawPath(pen, path)
        End If
        _g.DrawPath(pen, path)
    End Sub

    Public Sub FillPath(ByVal brush As Brush, ByVal path As GraphicsPath)
        If _svgMode Then
            _svg.FillPath(brush, path)
        End If
        _g.FillPath(brush, path)
    End Sub

    Public Sub FillPie(ByVal brush As Brush, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        If _svgMode Then
            _svg.FillPie(brush, rect, startAngle, sweepAngle)
        End If
        _g.FillPie(brush, rect, startAngle, sweepAngle)
    End Sub

    Public Sub FillPolygon(ByVal brush As Brush, ByVal points As PointF())
        If _svgMode Then
            _svg.FillPolygon(brush, points)
        End If
        _g.FillPolygon(brush, points)
    End Sub

    Public Sub FillPolygon(ByVal brush As Brush, ByVal points As PointF(), ByVal fillMode As FillMode)
        If _svgMode Then
            ' The fill mode goes only to _g; the SVG polygon is the same as in the two-argument
            ' overload.
            _svg.FillPolygon(brush, points)
        End If
        _g.FillPolygon(brush, points, fillMode)
    End Sub

    Public Sub DrawPie(ByVal pen As Pen, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        If _svgMode Then
            _svg.DrawPie(pen, rect, startAngle, sweepAngle)
        End If
        _g.DrawPie(pen, rect, startAngle, sweepAngle)
    End Sub

    Public Sub DrawPolygon(ByVal pen As Pen, ByVal points As PointF())
        If _svgMode Then
            _svg.DrawPolygon(pen, points)
        End If
        _g.DrawPolygon(pen, points)
    End Sub

    Public Sub RotateTransform(ByVal angle As Single)
        If _svgMode Then
            ' Values are stored only in svgMode, so a rotation set while svgMode was off never
            ' reaches SVG text, even after svgMode is switched on.
            _angle = angle
            _transform = True
        End If
        _g.RotateTransform(angle)
    End Sub

    Public Sub RotateTransform(ByVal angle As Single, ByVal order As MatrixOrder)
        If _svgMode Then
            _angle = angle
            _transform = True
        End If
        _g.RotateTransform(angle, order)
    End Sub

    Public Sub TranslateTransform(ByVal dx As Single, ByVal dy As Single, ByVal order As MatrixOrder)
        If _svgMode Then
            _dx = dx
            _dy = dy
            _transform = True
        End If
        _g.TranslateTransform(dx, dy, order)
    End Sub

    Public Sub TranslateTransform(ByVal dx As Single, ByVal dy As Single)
        If _svgMode Then
            _dx = dx
            _dy = dy
            _transform = True
        End If
        _g.TranslateTransform(dx, dy)
    End Sub

    Public Sub ScaleTransform(ByVal sx As Single, ByVal sy As Single)
        If _svgMode Then
            _sx = sx
            _sy = sy
        End If
        _g.ScaleTransform(sx, sy)
    End Sub

    Public Sub ResetTransform()
        ' Clears only the flag. _angle, _dx and _dy keep their values, so a later
        ' TranslateTransform alone sets _transform again and SVG text reuses the old angle with
        ' the new offset.
        _transform = False
        _g.ResetTransform()
    End Sub

    'This will allow someone to access the underlying Graphics object directly
    Public ReadOnly Property g() As Graphics
        Get
            Return _g
        End Get
    End Property


    Public Sub DrawCurve(ByVal pen As Pen, ByVal points As Point())
        If (pen.Color.A = 0) Then
            Return
        End If
        If _svgMode Then
            _svg.DrawCurve(pen, points)
        End If
        _g.DrawCurve(pen, points)
    End Sub

    Public Function MeasureString(ByVal text As String, ByVal font As Font) As SizeF
        ' Measurement uses only _g and records nothing in the SVG.
        Return _g.MeasureString(text, font)
    End Function

    Public Function MeasureString(ByVal text As String, ByVal font As Font, ByVal sizef As SizeF, ByVal sf As StringFormat) As SizeF
        Return _g.MeasureString(text, font, sizef, sf)
    End Function

    Public Sub FillBubble(ByVal bs As Brush, ByVal r As Rectangle)
        If _svgMode Then
            ' While svgMode is on, the cast requires a PathGradientBrush, and any other Brush
            ' raises InvalidCastException here. With svgMode off, any brush reaches FillEllipse.
            _svg.FillBubble(CType(bs, PathGradientBrush), r)
        End If
        _g.FillEllipse(bs, r)
    End Sub

    Public Sub FillEllipse(ByVal bs As SolidBrush, ByVal r As Rectangle)
        If _svgMode Then
            _svg.FillEllipse(bs.Color, r)
        End If
        _g.FillEllipse(bs, r)
    End Sub

    Public Sub FillEllipse(ByVal bs As SolidBrush, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        ' Converts a size to edges: left 10, top 20, width 30, height 40 gives the rectangle from
        ' (10,20) to (40,60).
        FillEllipse(bs, Rectangle.FromLTRB(left, top, left + width, top + height))
    End Sub

    Public Sub FillEllipse(ByVal bs As PathGradientBrush, ByVal r As RectangleF)
        If _svgMode Then
            ' The SVG gets a solid ellipse in the gradient's CenterColor rather than the gradient,
            ' with edges rounded as in FillRectangle.
            _svg.FillEllipse(bs.CenterColor, Rectangle.FromLTRB(CInt(r.Left), CInt(r.Top), CInt(r.Right), CInt(r.Bottom)))
        End If

        _g.FillEllipse(bs, r)
    End Sub

    Public Sub DrawEllipse(ByVal pen As Pen, ByVal r As Rectangle)
        If _svgMode Then
            _svg.DrawEllipse(pen, r)
        End If
        _g.DrawEllipse(pen, r)
    End Sub

    Public Sub FillRoundedRectangle(ByVal borderColor As Color, ByVal backColor As Color, ByVal p As GraphicsPath)
        If _svgMode Then
            ' The SVG gets a rounded rectangle over the path's bounds, so a path of any other
            ' shape appears in the SVG only as its bounding box.
            _svg.DrawRectangleRounded(borderColor, backColor, p.GetBounds())
        End If
        ' The brush and pen are created for each call and disposed by Using.
        Using backBrush As New SolidBrush(backColor), borderPen As New Pen(borderColor)
            _g.FillPath(backBrush, p)
            _g.DrawPath(borderPen, p)
        End Using
    End Sub

    Public Sub FillRoundedRectangle(ByVal pen As Pen, ByVal brush As LinearGradientBrush, ByVal p As GraphicsPath)
        If _svgMode Then
            _svg.DrawRectangleRounded(pen, brush, p.GetBounds())
        End If
        _g.FillPath(brush, p)
        _g.DrawPath(pen, p)
    End Sub

    Public Sub FillRoundedRectangle(ByVal bounds As RectangleF, ByVal cornerRadius As Integer, ByVal outlineColor As Color, ByVal fillColor As Color)
        If _svgMode Then
            ' The SVG gets the original bounds and no cornerRadius, while the GDI+ shape below is
            ' inset by the pen width.
            _svg.DrawRectangleRounded(outlineColor, fillColor, bounds)
        End If

        Dim drawPen As New Pen(outlineColor)

        ' A new Pen has width 1, so the offset is 1 and bounds 0,0,100,50 become 1,1,98,48, which
        ' keeps the stroke inside the original box.
        Dim strokeOffset As Integer = Convert.ToInt32((Math.Ceiling(drawPen.Width)))
        bounds = RectangleF.Inflate(bounds, -strokeOffset, -strokeOffset)

        drawPen.StartCap = LineCap.Round
        drawPen.EndCap = LineCap.Round

        Dim gp As New GraphicsPath()
        ' cornerRadius is used as each arc's width and height, so every corner curve has radius
        ' cornerRadius/2. The arcs run clockwise from top-left (180) to top-right (270),
        ' bottom-right (0) and bottom-left (90). With cornerRadius 10 and the inset bounds above,
        ' the top-right arc box starts at x = 1+98-10 = 89. CloseAllFigures joins the arcs with
        ' the straight edges.
        gp.AddArc(bounds.X, bounds.Y, cornerRadius, cornerRadius, 180, 90)
        gp.AddArc(bounds.X + bounds.Width - cornerRadius, bounds.Y, cornerRadius, cornerRadius, 270, 90)
        gp.AddArc(bounds.X + bounds.Width - cornerRadius, bounds.Y + bounds.Height - cornerRadius, cornerRadius, cornerRadius, 0, 90)
        gp.AddArc(bounds.X, bounds.Y + bounds.Height - cornerRadius, cornerRadius, cornerRadius, 90, 90)
        gp.CloseAllFigures()

        Using fillBrush As New SolidBrush(fillColor)
            _g.FillPath(fillBrush, gp)
        End Using
        ' The outline is drawn after the fill so it sits on top. gp and drawPen are not in Using
        ' blocks, so they are disposed explicitly below.
        _g.DrawPath(drawPen, gp)
        gp.Dispose()
        drawPen.Dispose()
    End Sub


    Public Sub Clear(ByVal color As Color)
        ' Only _g is cleared; the SVG keeps whatever has been drawn so far.
        _g.Clear(color)
    End Sub

End Class
