' Match kinds numbered by declaration order: Exact 0, Closest 1, Interpolated 2.
Namespace Valrefen.WeatherData
Public Enum WeatherDataMatchFlag
    Exact
    Closest
    Interpolated
End Enum
End Namespace
