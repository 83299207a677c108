' Weather record fields with fixed codes, leaving 6 and 8 through 13 unassigned.
Namespace Valrefen.WeatherData
Public Enum WeatherDataElementType
    DateYear
    DateMonth
    DateDay
    DateHour
    DateMinute
    ValidData
    DewPointTemp = 7
    DirectNormalIrradiance = 14
    DiffuseHorizontalIrradiance = 15
End Enum
End Namespace
