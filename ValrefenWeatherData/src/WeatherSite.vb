' Holds a named site whose latitude and longitude are stored rounded to three decimals, along with
' a linked weather station index and name and a validity flag. The text properties read and write
' those same two numbers as hemisphere strings. Because they carry no DataMember, only the numeric
' coordinates are persisted by both serializers. The copy constructor and Set carry the same seven
' values.
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Valrefen.WeatherData
' Json.NET writes a type with a TypeConverter as its text and can't read it back, so it is told to write the members.
<DataContract(Namespace:="")> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)> _
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class WeatherSite

#Region "Properties"
    <DataMember()> _
    Public Property Index As Integer = -1

    <DataMember()> _
    Public Property Name As String = ""

    Private _Latitude As Double
    <DataMember()> _
    Public Property Latitude As Double
        Get
            Return _Latitude
        End Get
        Set(ByVal value As Double)
            ' Rounding happens on every write, including from the constructors and the text
            ' setter, so 47.12345 is stored as 47.123.
            _Latitude = Math.Round(value, 3, MidpointRounding.AwayFromZero)
        End Set
    End Property

    Public Property LatitudeText As String
        Get
            If Latitude < 0 Then
                Return String.Format("{0} S", Math.Abs(Latitude))
            Else
                Return String.Format("{0} N", Latitude)
            End If
        End Get
        Set(ByVal value As String)
            ' Upper-casing lets "45.5 s" work. N is checked before S, and the letter is stripped
            ' before parsing. For example, "45.5 S" becomes "45.5 " and is stored as -45.5. If
            ' nothing is left after stripping, the old latitude is kept. Parsing uses the current
            ' culture and throws on text that isn't a number.
            value = value.ToUpper
            If value.Contains("N") Then
                value = value.Replace("N", "")
                If value <> "" Then
                    Latitude = Double.Parse(value)
                End If
            ElseIf value.Contains("S") Then
                value = value.Replace("S", "")
                If value <> "" Then
                    Latitude = -Double.Parse(value)
                End If
            Else
                If value <> "" Then
                    Latitude = Double.Parse(value)
                End If
            End If
        End Set
    End Property

    Private _Longitude As Double
    <DataMember()> _
    Public Property Longitude As Double
        Get
            Return _Longitude
        End Get
        Set(ByVal value As Double)
            _Longitude = Math.Round(value, 3, MidpointRounding.AwayFromZero)
        End Set
    End Property

    Public Property LongitudeText As String
        Get
            ' Here negative means East and positive means West, so -3.2 reads as "3.2 E". This is
            ' the opposite of the sign used for latitude.
            If Longitude < 0 Then
                Return String.Format("{0} E", Math.Abs(Longitude))
            Else
                Return String.Format("{0} W", Longitude)
            End If
        End Get
        Set(ByVal value As String)
            ' The setter mirrors the latitude one with the same convention: E negates, W and a
            ' bare number stay positive. For example, "10 e" is stored as -10.
            value = value.ToUpper
            If value.Contains("E") Then
                value = value.Replace("E", "")
                If value <> "" Then
                    Longitude = -Double.Parse(value)
                End If
            ElseIf value.Contains("W") Then
                value = value.Replace("W", "")
                If value <> "" Then
                    Longitude = Double.Parse(value)
                End If
            Else
                If value <> "" Then
                    Longitude = Double.Parse(value)
                End If
            End If
        End Set
    End Property

    <DataMember()> _
    Public Property WeatherStationIndex As Integer = -1

    <DataMember()> _
    Public Property WeatherStationName As String

    <DataMember()> _
    Public Property IsValid As Boolean

#End Region

    Public Sub New()

    End Sub

    Public Sub New(ByVal name As String, ByVal latitude As Double, ByVal longitude As Double)
        Me.Name = name
        ' These assignments go through the property setters, so the coordinates passed in are
        ' rounded to three decimals.
        Me.Latitude = latitude
        Me.Longitude = longitude
    End Sub

    Public Sub New(ByVal name As String, ByVal latitude As Double, ByVal longitude As Double, ByVal weatherStationIndex As Integer)
        Me.Name = name
        Me.Latitude = latitude
        Me.Longitude = longitude
        Me.WeatherStationIndex = weatherStationIndex
    End Sub

    Public Sub New(ByVal site As WeatherSite)
        ' This copies every DataMember value. The text properties need no copy because they are
        ' computed from Latitude and Longitude.
        Me.Index = site.Index
        Me.Name = site.Name
        Me.Latitude = site.Latitude
        Me.Longitude = site.Longitude
        Me.WeatherStationIndex = site.WeatherStationIndex
        Me.WeatherStationName = site.WeatherStationName
        Me.IsValid = site.IsValid
    End Sub

    ''' <summary>
    ''' Copies another site into this one, so the objects bound to it stay in place.
    ''' </summary>
    Public Sub [Set](ByVal site As WeatherSite)
        ' Set assigns the same seven members as the copy constructor. Any new member has to be
        ' added to both, or copies made one way will differ from copies made the other.
        Me.Index = site.Index
        Me.Name = site.Name
        Me.Latitude = site.Latitude
        Me.Longitude = site.Longitude
        Me.WeatherStationIndex = site.WeatherStationIndex
        Me.WeatherStationName = site.WeatherStationName
        Me.IsValid = site.IsValid
    End Sub

    Public Overrides Function ToString() As String
        ' Only the name is returned, so sites sharing a name, or left with the default empty name,
        ' look alike when shown as text.
        Return Name
    End Function

End Class
End Namespace
