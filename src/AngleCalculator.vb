''' <summary>
''' Returns the direction of the vector from (x1, y1) to (x2, y2) in radians, counterclockwise from
''' the positive x axis, in the range 0 to under 2π.
''' </summary>
Public Class AngleCalculator

    Public Shared Function CalculateAngle(ByVal x1, ByVal y1, ByVal x2, ByVal y2)
        ' Differences under 0.000001 count as zero, so near-vertical vectors snap to π/2 or 3π/2.
        If Math.Abs(x2 - x1) < 0.000001 Then
            If y2 - y1 > 0 Then
                Return Math.PI / 2
            End If

            If y2 - y1 < 0 Then
                Return Math.PI / 2 * 3
            End If
        Else
            If Math.Abs(y2 - y1) < 0.000001 Then
                If x2 - x1 > 0 Then
                    Return 0.0
                End If
                If x2 - x1 < 0 Then
                    Return Math.PI
                End If
            Else
                If x2 - x1 > 0 And y2 - y1 > 0 Then     ' 第一象限
                    Return Math.Atan((y2 - y1) / (x2 - x1))
                End If

                If x2 - x1 < 0 And y2 - y1 > 0 Then     ' 第二象限
                    ' Example: dx = -1 and dy = 1 give Atan(-1) = -π/4, so the result is π - π/4 =
                    ' 3π/4.
                    Return Math.PI - Math.Abs(Math.Atan((y2 - y1) / (x2 - x1)))
                End If

                If x2 - x1 < 0 And y2 - y1 < 0 Then     ' 第三象限
                    Return Math.PI + Math.Atan((y2 - y1) / (x2 - x1))
                End If

                If x2 - x1 > 0 And y2 - y1 < 0 Then     ' 第四象限
                    Return Math.PI * 2 - Math.Abs(Math.Atan((y2 - y1) / (x2 - x1)))
                End If
            End If
        End If
        ' Reached when both points coincide within the tolerance.
        Return 0.0
    End Function


End Class
