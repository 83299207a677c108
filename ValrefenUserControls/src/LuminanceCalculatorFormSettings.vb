' Persistable settings for the luminance calculator form, serialized by data contract with an
' empty namespace; they hold only the window position.
Imports Valrefen.Utilities
Imports System.Runtime.Serialization

<DataContract(Namespace:="")> _
Public Class LuminanceCalculatorFormSettings
    Implements IFormGeneralSettings

    <DataMember> _
    Public Property PositionSettings As New FormPositionSettings Implements IFormGeneralSettings.PositionSettings

End Class
