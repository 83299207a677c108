' Supplies the interface's position settings, creating a default instance in the constructor so it
' starts non-null.
Imports Valrefen.Utilities.Serialization
Imports System.Windows.Forms

Public Class GeneralFormSettings
    Implements IFormGeneralSettings
    Property PositionSettings As FormPositionSettings Implements IFormGeneralSettings.PositionSettings

    Sub New()
        Me.PositionSettings = New FormPositionSettings
    End Sub
End Class
