Imports System.IO
Imports Valrefen.UserControls

''' <summary>
''' The calculator forms keep their settings: opened a second time, each comes back where it was
''' closed, with no error on opening or closing.
''' </summary>
Public Class FormPositionTests
    Implements IDisposable

    Private ReadOnly company As String = "FormPositionTests" & Guid.NewGuid().ToString("N")

    Private Function NewForm(name As String) As Form
        Dim info As New ValrefenSettingsProviderInfo(company, "Tests", New Version(1, 0), name & ".settings", False)
        Select Case name
            Case "LuminanceCalculatorForm" : Return New LuminanceCalculatorForm(100.0, info, New ValrefenHelpTopicProvider())
            Case "ColorBleedForm" : Return New ColorBleedForm(0.5, info, New ValrefenHelpTopicProvider())
            Case Else
                ' A total typed in simple mode, with a ballast factor of 0.9 kept from before.
                Dim factors As New LightLossFactors(0.8)
                factors.BallastFactor.Value = 0.9
                Return New LightLossFactorsForm(factors, info, New ValrefenHelpTopicProvider())
        End Select
    End Function

    <Theory>
    <InlineData("LuminanceCalculatorForm")>
    <InlineData("ColorBleedForm")>
    <InlineData("LightLossFactorsForm")>
    Public Sub SecondOpen_RestoresThePosition(name As String)
        Dim errors As New List(Of String)
        ' A failed load or save of the settings opens a modal error form: note it and close it.
        Using watch As New Timer With {.Interval = 100}
            AddHandler watch.Tick, Sub()
                                       For Each shown In Application.OpenForms.OfType(Of ExceptionForm)().ToList()
                                           errors.Add(shown.Text)
                                           shown.Close()
                                       Next
                                   End Sub
            watch.Start()
            Using first = NewForm(name)
                first.Show()
                first.DesktopLocation = New Point(123, 87)
                first.Close()
            End Using
            Using second = NewForm(name)
                second.Show()
                Assert.Equal(New Point(123, 87), second.DesktopLocation)
                If TypeOf second Is LightLossFactorsForm Then
                    ' Ticking Advanced shows the factors' product in place of the total typed, and OK hands it on.
                    DirectCast(second.Controls.Find("chkAdvanced", True)(0), CheckBox).Checked = True
                    Assert.Equal(0.9, CDbl(second.Controls.Find("stpTotalLightLossFactor", True)(0).Text))
                    DirectCast(second.Controls.Find("btnOk", True)(0), Button).PerformClick()
                    Assert.Equal(0.9, DirectCast(second, LightLossFactorsForm).LightLossFactors.TotalLightLossFactor)
                End If
                second.Close()
            End Using
        End Using
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub LuminanceCalculator_OkOnTextThatIsNoNumber_WarnsAndCancels()
        Dim warnings As New List(Of String)
        Using watch As New Timer With {.Interval = 100}
            AddHandler watch.Tick, Sub()
                                       For Each shown In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           warnings.Add(shown.Text)
                                           shown.Close()
                                       Next
                                   End Sub
            watch.Start()
            Using form = NewForm("LuminanceCalculatorForm")
                form.Show()
                form.Controls.Find("txtLuminanceCdPerSqM", True)(0).Text = "abc"
                DirectCast(form.Controls.Find("btnOk", True)(0), Button).PerformClick()
                Assert.Equal(DialogResult.Cancel, form.DialogResult)
            End Using
        End Using
        Assert.Equal({"Invalid value", "Luminance Calculator"}, warnings)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company), True)
    End Sub
End Class
