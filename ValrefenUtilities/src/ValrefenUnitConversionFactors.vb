''' <summary>
''' Unit conversion factors.
''' </summary>
Public Class ValrefenUnitConversionFactors

    Public Const FeetToInches As Double = 12

    Public Const InchesToFeet As Double = 1 / 12

    Public Const MilesToFeet As Double = 5280

    Public Const FeetToMiles As Double = 1 / 5280

    Public Const MetersToKilometers As Double = 1 / 1000

    Public Const KilometersToMeters As Double = 1000

    Public Const MetersToCentimeters As Double = 100

    Public Const CentimetersToMeters As Double = 1 / 100

    Public Const MetersToMillimeters As Double = 1000

    Public Const MillimetersToMeters As Double = 1 / 1000

    Public Const CentimetersToMillimeters As Double = 10

    Public Const MillimetersToCentimeters As Double = 1 / 10

    ''' <summary>
    ''' Inches to centimeters (in/cm)
    ''' </summary>
    Public Const InchesToCentimeters As Double = 2.54

    ''' <summary>
    ''' Centimeters to inches (cm/in)
    ''' </summary>
    Public Const CentimetersToInches As Double = 0.39370078740157477

    ''' <summary>
    ''' Feet to meters (ft/m)
    ''' </summary>
    Public Const FeetToMeters As Double = 0.3048

    ''' <summary>
    ''' Meters to feet (m/ft)
    ''' </summary>
    Public Const MetersToFeet As Double = 3.280839895013123

    ''' <summary>
    ''' Area factors are the squared length factors: 0.3048 × 0.3048 = 0.09290304.
    ''' </summary>
    Public Const SquareFeetToSquareMeters As Double = 0.09290304

    Public Const SquareMetersToSquareFeet As Double = 10.763910416709722

    ''' <summary>
    ''' Volume factors are the cubed length factors: 0.3048³ ≈ 0.0283168.
    ''' </summary>
    Public Const CubicFeetToCubicMeters As Double = 0.028316846592000004

    Public Const CubicMetersToCubicFeet As Double = 35.314666721488585

    ''' <summary>
    ''' This is 180/π, and DegreesToRadians is π/180.
    ''' </summary>
    Public Const RadiansToDegrees As Double = 57.29577951308232

    Public Const DegreesToRadians As Double = 0.017453292519943295

    ''' <summary>
    ''' A footcandle is one lumen per square foot, so this equals SquareMetersToSquareFeet, and
    ''' LuxToFootcandles equals SquareFeetToSquareMeters.
    ''' </summary>
    Public Const FootcandlesToLux As Double = 10.763910416709722


    ''' <summary>
    ''' Lux to Footcandles (lx/fc)
    ''' </summary>
    Public Const LuxToFootcandles As Double = 0.09290304
End Class
