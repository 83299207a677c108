/*
 * Builds a dialog around a banded DevExpress grid whose rows come from ValrefenColorBindingSource,
 * with OK, Cancel, Save and Load buttons, a toggle button, a file combo box and two radio buttons.
 * InitializeComponent creates every control, wires columns into three bands and shares repository
 * editors between columns. All controls stay null until the constructor has run it.
 */
using System.Diagnostics;
using Microsoft.VisualBasic.CompilerServices;
using DevExpress.XtraBars;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.Utils;

namespace Valrefen.Revit;

/// <summary>
/// Designer-maintained form. Each column's FieldName must match a property of the items in
/// ValrefenColorBindingSource, or that column shows blank.
/// </summary>
[DesignerGenerated()]
internal class TestForm : Valrefen.UI.ValrefenForm
{

    public TestForm()
    {
        // Must run first, because every internal control field is assigned only here.
        InitializeComponent();
    }

    // Form overrides dispose to clean up the component list.
    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
        // The finally block makes base.Dispose run even if disposing the component list throws.
        try
        {
            // The null check is needed because InitializeComponent never assigns components.
            if (disposing && components is not null)
            {
                // Runs only on the disposing path. When disposing is false, managed components are
                // not touched.
                components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    // Required by the Windows Form Designer
    private System.ComponentModel.IContainer components;
    internal System.Windows.Forms.ColorDialog ColorDialog1;
    /// <summary>
    /// The grid is bound to ValrefenColorBindingSource. Replacing its DataSource at runtime
    /// refreshes all three bands.
    /// </summary>
    internal DevExpress.XtraGrid.GridControl grdMaterialMap;
    /// <summary>
    /// This is the grid's MainView and its only view. It allows multi-select and shows the
    /// auto-filter row.
    /// </summary>
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridView View1;

    // NOTE: The following procedure is required by the Windows Form Designer
    // It can be modified using the Windows Form Designer.  
    // Do not modify it using the code editor.
    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(MaterialMapForm));
            this.DecimalFractionEditorEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
            ColorDialog1 = new System.Windows.Forms.ColorDialog();
            grdMaterialMap = new DevExpress.XtraGrid.GridControl();
            ValrefenColorBindingSource = new System.Windows.Forms.BindingSource();
            View1 = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridView();
            RevitPropertiesBand = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
            InUseColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            CheckEdit = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            CategoryOverrideColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            MaterialNameColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            GraphicsColorColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            ColorPopupEdit = new DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit();
            GraphicsTransparencyColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            CategoryTypeColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            LinkBand = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
            LinkColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            LinkBehaviorEdit = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            LinkSeparatorColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            CustomPropertiesBand = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
            SurfaceTypeColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            SurfaceTypeEdit = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            ReflectanceColorColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            ReflectanceColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            TransmittanceColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            MeshLevelColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            MeshLevelEdit = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            ColorBleedColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            LuminanceColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            LuminanceEdit = new DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit();
            LuminanceColorColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            LuminaireLuminousColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            SpecularityColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            GlossinessColumn = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
            btnOk = new System.Windows.Forms.Button();
            btnCancel = new System.Windows.Forms.Button();
            btnSave = new System.Windows.Forms.Button();
            btnLoad = new System.Windows.Forms.Button();
            chkAdvancedProperties = new System.Windows.Forms.CheckBox();
            ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            cbxProjectFile = new System.Windows.Forms.ComboBox();
            optCategoryOverride = new System.Windows.Forms.RadioButton();
            optProjectMaterials = new System.Windows.Forms.RadioButton();
            DecimalFractionEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEditorEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)grdMaterialMap).BeginInit();
            ((System.ComponentModel.ISupportInitialize)ValrefenColorBindingSource).BeginInit();
            ((System.ComponentModel.ISupportInitialize)View1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)CheckEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)ColorPopupEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)LinkBehaviorEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)SurfaceTypeEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)MeshLevelEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)LuminanceEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)DecimalFractionEdit).BeginInit();
            SuspendLayout();
            // 
            // DecimalFractionEditorEdit
            // 
            this.DecimalFractionEditorEdit.AutoHeight = false;
            DecimalFractionEditorEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(), new DevExpress.XtraEditors.Controls.EditorButton() });
            this.DecimalFractionEditorEdit.DisplayFormat.FormatString = "0.00";
            this.DecimalFractionEditorEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
            this.DecimalFractionEditorEdit.EditFormat.FormatString = "0.00";
            this.DecimalFractionEditorEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
            this.DecimalFractionEditorEdit.EditValueChangedDelay = 2000;
            this.DecimalFractionEditorEdit.Increment = new decimal(new int[] { 1, 0, 0, 131072 });
            this.DecimalFractionEditorEdit.Mask.EditMask = "0.00";
            this.DecimalFractionEditorEdit.Mask.UseMaskAsDisplayFormat = true;
            this.DecimalFractionEditorEdit.MaxValue = new decimal(new int[] { 1, 0, 0, 0 });
            this.DecimalFractionEditorEdit.Name = "DecimalFractionEditorEdit";
            // 
            // ColorDialog1
            // 
            ColorDialog1.AnyColor = true;
            ColorDialog1.FullOpen = true;
            // 
            // grdMaterialMap
            // 
            grdMaterialMap.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            grdMaterialMap.DataSource = ValrefenColorBindingSource;
            grdMaterialMap.Location = new System.Drawing.Point(0, 61);
            grdMaterialMap.LookAndFeel.SkinName = "Office 2010 Silver";
            grdMaterialMap.LookAndFeel.UseDefaultLookAndFeel = false;
            grdMaterialMap.MainView = View1;
            grdMaterialMap.Name = "grdMaterialMap";
            grdMaterialMap.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { CheckEdit, DecimalFractionEditorEdit, ColorPopupEdit, SurfaceTypeEdit, LinkBehaviorEdit, LuminanceEdit, MeshLevelEdit, DecimalFractionEdit });
            grdMaterialMap.Size = new System.Drawing.Size(884, 604);
            grdMaterialMap.TabIndex = 10;
            grdMaterialMap.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { View1 });
            // 
            // View1
            // 
            View1.Appearance.BandPanel.BackColor = System.Drawing.Color.Gray;
            View1.Appearance.BandPanel.BorderColor = System.Drawing.Color.Gray;
            View1.Appearance.BandPanel.Font = new System.Drawing.Font("Tahoma", 8.0f, System.Drawing.FontStyle.Bold);
            View1.Appearance.BandPanel.Options.UseBackColor = true;
            View1.Appearance.BandPanel.Options.UseBorderColor = true;
            View1.Appearance.BandPanel.Options.UseFont = true;
            View1.Appearance.BandPanelBackground.BackColor = System.Drawing.Color.Black;
            View1.Appearance.BandPanelBackground.Options.UseBackColor = true;
            View1.Appearance.ColumnFilterButton.BackColor = System.Drawing.Color.DarkGray;
            View1.Appearance.ColumnFilterButton.BorderColor = System.Drawing.Color.DarkGray;
            View1.Appearance.ColumnFilterButton.ForeColor = System.Drawing.Color.DimGray;
            View1.Appearance.ColumnFilterButton.Options.UseBackColor = true;
            View1.Appearance.ColumnFilterButton.Options.UseBorderColor = true;
            View1.Appearance.ColumnFilterButton.Options.UseForeColor = true;
            View1.Appearance.ColumnFilterButtonActive.BackColor = System.Drawing.Color.DarkGray;
            View1.Appearance.ColumnFilterButtonActive.BorderColor = System.Drawing.Color.DarkGray;
            View1.Appearance.ColumnFilterButtonActive.ForeColor = System.Drawing.Color.Gainsboro;
            View1.Appearance.ColumnFilterButtonActive.Options.UseBackColor = true;
            View1.Appearance.ColumnFilterButtonActive.Options.UseBorderColor = true;
            View1.Appearance.ColumnFilterButtonActive.Options.UseForeColor = true;
            View1.Appearance.Empty.BackColor = System.Drawing.Color.DimGray;
            View1.Appearance.Empty.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal;
            View1.Appearance.Empty.Options.UseBackColor = true;
            View1.Appearance.EvenRow.BackColor = System.Drawing.Color.WhiteSmoke;
            View1.Appearance.EvenRow.Options.UseBackColor = true;
            View1.Appearance.FilterCloseButton.BackColor = System.Drawing.Color.Gray;
            View1.Appearance.FilterCloseButton.BorderColor = System.Drawing.Color.Gray;
            View1.Appearance.FilterCloseButton.Options.UseBackColor = true;
            View1.Appearance.FilterCloseButton.Options.UseBorderColor = true;
            View1.Appearance.FilterPanel.BackColor = System.Drawing.Color.Gray;
            View1.Appearance.FilterPanel.ForeColor = System.Drawing.Color.Black;
            View1.Appearance.FilterPanel.Options.UseBackColor = true;
            View1.Appearance.FilterPanel.Options.UseForeColor = true;
            View1.Appearance.FocusedRow.BackColor = System.Drawing.Color.Black;
            View1.Appearance.FocusedRow.ForeColor = System.Drawing.Color.White;
            View1.Appearance.FocusedRow.Options.UseBackColor = true;
            View1.Appearance.FocusedRow.Options.UseForeColor = true;
            View1.Appearance.FooterPanel.BackColor = System.Drawing.Color.DarkGray;
            View1.Appearance.FooterPanel.BorderColor = System.Drawing.Color.DarkGray;
            View1.Appearance.FooterPanel.Options.UseBackColor = true;
            View1.Appearance.FooterPanel.Options.UseBorderColor = true;
            View1.Appearance.GroupButton.BackColor = System.Drawing.Color.Silver;
            View1.Appearance.GroupButton.BorderColor = System.Drawing.Color.Silver;
            View1.Appearance.GroupButton.Options.UseBackColor = true;
            View1.Appearance.GroupButton.Options.UseBorderColor = true;
            View1.Appearance.GroupFooter.BackColor = System.Drawing.Color.Silver;
            View1.Appearance.GroupFooter.BorderColor = System.Drawing.Color.Silver;
            View1.Appearance.GroupFooter.Options.UseBackColor = true;
            View1.Appearance.GroupFooter.Options.UseBorderColor = true;
            View1.Appearance.GroupPanel.BackColor = System.Drawing.Color.DimGray;
            View1.Appearance.GroupPanel.ForeColor = System.Drawing.Color.White;
            View1.Appearance.GroupPanel.Options.UseBackColor = true;
            View1.Appearance.GroupPanel.Options.UseForeColor = true;
            View1.Appearance.GroupRow.BackColor = System.Drawing.Color.Silver;
            View1.Appearance.GroupRow.Font = new System.Drawing.Font("Tahoma", 8.0f, System.Drawing.FontStyle.Bold);
            View1.Appearance.GroupRow.Options.UseBackColor = true;
            View1.Appearance.GroupRow.Options.UseFont = true;
            View1.Appearance.HeaderPanel.BackColor = System.Drawing.Color.DarkGray;
            View1.Appearance.HeaderPanel.BorderColor = System.Drawing.Color.DarkGray;
            View1.Appearance.HeaderPanel.Options.UseBackColor = true;
            View1.Appearance.HeaderPanel.Options.UseBorderColor = true;
            View1.Appearance.HeaderPanelBackground.BackColor = System.Drawing.Color.Black;
            View1.Appearance.HeaderPanelBackground.Options.UseBackColor = true;
            View1.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.LightSlateGray;
            View1.Appearance.HideSelectionRow.Options.UseBackColor = true;
            View1.Appearance.HorzLine.BackColor = System.Drawing.Color.LightGray;
            View1.Appearance.HorzLine.Options.UseBackColor = true;
            View1.Appearance.OddRow.BackColor = System.Drawing.Color.White;
            View1.Appearance.OddRow.Options.UseBackColor = true;
            View1.Appearance.Preview.BackColor = System.Drawing.Color.Gainsboro;
            View1.Appearance.Preview.ForeColor = System.Drawing.Color.DimGray;
            View1.Appearance.Preview.Options.UseBackColor = true;
            View1.Appearance.Preview.Options.UseForeColor = true;
            View1.Appearance.Row.BackColor = System.Drawing.Color.White;
            View1.Appearance.Row.Options.UseBackColor = true;
            View1.Appearance.RowSeparator.BackColor = System.Drawing.Color.DimGray;
            View1.Appearance.RowSeparator.Options.UseBackColor = true;
            View1.Appearance.SelectedRow.BackColor = System.Drawing.Color.DimGray;
            View1.Appearance.SelectedRow.Options.UseBackColor = true;
            View1.Appearance.VertLine.BackColor = System.Drawing.Color.LightGray;
            View1.Appearance.VertLine.Options.UseBackColor = true;
            View1.Bands.AddRange(new DevExpress.XtraGrid.Views.BandedGrid.GridBand[] { RevitPropertiesBand, LinkBand, CustomPropertiesBand });
            View1.ColumnPanelRowHeight = 35;
            View1.Columns.AddRange(new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn[] { InUseColumn, CategoryOverrideColumn, MaterialNameColumn, GraphicsColorColumn, GraphicsTransparencyColumn, CategoryTypeColumn, LinkColumn, LinkSeparatorColumn, SurfaceTypeColumn, ReflectanceColorColumn, ReflectanceColumn, TransmittanceColumn, MeshLevelColumn, ColorBleedColumn, LuminanceColumn, LuminanceColorColumn, LuminaireLuminousColumn, SpecularityColumn, GlossinessColumn });
            View1.GridControl = grdMaterialMap;
            View1.GroupFormat = "{0}: [#image]{1}  {2}";
            View1.GroupSummary.AddRange(new DevExpress.XtraGrid.GridSummaryItem[] { new DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "", null, "({0})") });
            View1.IndicatorWidth = 35;
            View1.Name = "View1";
            View1.OptionsCustomization.AllowBandMoving = false;
            View1.OptionsCustomization.AllowQuickHideColumns = false;
            View1.OptionsCustomization.AllowRowSizing = true;
            View1.OptionsCustomization.ShowBandsInCustomizationForm = false;
            View1.OptionsFilter.AllowMRUFilterList = false;
            View1.OptionsNavigation.EnterMoveNextColumn = true;
            View1.OptionsSelection.EnableAppearanceFocusedCell = false;
            View1.OptionsSelection.MultiSelect = true;
            View1.OptionsView.ColumnAutoWidth = false;
            View1.OptionsView.EnableAppearanceEvenRow = true;
            View1.OptionsView.EnableAppearanceOddRow = true;
            View1.OptionsView.ShowAutoFilterRow = true;
            View1.OptionsView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedRow;
            View1.OptionsView.ShowChildrenInGroupPanel = true;
            View1.RowHeight = 25;
            View1.ScrollStyle = DevExpress.XtraGrid.Views.Grid.ScrollStyleFlags.None;
            View1.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always;
            // 
            // RevitPropertiesBand
            // 
            RevitPropertiesBand.AppearanceHeader.Options.UseTextOptions = true;
            RevitPropertiesBand.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            RevitPropertiesBand.Caption = "Revit Material Properties";
            RevitPropertiesBand.Columns.Add(InUseColumn);
            RevitPropertiesBand.Columns.Add(CategoryOverrideColumn);
            RevitPropertiesBand.Columns.Add(MaterialNameColumn);
            RevitPropertiesBand.Columns.Add(GraphicsColorColumn);
            RevitPropertiesBand.Columns.Add(GraphicsTransparencyColumn);
            RevitPropertiesBand.Columns.Add(CategoryTypeColumn);
            RevitPropertiesBand.Name = "RevitPropertiesBand";
            RevitPropertiesBand.VisibleIndex = 0;
            RevitPropertiesBand.Width = 410;
            // 
            // InUseColumn
            // 
            InUseColumn.AppearanceHeader.Options.UseTextOptions = true;
            InUseColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            InUseColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            InUseColumn.ColumnEdit = CheckEdit;
            InUseColumn.FieldName = "InUse";
            InUseColumn.Name = "InUseColumn";
            InUseColumn.OptionsColumn.AllowEdit = false;
            InUseColumn.OptionsColumn.AllowShowHide = false;
            InUseColumn.OptionsFilter.AllowFilter = false;
            InUseColumn.Visible = true;
            InUseColumn.Width = 50;
            // 
            // CheckEdit
            // 
            this.CheckEdit.AutoHeight = false;
            CheckEdit.Caption = "Check";
            this.CheckEdit.DisplayValueChecked = "True";
            this.CheckEdit.DisplayValueGrayed = "Varies";
            this.CheckEdit.DisplayValueUnchecked = "False";
            this.CheckEdit.Name = "CheckEdit";
            // 
            // CategoryOverrideColumn
            // 
            CategoryOverrideColumn.AppearanceHeader.Options.UseTextOptions = true;
            CategoryOverrideColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            CategoryOverrideColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            CategoryOverrideColumn.ColumnEdit = CheckEdit;
            CategoryOverrideColumn.FieldName = "CategoryOverride";
            CategoryOverrideColumn.Name = "CategoryOverrideColumn";
            CategoryOverrideColumn.OptionsColumn.AllowShowHide = false;
            MaterialNameColumn.AppearanceCell.Options.UseTextOptions = true;
            MaterialNameColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            MaterialNameColumn.AppearanceHeader.Options.UseTextOptions = true;
            MaterialNameColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            MaterialNameColumn.FieldName = "MaterialName";
            MaterialNameColumn.Name = "MaterialNameColumn";
            MaterialNameColumn.OptionsColumn.AllowEdit = false;
            MaterialNameColumn.OptionsColumn.AllowShowHide = false;
            MaterialNameColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
            MaterialNameColumn.Visible = true;
            MaterialNameColumn.Width = 220;
            // 
            // GraphicsColorColumn
            // 
            GraphicsColorColumn.AppearanceHeader.Options.UseTextOptions = true;
            GraphicsColorColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            GraphicsColorColumn.ColumnEdit = ColorPopupEdit;
            GraphicsColorColumn.FieldName = "GraphicsColor";
            GraphicsColorColumn.Name = "GraphicsColorColumn";
            GraphicsColorColumn.OptionsColumn.AllowEdit = false;
            GraphicsColorColumn.OptionsColumn.AllowShowHide = false;
            GraphicsColorColumn.OptionsFilter.AllowAutoFilter = false;
            GraphicsColorColumn.OptionsFilter.AllowFilter = false;
            GraphicsColorColumn.Visible = true;
            GraphicsColorColumn.Width = 60;
            // 
            // ColorPopupEdit
            // 
            this.ColorPopupEdit.AutoHeight = false;
            ColorPopupEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton() });
            this.ColorPopupEdit.Name = "ColorPopupEdit";
            // 
            // GraphicsTransparencyColumn
            // 
            GraphicsTransparencyColumn.AppearanceHeader.Options.UseTextOptions = true;
            GraphicsTransparencyColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            GraphicsTransparencyColumn.ColumnEdit = DecimalFractionEditorEdit;
            GraphicsTransparencyColumn.FieldName = "GraphicsTransparency";
            GraphicsTransparencyColumn.Name = "GraphicsTransparencyColumn";
            GraphicsTransparencyColumn.OptionsColumn.AllowEdit = false;
            GraphicsTransparencyColumn.OptionsColumn.AllowShowHide = false;
            GraphicsTransparencyColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            GraphicsTransparencyColumn.Visible = true;
            GraphicsTransparencyColumn.Width = 80;
            // 
            // CategoryTypeColumn
            // 
            CategoryTypeColumn.AppearanceCell.Options.UseTextOptions = true;
            CategoryTypeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
            CategoryTypeColumn.AppearanceHeader.Options.UseTextOptions = true;
            CategoryTypeColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            CategoryTypeColumn.FieldName = "CategoryType";
            CategoryTypeColumn.Name = "CategoryTypeColumn";
            CategoryTypeColumn.OptionsColumn.AllowEdit = false;
            CategoryTypeColumn.OptionsColumn.AllowShowHide = false;
            CategoryTypeColumn.Width = 60;
            // 
            // LinkBand
            // 
            LinkBand.AppearanceHeader.Options.UseTextOptions = true;
            LinkBand.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            LinkBand.Caption = "Link";
            LinkBand.Columns.Add(LinkColumn);
            LinkBand.Columns.Add(LinkSeparatorColumn);
            LinkBand.Name = "LinkBand";
            LinkBand.OptionsBand.FixedWidth = true;
            LinkBand.VisibleIndex = 1;
            LinkBand.Width = 40;
            // 
            // LinkColumn
            // 
            LinkColumn.AppearanceCell.Options.UseTextOptions = true;
            LinkColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            LinkColumn.AppearanceHeader.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            LinkColumn.AppearanceHeader.Options.UseFont = true;
            LinkColumn.AppearanceHeader.Options.UseTextOptions = true;
            LinkColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            LinkColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            LinkColumn.Caption = "Link";
            LinkColumn.ColumnEdit = LinkBehaviorEdit;
            LinkColumn.FieldName = "LinkBehavior";
            LinkColumn.Name = "LinkColumn";
            LinkColumn.OptionsColumn.AllowShowHide = false;
            LinkColumn.OptionsFilter.AllowFilter = false;
            LinkColumn.Visible = true;
            LinkColumn.Width = 40;
            // 
            // LinkBehaviorEdit
            // 
            this.LinkBehaviorEdit.Appearance.Options.UseTextOptions = true;
            this.LinkBehaviorEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.LinkBehaviorEdit.AutoHeight = false;
            LinkBehaviorEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton((DevExpress.XtraEditors.Controls.ButtonPredefines)8) });
            LinkBehaviorEdit.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.LinkBehaviorEdit.Name = "LinkBehaviorEdit";
            // 
            // LinkSeparatorColumn
            // 
            LinkSeparatorColumn.Name = "LinkSeparatorColumn";
            LinkSeparatorColumn.OptionsColumn.AllowEdit = false;
            LinkSeparatorColumn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False;
            LinkSeparatorColumn.OptionsColumn.AllowShowHide = false;
            LinkSeparatorColumn.OptionsFilter.AllowFilter = false;
            LinkSeparatorColumn.Width = 40;
            // 
            // CustomPropertiesBand
            // 
            CustomPropertiesBand.AppearanceHeader.Options.UseTextOptions = true;
            CustomPropertiesBand.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            CustomPropertiesBand.Caption = "ElumTools Material Properties";
            CustomPropertiesBand.Columns.Add(SurfaceTypeColumn);
            CustomPropertiesBand.Columns.Add(ReflectanceColorColumn);
            CustomPropertiesBand.Columns.Add(ReflectanceColumn);
            CustomPropertiesBand.Columns.Add(TransmittanceColumn);
            CustomPropertiesBand.Columns.Add(MeshLevelColumn);
            CustomPropertiesBand.Columns.Add(ColorBleedColumn);
            CustomPropertiesBand.Columns.Add(LuminanceColumn);
            CustomPropertiesBand.Columns.Add(LuminanceColorColumn);
            CustomPropertiesBand.Columns.Add(LuminaireLuminousColumn);
            CustomPropertiesBand.Columns.Add(SpecularityColumn);
            CustomPropertiesBand.Columns.Add(GlossinessColumn);
            CustomPropertiesBand.Name = "CustomPropertiesBand";
            CustomPropertiesBand.VisibleIndex = 2;
            CustomPropertiesBand.Width = 360;
            // 
            // SurfaceTypeColumn
            // 
            SurfaceTypeColumn.AppearanceHeader.Options.UseTextOptions = true;
            SurfaceTypeColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            SurfaceTypeColumn.ColumnEdit = SurfaceTypeEdit;
            SurfaceTypeColumn.FieldName = "SurfaceType";
            SurfaceTypeColumn.Name = "SurfaceTypeColumn";
            SurfaceTypeColumn.OptionsColumn.AllowShowHide = false;
            SurfaceTypeColumn.OptionsFilter.AllowFilter = false;
            SurfaceTypeColumn.Visible = true;
            SurfaceTypeColumn.Width = 120;
            // 
            // SurfaceTypeEdit
            // 
            this.SurfaceTypeEdit.AutoHeight = false;
            SurfaceTypeEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.SurfaceTypeEdit.Name = "SurfaceTypeEdit";
            // 
            // ReflectanceColorColumn
            // 
            ReflectanceColorColumn.AppearanceHeader.Options.UseTextOptions = true;
            ReflectanceColorColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            ReflectanceColorColumn.ColumnEdit = ColorPopupEdit;
            ReflectanceColorColumn.FieldName = "ReflectanceColor";
            ReflectanceColorColumn.Name = "ReflectanceColorColumn";
            ReflectanceColorColumn.OptionsColumn.AllowShowHide = false;
            ReflectanceColorColumn.OptionsFilter.AllowAutoFilter = false;
            ReflectanceColorColumn.OptionsFilter.AllowFilter = false;
            ReflectanceColorColumn.Visible = true;
            ReflectanceColorColumn.Width = 80;
            // 
            // ReflectanceColumn
            // 
            ReflectanceColumn.AppearanceHeader.Options.UseTextOptions = true;
            ReflectanceColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            ReflectanceColumn.ColumnEdit = DecimalFractionEditorEdit;
            ReflectanceColumn.FieldName = "Reflectance";
            ReflectanceColumn.Name = "ReflectanceColumn";
            ReflectanceColumn.OptionsColumn.AllowShowHide = false;
            ReflectanceColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            ReflectanceColumn.Visible = true;
            ReflectanceColumn.Width = 80;
            // 
            // TransmittanceColumn
            // 
            TransmittanceColumn.AppearanceHeader.Options.UseTextOptions = true;
            TransmittanceColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            TransmittanceColumn.ColumnEdit = DecimalFractionEditorEdit;
            TransmittanceColumn.FieldName = "Transmittance";
            TransmittanceColumn.Name = "TransmittanceColumn";
            TransmittanceColumn.OptionsColumn.AllowShowHide = false;
            TransmittanceColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            TransmittanceColumn.Visible = true;
            TransmittanceColumn.Width = 80;
            // 
            // MeshLevelColumn
            // 
            MeshLevelColumn.AppearanceCell.Options.UseTextOptions = true;
            MeshLevelColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            MeshLevelColumn.AppearanceHeader.Options.UseTextOptions = true;
            MeshLevelColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            MeshLevelColumn.ColumnEdit = MeshLevelEdit;
            MeshLevelColumn.FieldName = "MeshLevel";
            MeshLevelColumn.Name = "MeshLevelColumn";
            MeshLevelColumn.OptionsColumn.AllowShowHide = false;
            MeshLevelColumn.OptionsFilter.AllowFilter = false;
            MeshLevelColumn.Width = 80;
            // 
            // MeshLevelEdit
            // 
            this.MeshLevelEdit.AutoHeight = false;
            MeshLevelEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            MeshLevelEdit.DropDownRows = 25;
            this.MeshLevelEdit.Name = "MeshLevelEdit";
            // 
            // ColorBleedColumn
            // 
            ColorBleedColumn.AppearanceCell.Options.UseTextOptions = true;
            ColorBleedColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            ColorBleedColumn.AppearanceHeader.Options.UseTextOptions = true;
            ColorBleedColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            ColorBleedColumn.ColumnEdit = DecimalFractionEditorEdit;
            ColorBleedColumn.FieldName = "ColorBleed";
            ColorBleedColumn.Name = "ColorBleedColumn";
            ColorBleedColumn.OptionsColumn.AllowShowHide = false;
            ColorBleedColumn.Width = 80;
            // 
            // LuminanceColumn
            // 
            LuminanceColumn.AppearanceCell.Options.UseTextOptions = true;
            LuminanceColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            LuminanceColumn.AppearanceHeader.Options.UseTextOptions = true;
            LuminanceColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            LuminanceColumn.ColumnEdit = LuminanceEdit;
            LuminanceColumn.FieldName = "Luminance";
            LuminanceColumn.Name = "LuminanceColumn";
            LuminanceColumn.OptionsColumn.AllowShowHide = false;
            LuminanceColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            LuminanceColumn.Width = 80;
            // 
            // LuminanceEdit
            // 
            this.LuminanceEdit.Appearance.Options.UseTextOptions = true;
            this.LuminanceEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.LuminanceEdit.AutoHeight = false;
            LuminanceEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton() });
            this.LuminanceEdit.Name = "LuminanceEdit";
            this.LuminanceEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard;
            // 
            // LuminanceColorColumn
            // 
            LuminanceColorColumn.AppearanceHeader.Options.UseTextOptions = true;
            LuminanceColorColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            LuminanceColorColumn.ColumnEdit = ColorPopupEdit;
            LuminanceColorColumn.FieldName = "LuminanceColor";
            LuminanceColorColumn.Name = "LuminanceColorColumn";
            LuminanceColorColumn.OptionsColumn.AllowShowHide = false;
            LuminanceColorColumn.OptionsFilter.AllowAutoFilter = false;
            LuminanceColorColumn.OptionsFilter.AllowFilter = false;
            LuminanceColorColumn.Width = 80;
            // 
            // LuminaireLuminousColumn
            // 
            LuminaireLuminousColumn.AppearanceHeader.Options.UseTextOptions = true;
            LuminaireLuminousColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            LuminaireLuminousColumn.ColumnEdit = CheckEdit;
            LuminaireLuminousColumn.FieldName = "LuminaireLuminous";
            LuminaireLuminousColumn.Name = "LuminaireLuminousColumn";
            LuminaireLuminousColumn.OptionsColumn.AllowShowHide = false;
            LuminaireLuminousColumn.Width = 50;
            // 
            // SpecularityColumn
            // 
            SpecularityColumn.AppearanceHeader.Options.UseTextOptions = true;
            SpecularityColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            SpecularityColumn.Caption = "Specularity (Raytrace Only)";
            SpecularityColumn.ColumnEdit = DecimalFractionEditorEdit;
            SpecularityColumn.FieldName = "Specularity";
            SpecularityColumn.Name = "SpecularityColumn";
            SpecularityColumn.OptionsColumn.AllowShowHide = false;
            SpecularityColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            SpecularityColumn.Width = 80;
            // 
            // GlossinessColumn
            // 
            GlossinessColumn.AppearanceHeader.Options.UseTextOptions = true;
            GlossinessColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            GlossinessColumn.Caption = "Glossiness (Raytrace Only)";
            GlossinessColumn.ColumnEdit = DecimalFractionEdit;
            GlossinessColumn.FieldName = "Glossiness";
            GlossinessColumn.Name = "GlossinessColumn";
            GlossinessColumn.OptionsColumn.AllowShowHide = false;
            GlossinessColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Equals;
            GlossinessColumn.Width = 80;
            // 
            // btnOk
            // 
            btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnOk.Location = new System.Drawing.Point(687, 677);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(75, 23);
            btnOk.TabIndex = 19;
            btnOk.Text = "Ok";
            btnOk.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(768, 677);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 20;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnSave
            // 
            btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            btnSave.Location = new System.Drawing.Point(12, 677);
            btnSave.Name = "btnSave";
            btnSave.Size = new System.Drawing.Size(75, 23);
            btnSave.TabIndex = 21;
            btnSave.Text = "Save";
            btnSave.UseVisualStyleBackColor = true;
            // 
            // btnLoad
            // 
            btnLoad.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            btnLoad.Location = new System.Drawing.Point(93, 677);
            btnLoad.Name = "btnLoad";
            btnLoad.Size = new System.Drawing.Size(75, 23);
            btnLoad.TabIndex = 22;
            btnLoad.Text = "Load";
            btnLoad.UseVisualStyleBackColor = true;
            // 
            // chkAdvancedProperties
            // 
            chkAdvancedProperties.Appearance = System.Windows.Forms.Appearance.Button;
            chkAdvancedProperties.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            chkAdvancedProperties.AutoSize = true;
            chkAdvancedProperties.Image = (System.Drawing.Image)(resources.GetObject("chkAdvancedProperties.Image"));
            chkAdvancedProperties.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            chkAdvancedProperties.Location = new System.Drawing.Point(740, 12);
            chkAdvancedProperties.Name = "chkAdvancedProperties";
            chkAdvancedProperties.Size = new System.Drawing.Size(132, 23);
            chkAdvancedProperties.TabIndex = 23;
            chkAdvancedProperties.Text = "Advanced Properties";
            chkAdvancedProperties.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            chkAdvancedProperties.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
            ValrefenHelpButton1.Location = new System.Drawing.Point(852, 677);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
            ValrefenHelpButton1.TabIndex = 24;
            // 
            // cbxProjectFile
            // 
            cbxProjectFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            cbxProjectFile.DropDownWidth = 600;
            cbxProjectFile.FormattingEnabled = true;
            cbxProjectFile.Location = new System.Drawing.Point(180, 14);
            cbxProjectFile.Name = "cbxProjectFile";
            cbxProjectFile.Size = new System.Drawing.Size(400, 21);
            cbxProjectFile.TabIndex = 25;
            // 
            // optCategoryOverride
            // 
            optCategoryOverride.AutoSize = true;
            optCategoryOverride.Location = new System.Drawing.Point(12, 38);
            optCategoryOverride.Name = "optCategoryOverride";
            optCategoryOverride.Size = new System.Drawing.Size(141, 17);
            optCategoryOverride.TabIndex = 27;
            optCategoryOverride.TabStop = true;
            optCategoryOverride.Text = "View Category Overrides";
            optCategoryOverride.UseVisualStyleBackColor = true;
            // 
            // optProjectMaterials
            // 
            optProjectMaterials.AutoSize = true;
            optProjectMaterials.Checked = true;
            optProjectMaterials.Location = new System.Drawing.Point(12, 15);
            optProjectMaterials.Name = "optProjectMaterials";
            optProjectMaterials.Size = new System.Drawing.Size(129, 17);
            optProjectMaterials.TabIndex = 28;
            optProjectMaterials.TabStop = true;
            optProjectMaterials.Text = "View Project Materials";
            optProjectMaterials.UseVisualStyleBackColor = true;
            // 
            // DecimalFractionEdit
            // 
            this.DecimalFractionEdit.AutoHeight = false;
            DecimalFractionEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.DecimalFractionEdit.DisplayFormat.FormatString = "0.00";
            this.DecimalFractionEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
            this.DecimalFractionEdit.EditFormat.FormatString = "0.00";
            this.DecimalFractionEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
            this.DecimalFractionEdit.EditValueChangedDelay = 2000;
            this.DecimalFractionEdit.Increment = new decimal(new int[] { 1, 0, 0, 131072 });
            this.DecimalFractionEdit.Mask.EditMask = "0.00";
            this.DecimalFractionEdit.Mask.UseMaskAsDisplayFormat = true;
            this.DecimalFractionEdit.MaxValue = new decimal(new int[] { 1, 0, 0, 0 });
            this.DecimalFractionEdit.Name = "DecimalFractionEdit";
            // 
            // MaterialMapForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(884, 712);
            Controls.Add(optProjectMaterials);
            Controls.Add(optCategoryOverride);
            Controls.Add(cbxProjectFile);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(chkAdvancedProperties);
            Controls.Add(btnLoad);
            Controls.Add(btnSave);
            Controls.Add(btnCancel);
            Controls.Add(btnOk);
            Controls.Add(grdMaterialMap);
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(700, 350);
            Name = "MaterialMapForm";
            Text = "MaterialMapForm";
            ((System.ComponentModel.ISupportInitialize)(this.DecimalFractionEditorEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)grdMaterialMap).EndInit();
            ((System.ComponentModel.ISupportInitialize)ValrefenColorBindingSource).EndInit();
            ((System.ComponentModel.ISupportInitialize)View1).EndInit();
            ((System.ComponentModel.ISupportInitialize)CheckEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)ColorPopupEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)LinkBehaviorEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)SurfaceTypeEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)MeshLevelEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)LuminanceEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)DecimalFractionEdit).EndInit();
            ResumeLayout(false);
            PerformLayout();
    }

    /// <summary>
    /// OK and Cancel carry DialogResult values, so under ShowDialog a click closes the form and
    /// returns that result without any handler.
    /// </summary>
    internal System.Windows.Forms.Button btnOk;
    internal System.Windows.Forms.Button btnCancel;
    /// <summary>
    /// Save and Load have no DialogResult, so they act only through Click handlers.
    /// </summary>
    internal System.Windows.Forms.Button btnSave;
    internal System.Windows.Forms.Button btnLoad;
    internal System.Windows.Forms.CheckBox chkAdvancedProperties;
    internal System.Windows.Forms.BindingSource ValrefenColorBindingSource;
    internal Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
    /// <summary>
    /// DropDownList lets the user pick only existing items. The list opens 600 wide over a 400-wide
    /// box.
    /// </summary>
    internal System.Windows.Forms.ComboBox cbxProjectFile;
    /// <summary>
    /// Both radio buttons sit directly on the form, so they are mutually exclusive.
    /// optProjectMaterials starts checked.
    /// </summary>
    internal System.Windows.Forms.RadioButton optCategoryOverride;
    internal System.Windows.Forms.RadioButton optProjectMaterials;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn CategoryOverrideColumn;
    /// <summary>
    /// This column has no FieldName and cannot be edited, so it shows no row data.
    /// </summary>
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn LinkSeparatorColumn;
    /// <summary>
    /// Shared by the InUse, CategoryOverride and LuminaireLuminous columns. The grayed state
    /// displays "Varies".
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit CheckEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn InUseColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn MaterialNameColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn GraphicsColorColumn;
    /// <summary>
    /// Shared by three colour columns, so a change here affects all of them.
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit ColorPopupEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn GraphicsTransparencyColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn CategoryTypeColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn LinkColumn;
    internal DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox LinkBehaviorEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn SurfaceTypeColumn;
    internal DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox SurfaceTypeEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn ReflectanceColorColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn ReflectanceColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn TransmittanceColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn MeshLevelColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn ColorBleedColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn LuminanceColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn LuminanceColorColumn;
    internal DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit LuminanceEdit;
    internal DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox MeshLevelEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn LuminaireLuminousColumn;
    /// <summary>
    /// Shared by five numeric columns. It uses a 0.00 mask and a 2000 ms EditValueChangedDelay.
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit DecimalFractionEditorEdit;
    internal DevExpress.XtraGrid.Views.BandedGrid.GridBand RevitPropertiesBand;
    internal DevExpress.XtraGrid.Views.BandedGrid.GridBand LinkBand;
    internal DevExpress.XtraGrid.Views.BandedGrid.GridBand CustomPropertiesBand;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn SpecularityColumn;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn GlossinessColumn;
    /// <summary>
    /// Has the same number settings as DecimalFractionEditorEdit but a Combo button, and only
    /// GlossinessColumn uses it.
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit DecimalFractionEdit;
}
