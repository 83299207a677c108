Imports Valrefen.Core

Namespace Valrefen.WeatherData
    Partial Public Class WeatherData
        ''' <summary>
        ''' The moment of the annual daylight year (Valrefen.Core) the record stands for: its month,
        ''' day, hour and minute; an hour of 24 carries over into the next day.
        ''' </summary>
        Public ReadOnly Property DaylightingSample As DaylightSample
            Get
                Return New DaylightSample(Month, Day, Hour, Minute)
            End Get
        End Property
    End Class
End Namespace
