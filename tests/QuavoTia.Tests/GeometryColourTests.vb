Imports QuavoTia

Public Class GeometryColourTests

    Private ReadOnly calc As New utilities()

    <Fact>
    Public Sub Geometry_helpers()
        Assert.Equal(13.0, calc.CalcDistance(0, 0, 0, 3, 4, 12))
        Assert.Equal(90.0, calc.CalcAngleBetween(0, 0, 0, 1, 0, 0, 0, 1, 0), 4)
        Dim area, perimeter As Single
        calc.CalcArea({0.0, 0, 2, 2, 0}, {0.0, 0, 0, 1, 1}, area, perimeter)
        Assert.Equal(2.0F, area)
        Assert.Equal(6.0F, perimeter)
        Dim orient, orientRad, tilt, length As Single
        calc.CalcOrientTilt(0, 0, 0, -1, 1, 0, orient, orientRad, tilt, length)
        Assert.Equal({135.0F, 90.0F, 1.414F}, {orient, tilt, length})
        Dim aimX, aimY, aimZ As Double
        calc.CalcAimPt(0, 0, 10, 90, 45, aimX, aimY, aimZ)
        Assert.Equal({0.0, 10.0, 0.0}, {aimX, aimY, aimZ})
        Assert.Equal(17.0, calc.CalcTotalLength({0.0, 0, 3, 3}, {0.0, 0, 4, 4}, {0.0, 0, 0, 12}))
    End Sub

    <Fact>
    Public Sub Colour_components_and_reflectance()
        Dim r, g, b As Integer
        calc.RGBValues(660510, r, g, b)
        Assert.Equal({30, 20, 10}, {r, g, b})
        Dim red, green, blue As Single
        calc.RGBComponents(255 + 51 * 256, red, green, blue)
        Assert.Equal({1.0F, 0.2F, 0.0F}, {red, green, blue})
        Dim reflectance As Single
        calc.Reflectance(255, reflectance)
        Assert.Equal(0.21F, reflectance)
        calc.Reflectance(&HFFFFFF, reflectance)
        Assert.Equal(1.0F, reflectance)
        Assert.Equal(0.5F, calc.MaxTrans(0.5, 0.5, 0.5))
    End Sub

End Class
