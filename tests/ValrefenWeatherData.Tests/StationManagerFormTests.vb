Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Valrefen.Utilities

''' <summary>
''' The station manager under Xvfb, as the site manager opens it: the station closest to the
''' site is focused among the listed ones (Farville comes first by file name, its longitude on
''' its own side) and OK hands it back.
''' The site manager, as Daylight Parameters' Manage Sites opens it: clicks and keys reach its
''' controls as the message loop hands them on.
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
                ' Farville's file gives -122, west of Greenwich.
                Dim grid = form.Controls.Find("grdStationManager", True)(0).Controls.OfType(Of DataGridView)().Single()
                Assert.Contains("122 W", grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(grid.Columns("colLongitude").Index).FormattedValue)))
                DirectCast(form.Controls.Find("btnOk", True)(0), Button).PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.Equal(724940, form.SelectedStation.Index)
            End Using
        Finally
            WeatherStation.Site = Nothing
            db.CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Hands the control a window message as the message loop does: a key goes through its
    ''' pre-processing (the dialog keys) first, then to the window procedure.
    ''' </summary>
    Private Shared Sub Send(control As Control, msg As Integer, wParam As Integer, Optional lParam As Integer = 0)
        Dim m = Message.Create(control.Handle, msg, New IntPtr(wParam), New IntPtr(lParam))
        If control.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
            GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, New Object() {m})
        End If
    End Sub

    ''' <summary>The user clicks the middle of the area of the control.</summary>
    Private Shared Sub Click(control As Control, area As Drawing.Rectangle)
        Dim at = (area.Top + area.Height \ 2) << 16 Or (area.Left + area.Width \ 2)
        Send(control, &H201, 1, at) ' WM_LBUTTONDOWN
        Send(control, &H202, 0, at) ' WM_LBUTTONUP
    End Sub

    ''' <summary>The control that has the keyboard: the innermost one holding the focus.</summary>
    Private Shared Function Focused(control As Control) As Control
        For Each child As Control In control.Controls
            If child.ContainsFocus Then Return Focused(child)
        Next
        Return control
    End Function

    <Fact>
    Public Sub LatitudeTypedThenAnotherRowClicked_OkStoresItOnItsOwnSite()
        Directory.CreateDirectory(folder)
        Dim db As New WeatherDatabase(Path.Combine(folder, "Sites.db"), Path.Combine(folder, "Weather.db")) With {.Verbose = False}
        db.AddSite(New WeatherSite("Alder Street Clinic", 47.61, 122.33))
        db.AddSite(New WeatherSite("Birch Depot", 39.74, 104.99))
        db.AddSite(New WeatherSite("Cedar School", 25.76, 80.19))
        Try
            Using form As New WeatherSiteManagerForm(db, New ValrefenSettingsProviderInfo(company, "Tests", New Version(1, 0), "WeatherSiteManagerForm.xml", False), New ValrefenHelpTopicProvider())
                form.SelectedSite = New WeatherSite(db.GetSites()(0))
                form.Show()
                Application.DoEvents()
                ' The user clicks Birch Depot's latitude, types 33.87 S, clicks Cedar School, then OK.
                Dim grid = form.Controls.Find("grdSiteManager", True)(0).Controls.OfType(Of DataGridView)().Single()
                Click(grid, grid.GetCellDisplayRectangle(grid.Columns("colLatitude").Index, 1, False))
                For Each c In "33.87 S"
                    Send(Focused(form), &H102, AscW(c)) ' WM_CHAR
                Next
                Click(grid, grid.GetCellDisplayRectangle(grid.Columns("colSiteName").Index, 2, False))
                Dim ok = form.Controls.Find("btnOk", True)(0)
                Click(ok, ok.ClientRectangle)
            End Using
            Assert.Equal({"Alder Street Clinic 47.61 N 122.33 W", "Birch Depot 33.87 S 104.99 W", "Cedar School 25.76 N 80.19 W"},
                         db.GetSites().Select(Function(s) s.Name & " " & s.LatitudeText & " " & s.LongitudeText))
        Finally
            db.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub ClosedByTheCloseBox_LaterChangesAreStored()
        Directory.CreateDirectory(folder)
        Dim db As New WeatherDatabase(Path.Combine(folder, "Sites.db"), Path.Combine(folder, "Weather.db")) With {.Verbose = False}
        Using form As New WeatherStationManagerForm(db, New ValrefenSettingsProviderInfo(company, "Tests", New Version(1, 0), "WeatherStationManagerForm.xml", False), New ValrefenHelpTopicProvider())
            form.Show()
            Application.DoEvents()
            Send(form, &H10, 0) ' WM_CLOSE
        End Using
        db.AddSite(New WeatherSite("Office", 41, 76))
        db.CloseConnection()
        Assert.Equal("Office", Assert.Single(New WeatherDatabase(db.SiteDatabasePath, db.WeatherDatabasePath).GetSites()).Name)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim settings = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company)
        If Directory.Exists(settings) Then Directory.Delete(settings, True)
    End Sub
End Class
