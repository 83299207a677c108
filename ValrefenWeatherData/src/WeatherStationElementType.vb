' Station fields numbered in declaration order, from Keyword 0 to Elevation 9.
Namespace Valrefen.WeatherData
Public Enum WeatherStationElementType
    Keyword
    City
    State
    Country
    Source
    StationIndex
    Latitude
    Longitude
    TimeZone
    Elevation
End Enum
End Namespace
