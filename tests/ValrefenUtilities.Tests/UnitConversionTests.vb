Imports System.ComponentModel

Public Class UnitConversionTests

    <Fact>
    Public Sub Lengths_ConvertAcrossSystems()
        ' The third argument asks for equality to ten decimal places, so rounding in the
        ' conversion factors cannot fail an exact comparison.
        Assert.Equal(0.3048, ValrefenUnitConversion.ToMeters(1, ValrefenUnitType.Feet), 10)
        Assert.Equal(1, ValrefenUnitConversion.ToFeet(12, ValrefenUnitType.Inch), 10)
        Assert.Equal(1.609344, ValrefenUnitConversion.ToKilometers(1, ValrefenUnitType.Miles), 10)
        Assert.Equal(1, ValrefenUnitConversion.ToMiles(1.609344, ValrefenUnitType.Kilometers), 10)
        ' Lux is not a length, so a length conversion throws instead of returning a number.
        Assert.Throws(Of InvalidOperationException)(Function() ValrefenUnitConversion.ToFeet(1, ValrefenUnitType.Lux))
    End Sub

    <Fact>
    Public Sub UnitTexts_UseTheUnitType()
        Assert.Equal("ft", ValrefenUnits.ShortText(ValrefenUnitType.Feet))
        Assert.Equal(UnitsSystem.Metric, ValrefenUnits.UnitsSystem(ValrefenUnitType.Kilometers))
        Assert.Equal("1.5 TB", 1.5.ToByteString(ValrefenUnitType.Terrabytes))
        ' 0.5 MB is shown as 0.5 × 1024 = 512 KB, so the text steps down to the smaller unit
        ' instead of printing a fraction.
        Assert.Equal("512 KB", 0.5.ToByteString(ValrefenUnitType.Megabytes))
    End Sub

    <Fact>
    Public Sub EnumConverter_ShowsTheResourceText()
        ' TypeDescriptor returns the converter attached to the enum type, and the test expects it
        ' to work in both directions between members and spaced display text.
        Dim converter = TypeDescriptor.GetConverter(GetType(DisplayPrecisionMode))
        Assert.Equal("Fixed Decimals", converter.ConvertToString(DisplayPrecisionMode.FixedDecimals))
        Assert.Equal(DisplayPrecisionMode.SignificantFigures, converter.ConvertFromString("Significant Figures"))
    End Sub
End Class
