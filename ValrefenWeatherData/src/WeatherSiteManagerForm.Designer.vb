Namespace Valrefen.WeatherData
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WeatherSiteManagerForm
    Inherits Valrefen.Utilities.ValrefenForm(Of WeatherSiteManagerFormSettings)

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
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.grdSiteManager = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSiteIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLatitude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLongitude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWeatherStationName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StationEdit = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.btnClearStation = New System.Windows.Forms.Button()
        Me.ValrefenHelpButton1 = New Valrefen.UserControls.ValrefenHelpButton()
        Me.btnFindStation = New System.Windows.Forms.Button()
        CType(Me.grdSiteManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StationEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(668, 327)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(587, 327)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'grdSiteManager
        '
        Me.grdSiteManager.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdSiteManager.Location = New System.Drawing.Point(0, 0)
        Me.grdSiteManager.LookAndFeel.SkinName = "Office 2010 Silver"
        Me.grdSiteManager.LookAndFeel.UseDefaultLookAndFeel = False
        Me.grdSiteManager.MainView = Me.GridView1
        Me.grdSiteManager.Margin = New System.Windows.Forms.Padding(3, 3, 3, 12)
        Me.grdSiteManager.Name = "grdSiteManager"
        Me.grdSiteManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.StationEdit})
        Me.grdSiteManager.Size = New System.Drawing.Size(784, 312)
        Me.grdSiteManager.TabIndex = 4
        Me.grdSiteManager.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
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
        Me.GridView1.Appearance.RowSeparator.BackColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.RowSeparator.Options.UseBackColor = True
        Me.GridView1.Appearance.SelectedRow.BackColor = System.Drawing.Color.DimGray
        Me.GridView1.Appearance.VertLine.BackColor = System.Drawing.Color.LightGray
        Me.GridView1.Appearance.VertLine.Options.UseBackColor = True
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSiteIndex, Me.colSiteName, Me.colLatitude, Me.colLongitude, Me.colWeatherStationName})
        Me.GridView1.GridControl = Me.grdSiteManager
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.EnableAppearanceOddRow = True
        '
        'colSiteIndex
        '
        Me.colSiteIndex.Caption = "Site Index"
        Me.colSiteIndex.FieldName = "Index"
        Me.colSiteIndex.Name = "colSiteIndex"
        Me.colSiteIndex.OptionsColumn.AllowEdit = False
        Me.colSiteIndex.OptionsColumn.ReadOnly = True
        Me.colSiteIndex.Width = 60
        '
        'colSiteName
        '
        Me.colSiteName.Caption = "Site Name"
        Me.colSiteName.FieldName = "Name"
        Me.colSiteName.Name = "colSiteName"
        Me.colSiteName.Visible = True
        Me.colSiteName.VisibleIndex = 0
        Me.colSiteName.Width = 300
        '
        'colLatitude
        '
        Me.colLatitude.AppearanceCell.Options.UseTextOptions = True
        Me.colLatitude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colLatitude.Caption = "Latitude"
        Me.colLatitude.FieldName = "LatitudeText"
        Me.colLatitude.Name = "colLatitude"
        Me.colLatitude.OptionsColumn.FixedWidth = True
        Me.colLatitude.Visible = True
        Me.colLatitude.VisibleIndex = 1
        Me.colLatitude.Width = 80
        '
        'colLongitude
        '
        Me.colLongitude.AppearanceCell.Options.UseTextOptions = True
        Me.colLongitude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colLongitude.Caption = "Longitude"
        Me.colLongitude.FieldName = "LongitudeText"
        Me.colLongitude.Name = "colLongitude"
        Me.colLongitude.OptionsColumn.FixedWidth = True
        Me.colLongitude.Visible = True
        Me.colLongitude.VisibleIndex = 2
        Me.colLongitude.Width = 80
        '
        'colWeatherStationName
        '
        Me.colWeatherStationName.Caption = "Weather Station"
        Me.colWeatherStationName.ColumnEdit = Me.StationEdit
        Me.colWeatherStationName.FieldName = "WeatherStationName"
        Me.colWeatherStationName.Name = "colWeatherStationName"
        Me.colWeatherStationName.OptionsColumn.AllowEdit = False
        Me.colWeatherStationName.OptionsColumn.ReadOnly = True
        Me.colWeatherStationName.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colWeatherStationName.Visible = True
        Me.colWeatherStationName.VisibleIndex = 3
        Me.colWeatherStationName.Width = 300
        '
        'StationEdit
        '
        Me.StationEdit.Appearance.Options.UseTextOptions = True
        Me.StationEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.StationEdit.AutoHeight = False
        Me.StationEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.StationEdit.Name = "StationEdit"
        '
        'btnClearStation
        '
        Me.btnClearStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClearStation.Location = New System.Drawing.Point(313, 327)
        Me.btnClearStation.Name = "btnClearStation"
        Me.btnClearStation.Size = New System.Drawing.Size(100, 23)
        Me.btnClearStation.TabIndex = 5
        Me.btnClearStation.Text = "Clear Station"
        Me.btnClearStation.UseVisualStyleBackColor = True
        '
        'ValrefenHelpButton1
        '
        Me.ValrefenHelpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValrefenHelpButton1.AutoSize = True
        Me.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent
        Me.ValrefenHelpButton1.Location = New System.Drawing.Point(749, 327)
        Me.ValrefenHelpButton1.Name = "ValrefenHelpButton1"
        Me.ValrefenHelpButton1.ShowParentFormHelp = True
        Me.ValrefenHelpButton1.Size = New System.Drawing.Size(23, 23)
        Me.ValrefenHelpButton1.TabIndex = 12
        '
        'btnFindStation
        '
        Me.btnFindStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnFindStation.Location = New System.Drawing.Point(207, 327)
        Me.btnFindStation.Margin = New System.Windows.Forms.Padding(36, 3, 3, 3)
        Me.btnFindStation.Name = "btnFindStation"
        Me.btnFindStation.Size = New System.Drawing.Size(100, 23)
        Me.btnFindStation.TabIndex = 13
        Me.btnFindStation.Text = "Find Station..."
        Me.btnFindStation.UseVisualStyleBackColor = True
        '
        'WeatherSiteManagerForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(784, 362)
        Me.Controls.Add(Me.btnFindStation)
        Me.Controls.Add(Me.ValrefenHelpButton1)
        Me.Controls.Add(Me.btnClearStation)
        Me.Controls.Add(Me.grdSiteManager)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Name = "WeatherSiteManagerForm"
        Me.Text = "Site Locations"
        CType(Me.grdSiteManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StationEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents grdSiteManager As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSiteName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLatitude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLongitude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWeatherStationName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSiteIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StationEdit As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents btnClearStation As System.Windows.Forms.Button
    Friend WithEvents ValrefenHelpButton1 As Valrefen.UserControls.ValrefenHelpButton
    Friend WithEvents btnFindStation As System.Windows.Forms.Button

End Class
End Namespace
