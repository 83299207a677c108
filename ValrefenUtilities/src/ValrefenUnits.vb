''' <summary>
''' Maps each ValrefenUnitType to an abbreviation, a long name and a measurement system through
''' three Shared lookups, on a class that cannot be instantiated. ShortText returns an empty string
''' for an unlisted unit rather than throwing, so a missing case there goes unnoticed. Irradiance
''' and WattsPerSquareMeter share the same texts, "W/m²" and "Watts per Square Meter". UnitsSystem
''' sorts the length units and the illuminance and power-density units into Imperial or Metric.
''' Degrees, radians, temperatures, candela per square meter and Irradiance fall to None, so Celsius
''' reports None even though it has both texts.
''' </summary>
Public NotInheritable Class ValrefenUnits

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the short text from the ValrefenUnits
    ''' </summary>
    Public Shared ReadOnly Property ShortText(units As ValrefenUnitType) As String
        Get
            Select Case units
                Case ValrefenUnitType.Inch
                    Return "in"
                Case ValrefenUnitType.Foot
                    Return "ft"
                Case ValrefenUnitType.Mile
                    Return "mi"
                Case ValrefenUnitType.Millimiter
                    Return "mm"
                Case ValrefenUnitType.Centimeter
                    Return "cm"
                Case ValrefenUnitType.Meter
                    Return "m"
                Case ValrefenUnitType.Kilometer
                    Return "km"
                Case ValrefenUnitType.Degree
                    Return "deg"
                Case ValrefenUnitType.Radian
                    Return "rad"
                Case ValrefenUnitType.Footcandle
                    Return "fc"
                Case ValrefenUnitType.Lux
                    Return "lx"
                Case ValrefenUnitType.CandelaPerSquareMeter
                    Return "cd/m²"
                Case ValrefenUnitType.WattsPerSquareFoot
                    Return "W/ft²"
                Case ValrefenUnitType.WattsPerSquareMeter
                    Return "W/m²"
                Case ValrefenUnitType.Irradiance
                    Return "W/m²"
                Case ValrefenUnitType.Fahrenheit
                    Return "°F"
                Case ValrefenUnitType.Celsius
                    Return "°C"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the long text of the unit type.
    ''' </summary>
    Public Shared ReadOnly Property LongText(units As ValrefenUnitType) As String
        Get
            ' Any unlisted value throws NotImplementedException, so each new ValrefenUnitType
            ' member needs a case here.
            Select Case units
                Case ValrefenUnitType.Inch
                    Return "Inches"
                Case ValrefenUnitType.Foot
                    Return "Feet"
                Case ValrefenUnitType.Mile
                    Return "Miles"
                Case ValrefenUnitType.Millimiter
                    Return "Millimeters"
                Case ValrefenUnitType.Centimeter
                    Return "Centimeters"
                Case ValrefenUnitType.Meter
                    Return "Meters"
                Case ValrefenUnitType.Kilometer
                    Return "Kilometers"
                Case ValrefenUnitType.Degree
                    Return "Degrees"
                Case ValrefenUnitType.Radian
                    Return "Radians"
                Case ValrefenUnitType.Footcandle
                    Return "Footcandles"
                Case ValrefenUnitType.Lux
                    Return "Lux"
                Case ValrefenUnitType.CandelaPerSquareMeter
                    Return "Candela per Square Meter"
                Case ValrefenUnitType.WattsPerSquareFoot
                    Return "Watts per Square Foot"
                Case ValrefenUnitType.WattsPerSquareMeter
                    Return "Watts per Square Meter"
                Case ValrefenUnitType.Irradiance
                    Return "Watts per Square Meter"
                Case ValrefenUnitType.Celsius
                    Return "Celsius"
                Case ValrefenUnitType.Fahrenheit
                    Return "Fahrenheit"
                Case Else
                    Throw New NotImplementedException("Cannot find long unit text for:  " & units.ToString)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the units system of the unit type.
    ''' </summary>
    Public Shared ReadOnly Property UnitsSystem(units As ValrefenUnitType) As UnitsSystem
        Get
            Select Case units
                Case ValrefenUnitType.Inch, ValrefenUnitType.Foot, ValrefenUnitType.Mile, ValrefenUnitType.Footcandle, ValrefenUnitType.WattsPerSquareFoot
                    Return Global.Valrefen.Utilities.UnitsSystem.Imperial
                Case ValrefenUnitType.Centimeter, ValrefenUnitType.Meter, ValrefenUnitType.Millimiter, ValrefenUnitType.Kilometer, ValrefenUnitType.Lux, ValrefenUnitType.WattsPerSquareMeter
                    Return Global.Valrefen.Utilities.UnitsSystem.Metric
                Case Else
                    Return Global.Valrefen.Utilities.UnitsSystem.None
            End Select
        End Get
    End Property
End Class
