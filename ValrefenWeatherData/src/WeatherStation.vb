Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports Valrefen.Utilities

Namespace Valrefen.WeatherData
    ''' <summary>
    ''' Defines a weather station that is referenced against a shared site.
    ''' </summary>
    ''' <remarks>The DLL interface exposes these weather stations as objects. </remarks>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <DataContract([Namespace]:="")>
    Public Class WeatherStation

        ''' <summary>
        '''     Gets or sets the name of the file where station data are located.
        ''' </summary>
        <DataMember()>
        Public Property FileName As String

        ''' <summary>
        '''     Gets or sets the description of weather station. 
        ''' </summary>
        <DataMember()>
        Public Property Description As String

        ''' <summary>
        '''     Returns the name of the weather station according to the following rules:
        '''     1. If <see cref="Description" /> is not empty, the return value is <see cref="Description" />.
        '''     2. If <see cref="Index" /> is greater than 0 and <see cref="City" />, <see cref="State" /> and <see cref="Country"/> are not empty, then the returned value is "the city, state, country (the index)"
        '''     3. Othervise, the returned value is <see cref="FileName"/>. This is intended for unrecognized files and solar related data.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                ' A Description that is either Nothing or empty counts as absent, and the other
                ' rules apply.
                If String.IsNullOrEmpty(Description) Then
                    ' Index must be positive, and all three location parts are required. Otherwise
                    ' the name falls back to FileName, which can itself be Nothing.
                    If Index > 0 AndAlso
                       Not String.IsNullOrEmpty(City) AndAlso
                       Not String.IsNullOrEmpty(State) AndAlso
                       Not String.IsNullOrEmpty(Country) Then
                        ' For example, "Springfield, IL, USA (3)".
                        Return String.Format("{0}, {1}, {2} ({3})", City, State, Country, Index)
                    Else
                        Return FileName
                    End If
                Else
                    Return Description
                End If
            End Get
        End Property

        ''' <summary>
        '''     Not a real validity test on the weather data contained in this station. The purpose of this flag
        '''     is to invalidate a station to avoid its further processing. The flag is then stored in the underlying database
        '''     in order to avoid the test of the weather data every time the database is loaded.
        ''' </summary>
        <DataMember()>
        Public Property IsValid As Boolean

        ''' <summary>
        '''     Gets or sets an index that used to determine the uniqueness of this station among others stations that participate in 
        '''     the current simulation/application run.
        ''' </summary>
        ''' <remarks>
        '''     Thus a single station referenced <see cref="WeatherData">WeatherData</see> as a group of stations would have its own index
        '''     in each station within the group.
        ''' </remarks>
        <DataMember()>
        Public Property Index As Integer

        ''' <summary>
        '''     Gets or sets the name of the city where this station is located.
        ''' </summary>
        Public Property City As String

        ''' <summary>
        '''     Gets or sets the name of the state which city is located in.
        ''' </summary>
        Public Property State As String

        ''' <summary>
        '''     Gets or sets the country where the state is located in.
        ''' </summary>
        Public Property Country As String

        ''' <summary>
        ''' The serialized member is the backing field, renamed so that the stored name matches the
        ''' property.
        ''' </summary>
        <DataMember(Name:="Latitude")>
        Private _Latitude As Double

        ''' <summary>
        '''     Gets or sets the latitude of this weather station in decimal degrees. The value is rounded to
        '''     3 digits after the decimal point.
        ''' </summary>
        Public Property Latitude As Double
            Get
                Return _Latitude
            End Get
            Set(value As Double)
                ' Only values assigned through this setter are rounded. For example, 45.12345 is
                ' stored as 45.123, and exact midpoints move away from zero. Deserialization
                ' writes the field directly and skips this rounding.
                _Latitude = Math.Round((value), 3, MidpointRounding.AwayFromZero)
            End Set
        End Property

        ''' <summary>
        '''     Gets the latitude as a string where the decimal value is appended with "N" for positive values or "S" for negative values.
        '''     It takes into account the sign of the latitude value.
        ''' </summary>
        Public ReadOnly Property LatitudeText() As String
            Get

                ' Zero counts as north. The sign is dropped in favour of the letter, e.g. -12.5
                ' gives "12.5 S". The number is formatted with the current culture.
                Return If(_Latitude < 0,
                          String.Format("{0} S", Math.Abs(_Latitude)),
                          String.Format("{0} N", _Latitude))
            End Get
        End Property

        <DataMember(Name:="Longitude")>
        Private _Longitude As Double

        ''' <summary>
        '''     Gets or sets the longitude of this weather station in decimal degrees. The value is rounded to 3 digits
        '''     after the decimal point.
        ''' </summary>
        Public Property Longitude As Double
            Get
                Return _Longitude
            End Get
            Set(value As Double)
                ' Rounds the same way as Latitude. Values restored by deserialization are not
                ' rounded here.
                _Longitude = Math.Round((value), 3, MidpointRounding.AwayFromZero)

            End Set
        End Property
        ''' <summary>
        '''     Gets the longitude as a string where the decimal value is appended with "W" for positive values or "E" for negative values.
        '''     It takes into account the sign of the longitude value.
        ''' </summary>
        Public ReadOnly Property LongitudeText() As String
            Get
                ' Stored longitudes are positive west. Zero counts as west, and -77.25 gives "77.25 E". The number is formatted with
                ' the current culture.
                Return If(_Longitude < 0,
                          String.Format("{0} E", Math.Abs(_Longitude)),
                          String.Format("{0} W", _Longitude))
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the weather station time zone relative to GMT.
        ''' </summary>
        Public Property TimeZone As Integer

        ''' <summary>
        '''     Gets the approximate distance in miles from this weather station to the site specified
        '''     in <see cref="Site" /> property. If the <see cref="Site">Site</see> property is  null (nothing)
        '''     then the method returns 0 (i.e. this station is the site).
        ''' </summary>
        ''' <returns>The distance in miles from this weather station to the site</returns>
        ''' <remarks>
        '''     This method uses the haversine algorithm.
        ''' </remarks>
        Public ReadOnly Property DistanceFromSite As Double
            Get
                ' Site is shared by every station. With no site set, every station reports 0, and
                ' the text shows "0.00 mi (0.00 km)".
                If Site Is Nothing Then
                    Return 0
                End If

                ' Mean Earth radius in kilometres, converted once so that r, and so d, are in
                ' miles (about 3958.76 mi).
                Dim r As Double = ValrefenUnitConversion.ToMiles(6371.009, ValrefenUnitType.Kilometers)
                Dim latDistance As Double = Site.Latitude - Latitude
                Dim lonDistance As Double = Site.Longitude - Longitude

                ' a is the haversine of the central angle. Both differences are halved, then sined
                ' and squared, so which point is subtracted from which does not change the result.
                Dim a As Double = Math.Pow(Math.Sin(ValrefenUnitConversion.ToRadians(latDistance) / 2), 2) +
                                  Math.Cos(ValrefenUnitConversion.ToRadians(Latitude)) *
                                  Math.Cos(ValrefenUnitConversion.ToRadians(Site.Latitude)) *
                                  Math.Pow(Math.Sin(ValrefenUnitConversion.ToRadians(lonDistance) / 2), 2)

                ' c is the central angle in radians. For example, a = 0.5 gives c = 2 *
                ' Atan2(0.7071, 0.7071) = pi / 2, and d is about 3958.76 * 1.5708 = 6218 mi.
                Dim c As Double = 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a))

                Dim d As Double = r * c

                Return d
            End Get
        End Property

        ''' <summary>
        '''     Gets the distance from site <see cref="DistanceFromSite" /> in miles and kilometers properly
        '''     formatted for display purposes. E.g. "27.23 mi (34.68 km)".
        ''' </summary>
        Public ReadOnly Property DistanceFromSiteText As String
            Get
                ' The distance is read once and the kilometre value is converted from that same
                ' mile value, so the two figures agree.
                Dim d As Double = DistanceFromSite
                Return String.Format("{0} mi ({1} km)",
                                     d.ToNumericString(DisplayPrecisionMode.FixedDecimals, 2),
                                     ValrefenUnitConversion.ToKilometers(d, ValrefenUnitType.Miles).ToNumericString(
                                         DisplayPrecisionMode.FixedDecimals, 2))
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the weather data associated with this station.
        ''' </summary>
        Public Property WeatherData As New List(Of WeatherData)

        <OnDeserializing()>
        Private Sub InitializeOnDeserializing(context As StreamingContext)
            WeatherData = New List(Of WeatherData)
        End Sub

        ''' <summary>
        '''     Gets the records usable for daylighting (ValidData = 1), in the order of the year:
        '''     month, day, hour and minute.
        ''' </summary>
        Public ReadOnly Property ValidOrderedDaylightingWeatherData As List(Of WeatherData)
            Get
                Return WeatherData.Where(Function(record) record.ValidData = 1).
                    OrderBy(Function(record) record.Month).ThenBy(Function(record) record.Day).
                    ThenBy(Function(record) record.Hour).ThenBy(Function(record) record.Minute).ToList()
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the number of records in the <see cref="WeatherData"/> collection.
        ''' </summary>
        Public Property WeatherDataRecordsCount As Integer

        ''' <summary>
        ''' Gets or sets the number of invalid records in <see cref="WeatherData"/>.
        ''' </summary>
        Public Property WeatherDataRecordsInvalidCount As Integer

        ''' <summary>
        '''     Returns the name of this weather station.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Name can be Nothing when FileName is unset, so an empty string is returned instead.
            Return If(String.IsNullOrEmpty(Name), "", Name)
        End Function

        ''' <summary>
        '''     Gets or sets a shared physical location that this station is referenced against.
        ''' </summary>
        Public Shared Property Site As WeatherSite

        <Obsolete("This method is for COM interop only. Use the WeatherData property instead.")>
        Public ReadOnly Property WeatherDataArray As WeatherData()
            Get
                ' ToArray returns a copy, so changes to the array do not reach the list.
                Return WeatherData.ToArray()
            End Get
        End Property

        <Obsolete("This method is for COM interop only. Use the WeatherData.Count property instead.")>
        Public ReadOnly Property WeatherDataCount As Integer
            Get
                Return WeatherData.Count
            End Get
        End Property

        <Obsolete("This method is for COM interop only. Use the WeatherSite.Site property instead.")>
        Public Property SharedSite As WeatherSite
            Get
                Return Site
            End Get
            Set(value As WeatherSite)
                ' Setting this on any instance changes the site for every station.
                Site = value
            End Set
        End Property
    End Class

End Namespace
