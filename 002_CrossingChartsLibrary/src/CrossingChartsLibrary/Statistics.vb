' Fits a least-squares straight line through the array items of a series and returns it as a
' Trendline running from the smallest to the largest x.
Namespace CrossingChartsLibrary
    Public Class Statistics
        Public Shared Function CalculateLinearRegression2D(ByVal values As ArrayList) As Trendline
            Dim a, b, sum_xx, sum_xy, sum_x, sum_y, min_x, max_x As Double
            Dim nCountedValues As Integer = 0
            For Each valuePair As Object In values
                ' Only array items count, with element 0 as x and element 1 as y; plain values and
                ' Nothing are skipped.
                If TypeOf (valuePair) Is Array Then
                    a = valuePair(0)
                    b = valuePair(1)
                    sum_x += a
                    sum_y += b
                    sum_xy += (a * b)
                    sum_xx += (a * a)
                    nCountedValues += 1
                    If nCountedValues = 1 Then
                        min_x = a
                        max_x = a
                    Else
                        If a < min_x Then
                            min_x = a
                        End If
                        If a > max_x Then
                            max_x = a
                        End If
                    End If
                End If
            Next

            Dim trndln As New Trendline
            ' Example: the points (0,1), (1,3) and (2,5) give sums of 3, 9, 13 and 5, so b = 12/6
            ' = 2 and a = 1. With no array items, or the same x everywhere, the denominator is 0
            ' and the Double division gives NaN or Infinity.
            trndln.b = (nCountedValues * sum_xy - sum_x * sum_y) / (nCountedValues * sum_xx - sum_x * sum_x)
            trndln.a = (sum_y - trndln.b * sum_x) / nCountedValues

            trndln.x1 = min_x
            trndln.y1 = trndln.b * trndln.x1 + trndln.a

            trndln.x2 = max_x
            trndln.y2 = trndln.b * trndln.x2 + trndln.a

            Return trndln
        End Function
    End Class

    ''' <summary>
    ''' a is the intercept and b the slope; (x1, y1) and (x2, y2) are the line's end points.
    ''' </summary>
    Public Class Trendline
        Public a, b, x1, y1, x2, y2 As Double
    End Class
End Namespace
