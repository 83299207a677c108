Imports Valrefen.Core
Imports System.Drawing

''' <summary>
''' The dialogs built on the numeric textbox take typed values through its range rules.
''' </summary>
Public Class FormsTests

    <Fact>
    Public Sub ColorSelectorForm_ClampsTypedChannelsToOne_AndKeepsTransmittanceAsAlpha()
        Using form As New ColorSelectorForm(ColorSelectorMode.Transmittance, New Color4(0.2, 0.4, 0.6, 1), "Glass")
            form.Show()
            Dim channels = form.Controls.OfType(Of FlowLayoutPanel)().SelectMany(Function(p) p.Controls.OfType(Of ValrefenNumericTextbox)()).ToList()

            NumericTextboxTests.Type(channels(0), "2")
            NumericTextboxTests.Type(channels(3), "0.25")

            Assert.Equal(1, form.Color.R)
            Assert.Equal(0.4, form.Color.G, 9)
            Assert.Equal(0.75, form.Color.A, 9)
        End Using
    End Sub
End Class

''' <summary>
''' A ValrefenForm with a settings file reopens where it was closed.
''' </summary>
Public Class ValrefenFormTests

    <Fact>
    Public Sub Form_ReopensWhereItWasClosed()
        Dim info As New ValrefenSettingsProviderInfo("ValrefenFormTests" & Guid.NewGuid().ToString("N"), "Product", New Version(1, 0), "Settings", "Form.settings", False)
        Dim path = info.SettingsPath
        Try
            Using form As New ValrefenForm(info, Nothing)
                form.Show()
                form.DesktopBounds = New Rectangle(40, 50, 300, 200)
                form.Close()
            End Using
            Assert.True(IO.File.Exists(path))

            Using form As New ValrefenForm(info, Nothing)
                form.Show()
                Assert.Equal(New Rectangle(40, 50, 300, 200), form.DesktopBounds)
            End Using
        Finally
            IO.Directory.Delete(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(path)))), True)
        End Try
    End Sub
End Class
