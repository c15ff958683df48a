''' <summary>
''' Checks that the angle from the first point to the second starts at zero along +x and grows
''' toward +y through a full turn, exact on the axes and to twelve decimals between them.
''' </summary>
Public Class AngleCalculatorTests

    Private Shared Function Angle(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return AngleCalculator.CalculateAngle(x1, y1, x2, y2)
    End Function

    <Fact>
    Public Sub CalculateAngleCountsFromPlusXTowardPlusY()
        ' The axes.
        Assert.Equal(0.0, Angle(1, 1, 3, 1))
        Assert.Equal(Math.PI / 2, Angle(1, 1, 1, 3))
        Assert.Equal(Math.PI, Angle(1, 1, -1, 1))
        ' Straight down yields 3π/2, not −π/2, so angles stay in [0, 2π).
        Assert.Equal(Math.PI * 3 / 2, Angle(1, 1, 1, -1))
        ' The four quadrants.
        Assert.Equal(Math.PI / 4, Angle(1, 1, 2, 2), 12)
        Assert.Equal(Math.PI * 3 / 4, Angle(1, 1, 0, 2), 12)
        Assert.Equal(Math.PI * 5 / 4, Angle(1, 1, 0, 0), 12)
        Assert.Equal(Math.PI * 7 / 4, Angle(1, 1, 2, 0), 12)
        ' Two identical points.
        Assert.Equal(0.0, Angle(1, 1, 1, 1))
    End Sub

End Class
