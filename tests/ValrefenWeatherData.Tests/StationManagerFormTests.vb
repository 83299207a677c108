Imports System.IO
Imports System.Windows.Forms
Imports Valrefen.Utilities

''' <summary>
''' The station manager under Xvfb, as the site manager opens it: the station closest to the
''' site is focused among the listed ones (Farville comes first by file name) and OK hands it back.
''' </summary>
Public Class StationManagerFormTests
    Implements IDisposable

    Private ReadOnly company As String = "StationManagerTests" & Guid.NewGuid().ToString("N")
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), company)

    <Fact>
    Public Sub Shown_FocusesTheClosestStationAndOkChoosesIt()
        Directory.CreateDirectory(folder)
        Dim db As New WeatherDatabase(Path.Combine(folder, "Sites.db"), Path.Combine(folder, "Weather.db")) With {.Verbose = False}
        Dim text = File.ReadAllText("Testville_TMY3.epw")
        File.WriteAllText(Path.Combine(folder, "Testville_TMY3.epw"), text)
        File.WriteAllText(Path.Combine(folder, "Farville_TMY3.epw"), text.Replace("Testville,TS,USA,TMY3,724940,40.000,-75.000", "Farville,FS,USA,TMY3,725000,47.000,-122.000"))
        db.LoadEnergyPlusWeatherFile(Path.Combine(folder, "Testville_TMY3.epw"), Nothing)
        db.LoadEnergyPlusWeatherFile(Path.Combine(folder, "Farville_TMY3.epw"), Nothing)

        WeatherStation.Site = New WeatherSite("Office", 41, 76)
        Try
            Using form As New WeatherStationManagerForm(db, New ValrefenSettingsProviderInfo(company, "Tests", New Version(1, 0), "WeatherStationManagerForm.xml", False), New ValrefenHelpTopicProvider())
                form.SelectedStation = db.GetClosestStation(WeatherStation.Site)
                form.Show()
                Application.DoEvents()
                DirectCast(form.Controls.Find("btnOk", True)(0), Button).PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.Equal(724940, form.SelectedStation.Index)
            End Using
        Finally
            WeatherStation.Site = Nothing
            db.CloseConnection()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim settings = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company)
        If Directory.Exists(settings) Then Directory.Delete(settings, True)
    End Sub
End Class
