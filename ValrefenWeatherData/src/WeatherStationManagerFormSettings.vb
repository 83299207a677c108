' A serialisable settings object for the weather station manager form, serialised under a data
' contract with an empty XML namespace.
Imports System.Runtime.Serialization
Imports Valrefen.Utilities


Namespace Valrefen.WeatherData
    <DataContract(Namespace:="")> _
    Public Class WeatherStationManagerFormSettings
        Implements IFormGeneralSettings

        <DataMember()> _
        Public Property PositionSettings() As FormPositionSettings Implements IFormGeneralSettings.PositionSettings

        Public Sub New()
            ' Gives new instances a default value; DataContractSerializer skips constructors, so
            ' deserialised objects take their value from the XML instead.
            Me.PositionSettings = New FormPositionSettings
        End Sub

    End Class
End Namespace
