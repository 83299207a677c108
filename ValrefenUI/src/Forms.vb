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

    ''' <summary>
    ''' Shows an exception that ValrefenException.Show passes on, titled with its product or assembly.
    ''' </summary>
    Public Shared Sub ShowException(exception As Valrefen.Core.ValrefenException)
        Dim title = If(String.IsNullOrEmpty(exception.ProductName) OrElse String.IsNullOrEmpty(exception.ProductVersion),
            String.Format("{0} ({1})", exception.AssemblyName, exception.AssemblyVersion),
            String.Format("{0} ({1})", exception.ProductName, exception.ProductVersion))
        Using form As New ExceptionForm(title, exception.Message, exception.ExceptionString)
            form.ShowDialog()
        End Using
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
