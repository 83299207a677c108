''' <summary>
''' The Valrefen.Utilities grid form, under the name the C# parts use.
''' </summary>
Public Class GridForm
    Inherits Valrefen.Utilities.GridForm

    Public Sub New(title As String, rows As IList)
        MyBase.New(title, rows)
    End Sub
End Class

Public Class BasicSettingsForm
    Inherits Valrefen.Utilities.BasicSettingsForm

    Public Sub New(settings As Object)
        MyBase.New(settings)
    End Sub
End Class

Public Class ExceptionForm
    Inherits Valrefen.Utilities.ExceptionForm

    Public Sub New(title As String, message As String, exception As String)
        MyBase.New(title, message, exception)
    End Sub
End Class

''' <summary>
''' The machine, system and graphics information of Valrefen.Utilities, for the About box.
''' </summary>
Public NotInheritable Class ValrefenSystemInfo
    Private Sub New()
    End Sub

    Public Shared Function GetSystemInfo() As Valrefen.Utilities.ValrefenSystemInfo
        Return Valrefen.Utilities.ValrefenSystemInfo.GetSystemInfo()
    End Function
End Class
