' Builds a Delaunay triangulation by incremental Bowyer–Watson insertion in the x–z plane,
' carrying y along as a height value. AssignData copies the input and sorts it by x, then
' DoTriangulation must be called, and getPoints returns the result as a flat list of vertices,
' three per triangle. Each inserted point removes every triangle whose circumcircle contains it.
' It then keeps the edges that only one removed triangle had and fans new triangles from that
' boundary to the point. A very large seed triangle starts the process, and triangles touching its
' corners are dropped at the end.
Option Explicit On
Option Strict Off

Imports System.Drawing
Imports System.Math

Namespace CrossingChartsLibrary
Public Class DelaunayTriangulation
    ''' <summary>
    ''' Current triangle set; cleared and rebuilt by each DoTriangulation call.
    ''' </summary>
    Private tris As New ArrayList
    ''' <summary>
    ''' Input points sorted by x; stays Nothing until AssignData runs, so DoTriangulation has to
    ''' come after it.
    ''' </summary>
    Private data As ArrayList

    Private Class Point
        Public x As Double
        Public y As Double
        Public z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            '' CrossingCharts.DelaunayTriangulation.Point.New

            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
        ''' <summary>
        ''' Equality looks only at x and z, so two points with the same plane position count as the
        ''' same vertex whatever their y.
        ''' </summary>
        Public Shared Operator =(ByVal p1 As Point, ByVal p2 As Point) As Boolean
            Return (p1.x = p2.x And p1.z = p2.z)
        End Operator
        Public Shared Operator <>(ByVal p1 As Point, ByVal p2 As Point) As Boolean
            Return (p1.x <> p2.x Or p1.z <> p2.z)
        End Operator
    End Class

    Private Class Line
        Public p As Point
        Public q As Point

        Public Sub New(ByVal p1 As Point, ByVal p2 As Point)
            '' CrossingCharts.DelaunayTriangulation.Line.New

            p = p1
            q = p2
        End Sub

        ''' <summary>
        ''' Edges are undirected: the same endpoints in either order compare equal, which is how
        ''' AddSide spots an edge shared by two removed triangles.
        ''' </summary>
        Public Shared Operator =(ByVal l1 As Line, ByVal l2 As Line) As Boolean
            '' CrossingCharts.DelaunayTriangulation.Line.Operator =

            Return (l1.p = l2.p And l1.q = l2.q) Or (l1.p = l2.q And l1.q = l2.p)
        End Operator

        Public Shared Operator <>(ByVal l1 As Line, ByVal l2 As Line) As Boolean
            '' CrossingCharts.DelaunayTriangulation.Line.Operator <>

            Return (l1.p <> l2.p Or l1.q <> l2.q) And (l1.p <> l2.q Or l1.q <> l2.p)
        End Operator

    End Class

    Private Class Triangle
        Public p1 As Point
        Public p2 As Point
        Public p3 As Point

        Public l1 As Line
        Public l2 As Line
        Public l3 As Line

        Public Sub New(ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point)
            '' CrossingCharts.DelaunayTriangulation.Triangle.New

            Me.p1 = p1
            Me.p2 = p2
            Me.p3 = p3
            Me.l1 = New Line(p1, p2)
            Me.l2 = New Line(p2, p3)
            Me.l3 = New Line(p3, p1)
        End Sub

        ''' <summary>
        ''' Circumcircle in the x–z plane, found where the perpendicular bisectors of p1-p2 and
        ''' p2-p3 cross; it is recomputed on every access.
        ''' </summary>
        Public ReadOnly Property Circle() As Circle
            Get
                '' CrossingCharts.DelaunayTriangulation.Triangle.Circle

                Dim x1, y1 As Double
                Dim x2, y2 As Double
                Dim x3, y3 As Double

                x1 = p1.x : y1 = p1.z
                x2 = p2.x : y2 = p2.z
                x3 = p3.x : y3 = p3.z

                Dim x As Double
                Dim y As Double

                Dim ma As Double
                Dim mb As Double
                Dim midX1, midY1 As Double
                Dim midX2, midY2 As Double
                Dim temp As Double

                Dim slope1 As Double
                Dim slope2 As Double

                slope1 = y2 - y1
                slope2 = y3 - y2

                Dim tst1, tst2 As Boolean
                Dim delta As Double
                ' A z difference inside this threshold counts as zero, and the bisector of that
                ' edge is then taken as the vertical line through its midpoint x.
                delta = 1.1920928955078125E-07
                tst1 = slope1 > -delta And slope1 < delta
                tst2 = slope2 > -delta And slope2 < delta

                '' Check for Vertical Slopes
                If tst1 Then
                    ' With all three points at the same z, the centre is placed on that z midway
                    ' between x1 and x2, after x3 replaces one of them in the orderings tested
                    ' when it lies beyond them.
                    If tst2 Then
                        '' the three points are aligned: take the outermost ones
                        If x2 > x1 Then
                            If x3 > x2 Then
                                x2 = x3
                            End If
                        ElseIf x3 < x1 Then
                            x1 = x3
                        End If
                        x = (x1 + x2) * 0.5
                        y = y1
                    Else
                        mb = -(x3 - x2) / slope2
                        midX2 = (x2 + x3) * 0.5
                        midY2 = (y2 + y3) * 0.5
                        x = (x1 + x2) * 0.5
                        y = mb * (x - midX2) + midY2
                    End If
                ElseIf tst2 Then
                    ma = -(x2 - x1) / slope1
                    midX1 = (x1 + x2) * 0.5
                    midY1 = (y1 + y2) * 0.5
                    x = (x2 + x3) * 0.5
                    y = ma * (x - midX1) + midY1
                Else
                    '' slopes of the perpendiculars... Simple -1/m
                    ma = -(x2 - x1) / slope1
                    mb = -(x3 - x2) / slope2
                    midX1 = (x1 + x2) * 0.5
                    midY1 = (y1 + y2) * 0.5
                    midX2 = (x2 + x3) * 0.5
                    midY2 = (y2 + y3) * 0.5
                    ' Solves z = ma(x - midX1) + midY1 = mb(x - midX2) + midY2 for x; p1=(0,0),
                    ' p2=(2,2), p3=(4,0) in (x,z) give ma=-1 and mb=1, centre (2,0) and radius 2.
                    x = (ma * midX1 - mb * midX2 + midY2 - midY1) / (ma - mb)
                    y = ma * (x - midX1) + midY1
                End If


                Dim rX As Double
                Dim rY As Double

                rX = x1 - x
                rY = y1 - y

                temp = Sqrt(rX * rX + rY * rY)

                ' Enlarges the radius by a tiny factor, so a point lying on the circle up to
                ' rounding still counts as inside.
                temp = temp * 1.000000000000001

                Return New Circle(x, y, temp)
            End Get
        End Property

        ''' <summary>
        ''' Circle(p) applies the Circle's default property, so this evaluates Contains(p) on a
        ''' freshly computed circumcircle.
        ''' </summary>
        Public Function ContainsInCircle(ByVal p As Point) As Boolean
            '' CrossingCharts.DelaunayTriangulation.Triangle.ContainsInCircle

            Return Circle(p)
        End Function

    End Class

    Private Class Circle
        Private x As Double
        Private y As Double
        Private radius As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal radius As Double)
            '' CrossingCharts.DelaunayTriangulation.Circle.New

            Me.x = x
            Me.y = y
            Me.radius = radius
        End Sub

        ''' <summary>
        ''' A point is inside when its x–z distance from the centre is at most the radius; y plays
        ''' no part.
        ''' </summary>
        Default Public ReadOnly Property Contains(ByVal p As Point) As Boolean
            Get
                '' CrossingCharts.DelaunayTriangulation.Circle.Contains

                Dim temp1 As Double
                Dim temp2 As Double
                Dim distance As Double

                temp1 = p.x - x
                temp2 = p.z - y
                distance = Sqrt(temp1 * temp1 + temp2 * temp2)

                Return (distance <= radius)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Counts each distinct edge of the removed triangles; ay returns the edges seen exactly once,
    ''' which outline the hole left by the removal.
    ''' </summary>
    Private Class SideList
        Private list As ArrayList

        Private Class UniqueSide
            Public side As Line
            Public count As Integer
            Public Sub New(ByVal value As Line)
                '' CrossingCharts.DelaunayTriangulation.SideList.UniqueSide.New

                side = value
                count = 1
            End Sub
        End Class

        Public Sub New()
            '' CrossingCharts.DelaunayTriangulation.SideList.New

            list = New ArrayList
        End Sub

        Public ReadOnly Property ay() As ArrayList
            Get
                '' CrossingCharts.DelaunayTriangulation.SideList.ay

                Dim tempList As New ArrayList

                Dim u As UniqueSide
                For Each u In list
                    If u.count = 1 Then
                        tempList.Add(u.side)
                    End If
                Next

                Return tempList
            End Get
        End Property

        ''' <summary>
        ''' A linear search finds an equal edge and only increments its count; nothing is assigned
        ''' to the return value, so the Integer result is always 0.
        ''' </summary>
        Public Function AddSide(ByVal value As Line) As Integer
            Dim u As UniqueSide

            For Each u In list
                If u.side = value Then
                    u.count += 1
                    Exit Function
                End If
            Next

            list.Add(New UniqueSide(value))
        End Function

    End Class

    Public Sub New()
        '' CrossingCharts.DelaunayTriangulation.New

    End Sub

    ''' <summary>
    ''' Orders points by x alone, so points are inserted from left to right.
    ''' </summary>
    Private Class compareX
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            '' CrossingCharts.DelaunayTriangulation.compareX.Compare

            Return CType(x, Point).x.CompareTo(CType(y, Point).x)
        End Function
    End Class

    ''' <summary>
    ''' Each entry must be a Double array with at least three elements, read as x, y and z; the
    ''' points are copied, so later sorting leaves the caller's list in its own order.
    ''' </summary>
    Public Sub AssignData(ByVal data As ArrayList)
        Dim temp As compareX
        Me.data = New ArrayList

        Me.data.Clear()

        Dim t As Double()
        For Each t In data
            Me.data.Add(New Point(t(0), t(1), t(2)))
        Next
        temp = New compareX
        Me.data.Sort(temp)
    End Sub

    Public Sub DoTriangulation()
        ' Seed triangle corners a million units out; inputs must lie well inside this triangle to
        ' be enclosed.
        Dim p1 As New Point(-1000000, 0, -1000000)
        Dim p2 As New Point(1000000, 0, -1000000)
        Dim p3 As New Point(0, 0, 1000000)

        Dim st As SideList
        Dim i As Integer
        Dim t As Triangle
        Dim first As New Triangle(p1, p2, p3)

        tris.Clear()
        tris.Add(first)

        For Each po As Point In data
            '' Find all the triangles that are no longer valid due to the insertion
            i = 0
            st = New SideList
            ' The index moves on only when nothing was removed, because Remove shifts the later
            ' items down into the current slot.
            While (i < tris.Count)
                t = CType(tris.Item(i), Triangle)

                If (t.ContainsInCircle(po)) Then
                    st.AddSide(t.l1)
                    st.AddSide(t.l2)
                    st.AddSide(t.l3)
                    tris.Remove(t)
                Else
                    i = i + 1
                End If
            End While

            '' Create new triangles for the point
            Dim l As Line

            ' One new triangle per boundary edge, each closing at the inserted point.
            For Each l In st.ay
                tris.Add(New Triangle(l.p, l.q, po))
            Next
        Next

        '' Remove all triangles that contain one of the original 3 vertices.
        i = 0
        ' Drops every triangle that still uses a seed corner, compared by x and z, so an input
        ' point sitting exactly on a corner is dropped with it.
        While (i < tris.Count)
            t = CType(tris.Item(i), Triangle)

            If (t.p1 = first.p1 Or
            t.p1 = first.p2 Or
            t.p1 = first.p3 Or
            t.p2 = first.p1 Or
            t.p2 = first.p2 Or
            t.p2 = first.p3 Or
            t.p3 = first.p1 Or
            t.p3 = first.p2 Or
            t.p3 = first.p3) Then
                tris.Remove(t)
            Else
                i = i + 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Flattens the triangles into {x, y, z} Double arrays, three consecutive entries per triangle
    ''' in list order; empty until DoTriangulation has run.
    ''' </summary>
    Public ReadOnly Property getPoints() As ArrayList
        Get
            Dim retArr As New ArrayList
            For Each t As Triangle In tris
                retArr.Add(New Double() {t.p1.x, t.p1.y, t.p1.z})
                retArr.Add(New Double() {t.p2.x, t.p2.y, t.p2.z})
                retArr.Add(New Double() {t.p3.x, t.p3.y, t.p3.z})
            Next

            Return retArr
        End Get
    End Property
End Class
End Namespace
