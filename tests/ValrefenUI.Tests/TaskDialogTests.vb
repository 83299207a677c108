''' <summary>
''' TaskDialog.Show returns the id of the button that closed it, counted from 1000 in the order the
''' buttons are given, or Ok from the button it adds when it is given none.
''' </summary>
Public Class TaskDialogTests

    ''' <summary>
    ''' Shows the dialog and, once it is open, clicks the button with the given text.
    ''' </summary>
    Private Shared Function ShowAndClick(dialog As TaskDialog, buttonText As String) As TaskDialogResult
        Dim clicker As New Timer With {.Interval = 100}
        AddHandler clicker.Tick,
            Sub()
                Dim form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                Dim button = If(form Is Nothing, Nothing, AllControls(form).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.StartsWith(buttonText)))
                If button Is Nothing Then Return
                clicker.Stop()
                button.PerformClick()
            End Sub
        clicker.Start()
        Try
            Return dialog.Show()
        Finally
            clicker.Dispose()
        End Try
    End Function

    Private Shared Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each descendant In AllControls(child)
                Yield descendant
            Next
        Next
    End Function

    <Fact>
    Public Sub Show_ReturnsTheIdOfTheClickedButton()
        Dim dialog As New TaskDialog("Solid & Meshes",
            New TaskDialogLabel("Export", "Choose the geometry."),
            New TaskDialogButton("Solids Only", "Default"),
            New TaskDialogButton("Meshes Only"),
            New TaskDialogButton("Solids && Meshes"))

        Assert.Equal(TaskDialogResult.CommandLink2, ShowAndClick(dialog, "Meshes Only"))
    End Sub

    <Fact>
    Public Sub Show_WithoutButtons_ReturnsOkFromItsOwnButton()
        Dim dialog As New TaskDialog("License Info", New TaskDialogLabel("License Info", "None"))

        Assert.Equal(TaskDialogResult.Ok, ShowAndClick(dialog, "OK"))
    End Sub
End Class
