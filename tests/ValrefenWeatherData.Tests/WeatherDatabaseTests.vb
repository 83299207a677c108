Imports System.IO

''' <summary>
''' The site and weather databases built from an EnergyPlus file (one day, 21 June, of a station
''' at 40 N 75 W; hour 15 lacks its direct normal irradiance).
''' </summary>
Public Class WeatherDatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' The index in the test file's LOCATION line; the Farville copies replace it with 725000.
    ''' </summary>
    Private Const StationIndex As Integer = 724940
    ''' <summary>
    ''' A GUID-named temp folder per test instance holds both database files and every EPW copy;
    ''' Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "WeatherDataTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As WeatherDatabase

    Public Sub New()
        Directory.CreateDirectory(folder)
        db = New WeatherDatabase(Path.Combine(folder, "Sites.db"), Path.Combine(folder, "Weather.db")) With {.Verbose = False}
    End Sub

    ''' <summary>
    ''' Writes the test file under another name, optionally as another station at another place.
    ''' </summary>
    Private Function EpwFile(name As String, Optional location As String = Nothing) As String
        Dim text = File.ReadAllText("Testville_TMY3.epw")
        ' The location replaces the whole LOCATION line, and the replacement only happens on an
        ' exact match, so a caller must pass a complete LOCATION line or the copy stays identical.
        If location IsNot Nothing Then text = text.Replace("LOCATION,Testville,TS,USA,TMY3,724940,40.000,-75.000", location)
        ' The name becomes the file name, which later tests rely on: TMY2 against TMY3 decides
        ' overwrites, and GetStation reports it as FileName.
        Dim filePath = Path.Combine(folder, name & ".epw")
        File.WriteAllText(filePath, text)
        Return filePath
    End Function

    <Fact>
    Public Sub MissingDatabaseFiles_AreCreatedAndHoldSites()
        Assert.Equal(DbTransactionStatus.Ok, db.SiteDatabaseStatus)
        Assert.True(File.Exists(db.SiteDatabasePath))
        Assert.True(File.Exists(db.WeatherDatabasePath))

        Assert.Equal(DbTransactionStatus.Ok, db.AddSite(New WeatherSite("Office", 41.5, 74.25)))
        Dim site = Assert.Single(db.GetSites())
        Assert.Equal("Office", site.Name)
        Assert.Equal(41.5, site.Latitude)
    End Sub

    <Fact>
    Public Sub LoadEpw_StoresTheStationOnce()
        Assert.Equal(DbTransactionStatus.Ok, db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing))

        Dim station = db.GetStation(StationIndex, True)
        Assert.Equal("Testville, TS, USA (724940)", station.Name)
        Assert.Equal(75.0, station.Longitude)
        ' One day gives 24 hourly records, but only 23 are valid for daylighting because hour 15
        ' lacks direct normal irradiance.
        Assert.Equal(24, station.WeatherData.Count)
        Assert.Equal(23, station.ValidOrderedDaylightingWeatherData.Count)
        ' Loading the same station index again is refused with AlreadyExists, and a path with no
        ' file gives InvalidFile.
        Assert.Equal(DbTransactionStatus.AlreadyExists, db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing))
        Assert.Equal(DbTransactionStatus.InvalidFile, db.LoadEnergyPlusWeatherFile(Path.Combine(folder, "missing.epw"), Nothing))
    End Sub

    <Fact>
    Public Sub LoadEpw_OnlyIfNewerReplacesAnOlderTmyStation()
        ' Under OnlyIfNewer, the TMY3 copy replaces the TMY2 one stored under the same index. A
        ' later TMY2 file for that index is refused.
        db.AddStationMode = WeatherStationOverwriteMode.OnlyIfNewer
        Assert.Equal(DbTransactionStatus.Ok, db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY2"), Nothing))
        Assert.Equal(DbTransactionStatus.Ok, db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing))
        Assert.Equal("Testville_TMY3", db.GetStation(StationIndex, False).FileName)
        Assert.Equal(DbTransactionStatus.AlreadyExists, db.LoadEnergyPlusWeatherFile(EpwFile("Other_TMY2"), Nothing))
    End Sub

    <Fact>
    Public Sub GetStation_FindsTheRecordForADate()
        db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing)
        Dim flag As SearchResultFlag

        ' 13:00 finds the record whose SearchIndex is 13, the file's hour 14, as the closest and
        ' interpolated searches do; the record read back carries the file's hour.
        Dim exact = db.GetStation(StationIndex, New Date(2024, 6, 21, 13, 0, 0), WeatherDataMatchFlag.Exact, flag)
        Assert.Equal(SearchResultFlag.MatchFound, flag)
        Assert.Equal(755, exact.WeatherData(0).DirectNormalIrradiance)
        Assert.Equal(13.0, exact.WeatherData(0).SearchIndex)
        Assert.Equal(New Date(1999, 6, 21, 14, 0, 0), exact.WeatherData(0).PerezSample)

        ' The file's hour 15, the record of 14:00, has no irradiance, so an exact lookup finds nothing.
        Assert.Null(db.GetStation(StationIndex, New Date(2024, 6, 21, 14, 0, 0), WeatherDataMatchFlag.Exact, flag).WeatherData)
        Assert.Equal(SearchResultFlag.MatchNotFound, flag)

        ' 12:30 lies halfway between SearchIndex 12 and 13, so the result is built from both
        ' neighbours and reported as Interpolated, not as a match.
        Dim interpolated = db.GetStation(StationIndex, New Date(2024, 6, 21, 12, 30, 0), WeatherDataMatchFlag.Interpolated, flag)
        Assert.Equal(SearchResultFlag.Interpolated, flag)
        Assert.Equal(775, interpolated.WeatherData(0).DirectNormalIrradiance, 6)

        ' 13:20 is 20 minutes from SearchIndex 13 and 40 from 14, so the closest record is 13's,
        ' with 755.
        Dim closest = db.GetStation(StationIndex, New Date(2024, 6, 21, 13, 20, 0), WeatherDataMatchFlag.Closest, flag)
        Assert.Equal(SearchResultFlag.Closest, flag)
        Assert.Equal(755, closest.WeatherData(0).DirectNormalIrradiance)
    End Sub

    <Fact>
    Public Sub GetClosestStation_PicksTheNearest()
        ' With no station loaded, the lookup returns Nothing instead of throwing.
        Assert.Null(db.GetClosestStation(40, 75))
        db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing)
        db.LoadEnergyPlusWeatherFile(EpwFile("Farville_TMY3", "LOCATION,Farville,FS,USA,TMY3,725000,47.000,-122.000"), Nothing)

        ' 45.5, 120 is far nearer Farville at 47, 122 than Testville at 40, 75. The positive
        ' longitude matches the stored value, as in the station test where the file's -75 reads
        ' back as 75.
        Assert.Equal(725000, db.GetClosestStation(45.5, 120).Index)
        Assert.Equal(StationIndex, db.GetClosestStation(New WeatherSite("Office", 41, 76)).Index)
        ' The site overload leaves the shared WeatherStation.Site unset after the lookup.
        Assert.Null(WeatherStation.Site)
    End Sub

    <Fact>
    Public Sub Restart_RollsBackAWriteCutShortByACrash()
        db.AddSite(New WeatherSite("Office", 41.5, 74.25))
        db.AddSite(New WeatherSite(New String("y"c, 3000), 0, 0))
        db.AddSite(New WeatherSite(New String("y"c, 3000), 0, 0))
        ' Adding a site too big for the page cache writes the renamed first site to the file before
        ' the commit; the files copied then are what a crash leaves: the database and its journal.
        db.BeginTransaction()
        db.ModifySite(New WeatherSite("Moved", 0, 0) With {.Index = 1})
        ' The 4,000,000-character name is the entry that overflows the page cache.
        db.AddSite(New WeatherSite(New String("x"c, 4000000), 0, 0))
        Dim crash = Directory.CreateDirectory(Path.Combine(folder, "Crash")).FullName
        ' Both copies are taken while the transaction is still open, so they hold the half-written
        ' database together with the journal needed to undo it.
        File.Copy(db.SiteDatabasePath, Path.Combine(crash, "Sites.db"))
        File.Copy(db.SiteDatabasePath & "-journal", Path.Combine(crash, "Sites.db-journal"))
        ' Rolling back the live database leaves the copies as they were mid-transaction.
        db.RollbackTransaction()

        Dim restarted As New WeatherDatabase(Path.Combine(crash, "Sites.db"), Path.Combine(crash, "Weather.db")) With {.Verbose = False}
        ' Opening the copied pair must use the journal to restore site 1, the first one added, to
        ' "Office" instead of the uncommitted "Moved".
        Assert.Equal("Office", restarted.GetSite(1).Name)
        restarted.CloseConnection()
    End Sub

    <Fact>
    Public Sub Transaction_RollbackUndoesAndCommitKeepsEveryChange()
        ' Deleting the station ends each transaction with a statement that changes no site: no
        ' site uses the station.
        db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing)
        db.BeginTransaction()
        db.AddSite(New WeatherSite("Office", 41.5, 74.25))
        db.DeleteStation(StationIndex)
        ' One rollback undoes both the site added to the site database and the station deleted
        ' from the weather database.
        Assert.Equal(DbTransactionStatus.Ok, db.RollbackTransaction())
        Assert.Empty(db.GetSites())
        Assert.NotNull(db.GetStation(StationIndex, False))

        db.BeginTransaction()
        db.AddSite(New WeatherSite("Office", 41.5, 74.25))
        db.DeleteStation(StationIndex)
        ' One commit keeps both changes: the site is present and the station is gone.
        Assert.Equal(DbTransactionStatus.Ok, db.CommitTransaction())
        Assert.Equal("Office", Assert.Single(db.GetSites()).Name)
        Assert.Null(db.GetStation(StationIndex, False))
    End Sub

    <Fact>
    Public Sub DecimalCommaCulture_SitesAndEpwFilesKeepTheirFractionalNumbers()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes 41,5 with a comma, so any number the code formats or parses with the
        ' current culture would be garbled here.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(DbTransactionStatus.Ok, db.AddSite(New WeatherSite("Office", 41.5, 74.25)))
            Dim site = Assert.Single(db.GetSites())
            Assert.Equal(41.5, site.Latitude)
            site.Longitude = 73.75
            Assert.Equal(DbTransactionStatus.Ok, db.ModifySite(site))
            Assert.Equal(73.75, Assert.Single(db.GetSites()).Longitude)
            Dim flag As SearchResultFlag
            ' Looking a site up by its coordinates still finds it after the culture-dependent save
            ' and modify.
            Assert.Equal("Office", db.GetSite(WeatherSiteElementType.LatitudeAndLongitude, site, flag).Name)

            ' The file writes its numbers with a decimal point whatever the culture.
            Assert.Equal(DbTransactionStatus.Ok, db.LoadEnergyPlusWeatherFile(EpwFile("Testville_TMY3"), Nothing))
            Dim station = db.GetStation(StationIndex, False)
            ' The time zone -5 comes from the same LOCATION line and must also survive parsing
            ' under the comma culture.
            Assert.Equal({40.0, 75.0, -5.0}, {station.Latitude, station.Longitude, station.TimeZone})
            Dim closest = db.GetStation(StationIndex, New Date(2024, 6, 21, 13, 20, 0), WeatherDataMatchFlag.Closest, flag)
            Assert.Equal(SearchResultFlag.Closest, flag)
            Assert.Equal(13.0, closest.WeatherData(0).SearchIndex)
            Assert.Equal(11.4, closest.WeatherData(0).DewPointTemperature, 5)
        Finally
            ' Restoring the thread's culture in Finally keeps later tests on this thread from
            ' running under de-DE.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseInAMissingFolder_IsReportedAsNotCreated()
        Dim missing = Path.Combine(folder, "Missing")
        ' A WinForms timer ticks on the UI thread through the message loop, which a modal message
        ' box keeps running, so the tick can close boxes that would otherwise block the test.
        Using watch As New Windows.Forms.Timer With {.Interval = 100}
            ' The user closes each error message that creation shows.
            AddHandler watch.Tick, Sub()
                                       ' Boxes are matched by type name. ToList copies the set
                                       ' first because closing a form changes OpenForms while it
                                       ' is being walked.
                                       For Each box In Windows.Forms.Application.OpenForms.OfType(Of Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           box.Close()
                                       Next
                                   End Sub
            watch.Start()
            ' Only the site path points into the missing folder, so the site status alone is
            ' expected to fail.
            Dim sites As New WeatherDatabase(Path.Combine(missing, "Sites.db"), Path.Combine(folder, "Weather.db")) With {.Verbose = False}
            Assert.Equal(DbTransactionStatus.FailedToCreateDB, sites.SiteDatabaseStatus)
            ' Here the weather path is the missing one, so the weather status is the one checked.
            Dim weather As New WeatherDatabase(Path.Combine(folder, "Sites.db"), Path.Combine(missing, "Weather.db")) With {.Verbose = False}
            Assert.Equal(DbTransactionStatus.FailedToCreateDB, weather.WeatherDatabaseStatus)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed before the folder is deleted, so the database files are no
        ' longer held open.
        db.CloseConnection()
        Directory.Delete(folder, True)
    End Sub
End Class
