Public Enum UnitsSystem
	None
	Imperial
	Metric
End Enum

Public Enum TriResult
	None
	Succeeded
	Failed
End Enum

   ''' <summary>
   ''' Low is -1, so Default is 0 and High is 1. Stored or compared values depend on these numbers.
   ''' </summary>
   Public Enum RegionLayoutCalculationDepth
       Low = -1
       [Default]
       High
   End Enum

   ''' <summary>
   ''' Subtract is 4, not 3. Keep this value wherever it is stored or compared.
   ''' </summary>
   Public Enum SurfaceBooleanOperation
       [And]
       [Or]
       [Xor]
       Subtract = 4
   End Enum

   Public Enum ValrefenMetric
       None

       ''' <summary>
       ''' A plural quantity of identical units.
       ''' </summary>
       Quantity

       ''' <summary>
       ''' Luminous flux per unit area.
       ''' </summary>
       Illuminance

       ''' <summary>
       ''' Light emitted, transmitted or reflected per unit area.
       ''' </summary>
       Exitance

       ''' <summary>
       ''' Luminous intensity per unit area.
       ''' </summary>
       Luminance

       ''' <summary>
       ''' Electric power consumed per unit area of illumination.
       ''' </summary>
       LightingPowerDensity
   End Enum

   Public Enum ValrefenUnitType
       None
       Miles
       Feet
       Inches
       Kilometers
       Meters
       Centimeters
       Millimeters
       Degrees
       Radians
       Footcandles
       Lux
       Luminance
       WattsPerSquareFoot
	WattsPerSquareMeter
	Bytes
	Kilobytes
	Megabytes
	Gigabytes
	Terabytes
	Petabytes
	Exabytes
	Zettabytes
	Yottabytes
	Irradiance
	Celsius
	Fahrenheit
	' Older names still used by ValrefenUnits, NumericExtensions and the weather forms.
	Inch = Inches
	Foot = Feet
	Mile = Miles
	Millimiter = Millimeters
	Centimeter = Centimeters
	Meter = Meters
	Kilometer = Kilometers
	Degree = Degrees
	Radian = Radians
	Footcandle = Footcandles
	CandelaPerSquareMeter = Luminance
	Terrabytes = Terabytes
	Distance = Miles
End Enum

''' <summary>
''' Values are explicit, so stored numbers keep their meaning if members are reordered.
''' </summary>
Public Enum LightLossFactorType
	None = 0
	TemperatureFactor = 1
	VoltageFactor = 2
	BallastFactor = 3
	LampTiltFactor = 4
	SurfaceDirtDepreciation = 5
	LampLumenDepreciation = 6
       LuminaireDirtDepreciation = 7
   End Enum

   ''' <summary>
   ''' Each value matches the fraction in its name, for example ThirdSpacing is 3. No member has
   ''' the value 1.
   ''' </summary>
   <ComponentModel.TypeConverter(GetType(EnumLocalizationConverter))>
   Public Enum StaggerSpacing
       None = 0
       HalfSpacing = 2
       ThirdSpacing = 3
       FourthSpacing = 4
       FifthSpacing = 5
       SixthSpacing = 6
   End Enum

   Public Enum StatisticType
       None
       Average
       Minimum
       Maximum
       AvgMinRatio
       MinAvgRatio
       AvgMaxRatio
       MaxAvgRatio
       MaxMinRatio
       MinMaxRatio
   End Enum

   <ComponentModel.TypeConverter(GetType(EnumLocalizationConverter))>
   Public Enum DisplayPrecisionMode
       None
       Automatic = 1
       FixedDecimals = 2
       SignificantFigures = 3
   End Enum

''' <summary>
''' Values run -1, 0, 1, the same numbers as TooLow, Equal and TooHigh in CriterionResult.
''' </summary>
Public Enum CriterionMode
       Minimum = -1
       Target
       Maximum
End Enum

Public Enum CriterionResult
       TooLow = -1
       Equal
       TooHigh
   End Enum

   Public Enum CalcPointsMode
       [Default]
       Emergency
   End Enum
