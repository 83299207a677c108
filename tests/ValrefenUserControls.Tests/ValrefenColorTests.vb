''' <summary>
''' The colour model of the colour chooser: RGB bytes beside HSL bytes on the wheel's 0..239 scale.
''' </summary>
Public Class ValrefenColorTests

    <Fact>
    Public Sub RgbAndHsl_ConvertBothWays()
        Dim color As New ValrefenColor()
        color.SetRgb(255, 0, 0)
        Assert.Equal({0, 239, 120}, {CInt(color.HueByte), CInt(color.SaturationByte), CInt(color.LuminanceByte)})

        color.SetHsl(0, 239, 180)
        Assert.Equal(Drawing.Color.FromArgb(255, 129, 129).ToArgb(), color.Color.ToArgb())
        Assert.Equal(color.Color.ToArgb(), color.HslColor.ToArgb())

        ' A grey has hue and saturation 0, which switches the wheel to its grey scale.
        color.SetRgb(128, 128, 128)
        Assert.Equal({0, 0}, {CInt(color.HueByte), CInt(color.SaturationByte)})
        Assert.Equal(Drawing.Color.White.ToArgb(), ValrefenColor.PrimaryColor(0, 0, 239).ToArgb())
        Assert.Equal(Drawing.Color.FromArgb(255, 0, 0).ToArgb(), ValrefenColor.PrimaryColor(0, 239, 239).ToArgb())
    End Sub

    <Fact>
    Public Sub Reflectance_ScalesTheColourUpToItsMaximum()
        Dim color As New ValrefenColor()
        color.SetHsl(0, 239, 60)
        Dim hue = color.HueByte
        color.Reflectance = 0.1
        Assert.Equal(0.1, color.Reflectance, 2)
        Assert.Equal(hue, color.HueByte)

        color.Reflectance = 0.9
        Assert.Equal(0.2126, color.Reflectance, 4)
        Assert.Equal(0.2126, color.MaxRgbReflectance, 4)

        Dim white As New ValrefenColor(1.0, 1.0, 1.0)
        Assert.Equal(0.99, white.Reflectance)
        Dim black As New ValrefenColor()
        black.Reflectance = 0.5
        Assert.Equal(0.5, black.Reflectance, 2)
    End Sub
End Class
