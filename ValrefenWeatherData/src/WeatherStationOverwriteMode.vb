' Overwrite choices numbered in declaration order, from None 0 to Prompt 4.
Namespace Valrefen.WeatherData
Public Enum WeatherStationOverwriteMode
    None
    Always
    Never
    OnlyIfNewer
    Prompt
End Enum
End Namespace
