Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Namespace Valrefen.WeatherData
    ''' <summary>
    ''' One record of a weather station: its date and time and the values a Perez sky needs.
    ''' Records read back from the database carry the file's hour (1 to 24), records parsed from
    ''' a file the hour 0 to 23; Sample adds the hours to the date, so both give a valid time.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <DataContract([Namespace]:="")>
    Partial Public Class WeatherData

        ''' <summary>
        ''' EnergyPlus marks a missing irradiance with 9999.
        ''' </summary>
        Private Const MissingIrradiance As Double = 9999

        <DataMember()> Public Property Year As Integer
        <DataMember()> Public Property Month As Integer
        <DataMember()> Public Property Day As Integer
        <DataMember()> Public Property Hour As Integer
        <DataMember()> Public Property Minute As Integer
        ''' <summary>
        ''' The time in decimal hours, rounded to two places, that the nearest-record search compares.
        ''' </summary>
        <DataMember()> Public Property SearchIndex As Double
        ''' <summary>
        ''' 1 when the record may be used for daylighting, 0 when it is hidden from the date lookups.
        ''' </summary>
        <DataMember()> Public Property ValidData As Integer
        <DataMember()> Public Property DewPointTemperature As Double
        <DataMember()> Public Property DirectNormalIrradiance As Double
        <DataMember()> Public Property DiffuseHorizontalIrradiance As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer,
                       ByVal searchIndex As Double, ByVal validData As Integer,
                       ByVal dewPointTemperature As Double, ByVal directNormalIrradiance As Double, ByVal diffuseHorizontalIrradiance As Double)
            Me.Year = year
            Me.Month = month
            Me.Day = day
            Me.Hour = hour
            Me.Minute = minute
            Me.SearchIndex = searchIndex
            Me.ValidData = validData
            Me.DewPointTemperature = dewPointTemperature
            Me.DirectNormalIrradiance = directNormalIrradiance
            Me.DiffuseHorizontalIrradiance = diffuseHorizontalIrradiance
        End Sub

        ''' <summary>
        ''' The date and time of the record.
        ''' </summary>
        Public ReadOnly Property Sample As Date
            Get
                Return New Date(Year, Month, Day).AddHours(Hour).AddMinutes(Minute)
            End Get
        End Property

        ''' <summary>
        ''' The date and time a Perez sky lookup retrieved: that of the record.
        ''' </summary>
        Public ReadOnly Property PerezSample As Date
            Get
                Return Sample
            End Get
        End Property

        ''' <summary>
        ''' Both irradiances are present (not 9999) and not negative.
        ''' </summary>
        Public ReadOnly Property IrradianceDataIsValid As Boolean
            Get
                Return DirectNormalIrradiance >= 0 AndAlso DirectNormalIrradiance < MissingIrradiance AndAlso
                       DiffuseHorizontalIrradiance >= 0 AndAlso DiffuseHorizontalIrradiance < MissingIrradiance
            End Get
        End Property
    End Class
End Namespace
