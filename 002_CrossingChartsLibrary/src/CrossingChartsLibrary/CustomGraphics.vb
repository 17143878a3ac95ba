' Helpers that paint shaded shapes on a CustomGraphics: a line segment extruded into a 3D band, a
' cylinder built from stacked ellipses, a box with top and side faces, and a rounded-rectangle
' path. The three 3D renderers do all their drawing inside the constructor, so creating one paints
' at once, and each creates and disposes its own paths, pens and brushes. Face shading comes from
' darkened and lightened copies of the given colors made with ControlPaint. RoundedRectangle
' instead builds its path once and paints it through Render as often as needed.
#Region " Imports "
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
#End Region

Namespace CrossingChartsLibrary
#Region " 3d Effects "

    ''' <summary>
    ''' Draws the segment from (Left, Top) to (Right, Bottom) of r, thickened into three shaded
    ''' faces by the offsets dx and dy.
    ''' </summary>
    <Description("Clase para el dibujado de líneas en 3d")> _
    Friend Class Line3dRenderer

        ''' <summary>
        ''' Darkens c1 and lightens c2 by 20 percent and returns them fully opaque; the ByVal color
        ''' arguments change only locally.
        ''' </summary>
        Private Sub m_CalculateColorRamp(ByVal c1 As Color, ByVal c2 As Color, _
         ByRef c1a As Color, ByRef c2a As Color)

            c1 = ControlPaint.Dark(c1, 0.2!)
            c2 = ControlPaint.Light(c2, 0.2!)

            c1a = Color.FromArgb(255, CInt(c1.R), CInt(c1.G), CInt(c1.B))
            c2a = Color.FromArgb(255, CInt(c2.R), CInt(c2.G), CInt(c2.B))

        End Sub

        ''' <summary>
        ''' The argument order is c2 before c1. Gradients are laid over rColor rather than each
        ''' path's bounds, so the faces share one vertical ramp.
        ''' </summary>
        Public Sub New(ByVal g As CustomGraphics, _
                       ByVal r As RectangleF, _
                       ByVal dx As Single, ByVal dy As Single, ByVal rColor As Rectangle, _
                        ByVal c2 As Color, ByVal c1 As Color)

            Dim path As New GraphicsPath
            Dim topStartColor As Color
            Dim bottomStartColor As Color
            Dim borderPen As New Pen(Color.FromArgb(64, 0, 0, 0), 1.0!)

            borderPen.LineJoin = Drawing2D.LineJoin.Bevel

            m_CalculateColorRamp(c1, c2, topStartColor, bottomStartColor)

            ' Top above Bottom means the segment descends on screen, and the faces are built from
            ' r as given.
            If r.Top < r.Bottom Then
                'left
                path.StartFigure()
                path.AddLine(r.Left, r.Top, r.Left + dx, r.Top)
                path.AddLine(r.Left + dx, r.Top, r.Right + dx, r.Bottom)
                path.AddLine(r.Right + dx, r.Bottom, r.Right, r.Bottom)
                path.CloseFigure()
                Using b As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)

                'right
                path.Reset()
                path.StartFigure()
                path.AddLine(r.Right, r.Bottom, r.Right + dx, r.Bottom)
                path.AddLine(r.Right + dx, r.Bottom, r.Right + dx, r.Bottom + dy)
                path.AddLine(r.Right + dx, r.Bottom + dy, r.Right, r.Bottom + dy)
                path.CloseFigure()
                ' This face uses the opaque dark-to-light ramp, so it reads as a different side
                ' from the two faces shaded c1 to c2.
                Using b As New LinearGradientBrush(rColor, topStartColor, bottomStartColor, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)

                path.Reset()

                'top
                path.StartFigure()
                path.AddLine(r.Left, r.Top, r.Right, r.Bottom)
                path.AddLine(r.Right, r.Bottom, r.Right, r.Bottom + dy)
                path.AddLine(r.Right, r.Bottom + dy, r.Left, r.Top + dy)
                path.CloseFigure()
                Using b As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)
            Else
                ' For a rising segment, r is flipped into a rectangle with positive height and
                ' rounded to whole pixels: Top 50 and Bottom 30 become Top 30 and Bottom 50, and
                ' the faces then start at (Left, Bottom), the original start point.
                r = Rectangle.FromLTRB(CInt(r.Left), CInt(r.Bottom), CInt(r.Right), CInt(r.Top))

                'left
                path.StartFigure()
                path.AddLine(r.Left, r.Bottom, r.Right, r.Top)
                path.AddLine(r.Right, r.Top, r.Right, r.Top + dy)
                path.AddLine(r.Right, r.Top + dy, r.Left, r.Bottom + dy)
                path.CloseFigure()
                Using b As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)

                'right
                path.Reset()
                path.StartFigure()
                path.AddLine(r.Left, r.Bottom + dy, r.Right, r.Top + dy)
                path.AddLine(r.Right, r.Top + dy, r.Right + dx, r.Top + dy)
                path.AddLine(r.Right + dx, r.Top + dy, r.Left + dx, r.Bottom + dy)
                path.CloseFigure()
                Using b As New LinearGradientBrush(rColor, topStartColor, bottomStartColor, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)

                path.Reset()

                'top
                path.StartFigure()
                path.AddLine(r.Right, r.Top, r.Right + dx, r.Top)
                path.AddLine(r.Right + dx, r.Top, r.Right + dx, r.Top + dy)
                path.AddLine(r.Right + dx, r.Top + dy, r.Right, r.Top + dy)
                path.CloseFigure()
                Using b As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                    g.FillPath(b, path)
                End Using
                g.DrawPath(borderPen, path)
            End If

            path.Dispose()
            borderPen.Dispose()

        End Sub

    End Class

    ''' <summary>
    ''' Draws a vertical cylinder centred horizontally on r, from ellipses dx wide and dy tall.
    ''' </summary>
    <Description("Clase para el dibujado de rectángulos en 3d")> _
    Friend Class Cylinder3dRenderer

        ''' <summary>
        ''' Same ramp as the other renderers but from one color: c1 is the darker edge and c2 the
        ''' lighter highlight.
        ''' </summary>
        Private Sub m_CalculateColorRamp(ByVal col As Color, ByRef c1 As Color, ByRef c2 As Color)

            c1 = ControlPaint.Dark(col, 0.2!)
            c2 = ControlPaint.Light(col, 0.2!)

        End Sub

        Public Sub New(ByVal g As CustomGraphics, _
                       ByVal r As RectangleF, _
                       ByVal dx As Single, ByVal dy As Single, ByVal col As Color)

            Dim path As New GraphicsPath
            Dim borderPen As New Pen(Color.Black, 2.0!)

            borderPen.LineJoin = Drawing2D.LineJoin.Bevel

            Dim c1, c2 As Color
            m_CalculateColorRamp(col, c1, c2)
            Dim j As Integer = CInt(r.Bottom)
            Dim rect As Rectangle
            ' One ellipse per pixel row from the bottom upward, so Top 10 and Bottom 40 give 31
            ' ellipses. If Top is below Bottom, the loop draws nothing.
            For i As Integer = j To CInt(r.Top) Step -1
                'Dibujamos el rectángulo de forma inversa
                rect = New Rectangle(CInt(r.Left + r.Width / 2 - dx / 2), CInt(i - dy / 2), CInt(dx), CInt(dy))

                ' Only the bottom and top rows are filled. The top one is drawn last, so its cap
                ' covers the outlines beneath, and its highlight centre sits a third of the way
                ' into the ellipse.
                If (i = j) Or (i = CInt(r.Top)) Then
                    Dim g2 As New Drawing.Drawing2D.GraphicsPath
                    g2.AddEllipse(rect)
                    Dim brush2 As New PathGradientBrush(g2)
                    brush2.CenterPoint = New PointF(CSng(rect.X + rect.Width / 3), CSng(rect.Y + rect.Height / 3))
                    brush2.SurroundColors = New Color() {c1}
                    brush2.CenterColor = c2
                    g.FillEllipse(brush2, rect)
                    brush2.Dispose()
                    g2.Dispose()
                Else
                    ' Middle rows are outlines only, drawn with a horizontal gradient pen that
                    ' shades the side from dark on the left to light on the right.
                    Dim b As New Drawing.Drawing2D.LinearGradientBrush(rect, c1, c2, LinearGradientMode.Horizontal)
                    Dim p2 As New Pen(b)
                    g.DrawEllipse(p2, rect)
                    p2.Dispose()
                    b.Dispose()
                End If
            Next

            path.Dispose()
            borderPen.Dispose()

        End Sub

    End Class

    ''' <summary>
    ''' Draws a box where r is the front face and dx, dy shift the top and right faces up and to the
    ''' right.
    ''' </summary>
    <Description("Clase para el dibujado de rectángulos en 3d")> _
    Friend Class Rectangle3dRenderer

        Private Sub m_CalculateColorRamp(ByVal c1 As Color, ByVal c2 As Color, _
         ByRef c1a As Color, ByRef c2a As Color)

            c1 = ControlPaint.Dark(c1, 0.2!)
            c2 = ControlPaint.Light(c2, 0.2!)

            c1a = Color.FromArgb(255, CInt(c1.R), CInt(c1.G), CInt(c1.B))
            c2a = Color.FromArgb(255, CInt(c2.R), CInt(c2.G), CInt(c2.B))

        End Sub

        Public Sub New(ByVal g As CustomGraphics, _
                       ByVal r As RectangleF, _
                       ByVal dx As Single, ByVal dy As Single, ByVal rColor As Rectangle, _
                        ByVal c2 As Color, ByVal c1 As Color)

            Dim path As New GraphicsPath
            Dim topStartColor As Color
            Dim bottomStartColor As Color
            Dim borderPen As New Pen(Color.FromArgb(64, 0, 0, 0), 1.0!)

            borderPen.LineJoin = Drawing2D.LineJoin.Bevel

            ' topStartColor is the darkened c1 and bottomStartColor the lightened c2, both opaque,
            ' so the side brush below runs from lighter on the left to darker on the right.
            m_CalculateColorRamp(c1, c2, topStartColor, bottomStartColor)

            'Dibujamos la tapa superior
            path.StartFigure()
            path.AddLine(r.Left, r.Top, r.Left + dx, r.Top - dy)
            path.AddLine(r.Left + dx, r.Top - dy, r.Right + dx, r.Top - dy)
            path.AddLine(r.Right + dx, r.Top - dy, r.Right, r.Top)
            path.AddLine(r.Right, r.Top, r.Left, r.Top)
            path.CloseFigure()
            ' The top gradient is laid over the face's own bounds, unlike the side and front
            ' faces, which use rColor.
            Using topBrush As New LinearGradientBrush(path.GetBounds, c2, c1, LinearGradientMode.BackwardDiagonal)
                g.FillPath(topBrush, path)
            End Using
            g.DrawPath(borderPen, path)
            path.Reset()

            'Dibujamos el lateral derecho
            path.StartFigure()
            path.AddLine(r.Right, r.Top, r.Right + dx, r.Top - dy)
            path.AddLine(r.Right + dx, r.Top - dy, r.Right + dx, r.Bottom - dy)
            path.AddLine(r.Right + dx, r.Bottom - dy, r.Right, r.Bottom)
            path.AddLine(r.Right, r.Bottom, r.Right, r.Top)
            path.CloseFigure()

            Using sideBrush As New LinearGradientBrush(rColor, bottomStartColor, topStartColor, _
             LinearGradientMode.Horizontal)
                g.FillPath(sideBrush, path)
            End Using
            g.DrawPath(borderPen, path)

            ' Create fill brush
            Dim rf As Rectangle = Rectangle.FromLTRB(CInt(r.Left), CInt(r.Top), CInt(r.Left + r.Width), CInt(r.Top + r.Height))

            ' The front face is drawn last, over the edges of the other faces, with its bounds
            ' rounded to whole pixels.
            Using frontBrush As New LinearGradientBrush(rColor, c1, c2, _
                LinearGradientMode.Vertical)
                g.FillRectangle(frontBrush, rf)
            End Using

            g.DrawRectangle(borderPen, rf)

            path.Dispose()
            borderPen.Dispose()

        End Sub

    End Class

#End Region

#Region " Rounded rectangle "

    ''' <summary>
    ''' Builds a rounded-rectangle path once and paints it through CustomGraphics each time Render
    ''' is called.
    ''' </summary>
    <Description("Clase para el dibujado de rectángulos")> _
    Friend Class RoundedRectangle
        Private p As Drawing2D.GraphicsPath
        Private _g As CustomGraphics

        Public Sub New(ByVal g As CustomGraphics, ByVal rf As RectangleF, ByVal sngRoundedEffect As Single)
            p = New Drawing2D.GraphicsPath()
            Try

                Dim d As Single

                ' d is the corner arc's diameter: the shorter side times sngRoundedEffect. A 100
                ' by 40 rectangle with 0.5 gives d = 20, so each corner is a quarter circle of
                ' radius 10.
                If rf.Width > rf.Height Then
                    d = rf.Height * sngRoundedEffect
                Else
                    d = rf.Width * sngRoundedEffect
                End If

                Dim lx As Single = rf.Left
                Dim ly As Single = rf.Top

                _g = g

                p.StartFigure()
                ' When d is zero or less, the arcs are skipped and the lines alone make a
                ' square-cornered rectangle.
                If d > 0 Then p.AddArc(New RectangleF(lx, ly, d, d), 180, 90)
                p.AddLine(lx + d, ly, lx + rf.Width - d, ly)
                If d > 0 Then p.AddArc(New RectangleF(lx + rf.Width - d, ly, d, d), -90, 90)
                p.AddLine(lx + rf.Width, ly + d, lx + rf.Width, ly + rf.Height - d)
                If d > 0 Then p.AddArc(New RectangleF(lx + rf.Width - d, ly + rf.Height - d, d, d), 0, 90)
                p.AddLine(lx + rf.Width - d, ly + rf.Height, lx + d, ly + rf.Height)
                If d > 0 Then p.AddArc(New RectangleF(lx, ly + rf.Height - d, d, d), 90, 90)
                p.CloseFigure()

            Catch e As ApplicationException

            End Try
        End Sub

        Public Sub Render(ByVal borderColor As Color, ByVal backColor As Color)

            _g.FillRoundedRectangle(borderColor, backColor, p)

        End Sub

        ''' <summary>
        ''' Wraps borderColor in a new Pen for the pen overload of FillRoundedRectangle; the other
        ''' overload passes both colors straight through.
        ''' </summary>
        Public Sub Render(ByVal borderColor As Color, ByVal brush As LinearGradientBrush)
            _g.FillRoundedRectangle(New Pen(borderColor), brush, p)
        End Sub

        ''' <summary>
        ''' Computed from the stored path on each call.
        ''' </summary>
        ReadOnly Property RECT() As RectangleF
            Get
                Return p.GetBounds()
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored path itself, so changes a caller makes to it alter what Render
        ''' paints.
        ''' </summary>
        ReadOnly Property PATH() As System.Drawing.Drawing2D.GraphicsPath
            Get
                Return p
            End Get
        End Property

    End Class

#End Region

End Namespace
