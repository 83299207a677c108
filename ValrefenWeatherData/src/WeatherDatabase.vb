Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Valrefen.Utilities
Imports System.Windows.Forms


Namespace Valrefen.WeatherData

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class WeatherDatabase
    Implements INotifyPropertyChanged

#Region " Properties "
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name unless SuppressPropertyChangedEvent is True;
    ''' while suppressed, a change is dropped rather than queued, so listeners are not told about it
    ''' later.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        If Not SuppressPropertyChangedEvent Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    Public Property SuppressPropertyChangedEvent As Boolean

    ''' <summary>
    ''' Only the file part of SiteDatabasePath, for example sites.db3 from C:\data\sites.db3; it
    ''' prefixes the error messages about the site database.
    ''' </summary>
    Public ReadOnly Property SiteDatabaseName() As String
        Get
            Return Path.GetFileName(SiteDatabasePath)
        End Get
    End Property
    Public Property SiteDatabasePath() As String
    ''' <summary>
    ''' Built anew from the current SiteDatabasePath on each read, so changing the path affects only
    ''' connections opened afterwards; an already open SiteDbConnection keeps using the old file
    ''' until it is closed.
    ''' </summary>
    Private ReadOnly Property SiteDbConnectionString() As String
        Get
            Return "Data Source = " & SiteDatabasePath & ";" & "Version=3"
        End Get
    End Property
    Public ReadOnly Property WeatherDatabaseName As String
        Get
            Return Path.GetFileName(WeatherDatabasePath)
        End Get
    End Property
    Public Property WeatherDatabasePath As String
    ''' <summary>
    ''' Same form as SiteDbConnectionString, built from WeatherDatabasePath each time it is read.
    ''' </summary>
    Private ReadOnly Property WeatherDbConnectionString() As String
        Get
            Return "Data Source = " & WeatherDatabasePath & ";" & "Version=3"
        End Get
    End Property

    ''' <summary>
    ''' True between a successful BeginTransaction and the matching CommitTransaction or
    ''' RollbackTransaction. While it is set, another BeginTransaction sends no second BEGIN.
    ''' Because the property is public and settable, changing it by hand makes those three methods
    ''' send or skip BEGIN, COMMIT and ROLLBACK whatever the real state of the connections is.
    ''' </summary>
    Public Property UsingBeginCommitTransactions As Boolean = False
    ''' <summary>
    ''' Long-lived connections shared by every query method. Each method calls OpenConnection first,
    ''' which replaces a connection only when it is missing or not open, and both stay open until
    ''' CloseConnection.
    ''' </summary>
    Private SiteDbConnection As SQLiteConnection
    Private WeatherDbConnection As SQLiteConnection
    ''' <summary>
    ''' Written only by InitializeDatabases: Ok when both files existed or were created, or
    ''' FailedToCreateDB for the one that failed. A site failure returns before the weather file is
    ''' looked at, so the weather status keeps its earlier value.
    ''' </summary>
    Private _SiteDatabaseStatus As DbTransactionStatus
    Private _WeatherDatabaseStatus As DbTransactionStatus
    ''' <summary>
    ''' Read-only views of the two statuses; later operations report their failures through their
    ''' own return values, not here.
    ''' </summary>
    Public ReadOnly Property SiteDatabaseStatus As DbTransactionStatus
        Get
            Return _SiteDatabaseStatus
        End Get
    End Property
    Public ReadOnly Property WeatherDatabaseStatus As DbTransactionStatus
        Get
            Return _WeatherDatabaseStatus
        End Get
    End Property

    ''' <summary>
    ''' When False, most failure and success message boxes are skipped. The boxes in
    ''' InitializeDatabases and OpenConnection, and the overwrite prompt in AddStation, are shown
    ''' whatever this value is.
    ''' </summary>
    Public Property Verbose As Boolean = True
    ''' <summary>
    ''' When True, every CloseConnection ends with a VACUUM of the site database; because
    ''' CommitTransaction and RollbackTransaction both call CloseConnection, that also happens after
    ''' each of them.
    ''' </summary>
    Public Property Compress As Boolean = False
    ''' <summary>
    ''' Set only when AddStationToDatabase finds the station's index already in the WeatherStation
    ''' table, and then to that index.
    ''' </summary>
    Public Property LastStationIndex As Integer
    ''' <summary>
    ''' Decides in AddStation what happens when a parsed station's index is already used by a stored
    ''' station with a different file name.
    ''' </summary>
    Public Property AddStationMode As WeatherStationOverwriteMode

    ''' <summary>
    ''' Set from the progress bar passed to LoadEnergyPlusWeatherFileFromEpwWebsite.
    ''' </summary>
    Private DownloadProgressBar As Windows.Forms.ProgressBar


#End Region

#Region " Constructors "

    ''' <summary>
    ''' Stores both paths before Initialize runs, because creating the files reads them through the
    ''' connection strings. The status that Initialize returns is not kept here, but it can still be
    ''' read through SiteDatabaseStatus and WeatherDatabaseStatus.
    ''' </summary>
    Public Sub New(ByVal siteDbPath As String, ByVal weatherDbPath As String)
        SiteDatabasePath = siteDbPath
        WeatherDatabasePath = weatherDbPath
        Me.Initialize()
    End Sub

#End Region

#Region " Database Creation, Connection, Transaction "

    ''' <summary>
    ''' Adds the AssemblyResolve handler before InitializeDatabases runs, so that a failed lookup of
    ''' System.Data.SQLite during file creation can already be answered from the platform
    ''' sub-directory. Each call adds one more subscription of the same handler. InitializeDatabases
    ''' only creates files that don't exist yet, so calling this again does not touch existing data.
    ''' </summary>
    Public Function Initialize() As DbTransactionStatus

        'Subscribe to AppDomain events so that the SQLite assemblies can be loaded from their respective sub-directories (x86 or x64).
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssemblyEventHandler

        'Create the databases if they do not exist.
        Return InitializeDatabases()
    End Function

    ''' <summary>
    ''' The runtime raises AssemblyResolve only after its normal probing has failed. Any request
    ''' whose name contains System.Data.SQLite is answered from the platform folder, whatever
    ''' version or culture it names. Returning Nothing for every other name lets that load fail as
    ''' it would have without the handler.
    ''' </summary>
    Private Function ResolveAssemblyEventHandler(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
        If e.Name.Contains("System.Data.SQLite") Then
            Return ResolveSQLiteAssembly()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' In a 64-bit process this builds &lt;folder of
    ''' AssemblyData.Location&gt;\ExternalDependencies\SQLite\x64\System.Data.SQLite.dll, and the
    ''' x86 form otherwise. Assembly.LoadFrom throws if that file is absent.
    ''' </summary>
    Private Function ResolveSQLiteAssembly() As Reflection.Assembly

        Dim assemblyDir, platform, assemblyFilename, assemblyFilepath As String
        assemblyDir = IO.Path.GetDirectoryName(AssemblyData.Location)
        platform = If(Environment.Is64BitProcess, "x64", "x86")
        assemblyFilename = "System.Data.SQLite.dll"
        assemblyFilepath = Path.Combine(assemblyDir, "ExternalDependencies\SQLite", platform, assemblyFilename)
        Return Reflection.Assembly.LoadFrom(assemblyFilepath)

    End Function

    ''' <summary>
    ''' Handles the site file and then the weather file with the same steps, and only for a file
    ''' that is absent: delete a leftover journal, open a connection (SQLite creates the empty file
    ''' when it opens), then create the single table. An existing file is accepted without checking
    ''' that its table is there. Both statuses become Ok only after both files pass, and the first
    ''' failure returns at once.
    ''' </summary>
    Private Function InitializeDatabases() As DbTransactionStatus

        'Get connection to database.
        Try
            If Not IO.File.Exists(SiteDatabasePath) Then
                'Create the database.

                'First, clean up any journal file that may restrict permissions and prevent the database file from being created.
                If IO.File.Exists(SiteDatabasePath & "-journal") Then
                    ' A failed journal delete is ignored; the create attempt below then reports
                    ' any problem that remains.
                    Try
                        IO.File.Delete(SiteDatabasePath & "-journal")
                    Catch ex As Exception

                    End Try
                End If

                'Second, attempt to create a new database.
                Dim conn As SQLiteConnection = Nothing
                Try
                    conn = New SQLiteConnection(SiteDbConnectionString)
                    conn.Open()
                    Dim cmd As SQLiteCommand = conn.CreateCommand
                    ' SiteIndex is AUTOINCREMENT, so AddSite leaves it out and SQLite numbers
                    ' sites from 1 upward without reusing the numbers of deleted sites. This is
                    ' why the site methods treat an index of 0 or less as no site.
                    cmd.CommandText = "CREATE TABLE SiteInformation (SiteIndex INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Latitude REAL, Longitude REAL, WeatherStationIndex INTEGER)"
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                    ' Without the file or its table the database can't be used, so the failure is
                    ' returned, as below.
                    If conn IsNot Nothing Then conn.Close()
                    Me._SiteDatabaseStatus = DbTransactionStatus.FailedToCreateDB
                    Return Me.SiteDatabaseStatus
                End Try
                ' Reached only when creation succeeded. This short-lived connection is closed
                ' here, and the query methods later open their own shared connection through
                ' OpenConnection.
                conn.Close()
            End If
        Catch ex As Exception
            MessageBox.Show("SiteDatabase: " & Me.GetErrorMessage(DbTransactionStatus.FailedToCreateDB) & vbCrLf & vbCrLf & ex.ToString)
            Me._SiteDatabaseStatus = DbTransactionStatus.FailedToCreateDB
            Return Me.SiteDatabaseStatus
        End Try

        'Get connection to database.
        Try
            If Not IO.File.Exists(WeatherDatabasePath) Then
                'Create the database.

                'First, clean up any journal file that may restrict permissions and prevent the database file from being created.
                If IO.File.Exists(WeatherDatabasePath & "-journal") Then
                    Try
                        IO.File.Delete(WeatherDatabasePath & "-journal")
                    Catch ex As Exception

                    End Try
                End If

                'Second, attempt to create a new database.
                Dim conn As SQLiteConnection = Nothing
                Try
                    conn = New SQLiteConnection(WeatherDbConnectionString)
                    conn.Open()
                    Dim cmd As SQLiteCommand = conn.CreateCommand
                    ' WeatherStationIndex is a plain INTEGER PRIMARY KEY, not AUTOINCREMENT:
                    ' AddStationToDatabase writes the index read from the file's LOCATION line,
                    ' and the same number names the station's WeatherData_<index> table.
                    cmd.CommandText = "CREATE TABLE WeatherStation (WeatherStationIndex INTEGER PRIMARY KEY, FileName TEXT, Description TEXT, Country TEXT, State TEXT, City TEXT, Latitude REAL, Longitude REAL, TimeZone INTEGER)"
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                    ' Without the file or its table the database can't be used, so the failure is
                    ' returned, as below.
                    If conn IsNot Nothing Then conn.Close()
                    Me._WeatherDatabaseStatus = DbTransactionStatus.FailedToCreateDB
                    Return Me.WeatherDatabaseStatus
                End Try
                conn.Close()
            End If
        Catch ex As Exception
            MessageBox.Show("WeatherDatabase: " & Me.GetErrorMessage(DbTransactionStatus.FailedToCreateDB) & vbCrLf & vbCrLf & ex.ToString)
            Me._WeatherDatabaseStatus = DbTransactionStatus.FailedToCreateDB
            Return Me.WeatherDatabaseStatus
        End Try

        'Everything's OK.
        Me._SiteDatabaseStatus = DbTransactionStatus.Ok
        Me._WeatherDatabaseStatus = DbTransactionStatus.Ok
        Return DbTransactionStatus.Ok

    End Function

    ''' <summary>
    ''' Makes sure both shared connections are open, creating a new SQLiteConnection only for a
    ''' connection that is missing or not open. A failure is shown at once, whatever Verbose is set
    ''' to, and the other connection is still tried. The method always returns Nothing, so callers
    ''' judge success by checking the State of the connection they need afterwards.
    ''' </summary>
    Private Function OpenConnection() As SQLiteConnection
        If Not Me.SiteDbConnection Is Nothing AndAlso Me.SiteDbConnection.State = ConnectionState.Open Then
            'Do nothing.  Connection is already open.
        Else
            Try
                Me.SiteDbConnection = New SQLiteConnection(SiteDbConnectionString)
                Me.SiteDbConnection.Open()
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToOpenDBConnection) & vbCrLf & vbCrLf & ex.ToString)
            End Try
        End If
        If Not Me.WeatherDbConnection Is Nothing AndAlso Me.WeatherDbConnection.State = ConnectionState.Open Then
            'Do nothing.  Connection is already open.
        Else
            Try
                Me.WeatherDbConnection = New SQLiteConnection(WeatherDbConnectionString)
                Me.WeatherDbConnection.Open()
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToOpenDBConnection) & vbCrLf & vbCrLf & ex.ToString)
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Closes whichever connection is open but keeps both objects, so the next OpenConnection
    ''' replaces them with fresh ones. The VACUUM, when Compress is set, runs on its own new
    ''' connection only after both shared connections are closed.
    ''' </summary>
    Public Sub CloseConnection()
        If Me.SiteDbConnection IsNot Nothing AndAlso Me.SiteDbConnection.State = ConnectionState.Open Then
            Me.SiteDbConnection.Close()
        End If
        If Me.WeatherDbConnection IsNot Nothing AndAlso Me.WeatherDbConnection.State = ConnectionState.Open Then
            Me.WeatherDbConnection.Close()
        End If
        If Me.Compress Then Me.CompressDatabase()
    End Sub

    ''' <summary>
    ''' Sends BEGIN TRANSACTION on the site connection and then on the weather connection, opening
    ''' them first if needed. It sets UsingBeginCommitTransactions only when both succeed. Once the
    ''' flag is set, a further call returns Ok straight away, so transactions do not nest.
    ''' </summary>
    Public Function BeginTransaction() As DbTransactionStatus

        If Me.UsingBeginCommitTransactions Then
            'We are already using BEGIN and COMMIT transactions.
            Return DbTransactionStatus.Ok
        End If

        Try
            If Me.SiteDbConnection Is Nothing OrElse Me.SiteDbConnection.State <> ConnectionState.Open Then
                'The SQLiteConnection is not available.
                OpenConnection()
            End If
            ' If the site connection still could not be opened, creating or executing this command
            ' throws, and the catch turns that into FailedToBeginTrans.
            Dim cmd As New SQLiteCommand("BEGIN TRANSACTION", Me.SiteDbConnection)
            Call cmd.ExecuteNonQuery()
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToBeginTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToBeginTrans
        End Try
        Try
            If Me.WeatherDbConnection Is Nothing OrElse Me.WeatherDbConnection.State <> ConnectionState.Open Then
                'The SQLiteConnection is not available.
                OpenConnection()
            End If
            Dim cmd As New SQLiteCommand("BEGIN TRANSACTION", Me.WeatherDbConnection)
            Call cmd.ExecuteNonQuery()
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToBeginTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToBeginTrans
        End Try

        Me.UsingBeginCommitTransactions = True
        Return DbTransactionStatus.Ok

    End Function
    ''' <summary>
    ''' Returns Ok without doing anything unless BeginTransaction set the flag. COMMIT goes to each
    ''' connection that is open, and a closed one is skipped. The flag is cleared and the
    ''' connections closed only after both commits, so a failed COMMIT returns FailedToCommitTrans
    ''' with the flag still True and the connections still open for RollbackTransaction.
    ''' </summary>
    Public Function CommitTransaction() As DbTransactionStatus

        If Not Me.UsingBeginCommitTransactions Then
            'We are not using BEGIN COMMIT transactions.
            Return DbTransactionStatus.Ok
        End If

        Try
            ' COMMIT is sent whatever the last statement changed, since earlier statements of the
            ' transaction may have changed rows; closing the connection below would discard them.
            If Me.SiteDbConnection IsNot Nothing AndAlso Me.SiteDbConnection.State = ConnectionState.Open Then
                'The SQLiteConnection is available.
                Dim cmd As New SQLiteCommand("COMMIT TRANSACTION", Me.SiteDbConnection)
                Call cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToCommitTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToCommitTrans
        End Try
        Try
            If Me.WeatherDbConnection IsNot Nothing AndAlso Me.WeatherDbConnection.State = ConnectionState.Open Then
                'The SQLiteConnection is available.
                Dim cmd As New SQLiteCommand("COMMIT TRANSACTION", Me.WeatherDbConnection)
                Call cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToCommitTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToCommitTrans
        End Try
        Me.UsingBeginCommitTransactions = False
        Me.CloseConnection()
        Return DbTransactionStatus.Ok

    End Function
    ''' <summary>
    ''' Mirrors CommitTransaction: it returns Ok at once when the flag is not set. Otherwise it
    ''' sends ROLLBACK on each connection, then clears the flag and closes the connections, which
    ''' also vacuums the site database when Compress is set.
    ''' </summary>
    Public Function RollbackTransaction() As DbTransactionStatus

        If Not Me.UsingBeginCommitTransactions Then
            'We are not using BEGIN COMMIT transactions.
            Return DbTransactionStatus.Ok
        End If

        Try
            ' Changes counts only the rows of the most recent statement, so a count of zero still
            ' rolls back: earlier statements of the transaction may have changed rows.
            If Me.SiteDbConnection IsNot Nothing AndAlso Me.SiteDbConnection.State = ConnectionState.Open AndAlso Me.SiteDbConnection.Changes > 0 Then
                'The SQLiteConnection is available and we HAVE MADE changes to it.
                'So revert.
                Dim cmd As New SQLiteCommand("ROLLBACK TRANSACTION", Me.SiteDbConnection)
                Call cmd.ExecuteNonQuery()
            ElseIf Me.SiteDbConnection IsNot Nothing AndAlso Me.SiteDbConnection.Changes = 0 Then
                'The last statement changed no rows, but earlier ones may have.
                'So revert as well.
                Dim cmd As New SQLiteCommand("ROLLBACK TRANSACTION", Me.SiteDbConnection)
                Call cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToRollbackTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToRollbackTrans
        End Try
        Try
            If Me.WeatherDbConnection IsNot Nothing AndAlso Me.WeatherDbConnection.State = ConnectionState.Open AndAlso Me.WeatherDbConnection.Changes > 0 Then
                'The SQLiteConnection is available and we HAVE MADE changes to it.
                'So revert.
                Dim cmd As New SQLiteCommand("ROLLBACK TRANSACTION", Me.WeatherDbConnection)
                Call cmd.ExecuteNonQuery()
            ElseIf Me.WeatherDbConnection IsNot Nothing AndAlso Me.WeatherDbConnection.Changes = 0 Then
                'The last statement changed no rows, but earlier ones may have.
                'So revert as well.
                Dim cmd As New SQLiteCommand("ROLLBACK TRANSACTION", Me.WeatherDbConnection)
                Call cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToRollbackTrans) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToRollbackTrans
        End Try
        Me.UsingBeginCommitTransactions = False
        Me.CloseConnection()
        Return DbTransactionStatus.Ok

    End Function
    ''' <summary>
    ''' Opens a separate connection to the site database and runs VACUUM, which rebuilds the file
    ''' without its unused pages. It is reached through CloseConnection after the shared connections
    ''' are closed, so none of their transactions is still open on the file. The weather database is
    ''' not vacuumed here.
    ''' </summary>
    Private Function CompressDatabase() As DbTransactionStatus

        'Compress the database
        Dim conn As New SQLiteConnection
        Try
            'Get a connection to the project database file.
            conn = New SQLiteConnection(SiteDbConnectionString)
            conn.Open()

            Dim cmd As SQLiteCommand = conn.CreateCommand

            cmd.CommandText = "VACUUM"
            cmd.ExecuteNonQuery()

            Return DbTransactionStatus.Ok
        Catch ex As Exception
            If Me.Verbose Then
                Windows.Forms.MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToCompressDB) & vbCrLf & vbCrLf & ex.ToString)
            End If
            Return DbTransactionStatus.FailedToCompressDB
        End Try

    End Function

#End Region

#Region " Load EnegryPlus Weather File (*.epw) "

    ''' <summary>
    ''' The overloads without a path all end in the dialog overload, and those with a path go
    ''' straight to the path overload. When inBulk is not given it is False, which writes each
    ''' weather record as its own statement with no surrounding transaction.
    ''' </summary>
    Public Function LoadEnergyPlusWeatherFile() As DbTransactionStatus
        Return LoadEnergyPlusWeatherFile(Nothing, False)
    End Function
    Public Function LoadEnergyPlusWeatherFile(ByVal inBulk As Boolean) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFile(Nothing, inBulk)
    End Function
    Public Function LoadEnergyPlusWeatherFile(ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFile(progressBar, False)
    End Function
    ''' <summary>
    ''' Lets the user pick one .epw or .zip file and loads it. The status of the load is discarded,
    ''' and this overload always returns None, including when the dialog is cancelled. Callers learn
    ''' the outcome only from the messages that Verbose allows or by querying the database.
    ''' </summary>
    Public Function LoadEnergyPlusWeatherFile(ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Dim fileDialog = New OpenFileDialog()
        ' The filter shows .epw and .zip files together; the path overload then chooses the loader
        ' by the chosen file's extension.
        fileDialog.Filter = "EPW Files|*.epw; *.zip"
        fileDialog.Multiselect = False
        If fileDialog.ShowDialog() = DialogResult.OK Then
            LoadEnergyPlusWeatherFile(fileDialog.FileName, progressBar, inBulk)
        End If
        Return DbTransactionStatus.None

    End Function

    Public Function LoadEnergyPlusWeatherFile(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFile(filepath, progressBar, False)
    End Function

    ''' <summary>
    ''' The duplicate check uses the name without folder or extension: C:\w\ABC_TMY3.zip is checked
    ''' as ABC_TMY3, the same FileName the parser stores. A station already loaded from a .epw file
    ''' is therefore refused as AlreadyExists when offered again as a .zip. The extension is
    ''' lowercased, so .EPW and .Zip are accepted, and any other extension returns InvalidFile
    ''' without reading the file.
    ''' </summary>
    Public Function LoadEnergyPlusWeatherFile(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Dim filename As String

        filename = Path.GetFileNameWithoutExtension(filepath)

        If StationFileExists(filename) Then
            Return DbTransactionStatus.AlreadyExists
        End If

        Dim fileExtension As String
        fileExtension = Path.GetExtension(filepath).ToLower

        If fileExtension = ".epw" Then
            Return LoadEnergyPlusWeatherFileFromEpwFile(filepath, progressBar, inBulk)
        ElseIf fileExtension = ".zip" Then
            'Get the EnergyPlus weather file info from the filename inside the zip archive.
            Return LoadEnergyPlusWeatherFileFromZipArchive(filepath, progressBar, inBulk)
        Else
            Return DbTransactionStatus.InvalidFile
        End If

    End Function

    Private Function LoadEnergyPlusWeatherFileFromEpwFile(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFileFromEpwFile(filepath, progressBar, False)
    End Function

    ''' <summary>
    ''' Reads the whole file into memory as text and passes it to the parser. A read failure, such
    ''' as a missing or locked file, becomes InvalidFile, and so does any exception that escapes
    ''' LoadEnergyPlusWeatherFileContents.
    ''' </summary>
    Private Function LoadEnergyPlusWeatherFileFromEpwFile(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Try
            Dim fileContents As String
            fileContents = IO.File.ReadAllText(filepath)
            Return LoadEnergyPlusWeatherFileContents(filepath, fileContents, progressBar, inBulk)
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(GetErrorMessage(DbTransactionStatus.InvalidFile))
            End If
            Return DbTransactionStatus.InvalidFile
        End Try

    End Function

    Private Function LoadEnergyPlusWeatherFileFromZipArchive(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFileFromZipArchive(filepath, progressBar, False)
    End Function
    ''' <summary>
    ''' The name passed on is the archive path with its extension changed: C:\t\ABC.zip becomes
    ''' C:\t\ABC.epw. ValrefenCompression.GetFileContentsFromArchive receives it as the entry name,
    ''' and the parser reduces it to ABC for the station FileName. Any exception ends as
    ''' InvalidFile.
    ''' </summary>
    Private Function LoadEnergyPlusWeatherFileFromZipArchive(ByVal filepath As String, ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Try
            Dim fileContents, filename As String
            filename = Path.ChangeExtension(filepath, ".epw")
            fileContents = ValrefenCompression.GetFileContentsFromArchive(filepath, filename)
            Return LoadEnergyPlusWeatherFileContents(filename, fileContents, progressBar, inBulk)
        Catch ex As Exception
            If Me.Verbose Then
                MessageBox.Show(GetErrorMessage(DbTransactionStatus.InvalidFile))
            End If
            Return DbTransactionStatus.InvalidFile
        End Try

    End Function

    Public Function LoadEnergyPlusWeatherFileFromEpwWebsite(ByVal uri As String, ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFileFromEpwWebsite(uri, progressBar, False)
    End Function

    ''' <summary>
    ''' For an address ending in /ABC.zip, the file is saved as ABC.zip in the temp folder and
    ''' loaded through the zip path, so the stored FileName is ABC. This overload does not call
    ''' StationFileExists first; a station that is already stored is refused later, by AddStation.
    ''' The temp file is deleted whatever the load returned, and a failed delete is ignored.
    ''' </summary>
    Public Function LoadEnergyPlusWeatherFileFromEpwWebsite(ByVal uri As String, ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        ''Get the EnergyPlus weather file info from url.
        Dim filename As String
        filename = Path.GetFileName(uri)
        filename = Path.ChangeExtension(filename, ".epw")

        '' Get the temporary file's path + filename
        Dim tempPath As String
        ' Named after the address, since the zip loader looks the .epw entry up under the
        ' archive's own name.
        tempPath = Path.Combine(Path.GetTempPath(), Path.ChangeExtension(filename, ".zip"))

        Me.DownloadProgressBar = progressBar

        '' Download the file as a sycnhronous call
        ValrefenWeb.DownloadFileSynchronous(uri, tempPath)

        'Add the weather station.
        Dim status As DbTransactionStatus
        status = Me.LoadEnergyPlusWeatherFileFromZipArchive(tempPath, progressBar, inBulk)

        Try
            '' Delete temporary file
            File.Delete(tempPath)
        Catch ex As Exception

        End Try

        Return status

    End Function

    Private Function LoadEnergyPlusWeatherFileContents(ByVal filename As String, ByVal contents As String, ByVal progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return LoadEnergyPlusWeatherFileContents(filename, contents, progressBar, False)
    End Function

    ''' <summary>
    ''' Parses every line into one in-memory WeatherStation before anything is written, so a file
    ''' that fails part-way leaves the database untouched. The first line whose parse status is not
    ''' Ok stops the load. Its message always shows the MissingData text, while the status returned
    ''' is the parser's own, MissingData or InvalidFieldToRead. A line the TextFieldParser cannot
    ''' split raises MalformedLineException and returns InvalidData.
    ''' </summary>
    Private Function LoadEnergyPlusWeatherFileContents(ByVal filename As String, ByVal contents As String, ByVal progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Dim status As DbTransactionStatus

        'Add a new EnergyPlusWeatherFile object to the WeatherDatabase object.
        Dim station As New WeatherStation
        ' Only the base name is kept, so C:\t\ABC.epw gives ABC; StationFileExists and AddStation
        ' compare against this value.
        station.FileName = Path.GetFileNameWithoutExtension(filename)

        'Create a stringreader that will hold the data from the file.
        Dim reader As New StringReader(contents)
        'Create a parse that reads from the file, using the string reader.
        Dim parser As New FileIO.TextFieldParser(reader)
        parser.TextFieldType = FileIO.FieldType.Delimited
        parser.Delimiters = New String() {","}
        parser.HasFieldsEnclosedInQuotes = False

        'Read each line of the EPW file.  The first eight lines are header/location-type data.
        While parser.EndOfData = False

            'Read and parse the current line from the EPW file.
            Dim currentLine As String()
            Try
                currentLine = parser.ReadFields()
                status = Me.ParseEnergyPlusWeatherRecord(currentLine, station)
                If status <> DbTransactionStatus.Ok Then
                    If Me.Verbose Then
                        MessageBox.Show(String.Format("EPW File: {0}{1}{2}{3}", station.FileName, vbCrLf, vbCrLf, GetErrorMessage(DbTransactionStatus.MissingData)))
                    End If
                    Return status
                End If
            Catch ex As FileIO.MalformedLineException
                If Me.Verbose Then
                    MessageBox.Show(Me.GetErrorMessage(DbTransactionStatus.InvalidData) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.InvalidData
            End Try
        End While

        'Build report (really just watch the debug window).
        If station.WeatherDataRecordsInvalidCount > 0 Then
            ' Records whose irradiance fails the check are still kept, flagged with ValidData 0.
            ' With Verbose on, the user sees, for example, 12 of 8760 records and may stop the
            ' load, which returns InvalidData. With Verbose off the file is always loaded with
            ' those records included, and the sample-time lookups in GetStation skip them.
            Debug.Print("********    {0}    {1}/{2} records invalid.    ********", station.FileName, station.WeatherDataRecordsInvalidCount, station.WeatherDataRecordsCount)
            If Me.Verbose Then
                If MessageBox.Show(String.Format("EPW File: {0}{1}{2}{3} of {4} records in the EPW file do not have the necessary parameters to do daylight calculations. Do you wish to continue loading this file?", station.FileName, vbCrLf, vbCrLf, station.WeatherDataRecordsInvalidCount, station.WeatherDataRecordsCount), "Invalid Data Report", MessageBoxButtons.YesNo) = DialogResult.No Then
                    Return DbTransactionStatus.InvalidData
                End If
            End If
        End If

        'Add to station database.
        status = Me.AddStation(station, progressBar, inBulk)
        ' Returns the status from AddStation unchanged: Ok, AlreadyExists, FailedToInsertRecord,
        ' or None when the weather connection is not open.
        Return status

    End Function
    ''' <summary>
    ''' Handles one split line, chosen by its first field. LOCATION fills the station header, the
    ''' listed header keywords are skipped, and any other line is read as an hourly data row and
    ''' appended to epwData.WeatherData. Field positions are the values of WeatherStationElementType
    ''' and WeatherDataElementType, used as array indexes. An empty required field returns
    ''' MissingData, and any exception, such as text that is not a number or a line with too few
    ''' fields, returns InvalidFieldToRead.
    ''' </summary>
    Private Function ParseEnergyPlusWeatherRecord(ByVal currentLine As String(), ByRef epwData As WeatherStation) As DbTransactionStatus

        Try
            Select Case currentLine(0)
                Case "LOCATION"
                    If currentLine(WeatherStationElementType.StationIndex) = "" Then Return DbTransactionStatus.MissingData
                    ' The index read from the file becomes both the WeatherStation primary key and
                    ' the suffix of the station's data table, so two files with the same index
                    ' meet in AddStation.
                    epwData.Index = CInt(currentLine(WeatherStationElementType.StationIndex))
                    If currentLine(WeatherStationElementType.City) = "" Then Return DbTransactionStatus.MissingData
                    epwData.City = currentLine(WeatherStationElementType.City)
                    If currentLine(WeatherStationElementType.State) = "" Then Return DbTransactionStatus.MissingData
                    epwData.State = currentLine(WeatherStationElementType.State)
                    If currentLine(WeatherStationElementType.Country) = "" Then Return DbTransactionStatus.MissingData
                    epwData.Country = currentLine(WeatherStationElementType.Country)
                    If currentLine(WeatherStationElementType.Latitude) = "" Then Return DbTransactionStatus.MissingData
                    epwData.Latitude = Double.Parse(currentLine(WeatherStationElementType.Latitude), Globalization.CultureInfo.InvariantCulture)
                    If currentLine(WeatherStationElementType.Longitude) = "" Then Return DbTransactionStatus.MissingData
                    ' A file longitude of 12.5 is stored as -12.5, and -80.25 is stored as 80.25.
                    epwData.Longitude = -(Double.Parse(currentLine(WeatherStationElementType.Longitude), Globalization.CultureInfo.InvariantCulture)) 'Reverse the sign to be consistent with other formats.
                    If currentLine(WeatherStationElementType.TimeZone) = "" Then Return DbTransactionStatus.MissingData
                    ' The time zone is parsed as a Double and then rounded by CInt, which rounds
                    ' halves to the even integer: -5.0 gives -5, 5.5 gives 6 and 4.5 gives 4. The
                    ' TimeZone column therefore holds whole hours only.
                    epwData.TimeZone = CInt(Double.Parse(currentLine(WeatherStationElementType.TimeZone), Globalization.CultureInfo.InvariantCulture))
                Case "DESIGN CONDITIONS",
                     "TYPICAL/EXTREME PERIODS",
                     "GROUND TEMPERATURES",
                     "HOLIDAYS/DAYLIGHT SAVINGS",
                     "COMMENTS 1",
                     "COMMENTS 2",
                     "DATA PERIODS"
                    'Do nothing.
                Case Else

                    'WeatherData Line
                    If currentLine(WeatherDataElementType.DateYear) = "" OrElse currentLine(WeatherDataElementType.DateMonth) = "" OrElse currentLine(WeatherDataElementType.DateDay) = "" OrElse currentLine(WeatherDataElementType.DateHour) = "" OrElse currentLine(WeatherDataElementType.DateMinute) = "" OrElse currentLine(WeatherDataElementType.DewPointTemp) = "" OrElse currentLine(WeatherDataElementType.DirectNormalIrradiance) = "" OrElse currentLine(WeatherDataElementType.DiffuseHorizontalIrradiance) = "" Then
                        Return DbTransactionStatus.MissingData
                    End If

                    ' The hour is moved from the file's 1 to 24 range to 0 to 23, and the minute
                    ' is taken Mod 60. A row for hour 14, minute 60 becomes 13:00, and hour 14,
                    ' minute 30 becomes 13:30. The sixth and seventh arguments are in the
                    ' positions where the read-back calls pass SearchIndex and ValidData: 0 until
                    ' SearchIndex is set below, and 1 unless the irradiance check clears it.
                    Dim newWeatherDataObj As New WeatherData(CInt(currentLine(WeatherDataElementType.DateYear)), CInt(currentLine(WeatherDataElementType.DateMonth)), CInt(currentLine(WeatherDataElementType.DateDay)), CInt(currentLine(WeatherDataElementType.DateHour)) - 1, CInt(currentLine(WeatherDataElementType.DateMinute)) Mod 60, 0, 1, Single.Parse(currentLine(WeatherDataElementType.DewPointTemp), Globalization.CultureInfo.InvariantCulture), Single.Parse(currentLine(WeatherDataElementType.DirectNormalIrradiance), Globalization.CultureInfo.InvariantCulture), Single.Parse(currentLine(WeatherDataElementType.DiffuseHorizontalIrradiance), Globalization.CultureInfo.InvariantCulture))
                    ' A record that fails IrradianceDataIsValid is counted and flagged ValidData 0
                    ' but is still added, so WeatherDataRecordsCount counts every data row, valid
                    ' or not.
                    If Not newWeatherDataObj.IrradianceDataIsValid Then
                        epwData.WeatherDataRecordsInvalidCount += 1
                        newWeatherDataObj.ValidData = 0
                    End If
                    epwData.WeatherDataRecordsCount += 1
                    ' SearchIndex is the hour with the minutes as a fraction, rounded to two
                    ' decimals: 13:30 gives 13.50, 13:20 gives 13.33 and 13:00 gives 13.00.
                    newWeatherDataObj.SearchIndex = CSng(String.Format("{0:F2}", newWeatherDataObj.Minute / 60 + newWeatherDataObj.Hour))
                    epwData.WeatherData.Add(newWeatherDataObj)
            End Select

            Return DbTransactionStatus.Ok

        Catch ex As Exception
            Return DbTransactionStatus.InvalidFieldToRead
        End Try

    End Function

#End Region

#Region " Add/Delete Station methods "

    Private Function AddStation(ByVal station As WeatherStation, ByRef progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return AddStation(station, progressBar, False)
    End Function
    ''' <summary>
    ''' Decides what to do when the parsed station's index already exists. The stored station is
    ''' loaded with all its weather records, because OnlyIfNewer compares their dates. A matching
    ''' FileName always returns AlreadyExists without asking. Otherwise AddStationMode decides
    ''' whether to overwrite, and any mode value not listed leaves overwrite False. Overwriting
    ''' first deletes the old station's row, data table and site links, then adds the new station as
    ''' if it were new.
    ''' </summary>
    Private Function AddStation(ByVal station As WeatherStation, ByRef progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        Dim station2 As WeatherStation = GetStation(station.Index, True)
        If station2 IsNot Nothing Then

            'StationIndex already exists.
            If station.FileName = station2.FileName Then
                Return DbTransactionStatus.AlreadyExists
            End If

            'Get user input on whether to overwrite existing weather station or not.
            Dim overwrite As Boolean
            Select Case Me.AddStationMode
            Case WeatherStationOverwriteMode.Prompt
                Dim msg As String
                msg = String.Format("Weather Station {0} already exists.", station2.Index)
                msg.AddLine()
                msg.AddLine("Replace {0}", vbTab & station2.Name)
                msg.AddLine("With {0}", vbTab & station.Name)
                overwrite = MessageBox.Show(msg, "Overwrite Weather Station", MessageBoxButtons.YesNo) = DialogResult.Yes
            Case WeatherStationOverwriteMode.Always
                overwrite = True
            Case WeatherStationOverwriteMode.Never
                overwrite = False
            Case WeatherStationOverwriteMode.OnlyIfNewer
                'Overwrite station if Weather Station is a newer version of an old one.
                Dim tmyRegex As New Regex("TMY\d*")
                ' Takes the first TMY run in each FileName together with its digits: ABC_TMY3
                ' gives TMY3 and ABC_TMY2 gives TMY2. When both names have one, they are compared
                ' as text, so TMY3 replaces TMY2, and an equal pair also replaces. When either
                ' name lacks one, the latest Sample among each station's records decides, and a
                ' tie again replaces the stored station.
                Dim newStationIsTMY As String = tmyRegex.Match(station.FileName).Value
                Dim oldStationIsTMY As String = tmyRegex.Match(station2.FileName).Value
                If Not (String.IsNullOrEmpty(newStationIsTMY) OrElse String.IsNullOrEmpty(oldStationIsTMY)) Then
                    'Both stations contain TMY data.
                    overwrite = (newStationIsTMY >= oldStationIsTMY)
                Else
                    Dim newStationDate, oldStationDate As Date
                    newStationDate = station.WeatherData.Max(Function(x) x.Sample)
                    oldStationDate = station2.WeatherData.Max(Function(x) x.Sample)
                    overwrite = newStationDate >= oldStationDate
                End If
            End Select

            If overwrite Then
                'Replace
                Call DeleteStation(station2.Index)
            Else
                Return DbTransactionStatus.AlreadyExists
            End If

        End If

        Return AddStationToDatabase(station, progressBar, inBulk)

    End Function
    Private Function AddStationToDatabase(ByVal station As WeatherStation, ByRef progressBar As System.Windows.Forms.ProgressBar) As DbTransactionStatus
        Return AddStationToDatabase(station, progressBar, False)
    End Function
    ''' <summary>
    ''' Writes one station in this order: refuse if its index is already in WeatherStation, insert
    ''' the station row, create WeatherData_&lt;index&gt; and its index, then insert every weather
    ''' record. Numbers are written into the SQL text with the invariant culture, so a latitude of
    ''' 12.5 appears as '12.5' and never as '12,5'. Although quoted, they are stored as numbers,
    ''' because SQLite converts numeric-looking text for REAL and INTEGER columns. Text fields go
    ''' through parameters, and Nothing is written as an empty string.
    ''' </summary>
    Private Function AddStationToDatabase(ByVal station As WeatherStation, ByRef progressBar As System.Windows.Forms.ProgressBar, ByVal inBulk As Boolean) As DbTransactionStatus

        'Check to see if uniqe identifier already exists.  If so, don't add it.
        Dim reader As SQLiteDataReader = Nothing
        Dim cmd As SQLiteCommand = Nothing
        OpenConnection()
        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex FROM WeatherStation WHERE WeatherStationIndex = {0}", station.Index), WeatherDbConnection)
                reader = cmd.ExecuteReader()
                If reader.Read Then
                    Me.LastStationIndex = station.Index
                    If Me.Verbose Then
                        MessageBox.Show(GetErrorMessage(DbTransactionStatus.AlreadyExists) & vbCrLf & vbCrLf & station.FileName)
                    End If
                    Return DbTransactionStatus.AlreadyExists
                End If
                cmd = New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO WeatherStation (WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone) VALUES ('{0}', @FileName, @Description, @Country, @State, @City, '{1}', '{2}', '{3}')", station.Index, station.Latitude, station.Longitude, station.TimeZone), WeatherDbConnection)
                cmd.Parameters.AddWithValue("@FileName", If(station.FileName, String.Empty))
                cmd.Parameters.AddWithValue("@Description", If(station.Description, String.Empty))
                cmd.Parameters.AddWithValue("@Country", If(station.Country, String.Empty))
                cmd.Parameters.AddWithValue("@State", If(station.State, String.Empty))
                cmd.Parameters.AddWithValue("@City", If(station.City, String.Empty))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                Dim WeatherDataTableName As String
                ' For station index 123 the data table is WeatherData_123 and its index is
                ' wDataIndex_123. DeleteStation drops the table and GetStation reads it under this
                ' same name.
                WeatherDataTableName = "WeatherData_" & station.Index.ToString
                cmd.CommandText = "CREATE TABLE " & WeatherDataTableName & " (recno INTEGER PRIMARY KEY AUTOINCREMENT, WeatherStationIndex INTEGER, DateYear INTEGER, DateMonth INTEGER, DateDay INTEGER, DateHour INTEGER, DateMinute INTEGER, SearchIndex  REAL, ValidData INTEGER, DewPointTemp REAL, DirectNormalIrradiance REAL, DiffuseHorizontalIrradiance REAL)"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "CREATE INDEX wDataIndex_" & station.Index.ToString & " on " & WeatherDataTableName & " (WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, SearchIndex)"
                cmd.ExecuteNonQuery()

                ' In bulk mode the record inserts run inside one BEGIN/COMMIT on both connections,
                ' instead of one implicit transaction per INSERT. The station row, table and index
                ' created above are already committed before the BEGIN. CommitTransaction then
                ' closes both shared connections.
                If inBulk Then
                    BeginTransaction()
                End If

                Dim i As Integer = 0
                Dim n As Integer = station.WeatherData.Count
                For Each obj In station.WeatherData
                    i += 1
                    Dim percentComplete As Double
                    ' i runs from 1 to n, so the bar moves from 0 to 100: with 8760 records, the
                    ' 4380th record sets 50 and the last sets 100, which fits a ProgressBar's
                    ' default 0 to 100 range. An empty list skips the loop, so there is never a
                    ' division by n = 0.
                    percentComplete = ((i / n) * 100)
                    If Not progressBar Is Nothing AndAlso i <= n Then
                        progressBar.Value = Integer.Parse(Math.Truncate(percentComplete).ToString)
                    End If
                    ' Adding 1 to Hour undoes the parser's shift, so DateHour holds the file's 1
                    ' to 24 hour while SearchIndex keeps the 0 to 23 form. A row read as hour 14,
                    ' minute 60 is stored with DateHour 14, DateMinute 0 and SearchIndex 13.
                    cmd = New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO " & WeatherDataTableName & " (WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance) VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', '{9}', '{10}')", station.Index, obj.Year, obj.Month, obj.Day, obj.Hour + 1, obj.Minute, obj.SearchIndex, obj.ValidData, obj.DewPointTemperature, obj.DirectNormalIrradiance, obj.DiffuseHorizontalIrradiance), WeatherDbConnection)
                    cmd.ExecuteNonQuery()
                Next

                If inBulk Then
                    CommitTransaction()
                End If

                If Not progressBar Is Nothing Then
                    ' DoEvents lets the form repaint the bar and handle queued input once the load
                    ' has finished; it runs only when a bar was given.
                    Application.DoEvents()
                End If
            Catch ex As Exception
                ' A bulk load ends the transaction it began, so the records inserted before the
                ' failure are rolled back, not left pending.
                If inBulk Then
                    RollbackTransaction()
                End If
                If Me.Verbose Then
                    MessageBox.Show(GetErrorMessage(DbTransactionStatus.FailedToInsertRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToInsertRecord
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
            If Me.Verbose Then
                MessageBox.Show("Successful loading of EPW data into the WeatherData database!" & vbCrLf & vbCrLf & "File: " & station.FileName)
            End If
            Return DbTransactionStatus.Ok
        End If
        ' None means the weather connection could not be opened, so nothing was attempted.
        Return DbTransactionStatus.None

    End Function

    ''' <summary>
    ''' Inserts a new site row and lets SQLite assign SiteIndex, so site.Index is ignored. An empty
    ''' or Nothing name is replaced with the &lt;_New_Site_Name_&gt; placeholder before the insert.
    ''' The station index is stored as given, without checking that it exists in the weather
    ''' database. Returns None when the site connection is not open.
    ''' </summary>
    Public Function AddSite(ByVal site As WeatherSite) As DbTransactionStatus

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            If String.IsNullOrEmpty(site.Name) Then site.Name = "<_New_Site_Name_>"
            Try
                Dim cmd As New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO SiteInformation (Name, Latitude, Longitude, WeatherStationIndex) VALUES (@Name, '{0}', '{1}', '{2}')", site.Latitude, site.Longitude, site.WeatherStationIndex), Me.SiteDbConnection)
                cmd.Parameters.AddWithValue("@Name", site.Name)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToInsertRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToInsertRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function
    ''' <summary>
    ''' Removes a station in three steps, each committed on its own when no BEGIN transaction is
    ''' open: its WeatherStation row, its WeatherData_&lt;index&gt; table, then the links from
    ''' sites. The first exception stops the remaining steps and returns FailedToDeleteRecord. An
    ''' index with no stored row passes the DELETE and then fails at DROP TABLE. An index of 0 or
    ''' less returns None without touching the database.
    ''' </summary>
    Public Function DeleteStation(ByVal stationIndex As Integer) As DbTransactionStatus

        'New WeatherSite
        If stationIndex <= 0 Then Return DbTransactionStatus.None

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As New SQLiteCommand(String.Format("DELETE FROM WeatherStation WHERE WeatherStationIndex = {0}", stationIndex), WeatherDbConnection)
                cmd.ExecuteNonQuery()
                cmd = New SQLiteCommand(String.Format("DROP TABLE WeatherData_{0}", stationIndex), WeatherDbConnection)
                cmd.ExecuteNonQuery()
                DeleteStationFromSites(stationIndex)
            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & GetErrorMessage(DbTransactionStatus.FailedToDeleteRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToDeleteRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function
    ''' <summary>
    ''' Deletes one site row. A SiteIndex with no row deletes nothing and still returns Ok, and an
    ''' index of 0 or less returns None.
    ''' </summary>
    Public Function DeleteSite(ByVal siteIndex As Integer) As DbTransactionStatus

        'New WeatherSite
        If siteIndex <= 0 Then Return DbTransactionStatus.None

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As New SQLiteCommand(String.Format("DELETE FROM SiteInformation WHERE SiteIndex = {0}", siteIndex), Me.SiteDbConnection)
                cmd.ExecuteNonQuery()

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & GetErrorMessage(DbTransactionStatus.FailedToDeleteRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToDeleteRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function
    ''' <summary>
    ''' Gives sites that used the deleted station the station index -99 instead of deleting them.
    ''' GetStationName returns Nothing for that index because it is not positive, so these sites
    ''' load with no station name.
    ''' </summary>
    Private Function DeleteStationFromSites(ByVal stationIndex As Integer) As DbTransactionStatus

        'New WeatherSite
        If stationIndex <= 0 Then Return DbTransactionStatus.None

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As New SQLiteCommand(String.Format("UPDATE SiteInformation SET WeatherStationIndex = -99 WHERE WeatherStationIndex = {0}", stationIndex), Me.SiteDbConnection)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToUpdateRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToUpdateRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function

#End Region

#Region " Modify Station/Site methods "

    ''' <summary>
    ''' Changes only the description, storing Nothing as an empty string; SQLite matches the
    ''' lower-case column name without regard to case. An index with no row updates nothing and
    ''' still returns Ok.
    ''' </summary>
    Public Function ModifyStationDescription(ByVal stationIndex As Integer, ByVal description As String) As DbTransactionStatus

        'Invalid stationIndex.
        If stationIndex <= 0 Then Return DbTransactionStatus.None

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As New SQLiteCommand(String.Format("UPDATE WeatherStation SET description = @Description WHERE WeatherStationIndex = {0}", stationIndex), WeatherDbConnection)
                cmd.Parameters.AddWithValue("@Description", If(description, String.Empty))
                cmd.ExecuteNonQuery()

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToUpdateRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToUpdateRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function
    ''' <summary>
    ''' Rewrites the name, coordinates and station index of the row with site.Index, using the same
    ''' placeholder as AddSite for an empty name. Here the numbers go into the SQL unquoted,
    ''' formatted with the invariant culture. An index with no row updates nothing and still returns
    ''' Ok.
    ''' </summary>
    Public Function ModifySite(ByVal site As WeatherSite) As DbTransactionStatus

        'New WeatherSite
        If site.Index <= 0 Then Return DbTransactionStatus.None

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            If String.IsNullOrEmpty(site.Name) Then site.Name = "<_New_Site_Name_>"
            Try
                Dim cmd As New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "UPDATE SiteInformation SET Name = @Name, Latitude = {0}, Longitude = {1}, WeatherStationIndex = {2} WHERE SiteIndex = {3}", site.Latitude, site.Longitude, site.WeatherStationIndex, site.Index), Me.SiteDbConnection)
                cmd.Parameters.AddWithValue("@Name", site.Name)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToUpdateRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return DbTransactionStatus.FailedToUpdateRecord
            End Try
            Return DbTransactionStatus.Ok
        End If

        Return DbTransactionStatus.None

    End Function

#End Region

#Region " Get Site methods "

    ''' <summary>
    ''' Returns every site ordered by name: an empty list when there are none, and Nothing when the
    ''' connection is closed or a read fails. Each site's station name comes from GetStationName,
    ''' which is one more query on the weather connection per site. That name is Nothing for a
    ''' station index of 0 or less, such as the -99 that DeleteStation leaves.
    ''' </summary>
    Public Function GetSites() As List(Of WeatherSite)

        Dim reader As SQLiteDataReader = Nothing
        Dim siteInfoList As New List(Of WeatherSite)
        Dim cmd As SQLiteCommand
        Dim siteInfo As WeatherSite

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation ORDER BY Name ASC"), Me.SiteDbConnection)

                reader = cmd.ExecuteReader()

                Do While reader.Read
                    siteInfo = New WeatherSite
                    siteInfo.Index = CInt(reader("SiteIndex"))
                    siteInfo.Name = CStr(reader("Name"))
                    siteInfo.Latitude = CDbl(reader("Latitude"))
                    siteInfo.Longitude = CDbl(reader("Longitude"))
                    siteInfo.WeatherStationIndex = CInt(reader("WeatherStationIndex"))
                    siteInfo.WeatherStationName = GetStationName(siteInfo.WeatherStationIndex)
                    siteInfo.IsValid = True
                    siteInfoList.Add(siteInfo)
                Loop
                Return siteInfoList

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Looks up one site by SiteIndex. Since indexes start at 1, 0 finds nothing. Returns Nothing
    ''' when no row matches, the connection is closed or reading fails; a found site is marked
    ''' IsValid and carries its station's name.
    ''' </summary>
    Public Function GetSite(ByVal siteIndex As Integer) As WeatherSite

        Dim reader As SQLiteDataReader = Nothing
        Dim siteInfo As New WeatherSite
        Dim cmd As SQLiteCommand

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE SiteIndex ={0}", siteIndex), SiteDbConnection)
                reader = cmd.ExecuteReader()

                If reader.Read Then
                    siteInfo.Index = CInt(reader("SiteIndex"))
                    siteInfo.Name = CStr(reader("Name"))
                    siteInfo.Latitude = CDbl(reader("Latitude"))
                    siteInfo.Longitude = CDbl(reader("Longitude"))
                    siteInfo.WeatherStationIndex = CInt(reader("WeatherStationIndex"))
                    siteInfo.WeatherStationName = GetStationName(siteInfo.WeatherStationIndex)
                    siteInfo.IsValid = True
                    Return siteInfo

                Else
                    Return Nothing
                End If

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Searches on the chosen field only and returns the first matching row, setting resultFlag to
    ''' MatchFound. The flag is set to MatchNotFound at the start, so every Nothing return,
    ''' including errors and an unsupported field, leaves it that way. Latitude and longitude are
    ''' compared for exact equality, so 12.5 matches a stored 12.5 but not 12.50001. There is no
    ''' ORDER BY, so SQLite decides which of several matching rows comes first.
    ''' </summary>
    Public Function GetSite(ByVal field As WeatherSiteElementType, ByVal siteInfo As WeatherSite, ByRef resultFlag As SearchResultFlag) As WeatherSite

        Dim reader As SQLiteDataReader = Nothing
        Dim siteInfoOut As New WeatherSite
        resultFlag = SearchResultFlag.MatchNotFound

        ' Only a search by SiteIndex is refused for an index of 0 or less; searches on the other
        ' fields ignore Index.
        If field = WeatherSiteElementType.SiteIndex AndAlso siteInfo.Index <= 0 Then
            Return Nothing
        End If

        OpenConnection()

        If Me.SiteDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As SQLiteCommand
                Select Case field
                    Case WeatherSiteElementType.SiteIndex
                        cmd = New SQLiteCommand(String.Format("SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE SiteIndex = {0}", siteInfo.Index), Me.SiteDbConnection)
                    Case WeatherSiteElementType.Name
                        cmd = New SQLiteCommand("SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE Name = @Name", Me.SiteDbConnection)
                        cmd.Parameters.AddWithValue("@Name", siteInfo.Name)
                    Case WeatherSiteElementType.Latitude
                        cmd = New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE Latitude = {0}", siteInfo.Latitude), Me.SiteDbConnection)
                    Case WeatherSiteElementType.Longitude
                        cmd = New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE Longitude = {0}", siteInfo.Longitude), Me.SiteDbConnection)
                    Case WeatherSiteElementType.WeatherStationIndex
                        cmd = New SQLiteCommand(String.Format("SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE WeatherStationIndex = {0}", siteInfo.WeatherStationIndex), Me.SiteDbConnection)
                    Case WeatherSiteElementType.LatitudeAndLongitude
                        cmd = New SQLiteCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "SELECT SiteIndex, Name, Latitude, Longitude, WeatherStationIndex FROM SiteInformation WHERE Latitude = {0} and Longitude = {1}", siteInfo.Latitude, siteInfo.Longitude), Me.SiteDbConnection)
                    Case Else

                        If Me.Verbose Then
                            MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.InvalidFieldToRead))
                        End If
                        Return Nothing
                End Select

                reader = cmd.ExecuteReader()

                If reader.Read Then
                    siteInfoOut.Index = CInt(reader("SiteIndex"))
                    siteInfoOut.Name = CStr(reader("Name"))
                    siteInfoOut.Latitude = CDbl(reader("Latitude"))
                    siteInfoOut.Longitude = CDbl(reader("Longitude"))
                    siteInfoOut.WeatherStationIndex = CInt(reader("WeatherStationIndex"))
                    siteInfoOut.WeatherStationName = GetStationName(siteInfoOut.WeatherStationIndex)
                    siteInfoOut.IsValid = True
                    resultFlag = SearchResultFlag.MatchFound
                    Return siteInfoOut
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.SiteDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
            Return Nothing
        End If

        Return Nothing

    End Function

#End Region

#Region " Get Station methods "

    ''' <summary>
    ''' Returns the header of every station, ordered by FileName and without weather records: an
    ''' empty list when none are stored, and Nothing when the connection is closed or a read fails.
    ''' GetClosestStation ranks this list, and stations tied there keep this FileName order.
    ''' </summary>
    Public Function GetStations() As List(Of WeatherStation)

        Dim reader As SQLiteDataReader
        Dim stations As New List(Of WeatherStation)
        Dim station As WeatherStation

        reader = Nothing

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone FROM WeatherStation ORDER BY FileName ASC"), Me.WeatherDbConnection)

                reader = cmd.ExecuteReader()

                Do While reader.Read
                    station = New WeatherStation
                    station.Index = CInt(reader("WeatherStationIndex"))
                    station.FileName = CStr(reader("FileName"))
                    station.Description = CStr(reader("Description"))
                    station.Country = CStr(reader("Country"))
                    station.State = CStr(reader("State"))
                    station.City = CStr(reader("City"))
                    station.Latitude = CDbl(reader("Latitude"))
                    station.Longitude = CDbl(reader("Longitude"))
                    station.TimeZone = CInt(reader("TimeZone"))
                    station.IsValid = True
                    stations.Add(station)
                Loop

                Return stations
            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Reads one station header and, when includeWeatherData is True, every row of its
    ''' WeatherData_&lt;index&gt; table in table order. Returns Nothing for an index of 0 or less, a
    ''' missing row, a closed connection or a read error. A station whose data table is missing also
    ''' gives Nothing when data is requested, because the failing SELECT ends in the catch.
    ''' </summary>
    Public Function GetStation(ByVal stationIndex As Integer, ByVal includeWeatherData As Boolean) As WeatherStation

        Dim reader As SQLiteDataReader = Nothing
        Dim station As WeatherStation = New WeatherStation
        Dim cmd As SQLiteCommand
        Dim tableName As String

        If stationIndex <= 0 Then
            Return Nothing
        End If

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone FROM WeatherStation WHERE WeatherStationIndex = {0}", stationIndex), Me.WeatherDbConnection)

                reader = cmd.ExecuteReader()

                If reader.Read Then
                    station.Index = stationIndex
                    station.FileName = CStr(reader("FileName"))
                    station.Description = CStr(reader("Description"))
                    station.Country = CStr(reader("Country"))
                    station.State = CStr(reader("State"))
                    station.City = CStr(reader("City"))
                    station.Latitude = CDbl(reader("Latitude"))
                    station.Longitude = CDbl(reader("Longitude"))
                    station.TimeZone = CInt(reader("TimeZone"))
                    station.IsValid = True
                Else
                    Return Nothing
                End If

                ' Closed here because the variable is reused for the data query, and the Finally
                ' closes only the reader the variable holds at the end.
                If Not reader Is Nothing Then reader.Close()

                If includeWeatherData Then
                    tableName = "WeatherData_" & stationIndex.ToString
                    cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance FROM {0} WHERE WeatherStationIndex = {1}", tableName, stationIndex), WeatherDbConnection)

                    reader = cmd.ExecuteReader()

                    Do While reader.Read
                        ' Records read back receive DateHour, the file's 1 to 24 hour, in the hour
                        ' position, together with their stored SearchIndex and ValidData. A
                        ' record's hour here is therefore one more than the hour part of its
                        ' SearchIndex.
                        station.WeatherData.Add(New WeatherData(CInt(reader("DateYear")), CInt(reader("DateMonth")), CInt(reader("DateDay")), CInt(reader("DateHour")), CInt(reader("DateMinute")), CDbl(reader("SearchIndex")), CInt(reader("ValidData")), CDbl(reader("DewPointTemp")), CDbl(reader("DirectNormalIrradiance")), CDbl(reader("DiffuseHorizontalIrradiance"))))
                    Loop

                End If

                Return station

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Finds one station's weather record for a sample time. It first tries an exact match on
    ''' month, day, hour and minute. For Closest or Interpolated it then looks for the valid rows
    ''' just after, and at or before, the sample on the same day, and picks or blends them;
    ''' resultFlag says which. With Exact and no match, the station is returned with WeatherData set
    ''' to Nothing and resultFlag MatchNotFound. Any other matchFlag value returns Nothing.
    ''' </summary>
    Public Function GetStation(ByVal stationIndex As Integer, ByVal sample As Date, ByVal matchFlag As WeatherDataMatchFlag, ByRef resultFlag As SearchResultFlag) As WeatherStation

        Dim cmd As SQLiteCommand
        Dim month As Integer = sample.Month
        Dim day As Integer = sample.Day
        Dim hour As Integer = sample.Hour
        Dim minute As Integer = sample.Minute
        Dim reader As SQLiteDataReader = Nothing
        Dim station As New WeatherStation
        resultFlag = SearchResultFlag.MatchNotFound

        If stationIndex <= 0 Then
            Return Nothing
        End If

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone FROM WeatherStation WHERE WeatherStationIndex = {0}", stationIndex), Me.WeatherDbConnection)

                reader = cmd.ExecuteReader()

                If reader.Read Then
                    station.Index = stationIndex
                    station.FileName = CStr(reader("FileName"))
                    station.Description = CStr(reader("Description"))
                    station.Country = CStr(reader("Country"))
                    station.State = CStr(reader("State"))
                    station.City = CStr(reader("City"))
                    station.Latitude = CDbl(reader("Latitude"))
                    station.Longitude = CDbl(reader("Longitude"))
                    station.TimeZone = CInt(reader("TimeZone"))
                    station.IsValid = True
                Else
                    Return Nothing
                End If

                If Not reader Is Nothing Then reader.Close()

                Dim tableName As String = "WeatherData_" & stationIndex.ToString
                ' DateHour holds the file's hour, 1 to 24, one more than the hour of SearchIndex
                ' that the search below compares, so sample hour h matches here DateHour h + 1, the
                ' row whose SearchIndex is h. The year is never compared, so a sample from any year
                ' finds the same month, day and hour. Rows with ValidData = 0 are never returned by
                ' these lookups.
                If minute = 0 Then
                    cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance FROM {0} WHERE WeatherStationIndex = {1} and DateMonth = {2} and DateDay = {3} and DateHour = {4} and (DateMinute = {5} or DateMinute = 60) and ValidData = 1", tableName, stationIndex, month, day, hour + 1, minute), WeatherDbConnection)
                Else
                    ' With a nonzero minute, the stored minute has to match exactly: 10:30 needs a
                    ' row with DateHour 11 and DateMinute 30.
                    cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance FROM {0} WHERE WeatherStationIndex = {1} and DateMonth = {2} and DateDay = {3} and DateHour = {4} and DateMinute = {5} and ValidData = 1", tableName, stationIndex, month, day, hour + 1, minute), WeatherDbConnection)
                End If

                reader = cmd.ExecuteReader()

                If reader.Read Then
                    station.WeatherData.Add(New WeatherData(CInt(reader("DateYear")), CInt(reader("DateMonth")), CInt(reader("DateDay")), CInt(reader("DateHour")), CInt(reader("DateMinute")), CDbl(reader("SearchIndex")), CInt(reader("ValidData")), CDbl(reader("DewPointTemp")), CDbl(reader("DirectNormalIrradiance")), CDbl(reader("DiffuseHorizontalIrradiance"))))
                    resultFlag = SearchResultFlag.MatchFound
                    Return station
                ElseIf matchFlag = WeatherDataMatchFlag.Exact Then
                    station.WeatherData = Nothing
                    Return station
                ElseIf matchFlag = WeatherDataMatchFlag.Closest Or matchFlag = WeatherDataMatchFlag.Interpolated Then
                    Dim stationBefore As New WeatherStation
                    Dim stationAfter As New WeatherStation
                    Dim stationInterpolated As New WeatherStation
                    Dim foundDataAfter, foundDataBefore As Boolean
                    foundDataBefore = False
                    foundDataAfter = False
                    ' The sample time in the same two-decimal hour form the parser stored: 10:20
                    ' gives 10.33 and 10:00 gives 10.00. It goes into the SQL unquoted, so it has
                    ' to use the invariant decimal point.
                    Dim sampleTimeSearchIndex As String = (minute / 60 + hour).ToInvariantString("F2")

                    If Not reader Is Nothing Then reader.Close()
                    ' stationBefore receives the first valid row later than the sample, and the
                    ' next query gives stationAfter the last valid row at or before it. For 10:20
                    ' with hourly rows, stationBefore gets SearchIndex 11.00 and stationAfter gets
                    ' 10.00. Only rows of the same month and day are searched, so a 23:30 sample
                    ' with nothing later that day finds only the earlier row.
                    cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance FROM {0} WHERE WeatherStationIndex = {1} and DateMonth = {2} and DateDay = {3} and SearchIndex > {4} and ValidData = 1 ORDER BY SearchIndex ASC LIMIT 1", tableName, stationIndex, month, day, sampleTimeSearchIndex), WeatherDbConnection)

                    reader = cmd.ExecuteReader()

                    If reader.Read Then
                        stationBefore.WeatherData.Add(New WeatherData(CInt(reader("DateYear")), CInt(reader("DateMonth")), CInt(reader("DateDay")), CInt(reader("DateHour")), CInt(reader("DateMinute")), CDbl(reader("SearchIndex")), CInt(reader("ValidData")), CDbl(reader("DewPointTemp")), CDbl(reader("DirectNormalIrradiance")), CDbl(reader("DiffuseHorizontalIrradiance"))))
                        foundDataBefore = True
                    End If

                    If Not reader Is Nothing Then reader.Close()
                    cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, DateYear, DateMonth, DateDay, DateHour, DateMinute, SearchIndex, ValidData, DewPointTemp, DirectNormalIrradiance, DiffuseHorizontalIrradiance FROM {0} WHERE WeatherStationIndex = {1} and DateMonth = {2} and DateDay = {3} and SearchIndex <= {4} and ValidData = 1 ORDER BY SearchIndex DESC LIMIT 1", tableName, stationIndex, month, day, sampleTimeSearchIndex), WeatherDbConnection)

                    reader = cmd.ExecuteReader()

                    If reader.Read Then
                        stationAfter.WeatherData.Add(New WeatherData(CInt(reader("DateYear")), CInt(reader("DateMonth")), CInt(reader("DateDay")), CInt(reader("DateHour")), CInt(reader("DateMinute")), CDbl(reader("SearchIndex")), CInt(reader("ValidData")), CDbl(reader("DewPointTemp")), CDbl(reader("DirectNormalIrradiance")), CDbl(reader("DiffuseHorizontalIrradiance"))))
                        foundDataAfter = True
                    End If

                    ' If only the later row exists, it is returned as Closest. If only the earlier
                    ' row exists, the ElseIf below returns it. With neither, the station comes
                    ' back with WeatherData set to Nothing and MatchNotFound.
                    If foundDataBefore Then
                        'We have found weather data before the sample time index.

                        If Not foundDataAfter Then
                            'But no weather data after the sample time index.
                            station.WeatherData = stationBefore.WeatherData
                            resultFlag = SearchResultFlag.Closest
                            Return station
                        End If

                        'Else if matchFlag is Closest, then set the station data to the closest record, either before or after.
                        If matchFlag = WeatherDataMatchFlag.Closest Then
                            ' For 10:20, the earlier row is 10.33 - 10.00 = 0.33 away and the
                            ' later row is 11.00 - 10.33 = 0.67 away, so the 10:00 row is chosen;
                            ' on a tie the later row wins.
                            Dim timeDiffTotalBefore As Double = Double.Parse(sampleTimeSearchIndex, Globalization.CultureInfo.InvariantCulture) - stationAfter.WeatherData(0).SearchIndex
                            Dim timeDiffTotalAfter As Double = stationBefore.WeatherData(0).SearchIndex - Double.Parse(sampleTimeSearchIndex, Globalization.CultureInfo.InvariantCulture)
                            If timeDiffTotalBefore < timeDiffTotalAfter Then
                                station.WeatherData = stationAfter.WeatherData
                            Else
                                station.WeatherData = stationBefore.WeatherData
                            End If
                            resultFlag = SearchResultFlag.Closest
                            Return station
                        End If

                        ' The records' minute counts come from their SearchIndex, the 0 to 23 hour that the
                        ' searches above compare; DateHour holds the file's 1 to 24 hour.
                        Dim sampleIndex As Integer = sample.Hour * 60 + sample.Minute
                        Dim prevIndex As Integer = CInt(stationBefore.WeatherData(0).SearchIndex * 60)
                        Dim currentIndex As Integer = CInt(stationAfter.WeatherData(0).SearchIndex * 60)
                        ' Times are counted in minutes of the day, and the ratio is zero or
                        ' negative. For 10:30 between rows at SearchIndex 10 and 11: sampleIndex
                        ' is 630, prevIndex is 660 (the later row) and currentIndex is 600, so the
                        ' ratio is (630 - 660) / (660 - 600) = -0.5.
                        Dim ipolRatio As Double = (sampleIndex - prevIndex) / (prevIndex - currentIndex)

                        'Interpolate to get data for the exact event.
                        stationInterpolated.WeatherData.Add(New WeatherData(stationBefore.WeatherData(0).Year, stationBefore.WeatherData(0).Month, stationBefore.WeatherData(0).Day, stationBefore.WeatherData(0).Hour, stationBefore.WeatherData(0).Minute, stationBefore.WeatherData(0).SearchIndex, stationBefore.WeatherData(0).ValidData, stationBefore.WeatherData(0).DewPointTemperature + ipolRatio * (stationBefore.WeatherData(0).DewPointTemperature - stationAfter.WeatherData(0).DewPointTemperature), stationBefore.WeatherData(0).DirectNormalIrradiance + ipolRatio * (stationBefore.WeatherData(0).DirectNormalIrradiance - stationAfter.WeatherData(0).DirectNormalIrradiance), stationBefore.WeatherData(0).DiffuseHorizontalIrradiance + ipolRatio * (stationBefore.WeatherData(0).DiffuseHorizontalIrradiance - stationAfter.WeatherData(0).DiffuseHorizontalIrradiance)))
                        ' Each value is later + ratio × (later - earlier). A direct normal
                        ' irradiance of 400 in the later row and 200 in the earlier row gives 400
                        ' - 0.5 × 200 = 300, the midpoint. The date, hour, minute, SearchIndex and
                        ' ValidData are copied from the later row.
                        station.WeatherData = stationInterpolated.WeatherData
                        resultFlag = SearchResultFlag.Interpolated
                        Return station

                    ElseIf foundDataAfter Then
                        'We have not found weather data before the sample time index.
                        station.WeatherData = stationAfter.WeatherData
                        resultFlag = SearchResultFlag.Closest
                        Return station

                    Else
                        'We have not found weather data before or after the sample time index. The WeatherData list is empty but we shall return the weather station so that the invalid weather station record can be seen.
                        station.WeatherData = Nothing
                        resultFlag = SearchResultFlag.MatchNotFound
                        Return station

                    End If

                Else
                    ' Reached only when no exact row was found and matchFlag is none of Exact,
                    ' Closest or Interpolated.
                    Return Nothing
                End If

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the first station whose FileName or Description equals the given text exactly, without
    ''' weather records. Returns Nothing for an empty name, no match, a closed connection or a read
    ''' error. The connection is opened before the empty-name check, so even a call with an empty
    ''' name opens it.
    ''' </summary>
    Public Function GetStation(ByVal stationName As String) As WeatherStation

        Dim reader As SQLiteDataReader = Nothing
        Dim cmd As SQLiteCommand
        Dim station As WeatherStation

        OpenConnection()

        If String.IsNullOrEmpty(stationName) Then Return Nothing

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand("SELECT WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone FROM WeatherStation WHERE FileName = @StationName OR Description = @StationName", Me.WeatherDbConnection)
                cmd.Parameters.AddWithValue("@StationName", stationName)
                reader = cmd.ExecuteReader()
                If reader.Read Then
                    station = New WeatherStation
                    station.Index = CInt(reader("WeatherStationIndex"))
                    station.FileName = CStr(reader("FileName"))
                    station.Description = CStr(reader("Description"))
                    station.Country = CStr(reader("Country"))
                    station.State = CStr(reader("State"))
                    station.City = CStr(reader("City"))
                    station.Latitude = CDbl(reader("Latitude"))
                    station.Longitude = CDbl(reader("Longitude"))
                    station.TimeZone = CInt(reader("TimeZone"))
                    station.IsValid = True
                    Return station
                End If

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
            Return Nothing
        End If

        Return Nothing


    End Function

    ''' <summary>
    ''' Builds the full station from its row only to return its Name. Returns Nothing for an index
    ''' of 0 or less, such as the -99 that DeleteStationFromSites writes, and also for no row, a
    ''' closed connection or a read error.
    ''' </summary>
    Public Function GetStationName(ByVal stationIndex As Integer) As String

        Dim reader As SQLiteDataReader = Nothing
        Dim cmd As SQLiteCommand
        Dim station As WeatherStation

        If stationIndex <= 0 Then Return Nothing

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                cmd = New SQLiteCommand(String.Format("SELECT WeatherStationIndex, FileName, Description, Country, State, City, Latitude, Longitude, TimeZone FROM WeatherStation WHERE WeatherStationIndex = {0}", stationIndex), Me.WeatherDbConnection)
                reader = cmd.ExecuteReader()
                If reader.Read Then
                    station = New WeatherStation
                    station.Index = stationIndex
                    station.FileName = CStr(reader("FileName"))
                    station.Description = CStr(reader("Description"))
                    station.Country = CStr(reader("Country"))
                    station.State = CStr(reader("State"))
                    station.City = CStr(reader("City"))
                    station.Latitude = CDbl(reader("Latitude"))
                    station.Longitude = CDbl(reader("Longitude"))
                    station.TimeZone = CInt(reader("TimeZone"))
                    station.IsValid = True
                    Return station.Name
                End If

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return Nothing
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
            Return Nothing
        End If

        Return Nothing


    End Function

    ''' <summary>
    ''' True when some station's FileName equals filename exactly; callers pass the name without
    ''' folder or extension, as the parser stores it. SQLite's default text comparison is
    ''' case-sensitive, so abc_tmy3 does not match ABC_TMY3. A closed connection or any failure
    ''' gives False, and the load then goes on.
    ''' </summary>
    Public Function StationFileExists(ByVal filename As String) As Boolean

        Dim reader As SQLiteDataReader = Nothing

        If String.IsNullOrEmpty(filename) Then Return False

        OpenConnection()

        If Me.WeatherDbConnection.State = ConnectionState.Open Then
            Try
                Dim cmd As New SQLiteCommand("SELECT FileName FROM WeatherStation WHERE FileName = @FileName", Me.WeatherDbConnection)
                cmd.Parameters.AddWithValue("@FileName", filename)
                reader = cmd.ExecuteReader()
                ' HasRows reports a match without reading it; the reader is closed in Finally
                ' after the return value has been taken.
                Return reader.HasRows

            Catch ex As Exception
                If Me.Verbose Then
                    MessageBox.Show(Me.WeatherDatabaseName & ": " & Me.GetErrorMessage(DbTransactionStatus.FailedToReadRecord) & vbCrLf & vbCrLf & ex.ToString)
                End If
                Return False
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If

        Return False

    End Function

    ''' <summary>
    ''' The stored station nearest to the site (haversine distance), without its weather data, or
    ''' Nothing when no station can be read.
    ''' </summary>
    Public Function GetClosestStation(ByVal site As WeatherSite) As WeatherStation
        ' A Nothing list, from a closed connection or a read error, or a Nothing site gives
        ' Nothing; an empty list gives Nothing through FirstOrDefault.
        Dim stations As List(Of WeatherStation) = GetStations()
        If stations Is Nothing OrElse site Is Nothing Then Return Nothing
        ' DistanceFromSite measures against the shared Site, which is given back afterwards.
        Dim previousSite As WeatherSite = WeatherStation.Site
        WeatherStation.Site = site
        Try
            ' The whole ordering runs inside FirstOrDefault, within the Try, so every distance is
            ' computed while the given site is in place and before Finally restores the previous
            ' one. OrderBy is stable, so stations at equal distance keep the FileName order from
            ' GetStations.
            Return stations.OrderBy(Function(station) station.DistanceFromSite).FirstOrDefault()
        Finally
            WeatherStation.Site = previousSite
        End Try
    End Function

    Public Function GetClosestStation(ByVal latitude As Double, ByVal longitude As Double) As WeatherStation
        ' Wraps the coordinates in a throwaway site named Temporary; it is not stored in the site
        ' database.
        Return GetClosestStation(New WeatherSite("Temporary", latitude, longitude))
    End Function

#End Region

#Region " Old Methods "

    ''' <summary>
    ''' Maps a status to the text shown in message boxes; None, Ok and any status not listed give an
    ''' empty string. The InvalidFile and AlreadyExists texts end in a colon and a space, and
    ''' AddStationToDatabase follows AlreadyExists with a blank line and the file name.
    ''' </summary>
    Private Function GetErrorMessage(ByVal dbTransStatus As DbTransactionStatus) As String

        Select Case dbTransStatus
            Case DbTransactionStatus.FailedToCreateDB
                Return "Failed to Create database."
            Case DbTransactionStatus.FailedToCreateTable
                Return "Failed to CREATE table."
            Case DbTransactionStatus.FailedToOpenDBConnection
                Return "Failed to Open DB Connection to database."
            Case DbTransactionStatus.FailedToCompressDB
                Return "Failed to Compress database."
            Case DbTransactionStatus.FailedToBeginTrans
                Return "Failed to Begin DB Transaction."
            Case DbTransactionStatus.FailedToCommitTrans
                Return "Failed to Commit DB Transaction."
            Case DbTransactionStatus.FailedToRollbackTrans
                Return "Failed to Rollback DB Transaction."
            Case DbTransactionStatus.FailedToInsertRecord
                Return "Failed to INSERT record."
            Case DbTransactionStatus.FailedToDeleteRecord
                Return "Failed to DELETE record."
            Case DbTransactionStatus.FailedToUpdateRecord
                Return "Failed to UPDATE record."
            Case DbTransactionStatus.FailedToReadRecord
                Return "Failed to READ record."
            Case DbTransactionStatus.InvalidFile
                Return "ERROR: The EPW file is missing and cannot be loaded: "
            Case DbTransactionStatus.MissingData
                Return "ERROR: The EPW file is missing data and will not load properly."
            Case DbTransactionStatus.InvalidData
                Return "ERROR: The EPW file contains Invalid Data and will not load properly."
            Case DbTransactionStatus.AlreadyExists
                Return "This EPW file already exists in the database: "
            Case DbTransactionStatus.InvalidFieldToRead
                Return "Attempting to search table with invalid field."
            Case DbTransactionStatus.None, DbTransactionStatus.Ok
                Return ""
            Case Else
                Return ""
        End Select

    End Function


    ''' <summary>
    ''' Leaves both paths unset and does not call Initialize. A COM client therefore has to set
    ''' SiteDatabasePath and WeatherDatabasePath and then call Initialize, before the files exist
    ''' and before the SQLite resolver is hooked.
    ''' </summary>
    <Obsolete("Parameterless constructor for COM Interop only!")>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the GetSites list into an array for COM callers, since COM can take arrays but not a
    ''' generic List.
    ''' </summary>
    <Obsolete("This method is for COM interop only. Use the GetSiteInfoData function instead.")>
    Public Function GetSitesArray() As WeatherSite()
        Return GetSites.ToArray
    End Function

    ''' <summary>
    ''' Copies the GetStations list into an array for COM callers, in the same FileName order and
    ''' without weather records.
    ''' </summary>
    <Obsolete("This method is for COM interop only. Use the GetSiteInfoData function instead.")>
    Public Function GetStationsArray() As WeatherStation()
        Return GetStations.ToArray
    End Function

#End Region

End Class

End Namespace
