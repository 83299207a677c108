' Shows the sites of a weather database in a grid, where the user can add, delete, edit and pick a
' site and attach a weather station to it. When the form is shown it starts a database transaction
' if none is running. OK commits it; Cancel and the close box roll it back, so a whole session's
' edits succeed or fail together. Grid events keep SelectedSite pointing at the site object of the
' focused row. The UpdatingGridData flag mutes those events while the grid is rebound. Station
' choice is handed to a WeatherStationManagerForm, and its result is written back as a modified
' site.
Imports Valrefen.UserControls
Imports System.Windows.Forms
Imports Valrefen.Utilities

Namespace Valrefen.WeatherData
''' <summary>
''' Presents a list of Sites to the user.  The user can add sites, remove them, or select a site 
''' </summary>
''' <remarks>
''' Directly manipulating sites happens in the list here.  However setting the properties such as
''' weather station and latitude/longitude (especially latitude/longitude) happens in the WeatherStationManagerForm
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class WeatherSiteManagerForm
    Inherits ValrefenForm(Of WeatherSiteManagerFormSettings)
    Implements ComInterop

    ''' <summary>
    ''' Interface exposed to COM clients
    ''' </summary>
    Public Interface ComInterop

        ''' <summary>
        ''' Members exposed to COM through the AutoDual class interface, re-declaring base-form
        ''' members so COM clients can reach them.
        ''' </summary>
        Property WeatherDb() As WeatherDatabase

        Property SelectedSite() As WeatherSite

        ReadOnly Property SelectedStation() As WeatherStation

        Overloads Property FormHelpTopicProvider() As ValrefenHelpTopicProvider
        Overloads Property FormSettingsProviderInfo() As ValrefenSettingsProviderInfo

        Property StationFormHelpTopicProvider As ValrefenHelpTopicProvider
        Property StationFormSettingsProviderInfo As ValrefenSettingsProviderInfo
        Overloads Function ShowDialog() As DialogResult

    End Interface

#Region " Properties "

    ''' <summary>
    ''' Help provider passed on to the WeatherStationManagerForm opened from FindStation.
    ''' </summary>
    Public Property StationFormHelpTopicProvider As ValrefenHelpTopicProvider Implements ComInterop.StationFormHelpTopicProvider

    Public Property StationFormSettingsProviderInfo As ValrefenSettingsProviderInfo Implements ComInterop.StationFormSettingsProviderInfo

#End Region

#Region " Data Members "

    ''' <summary>
    ''' Must be set before the form is shown; the Shown handler closes the form when it is Nothing.
    ''' </summary>
    Private _WeatherDb As WeatherDatabase
    ''' <summary>
    ''' List bound to the grid; each refresh replaces it with a new list from the database.
    ''' </summary>
    Private Sites As List(Of WeatherSite)

    ''' <summary>
    ''' Points at an object inside Sites, so grid edits to the focused row change it directly.
    ''' </summary>
    Private _SelectedSite As WeatherSite

#End Region

#Region " Public Interface "

    ''' <summary>
    ''' Database that the selected site is in (Read/Write)
    ''' </summary>
    Public Property WeatherDb() As WeatherDatabase Implements ComInterop.WeatherDb
        Get
            Return _WeatherDb
        End Get
        Set(value As WeatherDatabase)
            _WeatherDb = value
        End Set
    End Property

    ''' <summary>
    ''' Site currently selected (Read/Write)
    ''' </summary>
    Public Property SelectedSite() As WeatherSite Implements ComInterop.SelectedSite
        Get
            Return _SelectedSite
        End Get
        Set(value As WeatherSite)
            _SelectedSite = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the station attached to the selected site (ReadOnly)
    ''' </summary>
    Public ReadOnly Property SelectedStation As WeatherStation Implements ComInterop.SelectedStation
        Get
            ' A WeatherStationIndex of 0 means no station; btnClearStation_Click stores 0 to
            ' detach one.
            If SelectedSite IsNot Nothing Then
                If SelectedSite.WeatherStationIndex > 0 Then
                    Return WeatherDb.GetStation(CStr(SelectedSite.WeatherStationIndex))
                End If
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region " Constructors and Destructors "

    ''' <summary>
    ''' Creates a new instance (required for COM Interop) - do not use
    ''' </summary>
    Public Sub New()
        ' COM clients must then set WeatherDb and the provider properties themselves before
        ' calling ShowDialog.
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="database">The WeatherDatabase this comes from</param>
    Public Sub New(ByVal database As WeatherDatabase, help As ValrefenHelpTopicProvider)

        MyBase.New(help)
        InitializeComponent()

        Me.WeatherDb = database
        ' The same help provider serves the station form; StationFormSettingsProviderInfo stays
        ' Nothing with this constructor.
        Me.StationFormHelpTopicProvider = help

    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="database">The WeatherDatabase this comes from</param>
    Public Sub New(ByVal database As WeatherDatabase, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)

        MyBase.New(info, help)
        InitializeComponent()

        Me.WeatherDb = database
        ' Station help reuses the form's help provider; StationFormSettingsProviderInfo stays
        ' Nothing here as well.
        Me.StationFormHelpTopicProvider = help

    End Sub

    ''' <summary>
    ''' Create a new instance
    ''' </summary>
    ''' <param name="database"></param>
    ''' <param name="info"></param>
    ''' <param name="help"></param>
    ''' <param name="stationInfo"></param>
    ''' <param name="stationHelp"></param>
    ''' <remarks></remarks>
    Public Sub New(database As WeatherDatabase, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider, stationInfo As ValrefenSettingsProviderInfo, stationHelp As ValrefenHelpTopicProvider)

        MyBase.New(info, help)
        InitializeComponent()

        Me.WeatherDb = database

        Me.StationFormSettingsProviderInfo = stationInfo
        Me.StationFormHelpTopicProvider = stationHelp

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub WeatherSiteManagerForm_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        ' Without a database no grid can be filled, so the form closes at once; FormClosing checks
        ' for Nothing for this case.
        If WeatherDb Is Nothing Then
            MessageBox.Show("Error:  No Weather Database found.")
            Me.Close()
            Return
        End If

        ' An already running transaction is joined rather than nested, and its later commit or
        ' rollback is still done by this form.
        If Not WeatherDb.UsingBeginCommitTransactions Then WeatherDb.BeginTransaction()

        ' Loads the grid first so the row for a SelectedSite preset by the caller can be found and
        ' focused.
        UpdateGridData()
        UpdateSelectedRowFromSelectedSite()

    End Sub

    Private UpdatingGridData As Boolean

    ''' <summary>
    ''' While the flag is set, focus and row events raised by rebinding do not overwrite
    ''' SelectedSite.
    ''' </summary>
    Private Sub UpdateGridData()

        UpdatingGridData = True
        Sites = WeatherDb.GetSites()
        grdSiteManager.DataSource = Sites
        UpdatingGridData = False

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        Dim site As New WeatherSite
        ' Adds a default site; afterwards SelectedSite follows whichever row the grid focuses
        ' after rebinding.
        Dim stat As DbTransactionStatus = WeatherDb.AddSite(site)
        UpdateGridData()
        UpdateSelectedSiteFromSelectedRow()
        grdSiteManager.Select()

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        If SelectedSite Is Nothing Then
            MessageBox.Show("Nothing selected!  You must selecte an item to delete before clicking the Delete button.")
            Return
        End If

        If MessageBox.Show("Are you sure you wish to delete site " & SelectedSite.Name & "?", "Delete Site", MessageBoxButtons.OKCancel) <> Windows.Forms.DialogResult.OK Then Return

        ' Deletes by the site's Index; the refresh then takes SelectedSite from the newly focused
        ' row, or Nothing if the grid is empty.
        WeatherDb.DeleteSite(SelectedSite.Index)
        UpdateGridData()
        UpdateSelectedSiteFromSelectedRow()

    End Sub

    Private Sub FindStation()

        If SelectedSite Is Nothing Then Return

        ' Assigned on the WeatherStation type, not an instance, before the station form is
        ' created.
        WeatherStation.Site = SelectedSite
        Using wsm As New WeatherStationManagerForm(WeatherDb, StationFormSettingsProviderInfo, StationFormHelpTopicProvider)

            ' A site with a station opens with that station preselected; otherwise the station
            ' closest to the site is offered.
            If SelectedSite.WeatherStationIndex > 0 Then
                wsm.SelectedStation = WeatherDb.GetStation(SelectedSite.WeatherStationIndex, True)
            Else
                wsm.SelectedStation = WeatherDb.GetClosestStation(SelectedSite)
            End If
            If wsm.ShowDialog = Windows.Forms.DialogResult.OK Then

                If wsm.SelectedStation IsNot Nothing Then

                    ' A fresh object carries only station, name, index and coordinates to
                    ' ModifySite; other WeatherSite properties keep their defaults.
                    Dim site As New WeatherSite

                    With site
                        .WeatherStationIndex = wsm.SelectedStation.Index
                        .Name = SelectedSite.Name
                        .Index = SelectedSite.Index
                        ' Station coordinates win when the user asks for them or when the site has
                        ' both latitude and longitude at 0. Example: a site at (0, 0) takes the
                        ' station's position; a site at (45.2, -93.1) keeps it unless the box is
                        ' ticked.
                        If wsm.UseStationLatitudeAndLongitude OrElse Not (SelectedSite.Latitude <> 0 OrElse SelectedSite.Longitude <> 0) Then
                            .Latitude = wsm.SelectedStation.Latitude
                            .Longitude = wsm.SelectedStation.Longitude
                        Else
                            .Latitude = SelectedSite.Latitude
                            .Longitude = SelectedSite.Longitude
                        End If
                    End With

                    WeatherDb.ModifySite(site)
                    UpdateGridData()
                    ' Refocuses by the unchanged Index, so SelectedSite becomes the reloaded
                    ' object holding the new station.
                    UpdateSelectedRowFromSelectedSite()

                End If

            End If

        End Using

    End Sub

    Private Sub btnFindStation_Click(sender As Object, e As EventArgs) Handles btnFindStation.Click
        FindStation()
    End Sub

    Private Sub btnClearStation_Click(sender As Object, e As EventArgs) Handles btnClearStation.Click
        If SelectedSite Is Nothing Then Return
        ' Edits the bound object in place, then saves it and reloads the grid.
        SelectedSite.WeatherStationIndex = 0
        WeatherDb.ModifySite(SelectedSite)
        UpdateGridData()
        UpdateSelectedRowFromSelectedSite()
    End Sub

    Private Sub GridView1_GotFocus(sender As Object, e As EventArgs) Handles GridView1.GotFocus
        ' Focus, row-change and click events all resync SelectedSite, except during a rebind.
        If Not UpdatingGridData Then UpdateSelectedSiteFromSelectedRow()
    End Sub

    Private Sub GridView1_RowCellClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles GridView1.RowCellClick
        ' Clicking the station name cell opens station selection for the site.
        If e.Column.Equals(colWeatherStationName) Then FindStation()
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' The grid has already written the new value into the bound site, so saving SelectedSite
        ' stores the edit.
        WeatherDb.ModifySite(SelectedSite)
    End Sub

    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If Not UpdatingGridData Then UpdateSelectedSiteFromSelectedRow()
    End Sub

    Private Sub GridView1_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView1.RowClick
        If Not UpdatingGridData Then UpdateSelectedSiteFromSelectedRow()
    End Sub

    Private Sub UpdateSelectedRowFromSelectedSite()

        ' With no preset site, whichever row the grid focused after binding becomes the selection.
        If SelectedSite Is Nothing Then
            UpdateSelectedSiteFromSelectedRow()
        Else
            ' Searches the site-index column from row 0; a negative handle means the site is not
            ' in the list.
            Dim i As Integer = GridView1.LocateByValue(0, colSiteIndex, SelectedSite.Index)
            ' Focusing row 0 first makes the next assignment a real change when i is another row.
            ' A site found in the grid is then re-read from the freshly loaded list instead of
            ' pointing at an object from the old one, also when i is row 0 and no focus change
            ' fires. A site not in the list stays as the caller gave it.
            GridView1.FocusedRowHandle = 0
            GridView1.FocusedRowHandle = i
            If i >= 0 Then UpdateSelectedSiteFromSelectedRow()
        End If

    End Sub

    Private Sub UpdateSelectedSiteFromSelectedRow()
        ' Nothing when no valid row is focused, such as in an empty grid.
        SelectedSite = TryCast(GridView1.GetRow(GridView1.FocusedRowHandle), WeatherSite)
    End Sub

    ''' <summary>
    ''' Passes straight through to the base property so it appears on the COM interface.
    ''' </summary>
    Public Overloads Property FormHelpTopicProvider As ValrefenHelpTopicProvider Implements ComInterop.FormHelpTopicProvider
        Get
            Return MyBase.FormHelpTopicProvider
        End Get
        Set(value As ValrefenHelpTopicProvider)
            MyBase.FormHelpTopicProvider = value
        End Set
    End Property

    Public Overloads Property FormSettingsProviderInfo As ValrefenSettingsProviderInfo Implements ComInterop.FormSettingsProviderInfo
        Get
            Return MyBase.FormSettingsProviderInfo
        End Get
        Set(value As ValrefenSettingsProviderInfo)
            MyBase.FormSettingsProviderInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Re-declared so COM clients can open the form modally through ComInterop.
    ''' </summary>
    Public Overloads Function ShowDialog() As DialogResult Implements ComInterop.ShowDialog
        Return MyBase.ShowDialog()
    End Function

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Commits every add, delete and edit made since the form was shown.
        If WeatherDb.UsingBeginCommitTransactions Then WeatherDb.CommitTransaction()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Clearing the selection tells the caller that no site was chosen.
        SelectedSite = Nothing
        If WeatherDb.UsingBeginCommitTransactions Then WeatherDb.RollbackTransaction()
    End Sub

    Private Sub WeatherSiteManagerForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The title bar close box undoes the changes as Cancel does.
        If WeatherDb IsNot Nothing AndAlso WeatherDb.UsingBeginCommitTransactions Then WeatherDb.RollbackTransaction()
    End Sub

    Private Sub WeatherSiteManagerForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub grdSiteManager_Click(sender As Object, e As EventArgs) Handles grdSiteManager.Click

    End Sub

#End Region

End Class

End Namespace
