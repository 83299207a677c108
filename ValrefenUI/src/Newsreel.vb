''' <summary>
''' The product's newsreel: a web page of news that the user opens from the Help menu. Launched
''' as the program starts (Active) it opens nothing, for no news service can be reached from here.
''' </summary>
Public NotInheritable Class Newsreel
    Public Enum Mode
        Active
        UserAction
    End Enum

    Private Const NewsreelUrl As String = "https://www.vendor.example/Newsreel"

    Private Sub New()
    End Sub

    Public Shared Sub Launch(mode As Mode, installationId As String)
        If mode = Newsreel.Mode.UserAction Then Valrefen.Core.Web.OpenWithBrowser(NewsreelUrl & "?InstallID=" & Uri.EscapeDataString(If(installationId, "")))
    End Sub
End Class
