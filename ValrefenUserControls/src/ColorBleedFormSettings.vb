' Data-contract settings for the color-bleed dialog, holding only its window position, which the
' constructor creates non-null.
Imports System.Runtime.Serialization
Imports Valrefen.Utilities

<DataContract(Namespace:="")>
Public Class ColorBleedFormSettings
    Implements IFormGeneralSettings

    Sub New()
        PositionSettings = New FormPositionSettings
    End Sub

    <DataMember>
    Public Property PositionSettings As FormPositionSettings Implements IFormGeneralSettings.PositionSettings

End Class
