Partial Public Class ColorChooserForm
  Inherits Valrefen.Utilities.ValrefenForm(Of ColorChooserFormSettings)

#Region "Windows Form Designer generated code"

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.TabControlSRE = New System.Windows.Forms.TabControl()
    Me.TabPageRecentSRE = New System.Windows.Forms.TabPage()
    Me.lblRecentSREHSL = New System.Windows.Forms.Label()
    Me.lblRecentSRERGB = New System.Windows.Forms.Label()
    Me.grdRecentSRE = New DevExpress.XtraGrid.GridControl()
    Me.RecentViewSRE = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colRecentSREColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colRecentSREReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colRecentSREDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.TabPageFavoritesSRE = New System.Windows.Forms.TabPage()
    Me.lblFavoritesSREHSL = New System.Windows.Forms.Label()
    Me.lblFavoritesSRERGB = New System.Windows.Forms.Label()
    Me.grdFavoritesSRE = New DevExpress.XtraGrid.GridControl()
    Me.FavoritesViewSRE = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colFavoritesSREColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colFavoritesSREReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colFavoritesSREDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.btnDeleteFavoriteSRE = New System.Windows.Forms.Button()
    Me.btnAddFavoriteSRE = New System.Windows.Forms.Button()
    Me.TabPageCommonSRE = New System.Windows.Forms.TabPage()
    Me.lblCommonSREHSL = New System.Windows.Forms.Label()
    Me.lblCommonSRERGB = New System.Windows.Forms.Label()
    Me.grdCommonSRE = New DevExpress.XtraGrid.GridControl()
    Me.CommonViewSRE = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colCommonSREColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCommonSREReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCommonSREDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.lnklblTabs = New System.Windows.Forms.LinkLabel()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.Label12 = New System.Windows.Forms.Label()
    Me.picWarningHighSaturation = New System.Windows.Forms.PictureBox()
    Me.pnlIapcLow = New System.Windows.Forms.Panel()
    Me.pnlIapcLowMid = New System.Windows.Forms.Panel()
    Me.pnlIapcTypical = New System.Windows.Forms.Panel()
    Me.pnlIapcMidHigh = New System.Windows.Forms.Panel()
    Me.pnlIapcHigh = New System.Windows.Forms.Panel()
    Me.pnlIancLow = New System.Windows.Forms.Panel()
    Me.pnlIancLowMid = New System.Windows.Forms.Panel()
    Me.pnlIancTypical = New System.Windows.Forms.Panel()
    Me.pnlIancMidHigh = New System.Windows.Forms.Panel()
    Me.pnlIancHigh = New System.Windows.Forms.Panel()
    Me.Label15 = New System.Windows.Forms.Label()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.pnlPreviousColor = New System.Windows.Forms.Panel()
    Me.pnlSelectedColor = New System.Windows.Forms.Panel()
    Me.spnLuminance = New System.Windows.Forms.NumericUpDown()
    Me.spnSaturation = New System.Windows.Forms.NumericUpDown()
    Me.spnHue = New System.Windows.Forms.NumericUpDown()
    Me.lblLuminance = New System.Windows.Forms.Label()
    Me.lblSaturation = New System.Windows.Forms.Label()
    Me.lblHue = New System.Windows.Forms.Label()
    Me.spnBlue = New System.Windows.Forms.NumericUpDown()
    Me.spnGreen = New System.Windows.Forms.NumericUpDown()
    Me.spnRed = New System.Windows.Forms.NumericUpDown()
    Me.picSaturation = New System.Windows.Forms.PictureBox()
    Me.pnlSatLum = New System.Windows.Forms.Panel()
    Me.trkTransmittance = New System.Windows.Forms.TrackBar()
    Me.pnlReflectance = New System.Windows.Forms.Panel()
    Me.trkReflectance = New System.Windows.Forms.TrackBar()
    Me.spnTransmittance = New System.Windows.Forms.NumericUpDown()
    Me.spnReflectance = New System.Windows.Forms.NumericUpDown()
    Me.picLockBox = New System.Windows.Forms.PictureBox()
    Me.lblSameReflectance = New System.Windows.Forms.Label()
    Me.lblTransmittance = New System.Windows.Forms.Label()
    Me.lblReflectance = New System.Windows.Forms.Label()
    Me.lblBlue = New System.Windows.Forms.Label()
    Me.lblRed = New System.Windows.Forms.Label()
    Me.lblGreen = New System.Windows.Forms.Label()
    Me.picLuminance = New System.Windows.Forms.PictureBox()
    Me.picHue = New System.Windows.Forms.PictureBox()
    Me.pnlGrayScale = New System.Windows.Forms.Panel()
    Me.pnlColorWheel = New System.Windows.Forms.Panel()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.ValrefenColorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.txtDescription = New System.Windows.Forms.TextBox()
    Me.lblSRE = New System.Windows.Forms.Label()
    Me.spnSRE = New System.Windows.Forms.NumericUpDown()
    Me.TabControlReflectance = New System.Windows.Forms.TabControl()
    Me.TabPageRecent = New System.Windows.Forms.TabPage()
    Me.lblRecentHSL = New System.Windows.Forms.Label()
    Me.lblRecentRGB = New System.Windows.Forms.Label()
    Me.grdRecent = New DevExpress.XtraGrid.GridControl()
    Me.RecentView = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colRecentColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colRecentReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colRecentTransmittance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colRecentDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.TabPageFavorites = New System.Windows.Forms.TabPage()
    Me.lblFavoritesHSL = New System.Windows.Forms.Label()
    Me.lblFavoritesRGB = New System.Windows.Forms.Label()
    Me.grdFavorites = New DevExpress.XtraGrid.GridControl()
    Me.FavoritesView = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colFavoritesColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colFavoritesReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colFavoritesTransmittance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colFavoritesDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.btnDeleteFavorite = New System.Windows.Forms.Button()
    Me.btnAddFavorite = New System.Windows.Forms.Button()
    Me.TabPageCommon = New System.Windows.Forms.TabPage()
    Me.lblCommonHSL = New System.Windows.Forms.Label()
    Me.lblCommonRGB = New System.Windows.Forms.Label()
    Me.grdCommon = New DevExpress.XtraGrid.GridControl()
    Me.CommonView = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colCommonColor = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCommonReflectance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCommonTransmittance = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colCommonDescription = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.picHelp = New System.Windows.Forms.PictureBox()
    Me.pnlColorPalette1 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette2 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette3 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette4 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette5 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette6 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette7 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette8 = New System.Windows.Forms.Panel()
    Me.pnlColorPalette9 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette9 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette8 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette7 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette6 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette5 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette4 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette3 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette2 = New System.Windows.Forms.Panel()
    Me.pnlGreyScalePalette1 = New System.Windows.Forms.Panel()
    Me.TabControlSRE.SuspendLayout()
    Me.TabPageRecentSRE.SuspendLayout()
    CType(Me.grdRecentSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RecentViewSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabPageFavoritesSRE.SuspendLayout()
    CType(Me.grdFavoritesSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.FavoritesViewSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabPageCommonSRE.SuspendLayout()
    CType(Me.grdCommonSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CommonViewSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picWarningHighSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnLuminance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnHue, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnBlue, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnGreen, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnRed, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.trkTransmittance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.trkReflectance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnTransmittance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnReflectance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picLockBox, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picLuminance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picHue, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ValrefenColorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.spnSRE, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabControlReflectance.SuspendLayout()
    Me.TabPageRecent.SuspendLayout()
    CType(Me.grdRecent, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RecentView, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabPageFavorites.SuspendLayout()
    CType(Me.grdFavorites, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.FavoritesView, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabPageCommon.SuspendLayout()
    CType(Me.grdCommon, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CommonView, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCancel.Location = New System.Drawing.Point(800, 473)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 91
    Me.btnCancel.Text = "Cancel"
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnOK.Location = New System.Drawing.Point(718, 473)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.TabIndex = 89
    Me.btnOK.Text = "OK"
    '
    'TabControlSRE
    '
    Me.TabControlSRE.Controls.Add(Me.TabPageRecentSRE)
    Me.TabControlSRE.Controls.Add(Me.TabPageFavoritesSRE)
    Me.TabControlSRE.Controls.Add(Me.TabPageCommonSRE)
    Me.TabControlSRE.Location = New System.Drawing.Point(595, 13)
    Me.TabControlSRE.Name = "TabControlSRE"
    Me.TabControlSRE.SelectedIndex = 0
    Me.TabControlSRE.Size = New System.Drawing.Size(309, 442)
    Me.TabControlSRE.TabIndex = 122
    '
    'TabPageRecentSRE
    '
    Me.TabPageRecentSRE.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageRecentSRE.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageRecentSRE.Controls.Add(Me.lblRecentSREHSL)
    Me.TabPageRecentSRE.Controls.Add(Me.lblRecentSRERGB)
    Me.TabPageRecentSRE.Controls.Add(Me.grdRecentSRE)
    Me.TabPageRecentSRE.Location = New System.Drawing.Point(4, 22)
    Me.TabPageRecentSRE.Name = "TabPageRecentSRE"
    Me.TabPageRecentSRE.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPageRecentSRE.Size = New System.Drawing.Size(301, 416)
    Me.TabPageRecentSRE.TabIndex = 0
    Me.TabPageRecentSRE.Text = "Recent"
    '
    'lblRecentSREHSL
    '
    Me.lblRecentSREHSL.AutoSize = True
    Me.lblRecentSREHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRecentSREHSL.Location = New System.Drawing.Point(176, 394)
    Me.lblRecentSREHSL.Name = "lblRecentSREHSL"
    Me.lblRecentSREHSL.Size = New System.Drawing.Size(91, 13)
    Me.lblRecentSREHSL.TabIndex = 4
    Me.lblRecentSREHSL.Text = "lblRecentSREHSL"
    '
    'lblRecentSRERGB
    '
    Me.lblRecentSRERGB.AutoSize = True
    Me.lblRecentSRERGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRecentSRERGB.Location = New System.Drawing.Point(51, 394)
    Me.lblRecentSRERGB.Name = "lblRecentSRERGB"
    Me.lblRecentSRERGB.Size = New System.Drawing.Size(93, 13)
    Me.lblRecentSRERGB.TabIndex = 3
    Me.lblRecentSRERGB.Text = "lblRecentSRERGB"
    '
    'grdRecentSRE
    '
    Me.grdRecentSRE.Location = New System.Drawing.Point(1, 2)
    Me.grdRecentSRE.MainView = Me.RecentViewSRE
    Me.grdRecentSRE.Name = "grdRecentSRE"
    Me.grdRecentSRE.Size = New System.Drawing.Size(295, 379)
    Me.grdRecentSRE.TabIndex = 1
    Me.grdRecentSRE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.RecentViewSRE})
    '
    'RecentViewSRE
    '
    Me.RecentViewSRE.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRecentSREColor, Me.colRecentSREReflectance, Me.colRecentSREDescription})
    Me.RecentViewSRE.GridControl = Me.grdRecentSRE
    Me.RecentViewSRE.Name = "RecentViewSRE"
    Me.RecentViewSRE.OptionsCustomization.AllowGroup = False
    Me.RecentViewSRE.OptionsMenu.EnableGroupPanelMenu = False
    Me.RecentViewSRE.OptionsView.ShowAutoFilterRow = True
    Me.RecentViewSRE.OptionsView.ShowGroupPanel = False
    '
    'colRecentSREColor
    '
    Me.colRecentSREColor.Caption = "Color"
    Me.colRecentSREColor.FieldName = "Color.Color"
    Me.colRecentSREColor.Name = "colRecentSREColor"
    Me.colRecentSREColor.OptionsColumn.AllowEdit = False
    Me.colRecentSREColor.Visible = True
    Me.colRecentSREColor.VisibleIndex = 1
    Me.colRecentSREColor.Width = 50
    '
    'colRecentSREReflectance
    '
    Me.colRecentSREReflectance.Caption = "SRE"
    Me.colRecentSREReflectance.DisplayFormat.FormatString = "f2"
    Me.colRecentSREReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colRecentSREReflectance.FieldName = "Reflectance"
    Me.colRecentSREReflectance.Name = "colRecentSREReflectance"
    Me.colRecentSREReflectance.OptionsColumn.AllowEdit = False
    Me.colRecentSREReflectance.OptionsColumn.AllowFocus = False
    Me.colRecentSREReflectance.OptionsColumn.ReadOnly = True
    Me.colRecentSREReflectance.Visible = True
    Me.colRecentSREReflectance.VisibleIndex = 2
    Me.colRecentSREReflectance.Width = 50
    '
    'colRecentSREDescription
    '
    Me.colRecentSREDescription.FieldName = "Description"
    Me.colRecentSREDescription.Name = "colRecentSREDescription"
    Me.colRecentSREDescription.OptionsColumn.AllowEdit = False
    Me.colRecentSREDescription.OptionsColumn.ReadOnly = True
    Me.colRecentSREDescription.Visible = True
    Me.colRecentSREDescription.VisibleIndex = 0
    Me.colRecentSREDescription.Width = 177
    '
    'TabPageFavoritesSRE
    '
    Me.TabPageFavoritesSRE.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageFavoritesSRE.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageFavoritesSRE.Controls.Add(Me.lblFavoritesSREHSL)
    Me.TabPageFavoritesSRE.Controls.Add(Me.lblFavoritesSRERGB)
    Me.TabPageFavoritesSRE.Controls.Add(Me.grdFavoritesSRE)
    Me.TabPageFavoritesSRE.Controls.Add(Me.btnDeleteFavoriteSRE)
    Me.TabPageFavoritesSRE.Controls.Add(Me.btnAddFavoriteSRE)
    Me.TabPageFavoritesSRE.Location = New System.Drawing.Point(4, 22)
    Me.TabPageFavoritesSRE.Name = "TabPageFavoritesSRE"
    Me.TabPageFavoritesSRE.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPageFavoritesSRE.Size = New System.Drawing.Size(301, 416)
    Me.TabPageFavoritesSRE.TabIndex = 1
    Me.TabPageFavoritesSRE.Text = "Favorites"
    '
    'lblFavoritesSREHSL
    '
    Me.lblFavoritesSREHSL.AutoSize = True
    Me.lblFavoritesSREHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblFavoritesSREHSL.Location = New System.Drawing.Point(171, 358)
    Me.lblFavoritesSREHSL.Name = "lblFavoritesSREHSL"
    Me.lblFavoritesSREHSL.Size = New System.Drawing.Size(101, 13)
    Me.lblFavoritesSREHSL.TabIndex = 10
    Me.lblFavoritesSREHSL.Text = "lblFavoritesSREHSL"
    '
    'lblFavoritesSRERGB
    '
    Me.lblFavoritesSRERGB.AutoSize = True
    Me.lblFavoritesSRERGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblFavoritesSRERGB.Location = New System.Drawing.Point(46, 358)
    Me.lblFavoritesSRERGB.Name = "lblFavoritesSRERGB"
    Me.lblFavoritesSRERGB.Size = New System.Drawing.Size(103, 13)
    Me.lblFavoritesSRERGB.TabIndex = 9
    Me.lblFavoritesSRERGB.Text = "lblFavoritesSRERGB"
    '
    'grdFavoritesSRE
    '
    Me.grdFavoritesSRE.Location = New System.Drawing.Point(1, 2)
    Me.grdFavoritesSRE.MainView = Me.FavoritesViewSRE
    Me.grdFavoritesSRE.Name = "grdFavoritesSRE"
    Me.grdFavoritesSRE.Size = New System.Drawing.Size(295, 340)
    Me.grdFavoritesSRE.TabIndex = 3
    Me.grdFavoritesSRE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FavoritesViewSRE})
    '
    'FavoritesViewSRE
    '
    Me.FavoritesViewSRE.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFavoritesSREColor, Me.colFavoritesSREReflectance, Me.colFavoritesSREDescription})
    Me.FavoritesViewSRE.GridControl = Me.grdFavoritesSRE
    Me.FavoritesViewSRE.Name = "FavoritesViewSRE"
    Me.FavoritesViewSRE.OptionsCustomization.AllowGroup = False
    Me.FavoritesViewSRE.OptionsMenu.EnableGroupPanelMenu = False
    Me.FavoritesViewSRE.OptionsView.ShowAutoFilterRow = True
    Me.FavoritesViewSRE.OptionsView.ShowGroupPanel = False
    '
    'colFavoritesSREColor
    '
    Me.colFavoritesSREColor.Caption = "Color"
    Me.colFavoritesSREColor.FieldName = "Color.Color"
    Me.colFavoritesSREColor.Name = "colFavoritesSREColor"
    Me.colFavoritesSREColor.OptionsColumn.AllowEdit = False
    Me.colFavoritesSREColor.Visible = True
    Me.colFavoritesSREColor.VisibleIndex = 1
    Me.colFavoritesSREColor.Width = 50
    '
    'colFavoritesSREReflectance
    '
    Me.colFavoritesSREReflectance.Caption = "SRE"
    Me.colFavoritesSREReflectance.DisplayFormat.FormatString = "f2"
    Me.colFavoritesSREReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colFavoritesSREReflectance.FieldName = "Reflectance"
    Me.colFavoritesSREReflectance.Name = "colFavoritesSREReflectance"
    Me.colFavoritesSREReflectance.OptionsColumn.AllowEdit = False
    Me.colFavoritesSREReflectance.OptionsColumn.ReadOnly = True
    Me.colFavoritesSREReflectance.Visible = True
    Me.colFavoritesSREReflectance.VisibleIndex = 2
    Me.colFavoritesSREReflectance.Width = 50
    '
    'colFavoritesSREDescription
    '
    Me.colFavoritesSREDescription.FieldName = "Description"
    Me.colFavoritesSREDescription.Name = "colFavoritesSREDescription"
    Me.colFavoritesSREDescription.Visible = True
    Me.colFavoritesSREDescription.VisibleIndex = 0
    Me.colFavoritesSREDescription.Width = 177
    '
    'btnDeleteFavoriteSRE
    '
    Me.btnDeleteFavoriteSRE.Location = New System.Drawing.Point(152, 383)
    Me.btnDeleteFavoriteSRE.Name = "btnDeleteFavoriteSRE"
    Me.btnDeleteFavoriteSRE.Size = New System.Drawing.Size(75, 23)
    Me.btnDeleteFavoriteSRE.TabIndex = 1
    Me.btnDeleteFavoriteSRE.Text = "Delete"
    Me.btnDeleteFavoriteSRE.UseMnemonic = False
    Me.btnDeleteFavoriteSRE.UseVisualStyleBackColor = True
    '
    'btnAddFavoriteSRE
    '
    Me.btnAddFavoriteSRE.Location = New System.Drawing.Point(70, 383)
    Me.btnAddFavoriteSRE.Name = "btnAddFavoriteSRE"
    Me.btnAddFavoriteSRE.Size = New System.Drawing.Size(75, 23)
    Me.btnAddFavoriteSRE.TabIndex = 0
    Me.btnAddFavoriteSRE.Text = "Add"
    Me.btnAddFavoriteSRE.UseMnemonic = False
    Me.btnAddFavoriteSRE.UseVisualStyleBackColor = True
    '
    'TabPageCommonSRE
    '
    Me.TabPageCommonSRE.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageCommonSRE.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageCommonSRE.Controls.Add(Me.lblCommonSREHSL)
    Me.TabPageCommonSRE.Controls.Add(Me.lblCommonSRERGB)
    Me.TabPageCommonSRE.Controls.Add(Me.grdCommonSRE)
    Me.TabPageCommonSRE.Location = New System.Drawing.Point(4, 22)
    Me.TabPageCommonSRE.Name = "TabPageCommonSRE"
    Me.TabPageCommonSRE.Size = New System.Drawing.Size(301, 416)
    Me.TabPageCommonSRE.TabIndex = 2
    Me.TabPageCommonSRE.Text = "Common"
    '
    'lblCommonSREHSL
    '
    Me.lblCommonSREHSL.AutoSize = True
    Me.lblCommonSREHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCommonSREHSL.Location = New System.Drawing.Point(172, 394)
    Me.lblCommonSREHSL.Name = "lblCommonSREHSL"
    Me.lblCommonSREHSL.Size = New System.Drawing.Size(99, 13)
    Me.lblCommonSREHSL.TabIndex = 7
    Me.lblCommonSREHSL.Text = "lblCommonSREHSL"
    '
    'lblCommonSRERGB
    '
    Me.lblCommonSRERGB.AutoSize = True
    Me.lblCommonSRERGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCommonSRERGB.Location = New System.Drawing.Point(47, 394)
    Me.lblCommonSRERGB.Name = "lblCommonSRERGB"
    Me.lblCommonSRERGB.Size = New System.Drawing.Size(101, 13)
    Me.lblCommonSRERGB.TabIndex = 6
    Me.lblCommonSRERGB.Text = "lblCommonSRERGB"
    '
    'grdCommonSRE
    '
    Me.grdCommonSRE.Location = New System.Drawing.Point(1, 2)
    Me.grdCommonSRE.MainView = Me.CommonViewSRE
    Me.grdCommonSRE.Name = "grdCommonSRE"
    Me.grdCommonSRE.Size = New System.Drawing.Size(295, 379)
    Me.grdCommonSRE.TabIndex = 4
    Me.grdCommonSRE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.CommonViewSRE})
    '
    'CommonViewSRE
    '
    Me.CommonViewSRE.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCommonSREColor, Me.colCommonSREReflectance, Me.colCommonSREDescription})
    Me.CommonViewSRE.GridControl = Me.grdCommonSRE
    Me.CommonViewSRE.Name = "CommonViewSRE"
    Me.CommonViewSRE.OptionsBehavior.AllowIncrementalSearch = True
    Me.CommonViewSRE.OptionsCustomization.AllowGroup = False
    Me.CommonViewSRE.OptionsView.ShowAutoFilterRow = True
    Me.CommonViewSRE.OptionsView.ShowGroupPanel = False
    '
    'colCommonSREColor
    '
    Me.colCommonSREColor.Caption = "Color"
    Me.colCommonSREColor.FieldName = "Color.Color"
    Me.colCommonSREColor.Name = "colCommonSREColor"
    Me.colCommonSREColor.OptionsColumn.AllowEdit = False
    Me.colCommonSREColor.Visible = True
    Me.colCommonSREColor.VisibleIndex = 1
    Me.colCommonSREColor.Width = 50
    '
    'colCommonSREReflectance
    '
    Me.colCommonSREReflectance.Caption = "SRE"
    Me.colCommonSREReflectance.DisplayFormat.FormatString = "f2"
    Me.colCommonSREReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colCommonSREReflectance.FieldName = "Reflectance"
    Me.colCommonSREReflectance.Name = "colCommonSREReflectance"
    Me.colCommonSREReflectance.OptionsColumn.AllowEdit = False
    Me.colCommonSREReflectance.OptionsColumn.ReadOnly = True
    Me.colCommonSREReflectance.Visible = True
    Me.colCommonSREReflectance.VisibleIndex = 2
    Me.colCommonSREReflectance.Width = 50
    '
    'colCommonSREDescription
    '
    Me.colCommonSREDescription.FieldName = "Description"
    Me.colCommonSREDescription.Name = "colCommonSREDescription"
    Me.colCommonSREDescription.OptionsColumn.AllowEdit = False
    Me.colCommonSREDescription.OptionsColumn.ReadOnly = True
    Me.colCommonSREDescription.Visible = True
    Me.colCommonSREDescription.VisibleIndex = 0
    Me.colCommonSREDescription.Width = 177
    '
    'lnklblTabs
    '
    Me.lnklblTabs.AutoSize = True
    Me.lnklblTabs.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnklblTabs.Location = New System.Drawing.Point(533, 10)
    Me.lnklblTabs.Name = "lnklblTabs"
    Me.lnklblTabs.Size = New System.Drawing.Size(46, 13)
    Me.lnklblTabs.TabIndex = 121
    Me.lnklblTabs.TabStop = True
    Me.lnklblTabs.Text = "More >>"
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.BackColor = System.Drawing.Color.Transparent
    Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label9.Location = New System.Drawing.Point(537, 327)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(27, 13)
    Me.Label9.TabIndex = 120
    Me.Label9.Text = "Low"
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.BackColor = System.Drawing.Color.Transparent
    Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label10.Location = New System.Drawing.Point(537, 271)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(41, 13)
    Me.Label10.TabIndex = 119
    Me.Label10.Text = "Typical"
    '
    'Label12
    '
    Me.Label12.AutoSize = True
    Me.Label12.BackColor = System.Drawing.Color.Transparent
    Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label12.Location = New System.Drawing.Point(537, 215)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(29, 13)
    Me.Label12.TabIndex = 118
    Me.Label12.Text = "High"
    '
    'picWarningHighSaturation
    '
    Me.picWarningHighSaturation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.picWarningHighSaturation.Location = New System.Drawing.Point(459, 365)
    Me.picWarningHighSaturation.Name = "picWarningHighSaturation"
    Me.picWarningHighSaturation.Size = New System.Drawing.Size(100, 100)
    Me.picWarningHighSaturation.TabIndex = 117
    Me.picWarningHighSaturation.TabStop = False
    '
    'pnlIapcLow
    '
    Me.pnlIapcLow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIapcLow.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIapcLow.Location = New System.Drawing.Point(509, 320)
    Me.pnlIapcLow.Name = "pnlIapcLow"
    Me.pnlIapcLow.Size = New System.Drawing.Size(25, 26)
    Me.pnlIapcLow.TabIndex = 116
    Me.pnlIapcLow.Visible = False
    '
    'pnlIapcLowMid
    '
    Me.pnlIapcLowMid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIapcLowMid.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIapcLowMid.Location = New System.Drawing.Point(509, 292)
    Me.pnlIapcLowMid.Name = "pnlIapcLowMid"
    Me.pnlIapcLowMid.Size = New System.Drawing.Size(25, 26)
    Me.pnlIapcLowMid.TabIndex = 115
    Me.pnlIapcLowMid.Visible = False
    '
    'pnlIapcTypical
    '
    Me.pnlIapcTypical.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIapcTypical.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIapcTypical.Location = New System.Drawing.Point(509, 264)
    Me.pnlIapcTypical.Name = "pnlIapcTypical"
    Me.pnlIapcTypical.Size = New System.Drawing.Size(25, 26)
    Me.pnlIapcTypical.TabIndex = 114
    Me.pnlIapcTypical.Visible = False
    '
    'pnlIapcMidHigh
    '
    Me.pnlIapcMidHigh.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIapcMidHigh.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIapcMidHigh.Location = New System.Drawing.Point(509, 236)
    Me.pnlIapcMidHigh.Name = "pnlIapcMidHigh"
    Me.pnlIapcMidHigh.Size = New System.Drawing.Size(25, 26)
    Me.pnlIapcMidHigh.TabIndex = 113
    Me.pnlIapcMidHigh.Visible = False
    '
    'pnlIapcHigh
    '
    Me.pnlIapcHigh.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIapcHigh.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIapcHigh.Location = New System.Drawing.Point(509, 208)
    Me.pnlIapcHigh.Name = "pnlIapcHigh"
    Me.pnlIapcHigh.Size = New System.Drawing.Size(25, 26)
    Me.pnlIapcHigh.TabIndex = 112
    Me.pnlIapcHigh.Visible = False
    '
    'pnlIancLow
    '
    Me.pnlIancLow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIancLow.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIancLow.Location = New System.Drawing.Point(480, 320)
    Me.pnlIancLow.Name = "pnlIancLow"
    Me.pnlIancLow.Size = New System.Drawing.Size(25, 26)
    Me.pnlIancLow.TabIndex = 111
    Me.pnlIancLow.Visible = False
    '
    'pnlIancLowMid
    '
    Me.pnlIancLowMid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIancLowMid.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIancLowMid.Location = New System.Drawing.Point(480, 292)
    Me.pnlIancLowMid.Name = "pnlIancLowMid"
    Me.pnlIancLowMid.Size = New System.Drawing.Size(25, 26)
    Me.pnlIancLowMid.TabIndex = 110
    Me.pnlIancLowMid.Visible = False
    '
    'pnlIancTypical
    '
    Me.pnlIancTypical.BackColor = System.Drawing.SystemColors.Control
    Me.pnlIancTypical.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIancTypical.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIancTypical.Location = New System.Drawing.Point(480, 264)
    Me.pnlIancTypical.Name = "pnlIancTypical"
    Me.pnlIancTypical.Size = New System.Drawing.Size(25, 26)
    Me.pnlIancTypical.TabIndex = 92
    '
    'pnlIancMidHigh
    '
    Me.pnlIancMidHigh.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIancMidHigh.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIancMidHigh.Location = New System.Drawing.Point(480, 236)
    Me.pnlIancMidHigh.Name = "pnlIancMidHigh"
    Me.pnlIancMidHigh.Size = New System.Drawing.Size(25, 26)
    Me.pnlIancMidHigh.TabIndex = 93
    Me.pnlIancMidHigh.Visible = False
    '
    'pnlIancHigh
    '
    Me.pnlIancHigh.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlIancHigh.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlIancHigh.Location = New System.Drawing.Point(480, 208)
    Me.pnlIancHigh.Name = "pnlIancHigh"
    Me.pnlIancHigh.Size = New System.Drawing.Size(25, 26)
    Me.pnlIancHigh.TabIndex = 96
    Me.pnlIancHigh.Visible = False
    '
    'Label15
    '
    Me.Label15.AutoSize = True
    Me.Label15.BackColor = System.Drawing.Color.Transparent
    Me.Label15.Location = New System.Drawing.Point(MinFormHeight, 190)
    Me.Label15.Name = "Label15"
    Me.Label15.Size = New System.Drawing.Size(65, 13)
    Me.Label15.TabIndex = 102
    Me.Label15.Text = "Appearance"
    Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.BackColor = System.Drawing.Color.Transparent
    Me.Label8.Location = New System.Drawing.Point(479, 177)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(57, 13)
    Me.Label8.TabIndex = 95
    Me.Label8.Text = "Illuminated"
    Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'pnlPreviousColor
    '
    Me.pnlPreviousColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlPreviousColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlPreviousColor.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlPreviousColor.Location = New System.Drawing.Point(509, 119)
    Me.pnlPreviousColor.Name = "pnlPreviousColor"
    Me.pnlPreviousColor.Size = New System.Drawing.Size(50, 50)
    Me.pnlPreviousColor.TabIndex = 90
    '
    'pnlSelectedColor
    '
    Me.pnlSelectedColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlSelectedColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlSelectedColor.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlSelectedColor.Location = New System.Drawing.Point(455, 119)
    Me.pnlSelectedColor.Name = "pnlSelectedColor"
    Me.pnlSelectedColor.Size = New System.Drawing.Size(50, 50)
    Me.pnlSelectedColor.TabIndex = 88
    Me.pnlSelectedColor.Visible = False
    '
    'spnLuminance
    '
    Me.spnLuminance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnLuminance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnLuminance.Location = New System.Drawing.Point(391, 432)
    Me.spnLuminance.Maximum = New Decimal(New Integer() {239, 0, 0, 0})
    Me.spnLuminance.Name = "spnLuminance"
    Me.spnLuminance.Size = New System.Drawing.Size(48, 20)
    Me.spnLuminance.TabIndex = 81
    '
    'spnSaturation
    '
    Me.spnSaturation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnSaturation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnSaturation.Location = New System.Drawing.Point(391, 408)
    Me.spnSaturation.Maximum = New Decimal(New Integer() {239, 0, 0, 0})
    Me.spnSaturation.Name = "spnSaturation"
    Me.spnSaturation.Size = New System.Drawing.Size(48, 20)
    Me.spnSaturation.TabIndex = 76
    '
    'spnHue
    '
    Me.spnHue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnHue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnHue.Location = New System.Drawing.Point(391, 384)
    Me.spnHue.Maximum = New Decimal(New Integer() {239, 0, 0, 0})
    Me.spnHue.Name = "spnHue"
    Me.spnHue.Size = New System.Drawing.Size(48, 20)
    Me.spnHue.TabIndex = 75
    '
    'lblLuminance
    '
    Me.lblLuminance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblLuminance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblLuminance.Location = New System.Drawing.Point(293, 432)
    Me.lblLuminance.Name = "lblLuminance"
    Me.lblLuminance.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblLuminance.Size = New System.Drawing.Size(91, 23)
    Me.lblLuminance.TabIndex = 84
    Me.lblLuminance.Text = "Luminance"
    Me.lblLuminance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblSaturation
    '
    Me.lblSaturation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblSaturation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSaturation.Location = New System.Drawing.Point(293, 408)
    Me.lblSaturation.Name = "lblSaturation"
    Me.lblSaturation.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSaturation.Size = New System.Drawing.Size(72, 23)
    Me.lblSaturation.TabIndex = 83
    Me.lblSaturation.Text = "Saturation"
    Me.lblSaturation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblHue
    '
    Me.lblHue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblHue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblHue.Location = New System.Drawing.Point(293, 384)
    Me.lblHue.Name = "lblHue"
    Me.lblHue.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblHue.Size = New System.Drawing.Size(72, 23)
    Me.lblHue.TabIndex = 82
    Me.lblHue.Text = "Hue"
    Me.lblHue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'spnBlue
    '
    Me.spnBlue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnBlue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnBlue.Location = New System.Drawing.Point(198, 432)
    Me.spnBlue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
    Me.spnBlue.Name = "spnBlue"
    Me.spnBlue.Size = New System.Drawing.Size(48, 20)
    Me.spnBlue.TabIndex = 74
    '
    'spnGreen
    '
    Me.spnGreen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnGreen.Location = New System.Drawing.Point(198, 408)
    Me.spnGreen.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
    Me.spnGreen.Name = "spnGreen"
    Me.spnGreen.Size = New System.Drawing.Size(48, 20)
    Me.spnGreen.TabIndex = 73
    '
    'spnRed
    '
    Me.spnRed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.spnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnRed.Location = New System.Drawing.Point(198, 384)
    Me.spnRed.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
    Me.spnRed.Name = "spnRed"
    Me.spnRed.Size = New System.Drawing.Size(48, 20)
    Me.spnRed.TabIndex = 72
    '
    'picSaturation
    '
    Me.picSaturation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.picSaturation.BackColor = System.Drawing.Color.Transparent
    Me.picSaturation.Location = New System.Drawing.Point(199, 352)
    Me.picSaturation.Name = "picSaturation"
    Me.picSaturation.Size = New System.Drawing.Size(239, 20)
    Me.picSaturation.TabIndex = 109
    Me.picSaturation.TabStop = False
    '
    'pnlSatLum
    '
    Me.pnlSatLum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlSatLum.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlSatLum.Location = New System.Drawing.Point(200, 107)
    Me.pnlSatLum.Name = "pnlSatLum"
    Me.pnlSatLum.Size = New System.Drawing.Size(240, 240)
    Me.pnlSatLum.TabIndex = 85
    Me.pnlSatLum.Visible = False
    '
    'trkTransmittance
    '
    Me.trkTransmittance.AutoSize = False
    Me.trkTransmittance.LargeChange = 1
    Me.trkTransmittance.Location = New System.Drawing.Point(364, 50)
    Me.trkTransmittance.Maximum = 137
    Me.trkTransmittance.Name = "trkTransmittance"
    Me.trkTransmittance.RightToLeft = System.Windows.Forms.RightToLeft.Yes
    Me.trkTransmittance.Size = New System.Drawing.Size(155, 19)
    Me.trkTransmittance.TabIndex = 106
    Me.trkTransmittance.TickStyle = System.Windows.Forms.TickStyle.None
    '
    'pnlReflectance
    '
    Me.pnlReflectance.BackColor = System.Drawing.SystemColors.Control
    Me.pnlReflectance.Location = New System.Drawing.Point(371, 29)
    Me.pnlReflectance.Name = "pnlReflectance"
    Me.pnlReflectance.Size = New System.Drawing.Size(137, 15)
    Me.pnlReflectance.TabIndex = 101
    Me.pnlReflectance.Visible = False
    '
    'trkReflectance
    '
    Me.trkReflectance.AutoSize = False
    Me.trkReflectance.Cursor = System.Windows.Forms.Cursors.Hand
    Me.trkReflectance.LargeChange = 1
    Me.trkReflectance.Location = New System.Drawing.Point(363, 7)
    Me.trkReflectance.Margin = New System.Windows.Forms.Padding(0)
    Me.trkReflectance.Maximum = 137
    Me.trkReflectance.Name = "trkReflectance"
    Me.trkReflectance.Size = New System.Drawing.Size(155, 19)
    Me.trkReflectance.TabIndex = 104
    Me.trkReflectance.TickStyle = System.Windows.Forms.TickStyle.None
    '
    'spnTransmittance
    '
    Me.spnTransmittance.DecimalPlaces = 2
    Me.spnTransmittance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnTransmittance.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
    Me.spnTransmittance.Location = New System.Drawing.Point(313, 41)
    Me.spnTransmittance.Maximum = New Decimal(New Integer() {99, 0, 0, 131072})
    Me.spnTransmittance.Name = "spnTransmittance"
    Me.spnTransmittance.Size = New System.Drawing.Size(45, 20)
    Me.spnTransmittance.TabIndex = 100
    '
    'spnReflectance
    '
    Me.spnReflectance.DecimalPlaces = 2
    Me.spnReflectance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnReflectance.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
    Me.spnReflectance.Location = New System.Drawing.Point(313, 13)
    Me.spnReflectance.Maximum = New Decimal(New Integer() {99, 0, 0, 131072})
    Me.spnReflectance.Name = "spnReflectance"
    Me.spnReflectance.Size = New System.Drawing.Size(45, 20)
    Me.spnReflectance.TabIndex = 99
    Me.spnReflectance.Value = New Decimal(New Integer() {1, 0, 0, 131072})
    '
    'picLockBox
    '
    Me.picLockBox.Cursor = System.Windows.Forms.Cursors.Hand
    Me.picLockBox.Enabled = False
    Me.picLockBox.Location = New System.Drawing.Point(291, 13)
    Me.picLockBox.Name = "picLockBox"
    Me.picLockBox.Size = New System.Drawing.Size(16, 16)
    Me.picLockBox.TabIndex = 108
    Me.picLockBox.TabStop = False
    Me.picLockBox.Visible = False
    '
    'lblSameReflectance
    '
    Me.lblSameReflectance.BackColor = System.Drawing.Color.Transparent
    Me.lblSameReflectance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSameReflectance.Location = New System.Drawing.Point(12, 20)
    Me.lblSameReflectance.Name = "lblSameReflectance"
    Me.lblSameReflectance.Size = New System.Drawing.Size(110, 24)
    Me.lblSameReflectance.TabIndex = 107
    Me.lblSameReflectance.Text = "Same Reflectance"
    Me.lblSameReflectance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblTransmittance
    '
    Me.lblTransmittance.BackColor = System.Drawing.Color.Transparent
    Me.lblTransmittance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblTransmittance.Location = New System.Drawing.Point(195, 37)
    Me.lblTransmittance.Name = "lblTransmittance"
    Me.lblTransmittance.Size = New System.Drawing.Size(79, 24)
    Me.lblTransmittance.TabIndex = 98
    Me.lblTransmittance.Text = "Transmittance"
    Me.lblTransmittance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblReflectance
    '
    Me.lblReflectance.BackColor = System.Drawing.Color.Transparent
    Me.lblReflectance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblReflectance.Location = New System.Drawing.Point(195, 9)
    Me.lblReflectance.Name = "lblReflectance"
    Me.lblReflectance.Size = New System.Drawing.Size(79, 24)
    Me.lblReflectance.TabIndex = 97
    Me.lblReflectance.Text = "Reflectance"
    Me.lblReflectance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblBlue
    '
    Me.lblBlue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblBlue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblBlue.Location = New System.Drawing.Point(130, 432)
    Me.lblBlue.Name = "lblBlue"
    Me.lblBlue.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblBlue.Size = New System.Drawing.Size(48, 23)
    Me.lblBlue.TabIndex = 79
    Me.lblBlue.Text = "Blue"
    Me.lblBlue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblRed
    '
    Me.lblRed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRed.Location = New System.Drawing.Point(130, 384)
    Me.lblRed.Name = "lblRed"
    Me.lblRed.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblRed.Size = New System.Drawing.Size(48, 23)
    Me.lblRed.TabIndex = 77
    Me.lblRed.Text = "Red"
    Me.lblRed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblGreen
    '
    Me.lblGreen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblGreen.Location = New System.Drawing.Point(130, 408)
    Me.lblGreen.Name = "lblGreen"
    Me.lblGreen.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblGreen.Size = New System.Drawing.Size(48, 23)
    Me.lblGreen.TabIndex = 78
    Me.lblGreen.Text = "Green"
    Me.lblGreen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'picLuminance
    '
    Me.picLuminance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.picLuminance.BackColor = System.Drawing.Color.Transparent
    Me.picLuminance.Location = New System.Drawing.Point(173, 107)
    Me.picLuminance.Name = "picLuminance"
    Me.picLuminance.Size = New System.Drawing.Size(20, 239)
    Me.picLuminance.TabIndex = 105
    Me.picLuminance.TabStop = False
    '
    'picHue
    '
    Me.picHue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.picHue.BackColor = System.Drawing.Color.Transparent
    Me.picHue.Location = New System.Drawing.Point(14, 306)
    Me.picHue.Name = "picHue"
    Me.picHue.Size = New System.Drawing.Size(150, 20)
    Me.picHue.TabIndex = 103
    Me.picHue.TabStop = False
    '
    'pnlGrayScale
    '
    Me.pnlGrayScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGrayScale.BackColor = System.Drawing.SystemColors.Control
    Me.pnlGrayScale.Cursor = System.Windows.Forms.Cursors.Hand
    Me.pnlGrayScale.Location = New System.Drawing.Point(78, 182)
    Me.pnlGrayScale.Name = "pnlGrayScale"
    Me.pnlGrayScale.Size = New System.Drawing.Size(21, 78)
    Me.pnlGrayScale.TabIndex = 87
    Me.pnlGrayScale.Visible = False
    '
    'pnlColorWheel
    '
    Me.pnlColorWheel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorWheel.Location = New System.Drawing.Point(14, 145)
    Me.pnlColorWheel.Name = "pnlColorWheel"
    Me.pnlColorWheel.Size = New System.Drawing.Size(150, 150)
    Me.pnlColorWheel.TabIndex = 86
    Me.pnlColorWheel.Visible = False
    '
    'Label11
    '
    Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label11.BackColor = System.Drawing.Color.Transparent
    Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label11.Location = New System.Drawing.Point(509, 98)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(54, 24)
    Me.Label11.TabIndex = 94
    Me.Label11.Text = "Previous"
    Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Label4
    '
    Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label4.BackColor = System.Drawing.Color.Transparent
    Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.Location = New System.Drawing.Point(455, 98)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(79, 24)
    Me.Label4.TabIndex = 80
    Me.Label4.Text = "New"
    Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'ValrefenColorBindingSource
    '
    Me.ValrefenColorBindingSource.DataSource = GetType(Valrefen.Utilities.ValrefenColor)
    '
    'txtDescription
    '
    Me.txtDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.txtDescription.BackColor = System.Drawing.SystemColors.Control
    Me.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.txtDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtDescription.Location = New System.Drawing.Point(200, 81)
    Me.txtDescription.Name = "txtDescription"
    Me.txtDescription.Size = New System.Drawing.Size(240, 13)
    Me.txtDescription.TabIndex = 124
    Me.txtDescription.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'lblSRE
    '
    Me.lblSRE.BackColor = System.Drawing.Color.Transparent
    Me.lblSRE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSRE.Location = New System.Drawing.Point(195, 37)
    Me.lblSRE.Name = "lblSRE"
    Me.lblSRE.Size = New System.Drawing.Size(189, 24)
    Me.lblSRE.TabIndex = 125
    Me.lblSRE.Text = "Spectral Radiant Emittance (SRE)"
    Me.lblSRE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'spnSRE
    '
    Me.spnSRE.DecimalPlaces = 2
    Me.spnSRE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.spnSRE.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
    Me.spnSRE.Location = New System.Drawing.Point(395, 41)
    Me.spnSRE.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.spnSRE.Name = "spnSRE"
    Me.spnSRE.Size = New System.Drawing.Size(45, 20)
    Me.spnSRE.TabIndex = 126
    Me.spnSRE.Value = New Decimal(New Integer() {1, 0, 0, 131072})
    '
    'TabControlReflectance
    '
    Me.TabControlReflectance.Controls.Add(Me.TabPageRecent)
    Me.TabControlReflectance.Controls.Add(Me.TabPageFavorites)
    Me.TabControlReflectance.Controls.Add(Me.TabPageCommon)
    Me.TabControlReflectance.Location = New System.Drawing.Point(595, 13)
    Me.TabControlReflectance.Name = "TabControlReflectance"
    Me.TabControlReflectance.SelectedIndex = 0
    Me.TabControlReflectance.Size = New System.Drawing.Size(309, 442)
    Me.TabControlReflectance.TabIndex = 127
    '
    'TabPageRecent
    '
    Me.TabPageRecent.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageRecent.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageRecent.Controls.Add(Me.lblRecentHSL)
    Me.TabPageRecent.Controls.Add(Me.lblRecentRGB)
    Me.TabPageRecent.Controls.Add(Me.grdRecent)
    Me.TabPageRecent.Location = New System.Drawing.Point(4, 22)
    Me.TabPageRecent.Name = "TabPageRecent"
    Me.TabPageRecent.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPageRecent.Size = New System.Drawing.Size(301, 416)
    Me.TabPageRecent.TabIndex = 0
    Me.TabPageRecent.Text = "Recent"
    '
    'lblRecentHSL
    '
    Me.lblRecentHSL.AutoSize = True
    Me.lblRecentHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRecentHSL.Location = New System.Drawing.Point(176, 394)
    Me.lblRecentHSL.Name = "lblRecentHSL"
    Me.lblRecentHSL.Size = New System.Drawing.Size(70, 13)
    Me.lblRecentHSL.TabIndex = 4
    Me.lblRecentHSL.Text = "lblRecentHSL"
    '
    'lblRecentRGB
    '
    Me.lblRecentRGB.AutoSize = True
    Me.lblRecentRGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblRecentRGB.Location = New System.Drawing.Point(51, 394)
    Me.lblRecentRGB.Name = "lblRecentRGB"
    Me.lblRecentRGB.Size = New System.Drawing.Size(72, 13)
    Me.lblRecentRGB.TabIndex = 3
    Me.lblRecentRGB.Text = "lblRecentRGB"
    '
    'grdRecent
    '
    Me.grdRecent.Location = New System.Drawing.Point(1, 2)
    Me.grdRecent.MainView = Me.RecentView
    Me.grdRecent.Name = "grdRecent"
    Me.grdRecent.Size = New System.Drawing.Size(295, 379)
    Me.grdRecent.TabIndex = 1
    Me.grdRecent.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.RecentView})
    '
    'RecentView
    '
    Me.RecentView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRecentColor, Me.colRecentReflectance, Me.colRecentTransmittance, Me.colRecentDescription})
    Me.RecentView.GridControl = Me.grdRecent
    Me.RecentView.Name = "RecentView"
    Me.RecentView.OptionsCustomization.AllowGroup = False
    Me.RecentView.OptionsMenu.EnableGroupPanelMenu = False
    Me.RecentView.OptionsView.ShowAutoFilterRow = True
    Me.RecentView.OptionsView.ShowGroupPanel = False
    '
    'colRecentColor
    '
    Me.colRecentColor.Caption = "Color"
    Me.colRecentColor.FieldName = "Color.Color"
    Me.colRecentColor.Name = "colRecentColor"
    Me.colRecentColor.OptionsColumn.AllowEdit = False
    Me.colRecentColor.Visible = True
    Me.colRecentColor.VisibleIndex = 1
    Me.colRecentColor.Width = 41
    '
    'colRecentReflectance
    '
    Me.colRecentReflectance.Caption = "Reflectance"
    Me.colRecentReflectance.DisplayFormat.FormatString = "f2"
    Me.colRecentReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colRecentReflectance.FieldName = "Reflectance"
    Me.colRecentReflectance.Name = "colRecentReflectance"
    Me.colRecentReflectance.OptionsColumn.AllowEdit = False
    Me.colRecentReflectance.OptionsColumn.AllowFocus = False
    Me.colRecentReflectance.OptionsColumn.ReadOnly = True
    Me.colRecentReflectance.Visible = True
    Me.colRecentReflectance.VisibleIndex = 2
    Me.colRecentReflectance.Width = 64
    '
    'colRecentTransmittance
    '
    Me.colRecentTransmittance.Caption = "Transmittance"
    Me.colRecentTransmittance.DisplayFormat.FormatString = "f2"
    Me.colRecentTransmittance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colRecentTransmittance.FieldName = "Transmittance"
    Me.colRecentTransmittance.Name = "colRecentTransmittance"
    Me.colRecentTransmittance.OptionsColumn.AllowEdit = False
    Me.colRecentTransmittance.Visible = True
    Me.colRecentTransmittance.VisibleIndex = 3
    Me.colRecentTransmittance.Width = 80
    '
    'colRecentDescription
    '
    Me.colRecentDescription.Caption = "Description"
    Me.colRecentDescription.FieldName = "Description"
    Me.colRecentDescription.Name = "colRecentDescription"
    Me.colRecentDescription.OptionsColumn.AllowEdit = False
    Me.colRecentDescription.OptionsColumn.ReadOnly = True
    Me.colRecentDescription.Visible = True
    Me.colRecentDescription.VisibleIndex = 0
    Me.colRecentDescription.Width = 92
    '
    'TabPageFavorites
    '
    Me.TabPageFavorites.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageFavorites.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageFavorites.Controls.Add(Me.lblFavoritesHSL)
    Me.TabPageFavorites.Controls.Add(Me.lblFavoritesRGB)
    Me.TabPageFavorites.Controls.Add(Me.grdFavorites)
    Me.TabPageFavorites.Controls.Add(Me.btnDeleteFavorite)
    Me.TabPageFavorites.Controls.Add(Me.btnAddFavorite)
    Me.TabPageFavorites.Location = New System.Drawing.Point(4, 22)
    Me.TabPageFavorites.Name = "TabPageFavorites"
    Me.TabPageFavorites.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPageFavorites.Size = New System.Drawing.Size(301, 416)
    Me.TabPageFavorites.TabIndex = 1
    Me.TabPageFavorites.Text = "Favorites"
    '
    'lblFavoritesHSL
    '
    Me.lblFavoritesHSL.AutoSize = True
    Me.lblFavoritesHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblFavoritesHSL.Location = New System.Drawing.Point(171, 358)
    Me.lblFavoritesHSL.Name = "lblFavoritesHSL"
    Me.lblFavoritesHSL.Size = New System.Drawing.Size(80, 13)
    Me.lblFavoritesHSL.TabIndex = 10
    Me.lblFavoritesHSL.Text = "lblFavoritesHSL"
    '
    'lblFavoritesRGB
    '
    Me.lblFavoritesRGB.AutoSize = True
    Me.lblFavoritesRGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblFavoritesRGB.Location = New System.Drawing.Point(46, 358)
    Me.lblFavoritesRGB.Name = "lblFavoritesRGB"
    Me.lblFavoritesRGB.Size = New System.Drawing.Size(82, 13)
    Me.lblFavoritesRGB.TabIndex = 9
    Me.lblFavoritesRGB.Text = "lblFavoritesRGB"
    '
    'grdFavorites
    '
    Me.grdFavorites.Location = New System.Drawing.Point(1, 2)
    Me.grdFavorites.MainView = Me.FavoritesView
    Me.grdFavorites.Name = "grdFavorites"
    Me.grdFavorites.Size = New System.Drawing.Size(295, 340)
    Me.grdFavorites.TabIndex = 3
    Me.grdFavorites.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FavoritesView})
    '
    'FavoritesView
    '
    Me.FavoritesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFavoritesColor, Me.colFavoritesReflectance, Me.colFavoritesTransmittance, Me.colFavoritesDescription})
    Me.FavoritesView.GridControl = Me.grdFavorites
    Me.FavoritesView.Name = "FavoritesView"
    Me.FavoritesView.OptionsCustomization.AllowGroup = False
    Me.FavoritesView.OptionsMenu.EnableGroupPanelMenu = False
    Me.FavoritesView.OptionsView.ShowAutoFilterRow = True
    Me.FavoritesView.OptionsView.ShowGroupPanel = False
    '
    'colFavoritesColor
    '
    Me.colFavoritesColor.Caption = "Color"
    Me.colFavoritesColor.FieldName = "Color.Color"
    Me.colFavoritesColor.Name = "colFavoritesColor"
    Me.colFavoritesColor.OptionsColumn.AllowEdit = False
    Me.colFavoritesColor.Visible = True
    Me.colFavoritesColor.VisibleIndex = 1
    Me.colFavoritesColor.Width = 41
    '
    'colFavoritesReflectance
    '
    Me.colFavoritesReflectance.Caption = "Reflectance"
    Me.colFavoritesReflectance.DisplayFormat.FormatString = "f2"
    Me.colFavoritesReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colFavoritesReflectance.FieldName = "Reflectance"
    Me.colFavoritesReflectance.Name = "colFavoritesReflectance"
    Me.colFavoritesReflectance.OptionsColumn.AllowEdit = False
    Me.colFavoritesReflectance.OptionsColumn.ReadOnly = True
    Me.colFavoritesReflectance.Visible = True
    Me.colFavoritesReflectance.VisibleIndex = 2
    Me.colFavoritesReflectance.Width = 64
    '
    'colFavoritesTransmittance
    '
    Me.colFavoritesTransmittance.Caption = "Transmittance"
    Me.colFavoritesTransmittance.DisplayFormat.FormatString = "f2"
    Me.colFavoritesTransmittance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colFavoritesTransmittance.FieldName = "Transmittance"
    Me.colFavoritesTransmittance.Name = "colFavoritesTransmittance"
    Me.colFavoritesTransmittance.OptionsColumn.AllowEdit = False
    Me.colFavoritesTransmittance.Visible = True
    Me.colFavoritesTransmittance.VisibleIndex = 3
    Me.colFavoritesTransmittance.Width = 80
    '
    'colFavoritesDescription
    '
    Me.colFavoritesDescription.Caption = "Description"
    Me.colFavoritesDescription.FieldName = "Description"
    Me.colFavoritesDescription.Name = "colFavoritesDescription"
    Me.colFavoritesDescription.Visible = True
    Me.colFavoritesDescription.VisibleIndex = 0
    Me.colFavoritesDescription.Width = 92
    '
    'btnDeleteFavorite
    '
    Me.btnDeleteFavorite.Location = New System.Drawing.Point(152, 383)
    Me.btnDeleteFavorite.Name = "btnDeleteFavorite"
    Me.btnDeleteFavorite.Size = New System.Drawing.Size(75, 23)
    Me.btnDeleteFavorite.TabIndex = 1
    Me.btnDeleteFavorite.Text = "Delete"
    Me.btnDeleteFavorite.UseMnemonic = False
    Me.btnDeleteFavorite.UseVisualStyleBackColor = True
    '
    'btnAddFavorite
    '
    Me.btnAddFavorite.Location = New System.Drawing.Point(70, 383)
    Me.btnAddFavorite.Name = "btnAddFavorite"
    Me.btnAddFavorite.Size = New System.Drawing.Size(75, 23)
    Me.btnAddFavorite.TabIndex = 0
    Me.btnAddFavorite.Text = "Add"
    Me.btnAddFavorite.UseMnemonic = False
    Me.btnAddFavorite.UseVisualStyleBackColor = True
    '
    'TabPageCommon
    '
    Me.TabPageCommon.BackColor = System.Drawing.SystemColors.Control
    Me.TabPageCommon.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.TabPageCommon.Controls.Add(Me.lblCommonHSL)
    Me.TabPageCommon.Controls.Add(Me.lblCommonRGB)
    Me.TabPageCommon.Controls.Add(Me.grdCommon)
    Me.TabPageCommon.Location = New System.Drawing.Point(4, 22)
    Me.TabPageCommon.Name = "TabPageCommon"
    Me.TabPageCommon.Size = New System.Drawing.Size(301, 416)
    Me.TabPageCommon.TabIndex = 2
    Me.TabPageCommon.Text = "Common"
    '
    'lblCommonHSL
    '
    Me.lblCommonHSL.AutoSize = True
    Me.lblCommonHSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCommonHSL.Location = New System.Drawing.Point(172, 394)
    Me.lblCommonHSL.Name = "lblCommonHSL"
    Me.lblCommonHSL.Size = New System.Drawing.Size(78, 13)
    Me.lblCommonHSL.TabIndex = 7
    Me.lblCommonHSL.Text = "lblCommonHSL"
    '
    'lblCommonRGB
    '
    Me.lblCommonRGB.AutoSize = True
    Me.lblCommonRGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCommonRGB.Location = New System.Drawing.Point(47, 394)
    Me.lblCommonRGB.Name = "lblCommonRGB"
    Me.lblCommonRGB.Size = New System.Drawing.Size(80, 13)
    Me.lblCommonRGB.TabIndex = 6
    Me.lblCommonRGB.Text = "lblCommonRGB"
    '
    'grdCommon
    '
    Me.grdCommon.Location = New System.Drawing.Point(1, 2)
    Me.grdCommon.MainView = Me.CommonView
    Me.grdCommon.Name = "grdCommon"
    Me.grdCommon.Size = New System.Drawing.Size(295, 379)
    Me.grdCommon.TabIndex = 4
    Me.grdCommon.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.CommonView})
    '
    'CommonView
    '
    Me.CommonView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCommonColor, Me.colCommonReflectance, Me.colCommonTransmittance, Me.colCommonDescription})
    Me.CommonView.GridControl = Me.grdCommon
    Me.CommonView.Name = "CommonView"
    Me.CommonView.OptionsBehavior.AllowIncrementalSearch = True
    Me.CommonView.OptionsCustomization.AllowGroup = False
    Me.CommonView.OptionsView.ShowAutoFilterRow = True
    Me.CommonView.OptionsView.ShowGroupPanel = False
    '
    'colCommonColor
    '
    Me.colCommonColor.Caption = "Color"
    Me.colCommonColor.FieldName = "Color.Color"
    Me.colCommonColor.Name = "colCommonColor"
    Me.colCommonColor.OptionsColumn.AllowEdit = False
    Me.colCommonColor.Visible = True
    Me.colCommonColor.VisibleIndex = 0
    Me.colCommonColor.Width = 41
    '
    'colCommonReflectance
    '
    Me.colCommonReflectance.Caption = "Reflectance"
    Me.colCommonReflectance.DisplayFormat.FormatString = "f2"
    Me.colCommonReflectance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colCommonReflectance.FieldName = "Reflectance"
    Me.colCommonReflectance.Name = "colCommonReflectance"
    Me.colCommonReflectance.OptionsColumn.AllowEdit = False
    Me.colCommonReflectance.OptionsColumn.ReadOnly = True
    Me.colCommonReflectance.Visible = True
    Me.colCommonReflectance.VisibleIndex = 2
    Me.colCommonReflectance.Width = 64
    '
    'colCommonTransmittance
    '
    Me.colCommonTransmittance.Caption = "Transmittance"
    Me.colCommonTransmittance.DisplayFormat.FormatString = "f2"
    Me.colCommonTransmittance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
    Me.colCommonTransmittance.FieldName = "Transmittance"
    Me.colCommonTransmittance.Name = "colCommonTransmittance"
    Me.colCommonTransmittance.OptionsColumn.AllowEdit = False
    Me.colCommonTransmittance.Visible = True
    Me.colCommonTransmittance.VisibleIndex = 3
    Me.colCommonTransmittance.Width = 80
    '
    'colCommonDescription
    '
    Me.colCommonDescription.Caption = "Description"
    Me.colCommonDescription.FieldName = "Description"
    Me.colCommonDescription.Name = "colCommonDescription"
    Me.colCommonDescription.OptionsColumn.AllowEdit = False
    Me.colCommonDescription.OptionsColumn.ReadOnly = True
    Me.colCommonDescription.Visible = True
    Me.colCommonDescription.VisibleIndex = 1
    Me.colCommonDescription.Width = 92
    '
    'picHelp
    '
    Me.picHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.picHelp.Image = My.Resources.Resources.HelpButtonNormal
    Me.picHelp.Location = New System.Drawing.Point(881, 473)
    Me.picHelp.Name = "picHelp"
    Me.picHelp.Size = New System.Drawing.Size(23, 23)
    Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.picHelp.TabIndex = 128
    Me.picHelp.TabStop = False
    '
    'pnlColorPalette1
    '
    Me.pnlColorPalette1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette1.BackColor = System.Drawing.Color.Red
    Me.pnlColorPalette1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette1.Location = New System.Drawing.Point(17, 98)
    Me.pnlColorPalette1.Name = "pnlColorPalette1"
    Me.pnlColorPalette1.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette1.TabIndex = 129
    Me.pnlColorPalette1.Visible = False
    '
    'pnlColorPalette2
    '
    Me.pnlColorPalette2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette2.BackColor = System.Drawing.Color.Magenta
    Me.pnlColorPalette2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette2.Location = New System.Drawing.Point(33, 98)
    Me.pnlColorPalette2.Name = "pnlColorPalette2"
    Me.pnlColorPalette2.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette2.TabIndex = 130
    Me.pnlColorPalette2.Visible = False
    '
    'pnlColorPalette3
    '
    Me.pnlColorPalette3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.pnlColorPalette3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette3.Location = New System.Drawing.Point(49, 98)
    Me.pnlColorPalette3.Name = "pnlColorPalette3"
    Me.pnlColorPalette3.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette3.TabIndex = 130
    Me.pnlColorPalette3.Visible = False
    '
    'pnlColorPalette4
    '
    Me.pnlColorPalette4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette4.BackColor = System.Drawing.Color.Blue
    Me.pnlColorPalette4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette4.Location = New System.Drawing.Point(65, 98)
    Me.pnlColorPalette4.Name = "pnlColorPalette4"
    Me.pnlColorPalette4.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette4.TabIndex = 130
    Me.pnlColorPalette4.Visible = False
    '
    'pnlColorPalette5
    '
    Me.pnlColorPalette5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette5.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.pnlColorPalette5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette5.Location = New System.Drawing.Point(81, 98)
    Me.pnlColorPalette5.Name = "pnlColorPalette5"
    Me.pnlColorPalette5.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette5.TabIndex = 130
    Me.pnlColorPalette5.Visible = False
    '
    'pnlColorPalette6
    '
    Me.pnlColorPalette6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette6.BackColor = System.Drawing.Color.Cyan
    Me.pnlColorPalette6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette6.Location = New System.Drawing.Point(97, 98)
    Me.pnlColorPalette6.Name = "pnlColorPalette6"
    Me.pnlColorPalette6.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette6.TabIndex = 130
    Me.pnlColorPalette6.Visible = False
    '
    'pnlColorPalette7
    '
    Me.pnlColorPalette7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette7.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.pnlColorPalette7.Location = New System.Drawing.Point(113, 98)
    Me.pnlColorPalette7.Name = "pnlColorPalette7"
    Me.pnlColorPalette7.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette7.TabIndex = 130
    Me.pnlColorPalette7.Visible = False
    '
    'pnlColorPalette8
    '
    Me.pnlColorPalette8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette8.BackColor = System.Drawing.Color.Green
    Me.pnlColorPalette8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette8.Location = New System.Drawing.Point(129, 98)
    Me.pnlColorPalette8.Name = "pnlColorPalette8"
    Me.pnlColorPalette8.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette8.TabIndex = 130
    Me.pnlColorPalette8.Visible = False
    '
    'pnlColorPalette9
    '
    Me.pnlColorPalette9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlColorPalette9.BackColor = System.Drawing.Color.Yellow
    Me.pnlColorPalette9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlColorPalette9.Location = New System.Drawing.Point(145, 98)
    Me.pnlColorPalette9.Name = "pnlColorPalette9"
    Me.pnlColorPalette9.Size = New System.Drawing.Size(16, 17)
    Me.pnlColorPalette9.TabIndex = 130
    Me.pnlColorPalette9.Visible = False
    '
    'pnlGreyScalePalette9
    '
    Me.pnlGreyScalePalette9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette9.BackColor = System.Drawing.Color.Black
    Me.pnlGreyScalePalette9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette9.Location = New System.Drawing.Point(145, 121)
    Me.pnlGreyScalePalette9.Name = "pnlGreyScalePalette9"
    Me.pnlGreyScalePalette9.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette9.TabIndex = 134
    Me.pnlGreyScalePalette9.Visible = False
    '
    'pnlGreyScalePalette8
    '
    Me.pnlGreyScalePalette8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette8.BackColor = System.Drawing.Color.DimGray
    Me.pnlGreyScalePalette8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette8.Location = New System.Drawing.Point(129, 121)
    Me.pnlGreyScalePalette8.Name = "pnlGreyScalePalette8"
    Me.pnlGreyScalePalette8.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette8.TabIndex = 137
    Me.pnlGreyScalePalette8.Visible = False
    '
    'pnlGreyScalePalette7
    '
    Me.pnlGreyScalePalette7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette7.BackColor = System.Drawing.Color.Gray
    Me.pnlGreyScalePalette7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette7.Location = New System.Drawing.Point(113, 121)
    Me.pnlGreyScalePalette7.Name = "pnlGreyScalePalette7"
    Me.pnlGreyScalePalette7.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette7.TabIndex = 136
    Me.pnlGreyScalePalette7.Visible = False
    '
    'pnlGreyScalePalette6
    '
    Me.pnlGreyScalePalette6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette6.BackColor = System.Drawing.Color.DarkGray
    Me.pnlGreyScalePalette6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette6.Location = New System.Drawing.Point(97, 121)
    Me.pnlGreyScalePalette6.Name = "pnlGreyScalePalette6"
    Me.pnlGreyScalePalette6.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette6.TabIndex = 139
    Me.pnlGreyScalePalette6.Visible = False
    '
    'pnlGreyScalePalette5
    '
    Me.pnlGreyScalePalette5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette5.BackColor = System.Drawing.Color.Gray
    Me.pnlGreyScalePalette5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette5.Location = New System.Drawing.Point(81, 121)
    Me.pnlGreyScalePalette5.Name = "pnlGreyScalePalette5"
    Me.pnlGreyScalePalette5.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette5.TabIndex = 138
    Me.pnlGreyScalePalette5.Visible = False
    '
    'pnlGreyScalePalette4
    '
    Me.pnlGreyScalePalette4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette4.BackColor = System.Drawing.Color.LightGray
    Me.pnlGreyScalePalette4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette4.Location = New System.Drawing.Point(65, 121)
    Me.pnlGreyScalePalette4.Name = "pnlGreyScalePalette4"
    Me.pnlGreyScalePalette4.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette4.TabIndex = 133
    Me.pnlGreyScalePalette4.Visible = False
    '
    'pnlGreyScalePalette3
    '
    Me.pnlGreyScalePalette3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette3.BackColor = System.Drawing.Color.Gainsboro
    Me.pnlGreyScalePalette3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette3.Location = New System.Drawing.Point(49, 121)
    Me.pnlGreyScalePalette3.Name = "pnlGreyScalePalette3"
    Me.pnlGreyScalePalette3.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette3.TabIndex = 132
    Me.pnlGreyScalePalette3.Visible = False
    '
    'pnlGreyScalePalette2
    '
    Me.pnlGreyScalePalette2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.pnlGreyScalePalette2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette2.Location = New System.Drawing.Point(33, 121)
    Me.pnlGreyScalePalette2.Name = "pnlGreyScalePalette2"
    Me.pnlGreyScalePalette2.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette2.TabIndex = 135
    Me.pnlGreyScalePalette2.Visible = False
    '
    'pnlGreyScalePalette1
    '
    Me.pnlGreyScalePalette1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlGreyScalePalette1.BackColor = System.Drawing.Color.White
    Me.pnlGreyScalePalette1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlGreyScalePalette1.Location = New System.Drawing.Point(17, 121)
    Me.pnlGreyScalePalette1.Name = "pnlGreyScalePalette1"
    Me.pnlGreyScalePalette1.Size = New System.Drawing.Size(16, 17)
    Me.pnlGreyScalePalette1.TabIndex = 131
    Me.pnlGreyScalePalette1.Visible = False
    '
    'ColorChooserForm
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(919, 508)
    Me.Controls.Add(Me.pnlGreyScalePalette9)
    Me.Controls.Add(Me.pnlColorPalette9)
    Me.Controls.Add(Me.pnlGreyScalePalette8)
    Me.Controls.Add(Me.pnlColorPalette8)
    Me.Controls.Add(Me.pnlGreyScalePalette7)
    Me.Controls.Add(Me.pnlColorPalette7)
    Me.Controls.Add(Me.pnlGreyScalePalette6)
    Me.Controls.Add(Me.pnlColorPalette6)
    Me.Controls.Add(Me.pnlGreyScalePalette5)
    Me.Controls.Add(Me.pnlColorPalette5)
    Me.Controls.Add(Me.pnlGreyScalePalette4)
    Me.Controls.Add(Me.pnlColorPalette4)
    Me.Controls.Add(Me.pnlGreyScalePalette3)
    Me.Controls.Add(Me.pnlColorPalette3)
    Me.Controls.Add(Me.pnlGreyScalePalette2)
    Me.Controls.Add(Me.pnlColorPalette2)
    Me.Controls.Add(Me.pnlGreyScalePalette1)
    Me.Controls.Add(Me.pnlColorPalette1)
    Me.Controls.Add(Me.picHelp)
    Me.Controls.Add(Me.TabControlReflectance)
    Me.Controls.Add(Me.txtDescription)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.TabControlSRE)
    Me.Controls.Add(Me.lnklblTabs)
    Me.Controls.Add(Me.Label9)
    Me.Controls.Add(Me.Label10)
    Me.Controls.Add(Me.Label12)
    Me.Controls.Add(Me.picWarningHighSaturation)
    Me.Controls.Add(Me.pnlIapcLow)
    Me.Controls.Add(Me.pnlIapcLowMid)
    Me.Controls.Add(Me.pnlIapcTypical)
    Me.Controls.Add(Me.pnlIapcMidHigh)
    Me.Controls.Add(Me.pnlIapcHigh)
    Me.Controls.Add(Me.pnlIancLow)
    Me.Controls.Add(Me.pnlIancLowMid)
    Me.Controls.Add(Me.pnlIancTypical)
    Me.Controls.Add(Me.pnlIancMidHigh)
    Me.Controls.Add(Me.pnlIancHigh)
    Me.Controls.Add(Me.Label15)
    Me.Controls.Add(Me.Label8)
    Me.Controls.Add(Me.pnlPreviousColor)
    Me.Controls.Add(Me.pnlSelectedColor)
    Me.Controls.Add(Me.spnLuminance)
    Me.Controls.Add(Me.spnSaturation)
    Me.Controls.Add(Me.spnHue)
    Me.Controls.Add(Me.lblLuminance)
    Me.Controls.Add(Me.lblSaturation)
    Me.Controls.Add(Me.lblHue)
    Me.Controls.Add(Me.spnBlue)
    Me.Controls.Add(Me.spnGreen)
    Me.Controls.Add(Me.spnRed)
    Me.Controls.Add(Me.picSaturation)
    Me.Controls.Add(Me.pnlSatLum)
    Me.Controls.Add(Me.trkTransmittance)
    Me.Controls.Add(Me.pnlReflectance)
    Me.Controls.Add(Me.trkReflectance)
    Me.Controls.Add(Me.spnTransmittance)
    Me.Controls.Add(Me.spnReflectance)
    Me.Controls.Add(Me.picLockBox)
    Me.Controls.Add(Me.lblSameReflectance)
    Me.Controls.Add(Me.lblTransmittance)
    Me.Controls.Add(Me.lblReflectance)
    Me.Controls.Add(Me.lblBlue)
    Me.Controls.Add(Me.lblRed)
    Me.Controls.Add(Me.lblGreen)
    Me.Controls.Add(Me.picLuminance)
    Me.Controls.Add(Me.picHue)
    Me.Controls.Add(Me.pnlGrayScale)
    Me.Controls.Add(Me.pnlColorWheel)
    Me.Controls.Add(Me.Label11)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.spnSRE)
    Me.Controls.Add(Me.lblSRE)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ColorChooserForm"
    Me.Text = "Select Color"
    Me.TabControlSRE.ResumeLayout(False)
    Me.TabPageRecentSRE.ResumeLayout(False)
    Me.TabPageRecentSRE.PerformLayout()
    CType(Me.grdRecentSRE, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RecentViewSRE, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabPageFavoritesSRE.ResumeLayout(False)
    Me.TabPageFavoritesSRE.PerformLayout()
    CType(Me.grdFavoritesSRE, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FavoritesViewSRE, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabPageCommonSRE.ResumeLayout(False)
    Me.TabPageCommonSRE.PerformLayout()
    CType(Me.grdCommonSRE, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CommonViewSRE, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picWarningHighSaturation, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnLuminance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnSaturation, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnHue, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnBlue, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnGreen, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnRed, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picSaturation, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.trkTransmittance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.trkReflectance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnTransmittance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnReflectance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picLockBox, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picLuminance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picHue, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ValrefenColorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.spnSRE, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabControlReflectance.ResumeLayout(False)
    Me.TabPageRecent.ResumeLayout(False)
    Me.TabPageRecent.PerformLayout()
    CType(Me.grdRecent, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RecentView, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabPageFavorites.ResumeLayout(False)
    Me.TabPageFavorites.PerformLayout()
    CType(Me.grdFavorites, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FavoritesView, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabPageCommon.ResumeLayout(False)
    Me.TabPageCommon.PerformLayout()
    CType(Me.grdCommon, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CommonView, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

#End Region

End Class
