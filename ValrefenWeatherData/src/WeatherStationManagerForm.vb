' Lets a user browse, add and delete the weather stations in a WeatherDatabase and choose one,
' which callers read back through SelectedStation or the ComInterop interface. When the form is
' shown, it opens a database transaction unless one is already active, and records in
' MyUsingBeginCommitTransactions that it owns it. OK commits that transaction, while Cancel or any
' other close rolls it back. After each add or delete, the grid is rebound to a fresh station
' list. UpdatingGridData silences grid focus events during rebinding so SelectedStation and the
' focused row stay in step.
Imports Valrefen.Utilities

Namespace Valrefen.WeatherData
''' <summary>
''' AutoDual gives COM clients a generated dual interface over the public members, in addition to
''' the explicit ComInterop interface below.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class WeatherStationManagerForm
    Inherits ValrefenForm(Of WeatherStationManagerFormSettings)
    Implements WeatherStationManagerForm.ComInterop

#Region "Constructors"
    ''' <summary>
    ''' WeatherDb stays Nothing here, so it must be assigned before the form is shown; otherwise
    ''' Shown reports an error and closes the form.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal database As WeatherDatabase, ByVal help As ValrefenHelpTopicProvider)
        MyBase.New(help)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.WeatherDb = database
    End Sub

    ''' <summary>
    ''' Same as the previous constructor, but also hands the settings provider info to the base
    ''' form.
    ''' </summary>
    Public Sub New(ByVal database As WeatherDatabase, ByVal info As ValrefenSettingsProviderInfo, ByVal help As ValrefenHelpTopicProvider)
        MyBase.New(info, help)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.WeatherDb = database
    End Sub

#End Region

#Region " Properties "
    Public Property WeatherDb() As WeatherDatabase Implements ComInterop.WeatherDb

    ''' <summary>
    ''' The dialog's result; focus changes in the grid rewrite it, and Cancel sets it to Nothing.
    ''' </summary>
    Public Property SelectedStation() As WeatherStation Implements ComInterop.SelectedStation

    ''' <summary>
    ''' True only while this form owns the transaction it began, so a transaction opened by the
    ''' caller is never committed or rolled back here.
    ''' </summary>
    Public Property MyUsingBeginCommitTransactions() As Boolean = False

    Private Property _UseStationLatitudeAndLongitude() As Boolean
    ''' <summary>
    ''' The form only stores this value from the checkbox so callers can read it after the dialog
    ''' closes.
    ''' </summary>
    Public Property UseStationLatitudeAndLongitude() As Boolean Implements ComInterop.UseStationLatitudeAndLongitude
        Get
            Return _UseStationLatitudeAndLongitude
        End Get
        Set(ByVal value As Boolean)
            _UseStationLatitudeAndLongitude = value
        End Set
    End Property
#End Region

#Region " Private Fields "
    ''' <summary>
    ''' The list bound to the grid, replaced by each reload.
    ''' </summary>
    Private Stations As List(Of WeatherStation)
    ''' <summary>
    ''' While True, the grid focus handlers skip syncing SelectedStation, because rebinding moves
    ''' focus through rows the user never picked.
    ''' </summary>
    Private UpdatingGridData As Boolean
#End Region

#Region " Form Events "
    Private Sub WeatherStationManagerForm_Shown( _
         ByVal sender As Object, _
         ByVal e As System.EventArgs) _
         Handles Me.Shown

        If Me.WeatherDb Is Nothing Then
            MessageBox.Show("Error:  No Weather Database found.")
            Me.Close()
            Exit Sub
        End If

        ' Begin a transaction only when none is active, so Cancel can undo adds and deletes made
        ' in this dialog.
        If Not Me.WeatherDb.UsingBeginCommitTransactions Then
            Me.WeatherDb.BeginTransaction()
            Me.MyUsingBeginCommitTransactions = True
        End If

        prgStatus.Visible = False

        ' Rows must be loaded before sorting and before LocateByValue can find the preset station.
        UpdateGridData()
        InitializeGridSort()
        UpdateSelectedRowFromSelectedStation()
    End Sub

    Private Sub UpdateGridData()
        UpdatingGridData = True
        Stations = Me.WeatherDb.GetStations()
        grdStationManager.DataSource = Stations
        UpdatingGridData = False
    End Sub

    Private Sub InitializeGridSort()
        UpdatingGridData = True
        ' The distance column only has meaning when a shared site is set, so the band is hidden
        ' otherwise; with a site, the nearest stations sort to the top.
        bandDistance.Visible = (WeatherStation.Site IsNot Nothing)

        If (WeatherStation.Site IsNot Nothing) Then
            GridView1.BeginSort()

            GridView1.ClearSorting()
            colDistance.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

            GridView1.EndSort()
        End If
        UpdatingGridData = False
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        prgStatus.Value = 0
        prgStatus.Visible = True

        ' The load reports progress through prgStatus, which is shown only for the duration of the
        ' call.
        Dim result As DbTransactionStatus = Me.WeatherDb.LoadEnergyPlusWeatherFile(prgStatus, _
            False)

        prgStatus.Visible = False

        UpdateGridData()

        ' A positive last station index selects the newly loaded station; otherwise the earlier
        ' selection is restored.
        If (Me.WeatherDb.LastStationIndex > 0) Then
            Me.SelectedStation = Me.WeatherDb.GetStation(CStr(Me.WeatherDb.LastStationIndex))
        End If

        UpdateSelectedRowFromSelectedStation()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If SelectedStation Is Nothing Then
            MessageBox.Show("Nothing selected!  You must select an item to delete before clicking the Delete button.")
            Exit Sub
        End If

        If MessageBox.Show( _
            "Are you sure you wish to delete station " & SelectedStation.Index & "?" & vbCrLf & vbCrLf & SelectedStation.Name, _
            "Delete Weather Station", _
            MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then

            Dim selectionBeforeRemove As Integer = GridView1.FocusedRowHandle

            ' Once the station is gone, it cannot be located in the grid, so the selection is
            ' taken from whichever row the rebound grid focuses.
            Me.WeatherDb.DeleteStation(SelectedStation.Index)
            UpdateGridData()
            UpdateSelectedStationFromSelectedRow()
        End If
    End Sub

    Private Sub GridView1_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        If e.Column Is colDistance Then
            ' The cell value is taken as miles; the text shows miles on one line and kilometres
            ' below, each with two significant figures.
            Dim miles As Double = CDbl(e.Value)

            e.DisplayText = String.Format( _
                "{0} mi{1}({2} km)", _
                miles.ToNumericString(DisplayPrecisionMode.SignificantFigures, 2), _
                vbCrLf, _
                ValrefenUnitConversion.ToKilometers(miles, ValrefenUnitType.Distance).ToNumericString(DisplayPrecisionMode.SignificantFigures, 2))
        End If
    End Sub

    Private Sub GridView1_FocusedRowChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If UpdatingGridData Then Exit Sub

        UpdateSelectedStationFromSelectedRow()
    End Sub

    Private Sub UpdateSelectedRowFromSelectedStation()
        If Me.SelectedStation Is Nothing Then
            UpdateSelectedStationFromSelectedRow()
        Else
            ' Focusing row 0 first means the next assignment is a change for any other handle, so
            ' FocusedRowChanged fires and SelectedStation is re-read from the grid.
            Dim rowHandle As Integer = GridView1.LocateByValue(0, colStationIndex, Me.SelectedStation.Index)
            GridView1.FocusedRowHandle = 0
            GridView1.FocusedRowHandle = rowHandle
        End If
    End Sub

    Private Sub UpdateSelectedStationFromSelectedRow()
        ' TryCast yields Nothing when no data row is focused, for example in an empty grid.
        Me.SelectedStation = TryCast(GridView1.GetRow(GridView1.FocusedRowHandle), WeatherStation)
    End Sub

    Private Sub chkUseStationLatitudeAndLongitude_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseStationLatitudeAndLongitude.CheckedChanged
        UseStationLatitudeAndLongitude = chkUseStationLatitudeAndLongitude.Checked
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Shadows re-declares the base members so they can implement ComInterop while still delegating
    ''' to the base form.
    ''' </summary>
    Public Shadows Property FormHelpTopicProvider() As ValrefenHelpTopicProvider Implements ComInterop.FormHelpTopicProvider
        Get
            Return MyBase.FormHelpTopicProvider
        End Get
        Set(ByVal value As ValrefenHelpTopicProvider)
            MyBase.FormHelpTopicProvider = value
        End Set
    End Property

    Public Shadows Property FormSettingsProviderInfo() As ValrefenSettingsProviderInfo Implements ComInterop.FormSettingsProviderInfo
        Get
            Return MyBase.FormSettingsProviderInfo
        End Get
        Set(ByVal value As ValrefenSettingsProviderInfo)
            MyBase.FormSettingsProviderInfo = value
        End Set
    End Property

    Public Shadows Function ShowDialog() As System.Windows.Forms.DialogResult Implements ComInterop.ShowDialog
        Return MyBase.ShowDialog()
    End Function
#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing the selection tells the caller that nothing was chosen; rolling back discards
        ' every add and delete made since Shown.
        Me.SelectedStation = Nothing

        If MyUsingBeginCommitTransactions Then
            Me.WeatherDb.RollbackTransaction()
            Me.MyUsingBeginCommitTransactions = False
        End If
    End Sub

    Private Sub grdStationManager_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdStationManager.Click
    End Sub

    Private Sub WeatherStationManagerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Committing and clearing the flag before Close keeps FormClosing from rolling back the
        ' committed work.
        If MyUsingBeginCommitTransactions Then
            Me.WeatherDb.CommitTransaction()
            Me.MyUsingBeginCommitTransactions = False
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub WeatherStationManagerForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Covers closes that go through neither OK nor Cancel, such as the title-bar button, so an
        ' owned transaction is never left open.
        If MyUsingBeginCommitTransactions Then
            Me.WeatherDb.RollbackTransaction()
            Me.MyUsingBeginCommitTransactions = False
        End If
    End Sub

    ''' <summary>
    ''' Gaining focus re-reads the focused row in case it changed while the grid was unfocused.
    ''' </summary>
    Private Sub GridView1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.GotFocus
        If UpdatingGridData Then Exit Sub

        UpdateSelectedStationFromSelectedRow()
    End Sub

    ''' <summary>
    ''' Clicking the already focused row raises no FocusedRowChanged, so the click syncs
    ''' SelectedStation directly.
    ''' </summary>
    Private Sub GridView1_RowClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView1.RowClick
        If UpdatingGridData Then Exit Sub

        UpdateSelectedStationFromSelectedRow()
    End Sub

#Region " COM Interop "
    ''' <summary>
    ''' The members COM callers need to configure the form, show it modally and read the chosen
    ''' station.
    ''' </summary>
    Public Interface ComInterop
        Property WeatherDb() As WeatherDatabase
        Property SelectedStation() As WeatherStation
        Property FormHelpTopicProvider() As ValrefenHelpTopicProvider
        Property FormSettingsProviderInfo() As ValrefenSettingsProviderInfo
        Property UseStationLatitudeAndLongitude() As Boolean
        Function ShowDialog() As System.Windows.Forms.DialogResult
    End Interface
#End Region
End Class
End Namespace
