' Search outcome codes, where MatchNotFound is -1, which makes MatchFound 0.
Namespace Valrefen.WeatherData
Public Enum SearchResultFlag
    MatchNotFound = -1
    MatchFound
    Closest
    Interpolated
End Enum
End Namespace
