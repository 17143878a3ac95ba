' Provides a small three-component Double vector for geometry: subtraction, a cross product
' through the * operator, normalisation, and projection to a PointF that drops z. Each operator
' and Norm returns a new instance, so the operands are never modified.
Option Explicit On
Option Strict On
Imports System.Math

Namespace CrossingChartsLibrary
Friend Class Vector
    '' CrossingCharts.Vector

    Private _x, _y, _z As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        '' CrossingCharts.Vector.New

        _x = x
        _y = y
        _z = z
    End Sub

    Public Property x() As Double
        Get
            '' CrossingCharts.Vector.x

            x = _x
        End Get
        Set(ByVal Value As Double)
            '' CrossingCharts.Vector.x

            _x = Value
        End Set
    End Property

    Public Property y() As Double
        Get
            '' CrossingCharts.Vector.y

            y = _y
        End Get
        Set(ByVal Value As Double)
            '' CrossingCharts.Vector.y

            _y = Value
        End Set
    End Property

    Public Property z() As Double
        Get
            '' CrossingCharts.Vector.z

            z = _z
        End Get
        Set(ByVal Value As Double)
            '' CrossingCharts.Vector.z

            _z = Value
        End Set
    End Property

    ''' <summary>
    ''' Drops z and narrows x and y to Single.
    ''' </summary>
    Public Function toPointF() As PointF
        '' CrossingCharts.Vector.toPointF

        Return New PointF(CSng(_x), CSng(_y))
    End Function

    Public Shared Operator -(ByVal v1 As Vector, ByVal v2 As Vector) As Vector
        '' CrossingCharts.Vector.Operator -

        Return New Vector(v1.x - v2.x, v1.y - v2.y, v1.z - v2.z)
    End Operator

    ''' <summary>
    ''' Cross product, not a component-wise product: (1,0,0) * (0,1,0) gives (0,0,1).
    ''' </summary>
    Public Shared Operator *(ByVal v1 As Vector, ByVal v2 As Vector) As Vector
        '' CrossingCharts.Vector.Operator *

        Return New Vector(v1.y * v2.z - v1.z * v2.y, v2.x * v1.z - v2.z * v1.x, v1.x * v2.y - v1.y * v2.x)
    End Operator

    ''' <summary>
    ''' Divides each component by the Euclidean length; for a zero vector, Double division 0/0
    ''' yields NaN components instead of throwing.
    ''' </summary>
    Public Function Norm() As Vector
        '' CrossingCharts.Vector.Norm

        Dim len As Double = Sqrt(_x * _x + _y * _y + _z * _z)
        Return New Vector(_x / len, _y / len, _z / len)
    End Function

End Class
End Namespace
