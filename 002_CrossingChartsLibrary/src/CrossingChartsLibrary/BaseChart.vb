' Declares an empty public chart class with no members.
Option Explicit On
Option Strict On

Namespace CrossingChartsLibrary
Public Class BaseChart
    '' CrossingCharts.BaseChart

End Class
End Namespace
