''' <summary>
''' Builds SVG markup from GDI+-style drawing calls by appending elements to the xml buffer, and
''' GetXml wraps that buffer in an XML prolog and an svg root. Shapes that take a Brush pass through
''' mAddPath and mWritePenBrushStyle. For linear and path gradient brushes, mWritePenBrushStyle
''' writes a reference to "f" plus an index and stores the colors, positions and transform in
''' gradientBlends. GetXml later turns each stored entry into a linearGradient inside a trailing
''' defs block. Blur filters and bubble gradients write their defs inline, with ids taken from
''' _iter. GetXml closes the document, so all drawing calls must come before it, and each
''' TransformApply needs a matching TransformReset.
''' </summary>
Public Class SVG
    Private xml As String = ""
    ''' <summary>
    ''' Each entry is an Object array of {Color(), Single() positions, Single() matrix elements},
    ''' and its index becomes the gradient id "f" &amp; index. Entries are only appended, so a
    ''' written reference keeps pointing at its own entry.
    ''' </summary>
    Private gradientBlends As ArrayList
    ''' <summary>
    ''' Counter behind the ids of blur filters ("b") and bubble gradients ("r"). Callers read _iter
    ''' right after iterFilter to refer to the id just made.
    ''' </summary>
    Private _iter As Integer = 0
    ''' <summary>
    ''' Width and height are used only for the viewBox when GetXml is called with scaleToFit.
    ''' </summary>
    Private _width As Integer
    Private _height As Integer

    Private Function iterFilter() As Integer
        _iter += 1
        iterFilter = _iter
    End Function

    Public Function GetXml(ByVal scaleToFit As Boolean) As String
        ' The gradient defs are written after every drawn element; SVG resolves url(#id)
        ' references across the whole document, so the earlier fills still find them.
        If gradientBlends.Count > 0 Then
            xml &= "<defs>"
            For j As Integer = 0 To gradientBlends.Count - 1
                Dim blendPaket() As Object = gradientBlends(j)
                Dim c() As Color = blendPaket(0)
                Dim poslist() As Single = blendPaket(1)
                Dim matrix() As Single = blendPaket(2)
                xml &= "<linearGradient id=""f" & j & """"
                ' Matrix.Elements is {m11, m12, m21, m22, dx, dy}. With no rotation or shear (m12
                ' = m21 = 0) the gradient runs left to right; otherwise it runs top to bottom. For
                ' example, a brush rotated 90° has m12 = 1 and m21 = -1, so it becomes vertical.
                If matrix(1) = 0 And matrix(2) = 0 Then
                    xml &= " x1=""0%"" y1=""0%"" x2=""100%"" y2=""0%"""
                Else
                    xml &= " x1=""0%"" y1=""0%"" x2=""0%"" y2=""100%"""
                End If
                xml &= ">"
                ' Writes one stop per color, so the positions array must have at least as many
                ' entries as the color array.
                For i As Integer = 0 To c.Length - 1
                    xml &= "<stop offset=""" & FormatNumber(poslist(i)) & """ stop-color=""rgb(" & c(i).R & "," & c(i).G & "," & c(i).B & ")"" />"
                Next
                xml &= "</linearGradient>"
            Next
            xml &= "</defs>"
        End If
        xml &= "</svg>"

        GetXml = _
            "<?xml version=""1.0"" standalone=""no""?>" & Environment.NewLine & _
            "<!DOCTYPE svg PUBLIC ""-//W3C//DTD SVG 1.1//EN"" ""http://www.w3.org/Graphics/SVG/1.1/DTD/svg11.dtd"">" & Environment.NewLine
        ' With scaleToFit, the constructor size becomes a viewBox at 100% width and height, so the
        ' drawing stretches to its container. Without it, no size is given and user units map
        ' directly to pixels.
        If scaleToFit Then
            GetXml = GetXml & "<svg width=""100%"" height=""100%"" viewBox=""0 0 " & _width & " " & _height & """ version=""1.1"" xmlns=""http://www.w3.org/2000/svg"">" & Environment.NewLine
        Else
            GetXml = GetXml & "<svg version=""1.1"" xmlns=""http://www.w3.org/2000/svg"">" & Environment.NewLine
        End If
        GetXml = GetXml & xml
    End Function

    ''' <summary>
    ''' Rounds to two decimals with CInt(s * 100) / 100, where CInt uses banker's rounding. The
    ''' implicit string conversion follows the current culture, so a comma decimal separator is
    ''' swapped for a dot. Example: 0.456 gives 46 / 100 = 0.46, written as "0.46". Values whose
    ''' magnitude times 100 exceeds Integer range make CInt overflow.
    ''' </summary>
    Private Function FormatNumber(ByVal s As Single) As String
        FormatNumber = CInt(s * 100) / 100
        FormatNumber = FormatNumber.Replace(",", ".")
    End Function

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        _width = width
        _height = height
        xml = ""
        gradientBlends = New ArrayList
    End Sub

    Public Sub DrawRectangle(ByVal p As Pen, ByVal r As Rectangle)
        xml &= "<rect x=""" & r.Left & """ y=""" & r.Top & """ width=""" & r.Width & """ height=""" & r.Height & """ style=""fill:none;stroke-width:" & p.Width & ";stroke:rgb(" & p.Color.R() & "," & p.Color.G() & "," & p.Color.B() & ")"" />"
    End Sub

    Public Sub DrawRectangleRounded(ByVal borderColor As Color, ByVal backColor As Color, ByVal r As RectangleF)
        ' The corner radius is a quarter of the shorter side, rounded when stored as an Integer. A
        ' 30x10 rectangle gives 2.5, which rounds to 2. Opacity comes from alpha: A = 128 gives
        ' 0.50196, written as 0.5.
        Dim radius As Integer
        If r.Width > r.Height Then
            radius = r.Height * 0.25
        Else
            radius = r.Width * 0.25
        End If
        xml &= "<rect x=""" & FormatNumber(r.Left) & """ y=""" & FormatNumber(r.Top) & """ width=""" & FormatNumber(r.Width) & """ height=""" & FormatNumber(r.Height) & """ rx=""" & radius & """ ry=""" & radius & """ style=""fill:rgb(" & backColor.R & "," & backColor.G & "," & backColor.B & ");fill-opacity:" & FormatNumber(backColor.A / 255) & ";stroke-width:1;stroke:rgb(" & borderColor.R & "," & borderColor.G & "," & borderColor.B & ")""/>"
    End Sub

    Public Sub DrawRectangleRounded(ByVal pen As Pen, ByVal brush As Drawing2D.LinearGradientBrush, ByVal r As RectangleF)
        ' A radius of half the shorter side makes the short ends fully round. For example, 100x20
        ' gives rx = ry = 10.
        Dim radius As Integer
        If r.Width > r.Height Then
            radius = r.Height * 0.5
        Else
            radius = r.Width * 0.5
        End If
        xml &= "<rect x=""" & CInt(r.Left) & """ y=""" & CInt(r.Top) & """ width=""" & CInt(r.Width) & """ height=""" & CInt(r.Height) & """ rx=""" & radius & """ ry=""" & radius & """ style="""
        ' mWritePenBrushStyle fills in the already opened style attribute. A gradient brush also
        ' gets registered in gradientBlends here.
        mWritePenBrushStyle(pen, brush)
        xml &= """/>" & Environment.NewLine
    End Sub

    Public Sub FillRectangle(ByVal pen As Pen, ByVal brush As Brush, ByVal r As Rectangle)
        xml &= "<rect x=""" & r.Left & """ y=""" & r.Top & """ width=""" & r.Width & """ height=""" & r.Height & """ style="""
        mWritePenBrushStyle(pen, brush)
        xml &= """/>" & Environment.NewLine
    End Sub

    ''' <summary>
    ''' Near horizontal alignment adds no text-anchor, so SVG's default start anchor applies. The
    ''' font size is written without a unit, which makes it user units. SecurityElement.Escape
    ''' replaces &lt;, &gt;, &amp;, " and ' in the text.
    ''' </summary>
    Public Sub DrawText(ByVal text As String, ByVal font As Font, ByVal c As Color, ByVal x As Integer, ByVal y As Integer, ByVal sf As StringFormat)
        Dim text2 As String = "<text x=""" & x & """ y=""" & y & """ font-family=""" & font.Name() & """ font-size=""" & FormatNumber(font.SizeInPoints) & """"
        If font.Bold Then text2 += " font-weight=""bold"""
        If font.Italic Then text2 += " font-style=""italic"""
        text2 &= " fill=""rgb(" & c.R & "," & c.G & "," & c.B & ")"""
        Select Case sf.Alignment
            Case StringAlignment.Center : text2 += " text-anchor=""middle"""
            Case StringAlignment.Far : text2 += " text-anchor=""end"""
        End Select
        ' The baseline shift lets y act as the top (Near, -75%) or roughly the middle (Center,
        ' -25%) of the text. Far adds nothing, so y stays the baseline.
        Select Case sf.LineAlignment
            Case StringAlignment.Near : text2 += " style=""baseline-shift:-75%"""
            Case StringAlignment.Center : text2 += " style=""baseline-shift:-25%"""
        End Select
        If (sf.FormatFlags And StringFormatFlags.DirectionVertical) <> 0 Then
            text2 += " glyph-orientation-vertical=""90"""
        End If
        text2 += ">" & Security.SecurityElement.Escape(text) & "</text>"
        xml &= text2
    End Sub
    Public Sub DrawPath(ByVal path As Drawing2D.GraphicsPath, ByVal pen As Pen, ByVal brush As Brush)
        mAddPath(path, pen, brush)
    End Sub
    ''' <summary>
    ''' Turns the rectangle into an anchor point and passes the same StringFormat on, so the point
    ''' overload still adds the anchor and baseline shift. For example, a rectangle with X = 10,
    ''' Width = 100 and Center alignment gives xPos = 10 + 50 - 1 = 59.
    ''' </summary>
    Public Sub DrawText(ByVal text As String, ByVal font As Font, ByVal c As Color, ByVal r As RectangleF, ByVal sf As StringFormat)
        Dim xPos As Integer, yPos As Integer
        Select Case sf.Alignment
            Case StringAlignment.Center : xPos = r.X + r.Width / 2 - 1
            Case StringAlignment.Far : xPos = r.Right - 5
            Case Else : xPos = r.X + 2
        End Select
        Select Case sf.LineAlignment
            Case StringAlignment.Center : yPos = r.Y + r.Height / 2
            Case StringAlignment.Far : yPos = r.Bottom - 0
            Case Else : yPos = r.Top
        End Select
        DrawText(text, font, c, xPos, yPos, sf)
    End Sub

    ''' <summary>
    ''' Places the text at the rectangle's top-left and writes the size in pt. The glyphs are
    ''' colored through stroke rather than fill. SVG's rotate attribute turns each glyph separately,
    ''' not the whole line.
    ''' </summary>
    Public Sub DrawText(ByVal text As String, ByVal font As Font, ByVal c As Color, ByVal r As RectangleF, ByVal rotation As Integer)
        Dim text2 As String = "<text x=""" & FormatNumber(r.Left) & """ y=""" & FormatNumber(r.Top) & """ font-family=""" & font.Name() & """ font-size=""" & FormatNumber(font.SizeInPoints) & "pt"""
        If font.Bold Then text2 += " font-weight=""bold"""
        If font.Italic Then text2 += " font-style=""italic"""
        text2 &= " stroke=""rgb(" & c.R & "," & c.G & "," & c.B & ")"" rotate=""" & rotation & """"
        text2 += ">" & Security.SecurityElement.Escape(text) & "</text>"
        xml &= text2
    End Sub

    Public Sub DrawLine(ByVal p As Pen, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        xml &= "<line x1=""" & x1 & """ y1=""" & y1 & """ x2=""" & x2 & """ y2=""" & y2 & """"
        ' The dash lengths are fixed and do not scale with the pen width. Solid and Custom styles
        ' write no dasharray.
        Select Case p.DashStyle
            Case Drawing2D.DashStyle.Dash : xml &= " stroke-dasharray=""7,4"""
            Case Drawing2D.DashStyle.Dot : xml &= " stroke-dasharray=""2,2"""
            Case Drawing2D.DashStyle.DashDot : xml &= " stroke-dasharray=""7,4,2,4"""
            Case Drawing2D.DashStyle.DashDotDot : xml &= " stroke-dasharray=""7,4,2,4,2,4"""
        End Select
        xml &= " style=""stroke:rgb(" & p.Color.R() & "," & p.Color.G() & "," & p.Color.B() & ");stroke-width:" & p.Width & """ />"
    End Sub


    Public Sub DrawRectangleBlurred(ByVal brush As Brush, ByVal r As Rectangle)
        ' iterFilter advances the counter, and the following lines read _iter back so the group
        ' references this same filter id.
        xml &= "<defs><filter id=""b" & iterFilter() & """>"
        xml &= "<feGaussianBlur in=""SourceGraphic"" stdDeviation=""4"" />"
        xml &= "</filter></defs>"
        xml &= "<g filter=""url(#b" & _iter & ")"">"
        ' Passing Nothing as the pen makes the rectangle render with stroke:none inside the
        ' blurred group.
        FillRectangle(Nothing, brush, r)
        xml &= "</g>"
    End Sub

    Public Sub DrawPath(ByVal pen As Pen, ByVal path As Drawing2D.GraphicsPath)
        mAddPath(path, pen, Nothing)
    End Sub

    Public Sub DrawPolygon(ByVal pen As Pen, ByVal points() As PointF)
        xml &= "<polygon fill=""none"" stroke=""rgb(" & pen.Color.R & "," & pen.Color.G() & "," & pen.Color.B() & ")"" stroke-width=""" & pen.Width & """ points = """
        For i As Integer = 0 To points.Length - 1
            ' Each coordinate is converted with CStr and its decimal comma becomes a dot before
            ' the X,Y separator comma is appended, so that separator comma survives.
            xml &= CStr(points(i).X).Replace(",", ".") & "," & CStr(points(i).Y).Replace(",", ".") & " "
        Next
        xml &= """ />"
    End Sub

    Public Sub FillPath(ByVal brush As Brush, ByVal path As Drawing2D.GraphicsPath)
        Dim newpath As New Drawing2D.GraphicsPath ' Pfad kopieren
        ' Copies the caller's path into a new GraphicsPath and hands the copy to mAddPath.
        newpath.AddPath(path, True)
        mAddPath(newpath, Nothing, brush)
    End Sub

    Public Sub FillPolygon(ByVal c As Color, ByVal points() As PointF)
        xml &= "<polygon fill=""rgb(" & c.R & "," & c.G() & "," & c.B() & ")"" points = """
        For i As Integer = 0 To points.Length - 1
            xml &= CStr(points(i).X).Replace(",", ".") & "," & CStr(points(i).Y).Replace(",", ".") & " "
        Next
        xml &= """ />"
    End Sub

    Public Sub FillPolygon(ByVal brush As Brush, ByVal points() As PointF)
        ' Goes through a GraphicsPath so that gradient brushes and fill-rule are handled by
        ' mAddPath, unlike the Color overload.
        Dim path As New Drawing2D.GraphicsPath
        path.AddPolygon(points)
        mAddPath(path, Nothing, brush)
    End Sub

    Public Sub DrawCurve(ByVal pen As Pen, ByVal points() As Point)
        Dim path As New Drawing2D.GraphicsPath
        ' AddCurve with tension 0.5 stores the cardinal spline as Bezier points, which mAddPath
        ' writes as C commands.
        path.AddCurve(points, 0.5)
        mAddPath(path, pen, Nothing)
    End Sub

    ''' <summary>
    ''' Walks PathTypes, where Start = 0, Line = 1, Bezier = 3 and CloseSubpath = 0x80. A type
    ''' combined with any other flag bits matches no Case and is skipped. Coordinates are
    ''' concatenated with current-culture formatting and normalised to dots at the end.
    ''' </summary>
    Private Sub mAddPath(ByVal path As Drawing2D.GraphicsPath, ByVal pen As Pen, ByVal brush As Brush)
        Dim pathstring As String = ""
        Dim type As Drawing2D.PathPointType
        For i As Integer = 0 To path.PointCount - 1
            type = path.PathTypes(i)
            Select Case type
                Case Drawing2D.PathPointType.Start
                    pathstring &= "M " & path.PathPoints(i).X & " " & path.PathPoints(i).Y
                Case Drawing2D.PathPointType.Line
                    pathstring &= " L " & path.PathPoints(i).X & " " & path.PathPoints(i).Y
                Case Drawing2D.PathPointType.Bezier
                    pathstring &= " C"
                    ' A Bezier segment uses three points: two control points and an end point.
                    ' They are consumed together starting at i.
                    For j As Integer = 0 To 2
                        pathstring &= " " & path.PathPoints(i + j).X & " " & path.PathPoints(i + j).Y
                    Next
                    ' The close flag sits on the third point of the segment, so it is tested
                    ' there.
                    If ((path.PathTypes(i + 2) And Drawing2D.PathPointType.CloseSubpath) = Drawing2D.PathPointType.CloseSubpath) Then pathstring &= "Z"
                    ' Modifying the For variable in VB changes the iteration, so together with the
                    ' loop's own step the next pass starts after the three points.
                    i += 2
                Case Drawing2D.PathPointType.CloseSubpath
                    pathstring &= "Z"
                ' Line Or CloseSubpath (0x81) marks the last line point of a closed figure, such
                ' as the edge returning to a pie's centre.
                Case Drawing2D.PathPointType.Line Or Drawing2D.PathPointType.CloseSubpath
                    pathstring &= " L " & path.PathPoints(i).X & " " & path.PathPoints(i).Y & "Z"
            End Select
        Next
        xml &= "<path style="""
        ' fill-rule is written only when there is a fill. Alternate maps to evenodd and Winding
        ' maps to nonzero.
        If Not brush Is Nothing Then
            xml &= "fill-rule:"
            Select Case path.FillMode
                Case Drawing2D.FillMode.Alternate
                    xml &= "evenodd;"
                Case Drawing2D.FillMode.Winding
                    xml &= "nonzero;"
            End Select
        End If
        mWritePenBrushStyle(pen, brush)
        xml &= """ d="""
        ' Path data separates numbers with spaces, so the only commas are culture decimal
        ' separators, and they become dots.
        xml &= pathstring.Replace(",", ".")
        xml &= """ />"
    End Sub

    ''' <summary>
    ''' Appends CSS declarations into a style attribute the caller has already opened and will
    ''' close. With no brush, the fill is none.
    ''' </summary>
    Private Sub mWritePenBrushStyle(ByVal pen As Pen, ByVal brush As Brush)
        If brush Is Nothing Then
            xml &= "fill:none;"
        ElseIf TypeOf brush Is SolidBrush Then
            Dim b As SolidBrush = brush
            xml &= "fill:rgb(" & b.Color.R & "," & b.Color.G() & "," & b.Color.B() & ");fill-opacity:" & FormatNumber(b.Color.A / 255) & ";"
        ElseIf TypeOf brush Is Drawing2D.LinearGradientBrush Then
            Dim b As Drawing2D.LinearGradientBrush = brush
            ' The id is taken from gradientBlends.Count before the Add, so it equals the index of
            ' the entry added next.
            xml &= "fill:url(#f" & gradientBlends.Count & ");"
            Try
                ' If no multi-color blend is set, reading InterpolationColors throws and the Catch
                ' builds the stops instead. A Blend with more than one position becomes start,
                ' end, start colors at 0, 0.5 and 1; otherwise the two LinearColors are written at
                ' 0 and 1.
                Dim blend As Drawing2D.ColorBlend = b.InterpolationColors
                gradientBlends.Add(New Object() {blend.Colors, blend.Positions, b.Transform.Elements})
            Catch ex As Exception
                If b.Blend.Positions.Length > 1 Then
                    gradientBlends.Add(New Object() {New Color() {b.LinearColors(0), b.LinearColors(1), b.LinearColors(0)}, New Single() {0F, 0.5F, 1.0F}, b.Transform.Elements})
                Else
                    gradientBlends.Add(New Object() {b.LinearColors, New Single() {0.0F, 1.0F}, b.Transform.Elements})
                End If
            End Try
        ElseIf TypeOf brush Is Drawing2D.PathGradientBrush Then
            Dim b As Drawing2D.PathGradientBrush = brush
            ' Path gradient entries go into the same list, so GetXml renders them as linear
            ' gradients too.
            xml &= "fill:url(#f" & gradientBlends.Count & ");"
            Try
                Dim blend As Drawing2D.ColorBlend = b.InterpolationColors
                gradientBlends.Add(New Object() {blend.Colors, blend.Positions, b.Transform.Elements})
            Catch ex As Exception

            End Try
        End If
        ' Without a pen, the stroke is none and the dash declarations are skipped.
        If pen Is Nothing Then
            xml &= "stroke:none;"
            Exit Sub
        End If
        xml &= "stroke:rgb(" & pen.Color.R() & "," & pen.Color.G() & "," & pen.Color.B() & ");stroke-width:" & pen.Width & ";"
        ' The dash declaration is the last one written, so it needs no trailing semicolon.
        Select Case pen.DashStyle
            Case Drawing2D.DashStyle.Dash : xml &= "stroke-dasharray:7,4"
            Case Drawing2D.DashStyle.Dot : xml &= "stroke-dasharray:2,2"
            Case Drawing2D.DashStyle.DashDot : xml &= "stroke-dasharray:7,4,2,4"
            Case Drawing2D.DashStyle.DashDotDot : xml &= "stroke-dasharray:7,4,2,4,2,4"
        End Select
    End Sub

    ''' <summary>
    ''' Draws the ellipse with a radial gradient in user space, centred on the ellipse, with radius
    ''' radiusX. The focus is moved 40% of each radius toward the upper left. For example, (0, 0,
    ''' 100, 60) gives centre (50, 30), r = 50 and focus (30, 18). The stops are CenterColor and the
    ''' first SurroundColor.
    ''' </summary>
    Public Sub FillBubble(ByVal bs As System.Drawing.Drawing2D.PathGradientBrush, ByVal r As Rectangle)
        Dim radiusX As Integer = r.Width \ 2
        Dim centerX As Integer = r.Left + radiusX
        Dim radiusY As Integer = r.Height \ 2
        Dim centerY As Integer = r.Top + radiusY
        Dim focusX As Integer = centerX - radiusX * 0.4
        Dim focusY As Integer = centerY - radiusY * 0.4
        Dim c1 As Color = bs.CenterColor
        Dim c2 As Color = bs.SurroundColors(0)

        xml &= "<defs><radialGradient id=""r" & iterFilter() & """ gradientUnits=""userSpaceOnUse"" cx=""" & centerX & """ cy=""" & centerY & """ r=""" & radiusX & """ fx=""" & focusX & """ fy=""" & focusY & """><stop offset=""0%"" stop-color=""rgb(" & c1.R & "," & c1.G & "," & c1.B & ")"" /><stop offset=""100%"" stop-color=""rgb(" & c2.R & "," & c2.G & "," & c2.B & ")"" /></radialGradient></defs>"
        xml &= "<ellipse fill=""url(#r" & _iter & ")"" cx=""" & centerX & """ cy=""" & centerY & """ rx=""" & radiusX & """ ry=""" & radiusY & """ />"
    End Sub

    ''' <summary>
    ''' Integer division truncates odd sizes: a width of 11 gives rx = 5 and cx = Left + 5.
    ''' </summary>
    Public Sub FillEllipse(ByVal c As Color, ByVal r As Rectangle)
        Dim radiusX As Integer = r.Width \ 2
        Dim centerX As Integer = r.Left + radiusX
        Dim radiusY As Integer = r.Height \ 2
        Dim centerY As Integer = r.Top + radiusY
        xml &= "<ellipse fill=""rgb(" & c.R & "," & c.G & "," & c.B & ")"" cx=""" & centerX & """ cy=""" & centerY & """ rx=""" & radiusX & """ ry=""" & radiusY & """ />"
    End Sub

    Public Sub DrawEllipse(ByVal pen As Pen, ByVal r As Rectangle)
        Dim radiusX As Integer = r.Width \ 2
        Dim centerX As Integer = r.Left + radiusX
        Dim radiusY As Integer = r.Height \ 2
        Dim centerY As Integer = r.Top + radiusY
        xml &= "<ellipse fill=""none"" stroke-width=""" & pen.Width & """ stroke=""rgb(" & pen.Color.R & "," & pen.Color.G & "," & pen.Color.B() & ")"" cx=""" & centerX & """ cy=""" & centerY & """ rx=""" & radiusX & """ ry=""" & radiusY & """ />"
    End Sub

    ''' <summary>
    ''' Opens a group that stays open until TransformReset, so calls must be paired and may nest. In
    ''' the SVG list, translate comes before rotate, so the rotation turns around the translated
    ''' origin.
    ''' </summary>
    Public Sub TransformApply(ByVal angle As Single, ByVal dx As Single, ByVal dy As Single)
        xml &= "<g transform=""" 'angle: winkel in °, deltaX: x-translate, deltaY: y-translate
        If dx <> 0 Or dy <> 0 Then xml &= "translate(" & FormatNumber(dx) & "," & FormatNumber(dy) & ")"
        If angle <> 0 Then xml &= " rotate(" & FormatNumber(angle) & ")"
        xml &= """>"
    End Sub

    Public Sub TransformReset()
        xml &= "</g>"
    End Sub

    Public Sub FillPie(ByVal brush As Brush, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        Dim path As New Drawing2D.GraphicsPath
        ' AddPie stores the arc as Bezier points plus closing lines, which mAddPath converts into
        ' C, L and Z commands.
        path.AddPie(rect, startAngle, sweepAngle)
        mAddPath(path, Nothing, brush)
    End Sub

    Public Sub DrawPie(ByVal pen As Pen, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        Dim path As New Drawing2D.GraphicsPath
        path.AddPie(rect, startAngle, sweepAngle)
        mAddPath(path, pen, Nothing)
    End Sub

End Class
