using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;

namespace Valrefen.Revit {
	partial class MaterialMapForm {
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.ColorDialog ColorDialog1;
		internal GridControl grdMaterialMap;
		internal BandedGridView View1;
		internal BandedGridColumn InUseColumn;
		internal RepositoryItemCheckEdit ValrefenCheckEdit14;
		internal BandedGridColumn MaterialNameColumn;
		internal BandedGridColumn GraphicsColorColumn;
		internal RepositoryItemPopupContainerEdit ColorPopupEdit;
		internal BandedGridColumn GraphicsTransparencyColumn;
		internal BandedGridColumn LinkColumn;
		internal RepositoryItemImageComboBox LinkBehaviorEdit;
		internal BandedGridColumn SurfaceTypeColumn;
		internal RepositoryItemImageComboBox SurfaceTypeEdit;
		internal BandedGridColumn ReflectanceColorColumn;
		internal BandedGridColumn ReflectanceColumn;
		internal BandedGridColumn TransmittanceColumn;
		internal BandedGridColumn MeshLevelColumn;
		internal BandedGridColumn ColorBleedColumn;
		internal BandedGridColumn LuminanceColumn;
		internal BandedGridColumn LuminanceColorColumn;
		internal RepositoryItemPopupContainerEdit LuminanceEdit;
		internal RepositoryItemImageComboBox MeshLevelEdit;
		internal RepositoryItemSpinEdit DecimalFractionEditorEdit;
		internal System.Windows.Forms.CheckBox chkAdvancedProperties;
		internal System.Windows.Forms.BindingSource ValrefenColorBindingSource;
		internal System.Windows.Forms.RadioButton optCategoryOverride;
		internal System.Windows.Forms.RadioButton optProjectMaterials;
		internal BandedGridColumn CategoryOverrideColumn;
		internal BandedGridColumn LinkSeparatorColumn;
		internal BandedGridColumn CategoryTypeColumn;
		internal BandedGridColumn LuminaireLuminousColumn;
		internal BandedGridColumn SpecularityColumn;
		internal BandedGridColumn GlossinessColumn;
		internal RepositoryItemSpinEdit DecimalFractionEdit;
		internal BandedGridColumn DocumentNameColumn;
		internal GridBand RevitPropertiesBand;
		internal GridBand LinkBand;
		internal GridBand CustomPropertiesBand;
		internal System.Windows.Forms.CheckBox chkShowSelected;
		internal DropDownButton btnExportMap;
		internal DropDownButton btnImportMap;
		internal System.Windows.Forms.CheckBox chkShowHostDocMaterials;
		internal RepositoryItemCheckEdit ValrefenCheckEdit12;

		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing) {
			try {
				if(disposing && this.components != null) {
					this.components.Dispose();
				}
			} finally {
				base.Dispose(disposing);
			}
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MaterialMapForm));
			this.DecimalFractionEditorEdit = new RepositoryItemSpinEdit();
			this.ColorDialog1 = new System.Windows.Forms.ColorDialog();
			this.grdMaterialMap = new GridControl();
			this.ValrefenColorBindingSource = new System.Windows.Forms.BindingSource(this.components);
			this.View1 = new BandedGridView();
			this.RevitPropertiesBand = new GridBand();
			this.InUseColumn = new BandedGridColumn();
			this.ValrefenCheckEdit12 = new RepositoryItemCheckEdit();
			this.CategoryOverrideColumn = new BandedGridColumn();
			this.ValrefenCheckEdit14 = new RepositoryItemCheckEdit();
			this.MaterialNameColumn = new BandedGridColumn();
			this.DocumentNameColumn = new BandedGridColumn();
			this.GraphicsColorColumn = new BandedGridColumn();
			this.ColorPopupEdit = new RepositoryItemPopupContainerEdit();
			this.GraphicsTransparencyColumn = new BandedGridColumn();
			this.CategoryTypeColumn = new BandedGridColumn();
			this.LinkBand = new GridBand();
			this.LinkColumn = new BandedGridColumn();
			this.LinkBehaviorEdit = new RepositoryItemImageComboBox();
			this.LinkSeparatorColumn = new BandedGridColumn();
			this.CustomPropertiesBand = new GridBand();
			this.SurfaceTypeColumn = new BandedGridColumn();
			this.SurfaceTypeEdit = new RepositoryItemImageComboBox();
			this.ReflectanceColorColumn = new BandedGridColumn();
			this.ReflectanceColumn = new BandedGridColumn();
			this.TransmittanceColumn = new BandedGridColumn();
			this.MeshLevelColumn = new BandedGridColumn();
			this.MeshLevelEdit = new RepositoryItemImageComboBox();
			this.ColorBleedColumn = new BandedGridColumn();
			this.LuminanceColumn = new BandedGridColumn();
			this.LuminanceEdit = new RepositoryItemPopupContainerEdit();
			this.LuminanceColorColumn = new BandedGridColumn();
			this.LuminaireLuminousColumn = new BandedGridColumn();
			this.SpecularityColumn = new BandedGridColumn();
			this.GlossinessColumn = new BandedGridColumn();
			this.DecimalFractionEdit = new RepositoryItemSpinEdit();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.chkAdvancedProperties = new System.Windows.Forms.CheckBox();
			this.ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
			this.optCategoryOverride = new System.Windows.Forms.RadioButton();
			this.optProjectMaterials = new System.Windows.Forms.RadioButton();
			this.chkShowSelected = new System.Windows.Forms.CheckBox();
			this.btnExportMap = new DropDownButton();
			this.btnImportMap = new DropDownButton();
			this.chkShowHostDocMaterials = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEditorEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grdMaterialMap)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenColorBindingSource)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.View1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenCheckEdit12)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenCheckEdit14)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ColorPopupEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.LinkBehaviorEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.SurfaceTypeEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.MeshLevelEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.LuminanceEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEdit)).BeginInit();
			this.SuspendLayout();
			// 
			// DecimalFractionEditorEdit
			// 
			this.DecimalFractionEditorEdit.AutoHeight = false;
			this.DecimalFractionEditorEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(), new EditorButton() });
			this.DecimalFractionEditorEdit.DisplayFormat.FormatString = "0.00";
			this.DecimalFractionEditorEdit.DisplayFormat.FormatType = FormatType.Numeric;
			this.DecimalFractionEditorEdit.EditFormat.FormatString = "0.00";
			this.DecimalFractionEditorEdit.EditFormat.FormatType = FormatType.Numeric;
			this.DecimalFractionEditorEdit.EditValueChangedDelay = 2000;
			this.DecimalFractionEditorEdit.Increment = new decimal(new int[] { 1, 0, 0, 131072 });
			this.DecimalFractionEditorEdit.Mask.EditMask = "0.00";
			this.DecimalFractionEditorEdit.Mask.UseMaskAsDisplayFormat = true;
			this.DecimalFractionEditorEdit.MaxValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.DecimalFractionEditorEdit.Name = "DecimalFractionEditorEdit";
			this.DecimalFractionEditorEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			this.DecimalFractionEditorEdit.ButtonClick += new ButtonPressedEventHandler(this.DecimalFractionEdit_ButtonClick);
			this.DecimalFractionEditorEdit.MouseUp += new System.Windows.Forms.MouseEventHandler(this.DecimalFractionEdit_MouseUp);
			// 
			// ColorDialog1
			// 
			this.ColorDialog1.AnyColor = true;
			this.ColorDialog1.FullOpen = true;
			// 
			// grdMaterialMap
			// 
			this.grdMaterialMap.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.grdMaterialMap.DataSource = this.ValrefenColorBindingSource;
			this.grdMaterialMap.Location = new System.Drawing.Point(12, 47);
			this.grdMaterialMap.LookAndFeel.SkinName = "Office 2010 Silver";
			this.grdMaterialMap.LookAndFeel.UseDefaultLookAndFeel = false;
			this.grdMaterialMap.MainView = this.View1;
			this.grdMaterialMap.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.grdMaterialMap.Name = "grdMaterialMap";
			this.grdMaterialMap.RepositoryItems.AddRange(new RepositoryItem[] { this.ValrefenCheckEdit14, this.DecimalFractionEditorEdit, this.ColorPopupEdit, this.SurfaceTypeEdit, this.LinkBehaviorEdit, this.LuminanceEdit, this.MeshLevelEdit, this.DecimalFractionEdit, this.ValrefenCheckEdit12 });
			this.grdMaterialMap.Size = new System.Drawing.Size(863, 615);
			this.grdMaterialMap.TabIndex = 10;
			this.grdMaterialMap.ViewCollection.AddRange(new BaseView[] { this.View1 });
			this.grdMaterialMap.ProcessGridKey += new System.Windows.Forms.KeyEventHandler(this.grdMaterialMap_ProcessGridKey);
			// 
			// View1
			// 
			this.View1.Appearance.BandPanel.BackColor = System.Drawing.Color.Gray;
			this.View1.Appearance.BandPanel.BorderColor = System.Drawing.Color.Gray;
			this.View1.Appearance.BandPanel.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.View1.Appearance.BandPanel.Options.UseBackColor = true;
			this.View1.Appearance.BandPanel.Options.UseBorderColor = true;
			this.View1.Appearance.BandPanel.Options.UseFont = true;
			this.View1.Appearance.BandPanelBackground.BackColor = System.Drawing.Color.Black;
			this.View1.Appearance.BandPanelBackground.Options.UseBackColor = true;
			this.View1.Appearance.ColumnFilterButton.BackColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.ColumnFilterButton.BorderColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.ColumnFilterButton.ForeColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.ColumnFilterButton.Options.UseBackColor = true;
			this.View1.Appearance.ColumnFilterButton.Options.UseBorderColor = true;
			this.View1.Appearance.ColumnFilterButton.Options.UseForeColor = true;
			this.View1.Appearance.ColumnFilterButtonActive.BackColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.ColumnFilterButtonActive.BorderColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.ColumnFilterButtonActive.ForeColor = System.Drawing.Color.Gainsboro;
			this.View1.Appearance.ColumnFilterButtonActive.Options.UseBackColor = true;
			this.View1.Appearance.ColumnFilterButtonActive.Options.UseBorderColor = true;
			this.View1.Appearance.ColumnFilterButtonActive.Options.UseForeColor = true;
			this.View1.Appearance.Empty.BackColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.Empty.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal;
			this.View1.Appearance.Empty.Options.UseBackColor = true;
			this.View1.Appearance.EvenRow.BackColor = System.Drawing.Color.WhiteSmoke;
			this.View1.Appearance.EvenRow.Options.UseBackColor = true;
			this.View1.Appearance.FilterCloseButton.BackColor = System.Drawing.Color.Gray;
			this.View1.Appearance.FilterCloseButton.BorderColor = System.Drawing.Color.Gray;
			this.View1.Appearance.FilterCloseButton.Options.UseBackColor = true;
			this.View1.Appearance.FilterCloseButton.Options.UseBorderColor = true;
			this.View1.Appearance.FilterPanel.BackColor = System.Drawing.Color.Gray;
			this.View1.Appearance.FilterPanel.ForeColor = System.Drawing.Color.Black;
			this.View1.Appearance.FilterPanel.Options.UseBackColor = true;
			this.View1.Appearance.FilterPanel.Options.UseForeColor = true;
			this.View1.Appearance.FocusedRow.BackColor = System.Drawing.Color.Black;
			this.View1.Appearance.FocusedRow.ForeColor = System.Drawing.Color.White;
			this.View1.Appearance.FocusedRow.Options.UseBackColor = true;
			this.View1.Appearance.FocusedRow.Options.UseForeColor = true;
			this.View1.Appearance.FooterPanel.BackColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.FooterPanel.BorderColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.FooterPanel.Options.UseBackColor = true;
			this.View1.Appearance.FooterPanel.Options.UseBorderColor = true;
			this.View1.Appearance.GroupButton.BackColor = System.Drawing.Color.Silver;
			this.View1.Appearance.GroupButton.BorderColor = System.Drawing.Color.Silver;
			this.View1.Appearance.GroupButton.Options.UseBackColor = true;
			this.View1.Appearance.GroupButton.Options.UseBorderColor = true;
			this.View1.Appearance.GroupFooter.BackColor = System.Drawing.Color.Silver;
			this.View1.Appearance.GroupFooter.BorderColor = System.Drawing.Color.Silver;
			this.View1.Appearance.GroupFooter.Options.UseBackColor = true;
			this.View1.Appearance.GroupFooter.Options.UseBorderColor = true;
			this.View1.Appearance.GroupPanel.BackColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.GroupPanel.ForeColor = System.Drawing.Color.White;
			this.View1.Appearance.GroupPanel.Options.UseBackColor = true;
			this.View1.Appearance.GroupPanel.Options.UseForeColor = true;
			this.View1.Appearance.GroupRow.BackColor = System.Drawing.Color.Silver;
			this.View1.Appearance.GroupRow.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.View1.Appearance.GroupRow.Options.UseBackColor = true;
			this.View1.Appearance.GroupRow.Options.UseFont = true;
			this.View1.Appearance.HeaderPanel.BackColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.HeaderPanel.BorderColor = System.Drawing.Color.DarkGray;
			this.View1.Appearance.HeaderPanel.Options.UseBackColor = true;
			this.View1.Appearance.HeaderPanel.Options.UseBorderColor = true;
			this.View1.Appearance.HeaderPanelBackground.BackColor = System.Drawing.Color.Black;
			this.View1.Appearance.HeaderPanelBackground.Options.UseBackColor = true;
			this.View1.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.LightSlateGray;
			this.View1.Appearance.HideSelectionRow.Options.UseBackColor = true;
			this.View1.Appearance.HorzLine.BackColor = System.Drawing.Color.LightGray;
			this.View1.Appearance.HorzLine.Options.UseBackColor = true;
			this.View1.Appearance.OddRow.BackColor = System.Drawing.Color.White;
			this.View1.Appearance.OddRow.Options.UseBackColor = true;
			this.View1.Appearance.Preview.BackColor = System.Drawing.Color.Gainsboro;
			this.View1.Appearance.Preview.ForeColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.Preview.Options.UseBackColor = true;
			this.View1.Appearance.Preview.Options.UseForeColor = true;
			this.View1.Appearance.Row.BackColor = System.Drawing.Color.White;
			this.View1.Appearance.Row.Options.UseBackColor = true;
			this.View1.Appearance.RowSeparator.BackColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.RowSeparator.Options.UseBackColor = true;
			this.View1.Appearance.SelectedRow.BackColor = System.Drawing.Color.DimGray;
			this.View1.Appearance.SelectedRow.Options.UseBackColor = true;
			this.View1.Appearance.VertLine.BackColor = System.Drawing.Color.LightGray;
			this.View1.Appearance.VertLine.Options.UseBackColor = true;
			this.View1.Bands.AddRange(new GridBand[] { this.RevitPropertiesBand, this.LinkBand, this.CustomPropertiesBand });
			this.View1.ColumnPanelRowHeight = 35;
			this.View1.Columns.AddRange(new BandedGridColumn[] { this.InUseColumn, this.CategoryOverrideColumn, this.MaterialNameColumn, this.DocumentNameColumn, this.GraphicsColorColumn, this.GraphicsTransparencyColumn, this.CategoryTypeColumn, this.LinkColumn, this.LinkSeparatorColumn, this.SurfaceTypeColumn, this.ReflectanceColorColumn, this.ReflectanceColumn, this.TransmittanceColumn, this.MeshLevelColumn, this.ColorBleedColumn, this.LuminanceColumn, this.LuminanceColorColumn, this.LuminaireLuminousColumn, this.SpecularityColumn, this.GlossinessColumn });
			this.View1.GridControl = this.grdMaterialMap;
			this.View1.GroupFormat = "{0}: [#image]{1}  {2}";
			this.View1.GroupSummary.AddRange(new GridSummaryItem[] { new GridGroupSummaryItem(SummaryItemType.Count, "", null, "({0})") });
			this.View1.IndicatorWidth = 35;
			this.View1.Name = "View1";
			this.View1.OptionsCustomization.AllowBandMoving = false;
			this.View1.OptionsCustomization.AllowQuickHideColumns = false;
			this.View1.OptionsCustomization.AllowRowSizing = true;
			this.View1.OptionsCustomization.ShowBandsInCustomizationForm = false;
			this.View1.OptionsFilter.AllowMRUFilterList = false;
			this.View1.OptionsNavigation.EnterMoveNextColumn = true;
			this.View1.OptionsSelection.EnableAppearanceFocusedCell = false;
			this.View1.OptionsSelection.MultiSelect = true;
			this.View1.OptionsView.ColumnAutoWidth = false;
			this.View1.OptionsView.EnableAppearanceEvenRow = true;
			this.View1.OptionsView.EnableAppearanceOddRow = true;
			this.View1.OptionsView.ShowAutoFilterRow = true;
			this.View1.OptionsView.ShowButtonMode = ShowButtonModeEnum.ShowForFocusedRow;
			this.View1.OptionsView.ShowChildrenInGroupPanel = true;
			this.View1.OptionsView.ShowGroupPanel = false;
			this.View1.RowHeight = 25;
			this.View1.ScrollStyle = ScrollStyleFlags.None;
			this.View1.VertScrollVisibility = ScrollVisibility.Always;
			this.View1.CustomColumnDisplayText += new CustomColumnDisplayTextEventHandler(this.View1_CustomColumnDisplayText);
			this.View1.RowCellStyle += new RowCellStyleEventHandler(this.View1_RowCellStyle);
			this.View1.CustomDrawCell += new RowCellCustomDrawEventHandler(this.View1_CustomDrawCell);
			this.View1.CustomRowCellEdit += new CustomRowCellEditEventHandler(this.View1_CustomRowCellEdit);
			this.View1.CustomRowCellEditForEditing += new CustomRowCellEditEventHandler(this.View1_CustomRowCellEditForEditing);
			this.View1.RowStyle += new RowStyleEventHandler(this.View1_RowStyle);
			this.View1.SelectionChanged += new SelectionChangedEventHandler(this.View1_SelectionChanged);
			this.View1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.View1_MouseDown);
			// 
			// RevitPropertiesBand
			// 
			this.RevitPropertiesBand.AppearanceHeader.Options.UseTextOptions = true;
			this.RevitPropertiesBand.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.RevitPropertiesBand.Caption = "Revit Material Properties";
			this.RevitPropertiesBand.Columns.Add(this.InUseColumn);
			this.RevitPropertiesBand.Columns.Add(this.CategoryOverrideColumn);
			this.RevitPropertiesBand.Columns.Add(this.MaterialNameColumn);
			this.RevitPropertiesBand.Columns.Add(this.DocumentNameColumn);
			this.RevitPropertiesBand.Columns.Add(this.GraphicsColorColumn);
			this.RevitPropertiesBand.Columns.Add(this.GraphicsTransparencyColumn);
			this.RevitPropertiesBand.Columns.Add(this.CategoryTypeColumn);
			this.RevitPropertiesBand.Name = "RevitPropertiesBand";
			this.RevitPropertiesBand.VisibleIndex = 0;
			this.RevitPropertiesBand.Width = 490;
			// 
			// InUseColumn
			// 
			this.InUseColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.InUseColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.InUseColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.InUseColumn.ColumnEdit = this.ValrefenCheckEdit12;
			this.InUseColumn.FieldName = "InUse";
			this.InUseColumn.Name = "InUseColumn";
			this.InUseColumn.OptionsColumn.AllowEdit = false;
			this.InUseColumn.OptionsColumn.AllowShowHide = false;
			this.InUseColumn.OptionsFilter.AllowFilter = false;
			this.InUseColumn.Visible = true;
			this.InUseColumn.Width = 50;
			// 
			// ValrefenCheckEdit12
			// 
			this.ValrefenCheckEdit12.AutoHeight = false;
			this.ValrefenCheckEdit12.CheckBoxOptions.Style = CheckBoxStyle.Custom;
			this.ValrefenCheckEdit12.ImageOptions.ImageChecked = My.Resources.Resources.Checkmark_Small_Gray;
			this.ValrefenCheckEdit12.ImageOptions.ImageGrayed = ((System.Drawing.Image)(resources.GetObject("ValrefenCheckEdit12.ImageOptions.ImageGrayed")));
			this.ValrefenCheckEdit12.Name = "ValrefenCheckEdit12";
			// 
			// CategoryOverrideColumn
			// 
			this.CategoryOverrideColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.CategoryOverrideColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.CategoryOverrideColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.CategoryOverrideColumn.ColumnEdit = this.ValrefenCheckEdit14;
			this.CategoryOverrideColumn.FieldName = "CategoryOverride";
			this.CategoryOverrideColumn.Name = "CategoryOverrideColumn";
			this.CategoryOverrideColumn.OptionsColumn.AllowShowHide = false;
			// 
			// ValrefenCheckEdit14
			// 
			this.ValrefenCheckEdit14.AutoHeight = false;
			this.ValrefenCheckEdit14.Caption = "Check";
			this.ValrefenCheckEdit14.DisplayValueChecked = "True";
			this.ValrefenCheckEdit14.DisplayValueGrayed = "Varies";
			this.ValrefenCheckEdit14.DisplayValueUnchecked = "False";
			this.ValrefenCheckEdit14.ImageOptions.ImageUnchecked = ((System.Drawing.Image)(resources.GetObject("ValrefenCheckEdit14.ImageOptions.ImageUnchecked")));
			this.ValrefenCheckEdit14.Name = "ValrefenCheckEdit14";
			this.ValrefenCheckEdit14.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			// 
			// MaterialNameColumn
			// 
			this.MaterialNameColumn.AppearanceCell.Options.UseTextOptions = true;
			this.MaterialNameColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap;
			this.MaterialNameColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.MaterialNameColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.MaterialNameColumn.FieldName = "LocalName";
			this.MaterialNameColumn.Name = "MaterialNameColumn";
			this.MaterialNameColumn.OptionsColumn.AllowEdit = false;
			this.MaterialNameColumn.OptionsColumn.AllowShowHide = false;
			this.MaterialNameColumn.Visible = true;
			this.MaterialNameColumn.Width = 200;
			// 
			// DocumentNameColumn
			// 
			this.DocumentNameColumn.AppearanceCell.Options.UseTextOptions = true;
			this.DocumentNameColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap;
			this.DocumentNameColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.DocumentNameColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.DocumentNameColumn.Caption = "Project";
			this.DocumentNameColumn.FieldName = "DocumentName";
			this.DocumentNameColumn.Name = "DocumentNameColumn";
			this.DocumentNameColumn.OptionsColumn.AllowEdit = false;
			this.DocumentNameColumn.OptionsColumn.AllowShowHide = false;
			this.DocumentNameColumn.OptionsColumn.AllowSort = DefaultBoolean.True;
			this.DocumentNameColumn.Visible = true;
			this.DocumentNameColumn.Width = 125;
			// 
			// GraphicsColorColumn
			// 
			this.GraphicsColorColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.GraphicsColorColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.GraphicsColorColumn.ColumnEdit = this.ColorPopupEdit;
			this.GraphicsColorColumn.FieldName = "GraphicsColor";
			this.GraphicsColorColumn.Name = "GraphicsColorColumn";
			this.GraphicsColorColumn.OptionsColumn.AllowEdit = false;
			this.GraphicsColorColumn.OptionsColumn.AllowShowHide = false;
			this.GraphicsColorColumn.OptionsFilter.AllowAutoFilter = false;
			this.GraphicsColorColumn.OptionsFilter.AllowFilter = false;
			this.GraphicsColorColumn.Visible = true;
			this.GraphicsColorColumn.Width = 60;
			// 
			// ColorPopupEdit
			// 
			this.ColorPopupEdit.AutoHeight = false;
			this.ColorPopupEdit.Buttons.AddRange(new EditorButton[] { new EditorButton() });
			this.ColorPopupEdit.Name = "ColorPopupEdit";
			this.ColorPopupEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			this.ColorPopupEdit.CustomDisplayText += new CustomDisplayTextEventHandler(this.ColorPopupEdit_CustomDisplayText);
			this.ColorPopupEdit.ButtonClick += new ButtonPressedEventHandler(this.ColorPopupEdit_ButtonClick);
			// 
			// GraphicsTransparencyColumn
			// 
			this.GraphicsTransparencyColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.GraphicsTransparencyColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.GraphicsTransparencyColumn.ColumnEdit = this.DecimalFractionEditorEdit;
			this.GraphicsTransparencyColumn.FieldName = "GraphicsTransparency";
			this.GraphicsTransparencyColumn.Name = "GraphicsTransparencyColumn";
			this.GraphicsTransparencyColumn.OptionsColumn.AllowEdit = false;
			this.GraphicsTransparencyColumn.OptionsColumn.AllowShowHide = false;
			this.GraphicsTransparencyColumn.Visible = true;
			this.GraphicsTransparencyColumn.Width = 55;
			// 
			// CategoryTypeColumn
			// 
			this.CategoryTypeColumn.AppearanceCell.Options.UseTextOptions = true;
			this.CategoryTypeColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near;
			this.CategoryTypeColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.CategoryTypeColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.CategoryTypeColumn.FieldName = "CategoryType";
			this.CategoryTypeColumn.Name = "CategoryTypeColumn";
			this.CategoryTypeColumn.OptionsColumn.AllowEdit = false;
			this.CategoryTypeColumn.OptionsColumn.AllowShowHide = false;
			this.CategoryTypeColumn.Width = 60;
			// 
			// LinkBand
			// 
			this.LinkBand.AppearanceHeader.Options.UseTextOptions = true;
			this.LinkBand.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.LinkBand.Caption = "Link";
			this.LinkBand.Columns.Add(this.LinkColumn);
			this.LinkBand.Columns.Add(this.LinkSeparatorColumn);
			this.LinkBand.Name = "LinkBand";
			this.LinkBand.OptionsBand.FixedWidth = true;
			this.LinkBand.VisibleIndex = 1;
			this.LinkBand.Width = 40;
			// 
			// LinkColumn
			// 
			this.LinkColumn.AppearanceCell.Options.UseTextOptions = true;
			this.LinkColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center;
			this.LinkColumn.AppearanceHeader.Options.UseFont = true;
			this.LinkColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.LinkColumn.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.LinkColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.LinkColumn.Caption = "Link";
			this.LinkColumn.ColumnEdit = this.LinkBehaviorEdit;
			this.LinkColumn.FieldName = "LinkBehavior";
			this.LinkColumn.Name = "LinkColumn";
			this.LinkColumn.OptionsColumn.AllowShowHide = false;
			this.LinkColumn.OptionsFilter.AllowFilter = false;
			this.LinkColumn.Visible = true;
			this.LinkColumn.Width = 40;
			// 
			// LinkBehaviorEdit
			// 
			this.LinkBehaviorEdit.Appearance.Options.UseTextOptions = true;
			this.LinkBehaviorEdit.Appearance.TextOptions.HAlignment = HorzAlignment.Center;
			this.LinkBehaviorEdit.AutoHeight = false;
			this.LinkBehaviorEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Plus) });
			this.LinkBehaviorEdit.GlyphAlignment = HorzAlignment.Center;
			this.LinkBehaviorEdit.Name = "LinkBehaviorEdit";
			this.LinkBehaviorEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			// 
			// LinkSeparatorColumn
			// 
			this.LinkSeparatorColumn.Name = "LinkSeparatorColumn";
			this.LinkSeparatorColumn.OptionsColumn.AllowEdit = false;
			this.LinkSeparatorColumn.OptionsColumn.AllowGroup = DefaultBoolean.False;
			this.LinkSeparatorColumn.OptionsColumn.AllowShowHide = false;
			this.LinkSeparatorColumn.OptionsFilter.AllowFilter = false;
			this.LinkSeparatorColumn.Width = 40;
			// 
			// CustomPropertiesBand
			// 
			this.CustomPropertiesBand.AppearanceHeader.Options.UseTextOptions = true;
			this.CustomPropertiesBand.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center;
			this.CustomPropertiesBand.Caption = "ElumTools Material Properties";
			this.CustomPropertiesBand.Columns.Add(this.SurfaceTypeColumn);
			this.CustomPropertiesBand.Columns.Add(this.ReflectanceColorColumn);
			this.CustomPropertiesBand.Columns.Add(this.ReflectanceColumn);
			this.CustomPropertiesBand.Columns.Add(this.TransmittanceColumn);
			this.CustomPropertiesBand.Columns.Add(this.MeshLevelColumn);
			this.CustomPropertiesBand.Columns.Add(this.ColorBleedColumn);
			this.CustomPropertiesBand.Columns.Add(this.LuminanceColumn);
			this.CustomPropertiesBand.Columns.Add(this.LuminanceColorColumn);
			this.CustomPropertiesBand.Columns.Add(this.LuminaireLuminousColumn);
			this.CustomPropertiesBand.Columns.Add(this.SpecularityColumn);
			this.CustomPropertiesBand.Columns.Add(this.GlossinessColumn);
			this.CustomPropertiesBand.Name = "CustomPropertiesBand";
			this.CustomPropertiesBand.VisibleIndex = 2;
			this.CustomPropertiesBand.Width = 360;
			// 
			// SurfaceTypeColumn
			// 
			this.SurfaceTypeColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.SurfaceTypeColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.SurfaceTypeColumn.ColumnEdit = this.SurfaceTypeEdit;
			this.SurfaceTypeColumn.FieldName = "SurfaceType";
			this.SurfaceTypeColumn.Name = "SurfaceTypeColumn";
			this.SurfaceTypeColumn.OptionsColumn.AllowShowHide = false;
			this.SurfaceTypeColumn.OptionsFilter.AllowFilter = false;
			this.SurfaceTypeColumn.Visible = true;
			this.SurfaceTypeColumn.Width = 120;
			// 
			// SurfaceTypeEdit
			// 
			this.SurfaceTypeEdit.AutoHeight = false;
			this.SurfaceTypeEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
			this.SurfaceTypeEdit.Name = "SurfaceTypeEdit";
			this.SurfaceTypeEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			// 
			// ReflectanceColorColumn
			// 
			this.ReflectanceColorColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.ReflectanceColorColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.ReflectanceColorColumn.ColumnEdit = this.ColorPopupEdit;
			this.ReflectanceColorColumn.FieldName = "ReflectanceColor";
			this.ReflectanceColorColumn.Name = "ReflectanceColorColumn";
			this.ReflectanceColorColumn.OptionsColumn.AllowShowHide = false;
			this.ReflectanceColorColumn.OptionsFilter.AllowAutoFilter = false;
			this.ReflectanceColorColumn.OptionsFilter.AllowFilter = false;
			this.ReflectanceColorColumn.Visible = true;
			this.ReflectanceColorColumn.Width = 80;
			// 
			// ReflectanceColumn
			// 
			this.ReflectanceColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.ReflectanceColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.ReflectanceColumn.ColumnEdit = this.DecimalFractionEditorEdit;
			this.ReflectanceColumn.FieldName = "Reflectance";
			this.ReflectanceColumn.Name = "ReflectanceColumn";
			this.ReflectanceColumn.OptionsColumn.AllowShowHide = false;
			this.ReflectanceColumn.Visible = true;
			this.ReflectanceColumn.Width = 80;
			// 
			// TransmittanceColumn
			// 
			this.TransmittanceColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.TransmittanceColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.TransmittanceColumn.ColumnEdit = this.DecimalFractionEditorEdit;
			this.TransmittanceColumn.FieldName = "Transmittance";
			this.TransmittanceColumn.Name = "TransmittanceColumn";
			this.TransmittanceColumn.OptionsColumn.AllowShowHide = false;
			this.TransmittanceColumn.Visible = true;
			this.TransmittanceColumn.Width = 80;
			// 
			// MeshLevelColumn
			// 
			this.MeshLevelColumn.AppearanceCell.Options.UseTextOptions = true;
			this.MeshLevelColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center;
			this.MeshLevelColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.MeshLevelColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.MeshLevelColumn.ColumnEdit = this.MeshLevelEdit;
			this.MeshLevelColumn.FieldName = "MeshLevel";
			this.MeshLevelColumn.Name = "MeshLevelColumn";
			this.MeshLevelColumn.OptionsColumn.AllowShowHide = false;
			this.MeshLevelColumn.OptionsFilter.AllowFilter = false;
			this.MeshLevelColumn.Width = 80;
			// 
			// MeshLevelEdit
			// 
			this.MeshLevelEdit.AutoHeight = false;
			this.MeshLevelEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
			this.MeshLevelEdit.DropDownRows = 25;
			this.MeshLevelEdit.Name = "MeshLevelEdit";
			this.MeshLevelEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			// 
			// ColorBleedColumn
			// 
			this.ColorBleedColumn.AppearanceCell.Options.UseTextOptions = true;
			this.ColorBleedColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
			this.ColorBleedColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.ColorBleedColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.ColorBleedColumn.ColumnEdit = this.DecimalFractionEditorEdit;
			this.ColorBleedColumn.FieldName = "ColorBleed";
			this.ColorBleedColumn.Name = "ColorBleedColumn";
			this.ColorBleedColumn.OptionsColumn.AllowShowHide = false;
			this.ColorBleedColumn.Width = 80;
			// 
			// LuminanceColumn
			// 
			this.LuminanceColumn.AppearanceCell.Options.UseTextOptions = true;
			this.LuminanceColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
			this.LuminanceColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.LuminanceColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.LuminanceColumn.ColumnEdit = this.LuminanceEdit;
			this.LuminanceColumn.FieldName = "Luminance";
			this.LuminanceColumn.Name = "LuminanceColumn";
			this.LuminanceColumn.OptionsColumn.AllowShowHide = false;
			this.LuminanceColumn.Width = 80;
			// 
			// LuminanceEdit
			// 
			this.LuminanceEdit.Appearance.Options.UseTextOptions = true;
			this.LuminanceEdit.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
			this.LuminanceEdit.AutoHeight = false;
			this.LuminanceEdit.Buttons.AddRange(new EditorButton[] { new EditorButton() });
			this.LuminanceEdit.Name = "LuminanceEdit";
			this.LuminanceEdit.TextEditStyle = TextEditStyles.Standard;
			this.LuminanceEdit.EditValueChanged += new System.EventHandler(this.PostEditor_EditValueChanged);
			this.LuminanceEdit.ButtonClick += new ButtonPressedEventHandler(this.LuminanceEdit_ButtonClick);
			// 
			// LuminanceColorColumn
			// 
			this.LuminanceColorColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.LuminanceColorColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.LuminanceColorColumn.ColumnEdit = this.ColorPopupEdit;
			this.LuminanceColorColumn.FieldName = "LuminanceColor";
			this.LuminanceColorColumn.Name = "LuminanceColorColumn";
			this.LuminanceColorColumn.OptionsColumn.AllowShowHide = false;
			this.LuminanceColorColumn.OptionsFilter.AllowAutoFilter = false;
			this.LuminanceColorColumn.OptionsFilter.AllowFilter = false;
			this.LuminanceColorColumn.Width = 80;
			// 
			// LuminaireLuminousColumn
			// 
			this.LuminaireLuminousColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.LuminaireLuminousColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.LuminaireLuminousColumn.ColumnEdit = this.ValrefenCheckEdit14;
			this.LuminaireLuminousColumn.FieldName = "LuminaireLuminous";
			this.LuminaireLuminousColumn.Name = "LuminaireLuminousColumn";
			this.LuminaireLuminousColumn.OptionsColumn.AllowShowHide = false;
			this.LuminaireLuminousColumn.Width = 50;
			// 
			// SpecularityColumn
			// 
			this.SpecularityColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.SpecularityColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.SpecularityColumn.Caption = "Specularity (Raytrace Only)";
			this.SpecularityColumn.ColumnEdit = this.DecimalFractionEditorEdit;
			this.SpecularityColumn.FieldName = "Specularity";
			this.SpecularityColumn.Name = "SpecularityColumn";
			this.SpecularityColumn.OptionsColumn.AllowShowHide = false;
			this.SpecularityColumn.Width = 80;
			// 
			// GlossinessColumn
			// 
			this.GlossinessColumn.AppearanceHeader.Options.UseTextOptions = true;
			this.GlossinessColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap;
			this.GlossinessColumn.Caption = "Glossiness (Raytrace Only)";
			this.GlossinessColumn.ColumnEdit = this.DecimalFractionEdit;
			this.GlossinessColumn.FieldName = "Glossiness";
			this.GlossinessColumn.Name = "GlossinessColumn";
			this.GlossinessColumn.OptionsColumn.AllowShowHide = false;
			this.GlossinessColumn.Width = 80;
			// 
			// DecimalFractionEdit
			// 
			this.DecimalFractionEdit.AutoHeight = false;
			this.DecimalFractionEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
			this.DecimalFractionEdit.DisplayFormat.FormatString = "0.00";
			this.DecimalFractionEdit.DisplayFormat.FormatType = FormatType.Numeric;
			this.DecimalFractionEdit.EditFormat.FormatString = "0.00";
			this.DecimalFractionEdit.EditFormat.FormatType = FormatType.Numeric;
			this.DecimalFractionEdit.EditValueChangedDelay = 2000;
			this.DecimalFractionEdit.Increment = new decimal(new int[] { 1, 0, 0, 131072 });
			this.DecimalFractionEdit.Mask.EditMask = "0.00";
			this.DecimalFractionEdit.Mask.UseMaskAsDisplayFormat = true;
			this.DecimalFractionEdit.MaxValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.DecimalFractionEdit.Name = "DecimalFractionEdit";
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(687, 677);
			this.btnOk.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(75, 23);
			this.btnOk.TabIndex = 19;
			this.btnOk.Text = "Ok";
			this.btnOk.UseVisualStyleBackColor = true;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(768, 677);
			this.btnCancel.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 20;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// chkAdvancedProperties
			// 
			this.chkAdvancedProperties.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.chkAdvancedProperties.Appearance = System.Windows.Forms.Appearance.Button;
			this.chkAdvancedProperties.Image = ((System.Drawing.Image)(resources.GetObject("chkAdvancedProperties.Image")));
			this.chkAdvancedProperties.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.chkAdvancedProperties.Location = new System.Drawing.Point(740, 12);
			this.chkAdvancedProperties.Name = "chkAdvancedProperties";
			this.chkAdvancedProperties.Size = new System.Drawing.Size(133, 23);
			this.chkAdvancedProperties.TabIndex = 23;
			this.chkAdvancedProperties.Text = "Advanced Properties";
			this.chkAdvancedProperties.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.chkAdvancedProperties.UseVisualStyleBackColor = true;
			this.chkAdvancedProperties.CheckedChanged += new System.EventHandler(this.chkAdvancedProperties_CheckedChanged);
			// 
			// ValrefenHelpButton1
			// 
			this.ValrefenHelpButton1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ValrefenHelpButton1.AutoSize = true;
			this.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
			this.ValrefenHelpButton1.Location = new System.Drawing.Point(852, 677);
			this.ValrefenHelpButton1.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
			this.ValrefenHelpButton1.Name = "ValrefenHelpButton1";
			this.ValrefenHelpButton1.ShowParentFormHelp = true;
			this.ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
			this.ValrefenHelpButton1.TabIndex = 24;
			// 
			// optCategoryOverride
			// 
			this.optCategoryOverride.Appearance = System.Windows.Forms.Appearance.Button;
			this.optCategoryOverride.Location = new System.Drawing.Point(12, 12);
			this.optCategoryOverride.Margin = new System.Windows.Forms.Padding(3, 3, 3, 6);
			this.optCategoryOverride.Name = "optCategoryOverride";
			this.optCategoryOverride.Size = new System.Drawing.Size(80, 23);
			this.optCategoryOverride.TabIndex = 27;
			this.optCategoryOverride.Text = "By Category";
			this.optCategoryOverride.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.optCategoryOverride.UseVisualStyleBackColor = true;
			// 
			// optProjectMaterials
			// 
			this.optProjectMaterials.Appearance = System.Windows.Forms.Appearance.Button;
			this.optProjectMaterials.Checked = true;
			this.optProjectMaterials.Location = new System.Drawing.Point(98, 12);
			this.optProjectMaterials.Margin = new System.Windows.Forms.Padding(3, 3, 3, 6);
			this.optProjectMaterials.Name = "optProjectMaterials";
			this.optProjectMaterials.Size = new System.Drawing.Size(80, 23);
			this.optProjectMaterials.TabIndex = 28;
			this.optProjectMaterials.TabStop = true;
			this.optProjectMaterials.Text = "By Material";
			this.optProjectMaterials.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.optProjectMaterials.UseVisualStyleBackColor = true;
			this.optProjectMaterials.CheckedChanged += new System.EventHandler(this.optProjectMaterials_CheckedChanged);
			// 
			// chkShowSelected
			// 
			this.chkShowSelected.AutoSize = true;
			this.chkShowSelected.Location = new System.Drawing.Point(215, 16);
			this.chkShowSelected.Margin = new System.Windows.Forms.Padding(40, 3, 3, 3);
			this.chkShowSelected.Name = "chkShowSelected";
			this.chkShowSelected.Size = new System.Drawing.Size(128, 17);
			this.chkShowSelected.TabIndex = 34;
			this.chkShowSelected.Text = "Show Selected (Only)";
			this.chkShowSelected.UseVisualStyleBackColor = true;
			this.chkShowSelected.CheckedChanged += new System.EventHandler(this.chkShowSelected_CheckedChanged);
			// 
			// btnExportMap
			// 
			this.btnExportMap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnExportMap.Location = new System.Drawing.Point(12, 677);
			this.btnExportMap.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
			this.btnExportMap.Name = "btnExportMap";
			this.btnExportMap.Size = new System.Drawing.Size(90, 23);
			this.btnExportMap.TabIndex = 35;
			this.btnExportMap.Text = "Export";
			this.btnExportMap.Click += new System.EventHandler(this.btnExportMap_Click);
			// 
			// btnImportMap
			// 
			this.btnImportMap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnImportMap.Location = new System.Drawing.Point(108, 677);
			this.btnImportMap.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
			this.btnImportMap.Name = "btnImportMap";
			this.btnImportMap.Size = new System.Drawing.Size(90, 23);
			this.btnImportMap.TabIndex = 36;
			this.btnImportMap.Text = "Import";
			this.btnImportMap.Click += new System.EventHandler(this.btnImportMap_Click);
			// 
			// chkShowHostDocMaterials
			// 
			this.chkShowHostDocMaterials.AutoSize = true;
			this.chkShowHostDocMaterials.Location = new System.Drawing.Point(386, 16);
			this.chkShowHostDocMaterials.Margin = new System.Windows.Forms.Padding(40, 3, 3, 3);
			this.chkShowHostDocMaterials.Name = "chkShowHostDocMaterials";
			this.chkShowHostDocMaterials.Size = new System.Drawing.Size(205, 17);
			this.chkShowHostDocMaterials.TabIndex = 37;
			this.chkShowHostDocMaterials.Text = "Show Host Document Materials (Only)";
			this.chkShowHostDocMaterials.UseVisualStyleBackColor = true;
			this.chkShowHostDocMaterials.CheckedChanged += new System.EventHandler(this.chkShowHostDocMaterials_CheckedChanged);
			// 
			// MaterialMapForm
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(884, 712);
			this.Controls.Add(this.chkShowHostDocMaterials);
			this.Controls.Add(this.btnImportMap);
			this.Controls.Add(this.btnExportMap);
			this.Controls.Add(this.chkShowSelected);
			this.Controls.Add(this.optProjectMaterials);
			this.Controls.Add(this.optCategoryOverride);
			this.Controls.Add(this.ValrefenHelpButton1);
			this.Controls.Add(this.chkAdvancedProperties);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.grdMaterialMap);
			this.Location = new System.Drawing.Point(0, 0);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(700, 350);
			this.Name = "MaterialMapForm";
			this.Text = "MaterialMapForm";
			((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEditorEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grdMaterialMap)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenColorBindingSource)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.View1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenCheckEdit12)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ValrefenCheckEdit14)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ColorPopupEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.LinkBehaviorEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.SurfaceTypeEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.MeshLevelEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.LuminanceEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEdit)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
