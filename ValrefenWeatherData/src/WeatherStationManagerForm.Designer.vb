Imports Valrefen.Utilities

Namespace Valrefen.WeatherData
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WeatherStationManagerForm
    Inherits ValrefenForm(Of WeatherStationManagerFormSettings)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.grdStationManager = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.BandedGrid.AdvBandedGridView
        Me.bandStation = New DevExpress.XtraGrid.Views.BandedGrid.GridBand
        Me.colCity = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.colState = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.colCountry = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.colWeatherFile = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.colStationIndex = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.bandLocation = New DevExpress.XtraGrid.Views.BandedGrid.GridBand
        Me.colLatitude = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.colLongitude = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.bandDistance = New DevExpress.XtraGrid.Views.BandedGrid.GridBand
        Me.colDistance = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Me.RepositoryItemMemoEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.prgStatus = New System.Windows.Forms.ProgressBar
        Me.chkUseStationLatitudeAndLongitude = New System.Windows.Forms.CheckBox
        Me.ValrefenHelpButton1 = New Valrefen.UserControls.ValrefenHelpButton
        CType(Me.grdStationManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(387, 327)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(468, 327)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(12, 327)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 6
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(93, 327)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 7
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'grdStationManager
        '
        Me.grdStationManager.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdStationManager.Location = New System.Drawing.Point(0, 0)
        Me.grdStationManager.LookAndFeel.SkinName = "Office 2010 Silver"
        Me.grdStationManager.LookAndFeel.UseDefaultLookAndFeel = False
        Me.grdStationManager.MainView = Me.GridView1
        Me.grdStationManager.Margin = New System.Windows.Forms.Padding(3, 3, 3, 12)
        Me.grdStationManager.Name = "grdStationManager"
        Me.grdStationManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1, Me.RepositoryItemMemoEdit1})
        Me.grdStationManager.Size = New System.Drawing.Size(585, 312)
        Me.grdStationManager.TabIndex = 5
        Me.grdStationManager.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.BandPanel.BackColor = System.Drawing.Color.Gray
        Me.GridView1.Appearance.BandPanel.BorderColor = System.Drawing.Color.Gray
        Me.GridView1.Appearance.BandPanel.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GridView1.Appearance.BandPanel.Options.UseBackColor = True
        Me.GridView1.Appearance.BandPanel.Options.UseBorderColor = True
        Me.GridView1.Appearance.BandPanel.Options.UseFont = True
        Me.GridView1.Appearance.BandPanelBackground.BackColor = System.Drawing.Color.Black
        Me.GridView1.Appearance.BandPanelBackground.Options.UseBackColor = True
        Me.GridView1.Appearance.ColumnFilterButton.BackColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.ColumnFilterButton.BorderColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.ColumnFilterButton.ForeColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseBackColor = True
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseBorderColor = True
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseForeColor = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.BackColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.ColumnFilterButtonActive.BorderColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.ColumnFilterButtonActive.ForeColor = System.Drawing.Color.Gainsboro
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseBackColor = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseBorderColor = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseForeColor = True
        Me.GridView1.Appearance.Empty.BackColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.Empty.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal
        Me.GridView1.Appearance.Empty.Options.UseBackColor = True
        Me.GridView1.Appearance.EvenRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.GridView1.Appearance.EvenRow.Options.UseBackColor = True
        Me.GridView1.Appearance.FilterCloseButton.BackColor = System.Drawing.Color.Gray
        Me.GridView1.Appearance.FilterCloseButton.BorderColor = System.Drawing.Color.Gray
        Me.GridView1.Appearance.FilterCloseButton.Options.UseBackColor = True
        Me.GridView1.Appearance.FilterCloseButton.Options.UseBorderColor = True
        Me.GridView1.Appearance.FilterPanel.BackColor = System.Drawing.Color.Gray
        Me.GridView1.Appearance.FilterPanel.ForeColor = System.Drawing.Color.Black
        Me.GridView1.Appearance.FilterPanel.Options.UseBackColor = True
        Me.GridView1.Appearance.FilterPanel.Options.UseForeColor = True
        Me.GridView1.Appearance.FocusedCell.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GridView1.Appearance.FocusedCell.Options.UseBackColor = True
        Me.GridView1.Appearance.FocusedRow.BackColor = System.Drawing.Color.Black
        Me.GridView1.Appearance.FocusedRow.ForeColor = System.Drawing.Color.White
        Me.GridView1.Appearance.FooterPanel.BackColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.FooterPanel.BorderColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.FooterPanel.Options.UseBackColor = True
        Me.GridView1.Appearance.FooterPanel.Options.UseBorderColor = True
        Me.GridView1.Appearance.GroupButton.BackColor = System.Drawing.Color.Silver
        Me.GridView1.Appearance.GroupButton.BorderColor = System.Drawing.Color.Silver
        Me.GridView1.Appearance.GroupButton.Options.UseBackColor = True
        Me.GridView1.Appearance.GroupButton.Options.UseBorderColor = True
        Me.GridView1.Appearance.GroupFooter.BackColor = System.Drawing.Color.Silver
        Me.GridView1.Appearance.GroupFooter.BorderColor = System.Drawing.Color.Silver
        Me.GridView1.Appearance.GroupFooter.Options.UseBackColor = True
        Me.GridView1.Appearance.GroupFooter.Options.UseBorderColor = True
        Me.GridView1.Appearance.GroupPanel.BackColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.GroupPanel.ForeColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.GroupPanel.Options.UseBackColor = True
        Me.GridView1.Appearance.GroupPanel.Options.UseForeColor = True
        Me.GridView1.Appearance.GroupRow.BackColor = System.Drawing.Color.Silver
        Me.GridView1.Appearance.GroupRow.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GridView1.Appearance.GroupRow.Options.UseBackColor = True
        Me.GridView1.Appearance.GroupRow.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.BackColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.HeaderPanel.BorderColor = System.Drawing.Color.DarkGray
        Me.GridView1.Appearance.HeaderPanel.Options.UseBackColor = True
        Me.GridView1.Appearance.HeaderPanel.Options.UseBorderColor = True
        Me.GridView1.Appearance.HeaderPanelBackground.BackColor = System.Drawing.Color.Black
        Me.GridView1.Appearance.HeaderPanelBackground.Options.UseBackColor = True
        Me.GridView1.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.Black
        Me.GridView1.Appearance.HideSelectionRow.ForeColor = System.Drawing.Color.White
        Me.GridView1.Appearance.HorzLine.BackColor = System.Drawing.Color.LightGray
        Me.GridView1.Appearance.HorzLine.Options.UseBackColor = True
        Me.GridView1.Appearance.OddRow.BackColor = System.Drawing.Color.White
        Me.GridView1.Appearance.OddRow.Options.UseBackColor = True
        Me.GridView1.Appearance.Preview.BackColor = System.Drawing.Color.Gainsboro
        Me.GridView1.Appearance.Preview.ForeColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.Preview.Options.UseBackColor = True
        Me.GridView1.Appearance.Preview.Options.UseForeColor = True
        Me.GridView1.Appearance.Row.BackColor = System.Drawing.Color.White
        Me.GridView1.Appearance.Row.Options.UseBackColor = True
        Me.GridView1.Appearance.RowSeparator.BackColor = System.Drawing.Color.LightGray
        Me.GridView1.Appearance.RowSeparator.Options.UseBackColor = True
        Me.GridView1.Appearance.SelectedRow.BackColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.VertLine.BackColor = System.Drawing.Color.LightGray
        Me.GridView1.Appearance.VertLine.Options.UseBackColor = True
        Me.GridView1.Bands.AddRange(New DevExpress.XtraGrid.Views.BandedGrid.GridBand() {Me.bandStation, Me.bandLocation, Me.bandDistance})
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn() {Me.colStationIndex, Me.colWeatherFile, Me.colCity, Me.colState, Me.colCountry, Me.colLatitude, Me.colLongitude, Me.colDistance})
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.GridControl = Me.grdStationManager
        Me.GridView1.GroupSummary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "", Nothing, "({0})")})
        Me.GridView1.IndicatorWidth = 25
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsDetail.EnableMasterViewMode = False
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsNavigation.AutoFocusNewRow = True
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.EnableAppearanceOddRow = True
        Me.GridView1.OptionsView.ShowHorizontalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.RowSeparatorHeight = 1
        '
        'bandStation
        '
        Me.bandStation.Caption = "Weather Station"
        Me.bandStation.Columns.Add(Me.colCity)
        Me.bandStation.Columns.Add(Me.colState)
        Me.bandStation.Columns.Add(Me.colCountry)
        Me.bandStation.Columns.Add(Me.colWeatherFile)
        Me.bandStation.Columns.Add(Me.colStationIndex)
        Me.bandStation.MinWidth = 20
        Me.bandStation.Name = "bandStation"
        Me.bandStation.Width = 398
        '
        'colCity
        '
        Me.colCity.Caption = "City"
        Me.colCity.FieldName = "City"
        Me.colCity.Name = "colCity"
        Me.colCity.OptionsColumn.ReadOnly = True
        Me.colCity.Visible = True
        Me.colCity.Width = 222
        '
        'colState
        '
        Me.colState.Caption = "State / Region"
        Me.colState.FieldName = "State"
        Me.colState.Name = "colState"
        Me.colState.OptionsColumn.ReadOnly = True
        Me.colState.Visible = True
        Me.colState.Width = 116
        '
        'colCountry
        '
        Me.colCountry.Caption = "Country"
        Me.colCountry.FieldName = "Country"
        Me.colCountry.Name = "colCountry"
        Me.colCountry.OptionsColumn.FixedWidth = True
        Me.colCountry.OptionsColumn.ReadOnly = True
        Me.colCountry.Visible = True
        Me.colCountry.Width = 60
        '
        'colWeatherFile
        '
        Me.colWeatherFile.AppearanceCell.ForeColor = System.Drawing.Color.Gray
        Me.colWeatherFile.AppearanceCell.Options.UseForeColor = True
        Me.colWeatherFile.Caption = "Energy Plus Weather File"
        Me.colWeatherFile.FieldName = "FileName"
        Me.colWeatherFile.Name = "colWeatherFile"
        Me.colWeatherFile.OptionsColumn.ReadOnly = True
        Me.colWeatherFile.RowIndex = 1
        Me.colWeatherFile.Visible = True
        Me.colWeatherFile.Width = 338
        '
        'colStationIndex
        '
        Me.colStationIndex.AppearanceCell.ForeColor = System.Drawing.Color.Gray
        Me.colStationIndex.AppearanceCell.Options.UseForeColor = True
        Me.colStationIndex.AppearanceCell.Options.UseTextOptions = True
        Me.colStationIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.colStationIndex.Caption = "Station"
        Me.colStationIndex.FieldName = "Index"
        Me.colStationIndex.Name = "colStationIndex"
        Me.colStationIndex.OptionsColumn.FixedWidth = True
        Me.colStationIndex.OptionsColumn.ReadOnly = True
        Me.colStationIndex.RowIndex = 1
        Me.colStationIndex.Visible = True
        Me.colStationIndex.Width = 60
        '
        'bandLocation
        '
        Me.bandLocation.AppearanceHeader.Options.UseTextOptions = True
        Me.bandLocation.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bandLocation.Caption = "Location"
        Me.bandLocation.Columns.Add(Me.colLatitude)
        Me.bandLocation.Columns.Add(Me.colLongitude)
        Me.bandLocation.MinWidth = 20
        Me.bandLocation.Name = "bandLocation"
        Me.bandLocation.OptionsBand.FixedWidth = True
        Me.bandLocation.Width = 80
        '
        'colLatitude
        '
        Me.colLatitude.AppearanceCell.Options.UseTextOptions = True
        Me.colLatitude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colLatitude.AppearanceHeader.Options.UseTextOptions = True
        Me.colLatitude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLatitude.Caption = "Latitude"
        Me.colLatitude.FieldName = "LatitudeText"
        Me.colLatitude.Name = "colLatitude"
        Me.colLatitude.OptionsColumn.ReadOnly = True
        Me.colLatitude.Visible = True
        Me.colLatitude.Width = 80
        '
        'colLongitude
        '
        Me.colLongitude.AppearanceCell.Options.UseTextOptions = True
        Me.colLongitude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colLongitude.AppearanceHeader.Options.UseTextOptions = True
        Me.colLongitude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLongitude.Caption = "Longitude"
        Me.colLongitude.FieldName = "LongitudeText"
        Me.colLongitude.Name = "colLongitude"
        Me.colLongitude.OptionsColumn.ReadOnly = True
        Me.colLongitude.RowIndex = 1
        Me.colLongitude.Visible = True
        Me.colLongitude.Width = 80
        '
        'bandDistance
        '
        Me.bandDistance.AppearanceHeader.Options.UseTextOptions = True
        Me.bandDistance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bandDistance.Caption = "Distance"
        Me.bandDistance.Columns.Add(Me.colDistance)
        Me.bandDistance.MinWidth = 20
        Me.bandDistance.Name = "bandDistance"
        Me.bandDistance.OptionsBand.FixedWidth = True
        Me.bandDistance.Width = 80
        '
        'colDistance
        '
        Me.colDistance.AppearanceCell.Options.UseTextOptions = True
        Me.colDistance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colDistance.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDistance.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDistance.AppearanceHeader.Options.UseTextOptions = True
        Me.colDistance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDistance.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colDistance.Caption = "Distance From Site "
        Me.colDistance.ColumnEdit = Me.RepositoryItemMemoEdit1
        Me.colDistance.FieldName = "DistanceFromSite"
        Me.colDistance.Name = "colDistance"
        Me.colDistance.OptionsColumn.AllowEdit = False
        Me.colDistance.OptionsColumn.ReadOnly = True
        Me.colDistance.RowCount = 2
        Me.colDistance.Visible = True
        Me.colDistance.Width = 80
        '
        'RepositoryItemMemoEdit1
        '
        Me.RepositoryItemMemoEdit1.Name = "RepositoryItemMemoEdit1"
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'prgStatus
        '
        Me.prgStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.prgStatus.Location = New System.Drawing.Point(12, 302)
        Me.prgStatus.Name = "prgStatus"
        Me.prgStatus.Size = New System.Drawing.Size(156, 23)
        Me.prgStatus.Step = 1
        Me.prgStatus.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.prgStatus.TabIndex = 6
        Me.prgStatus.Visible = False
        '
        'chkUseStationLatitudeAndLongitude
        '
        Me.chkUseStationLatitudeAndLongitude.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUseStationLatitudeAndLongitude.AutoSize = True
        Me.chkUseStationLatitudeAndLongitude.Location = New System.Drawing.Point(192, 331)
        Me.chkUseStationLatitudeAndLongitude.Name = "chkUseStationLatitudeAndLongitude"
        Me.chkUseStationLatitudeAndLongitude.Size = New System.Drawing.Size(174, 17)
        Me.chkUseStationLatitudeAndLongitude.TabIndex = 4
        Me.chkUseStationLatitudeAndLongitude.Text = "Use Station Latitude/Longitude"
        Me.chkUseStationLatitudeAndLongitude.UseVisualStyleBackColor = True
        '
        'ValrefenHelpButton1
        '
        Me.ValrefenHelpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValrefenHelpButton1.AutoSize = True
        Me.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent
        Me.ValrefenHelpButton1.Location = New System.Drawing.Point(549, 327)
        Me.ValrefenHelpButton1.Name = "ValrefenHelpButton1"
        Me.ValrefenHelpButton1.ShowParentFormHelp = True
        Me.ValrefenHelpButton1.Size = New System.Drawing.Size(23, 23)
        Me.ValrefenHelpButton1.TabIndex = 13
        '
        'WeatherStationManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(584, 362)
        Me.Controls.Add(Me.prgStatus)
        Me.Controls.Add(Me.ValrefenHelpButton1)
        Me.Controls.Add(Me.grdStationManager)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.chkUseStationLatitudeAndLongitude)
        Me.Name = "WeatherStationManagerForm"
        Me.Text = "Weather Stations"
        CType(Me.grdStationManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents grdStationManager As DevExpress.XtraGrid.GridControl
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents prgStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents chkUseStationLatitudeAndLongitude As System.Windows.Forms.CheckBox
    Friend WithEvents ValrefenHelpButton1 As Valrefen.UserControls.ValrefenHelpButton
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.BandedGrid.AdvBandedGridView
    Friend WithEvents colWeatherFile As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colCity As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colState As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colCountry As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colLatitude As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colLongitude As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents colDistance As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents RepositoryItemMemoEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents colStationIndex As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
    Friend WithEvents bandStation As DevExpress.XtraGrid.Views.BandedGrid.GridBand
    Friend WithEvents bandLocation As DevExpress.XtraGrid.Views.BandedGrid.GridBand
    Friend WithEvents bandDistance As DevExpress.XtraGrid.Views.BandedGrid.GridBand
End Class
End Namespace
