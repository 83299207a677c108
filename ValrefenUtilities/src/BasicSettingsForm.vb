' Shows the object passed to the constructor in a property grid, with every grid item expanded
' once the form loads.
Imports System.Windows.Forms

Public Class BasicSettingsForm

    Public Property Settings As Object

    Public Sub New(settings As Object)
        InitializeComponent()
        Me.Settings = settings
    End Sub

    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.grdProperties.SelectedObject = Me.Settings
        Me.grdProperties.ExpandAllGridItems
    End Sub
End Class
