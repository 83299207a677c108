' Site fields numbered 0 to 4, plus a combined latitude-longitude code at 200.
Namespace Valrefen.WeatherData
Public Enum WeatherSiteElementType
    SiteIndex
    Name
    Latitude
    Longitude
    WeatherStationIndex
    LatitudeAndLongitude = 200
End Enum

End Namespace
