''' <summary>
''' Converts lengths, areas and angles between units. Lengths go through feet (imperial) and
''' meters (metric); only FeetToMeters and MetersToFeet cross the two systems.
''' </summary>
Public Module ValrefenUnitConversion

    Public Function ToRadians(ByVal degrees As Double) As Double
        Return degrees * ValrefenUnitConversionFactors.DegreesToRadians
    End Function

    Public Function ToDegrees(ByVal radians As Double) As Double
        Return radians * ValrefenUnitConversionFactors.RadiansToDegrees
    End Function

    ''' <summary>
    ''' Converts square meters to square feet.
    ''' </summary>
    Public Function ToSquareFeet(ByVal value As Double) As Double
        Return value * ValrefenUnitConversionFactors.SquareMetersToSquareFeet
    End Function

    ''' <summary>
    ''' Converts square feet to square meters.
    ''' </summary>
    Public Function ToSquareMeters(ByVal value As Double) As Double
        Return value * ValrefenUnitConversionFactors.SquareFeetToSquareMeters
    End Function

    Public Function ToFeet(ByVal value As Double, ByVal units As ValrefenUnitType) As Double
        Select Case units
            Case ValrefenUnitType.Inches
                Return value * ValrefenUnitConversionFactors.InchesToFeet
            Case ValrefenUnitType.Feet
                Return value
            Case ValrefenUnitType.Miles
                Return value * ValrefenUnitConversionFactors.MilesToFeet
            Case ValrefenUnitType.Millimeters, ValrefenUnitType.Centimeters, ValrefenUnitType.Meters, ValrefenUnitType.Kilometers
                Return ToMeters(value, units) * ValrefenUnitConversionFactors.MetersToFeet
            Case Else
                Throw New InvalidOperationException("Cannot convert units to feet:  " & units.ToString())
        End Select
    End Function

    Public Function ToMeters(ByVal value As Double, ByVal units As ValrefenUnitType) As Double
        Select Case units
            Case ValrefenUnitType.Millimeters
                Return value * ValrefenUnitConversionFactors.MillimetersToMeters
            Case ValrefenUnitType.Centimeters
                Return value * ValrefenUnitConversionFactors.CentimetersToMeters
            Case ValrefenUnitType.Meters
                Return value
            Case ValrefenUnitType.Kilometers
                Return value * ValrefenUnitConversionFactors.KilometersToMeters
            Case ValrefenUnitType.Inches, ValrefenUnitType.Feet, ValrefenUnitType.Miles
                Return ToFeet(value, units) * ValrefenUnitConversionFactors.FeetToMeters
            Case Else
                Throw New InvalidOperationException("Cannot convert units to meters:  " & units.ToString())
        End Select
    End Function

    Public Function ToMiles(ByVal value As Double, ByVal units As ValrefenUnitType) As Double
        If units = ValrefenUnitType.Miles Then Return value
        Return ToFeet(value, units) * ValrefenUnitConversionFactors.FeetToMiles
    End Function

    Public Function ToKilometers(ByVal value As Double, ByVal units As ValrefenUnitType) As Double
        If units = ValrefenUnitType.Kilometers Then Return value
        Return ToMeters(value, units) * ValrefenUnitConversionFactors.MetersToKilometers
    End Function
End Module
