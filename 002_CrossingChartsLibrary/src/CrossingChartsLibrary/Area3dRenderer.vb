' Paints one segment of a 3d area chart inside its constructor. The four screen points describe
' the front face, and dx/dy shift copies of its edges right and up to build the receding faces.
' Those faces are filled first, with a shaded, fully opaque version of the two colours. The front
' polygon is then painted over them with the colours as given. Last, a faint outline marks the top
' edge and, for a first or last segment, its end edge. All drawing goes through the supplied
' CustomGraphics, and nothing is kept after the constructor returns.
Option Explicit On
Option Strict On
Imports System.Math
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
<System.ComponentModel.Description("Clase para el dibujado de áreas en 3d")>
Friend Class Area3dRenderer
    '' CrossingCharts.Area3dRenderer

    Private Sub m_CalculateColorRamp(ByVal c1 As Color, ByVal c2 As Color, ByRef c1a As Color, ByRef c2a As Color)
        '' CrossingCharts.Area3dRenderer.m_CalculateColorRamp

        c1 = ControlPaint.Dark(c1, 0.2!)
        c2 = ControlPaint.Light(c2, 0.2!)
        c1a = Color.FromArgb(255, CInt(c1.R()), CInt(c1.G()), CInt(c1.B))
        c2a = Color.FromArgb(255, CInt(c2.R()), CInt(c2.G()), CInt(c2.B))

    End Sub

    ''' <summary>
    ''' Reads points(0) to points(3), so the array needs at least four entries; the colour
    ''' parameters arrive as c2 then c1, and rColor only sets the span of every gradient, not a clip
    ''' area.
    ''' </summary>
    Public Sub New(ByVal g As CustomGraphics, ByVal points() As PointF, ByVal dx As Single,
                  ByVal dy As Single, ByVal rColor As Rectangle, ByVal c2 As Color, ByVal c1 As Color,
                  ByVal blnPrimero As Boolean,
                  ByVal blnUltimo As Boolean)
        '' CrossingCharts.Area3dRenderer.New

        Dim path1 As New GraphicsPath
        Dim path2 As New GraphicsPath
        Dim pathboth As New GraphicsPath

        Dim outlinePen As Pen

        ' Black at alpha 32 gives a faint one-pixel outline; bevel joins keep the sharp corners of
        ' thin slanted faces from spiking out.
        outlinePen = New Pen(Color.FromArgb(32, 0, 0, 0), 1.0!)
        outlinePen.LineJoin = LineJoin.Bevel

        Dim c1a, c2a As Color
        Call m_CalculateColorRamp(c1, c2, c1a, c2a)


        ' Chooses the branch by the screen Y of points(0) against points(1); only the second
        ' branch also fills the face along the points(0)-points(3) edge.
        If points(0).Y >= points(1).Y Then '' deteccion de orientacion
            '' invertida
            '' define path 1
            path1.StartFigure()
            ' Top face: the points(1)-points(2) edge joined to its copy shifted by (dx, -dy).
            path1.AddLine(points(1).X, points(1).Y, points(1).X + dx, points(1).Y - dy)
            path1.AddLine(points(1).X + dx, points(1).Y - dy, points(2).X + dx, points(2).Y - dy)
            path1.AddLine(points(2).X + dx, points(2).Y - dy, points(2).X, points(2).Y)
            path1.CloseFigure()

            Using brush As New LinearGradientBrush(rColor, c1a, c2a, LinearGradientMode.Vertical)
                g.FillPath(brush, path1)
            End Using

            '' define path 2
            path2.StartFigure()
            ' End face at points(2): its far side runs down to points(3).Y at the shifted X, then
            ' back to points(3).
            path2.AddLine(points(2).X, points(2).Y, points(2).X + dx, points(2).Y - dy)
            path2.AddLine(points(2).X + dx, points(2).Y - dy, points(2).X + dx, points(3).Y - dy)
            path2.AddLine(points(2).X + dx, points(3).Y - dy, points(3).X, points(3).Y)
            path2.CloseFigure()


            Using brush As New LinearGradientBrush(rColor, c1a, c2a, LinearGradientMode.Vertical)
                g.FillPath(brush, path2)
            End Using


            ' The front face is painted after the receding faces so it covers any part of them
            ' that overlaps it.
            Using brush As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                g.FillPolygon(brush, points)
            End Using

            ' The whole top face is outlined only when the edge falls to the right or is flatter
            ' than steep; points(1)=(10,50) and points(2)=(50,40) give 40 > 10, so the path is
            ' drawn, while (10,50) and (40,20) give 30 > 30 false, so only the edge line is drawn.
            If points(2).Y > points(1).Y Or Abs(points(1).X - points(2).X) > Abs(points(1).Y - points(2).Y) Then
                g.DrawPath(outlinePen, path1)
            Else
                g.DrawLine(outlinePen, points(1).X, points(1).Y, points(2).X, points(2).Y)
            End If

        Else '' primera


            '' define path 1
            path1.StartFigure()
            path1.AddLine(points(1).X, points(1).Y, points(1).X + dx, points(1).Y - dy)
            path1.AddLine(points(1).X + dx, points(1).Y - dy, points(2).X + dx, points(2).Y - dy)
            path1.AddLine(points(2).X + dx, points(2).Y - dy, points(2).X, points(2).Y)
            path1.CloseFigure()

            Using brush As New LinearGradientBrush(rColor, c1a, c2a, LinearGradientMode.Vertical)
                g.FillPath(brush, path1)
            End Using

            '' define path 2
            path2.StartFigure()
            path2.AddLine(points(2).X, points(2).Y, points(2).X + dx, points(2).Y - dy)
            path2.AddLine(points(2).X + dx, points(2).Y - dy, points(2).X + dx, points(3).Y - dy)
            path2.AddLine(points(2).X + dx, points(3).Y - dy, points(3).X, points(3).Y)
            path2.CloseFigure()


            Using brush As New LinearGradientBrush(rColor, c1a, c2a, LinearGradientMode.Vertical)
                g.FillPath(brush, path2)
            End Using


            '' define path both
            pathboth.StartFigure()
            ' Face along the points(0)-points(3) edge, shifted by (dx, -dy) and closed back at
            ' points(3).
            pathboth.AddLine(points(0).X, points(0).Y, points(0).X + dx, points(0).Y - dy)
            pathboth.AddLine(points(0).X + dx, points(0).Y - dy, points(2).X + dx, points(3).Y - dy)
            pathboth.AddLine(points(2).X + dx, points(3).Y - dy, points(3).X, points(3).Y)
            pathboth.CloseFigure()

            Using brush As New LinearGradientBrush(rColor, c1a, c2a, LinearGradientMode.Vertical)
                g.FillPath(brush, pathboth)
            End Using


            Using brush As New LinearGradientBrush(rColor, c1, c2, LinearGradientMode.Vertical)
                g.FillPolygon(brush, points)
            End Using


        End If

        ' Because of the ElseIf, a segment flagged as both first and last gets only its
        ' points(0)-points(1) edge.
        If blnPrimero Then
            g.DrawLine(outlinePen, points(0).X, points(0).Y, points(1).X, points(1).Y)
        ElseIf blnUltimo Then
            g.DrawLine(outlinePen, points(2).X, points(2).Y, points(3).X, points(3).Y)
        End If

        ' The pen and all three paths are released here; pathboth is disposed even when the first
        ' branch left it empty.
        outlinePen.Dispose()
        path1.Dispose()
        path2.Dispose()
        pathboth.Dispose()
    End Sub
End Class
End Namespace
