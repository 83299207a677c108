namespace Valrefen.Revit
{
    partial class CalcPointsForm
    {
        private System.ComponentModel.IContainer components;

        internal System.Windows.Forms.Button btnOK;
        internal System.Windows.Forms.Button btnCancel;
        internal Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal System.Windows.Forms.TextBox txtStatus;
        internal DevExpress.XtraVerticalGrid.PropertyGridControl prpStatistics;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit BuiltInCategoryButtonEdit;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.TextBox txtDaylightingCondition;
        internal System.Windows.Forms.TextBox txtDaylightingSite;
        internal DevExpress.XtraBars.Navigation.AccordionControl AccordionMain;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentRegionOptions;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneral;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionRegion;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionRegionOptions;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentRegionGeometry;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionRegionGeometry;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement3;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentStatistics;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionStatistics;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralModes;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralGeneral;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralMetrics;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralModes;
        internal System.Windows.Forms.CheckBox chkDaylightingMode;
        internal System.Windows.Forms.CheckBox chkDefaultMode;
        internal System.Windows.Forms.CheckBox chkEmergencyMode;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentLineGeometry;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentLineOptions;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionLine;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionLineGeometry;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionLineOptions;
        internal Valrefen.UI.CalcPointsRegionOptionsEditor CalcPointsRegionOptionsEditor1;
        internal Valrefen.UI.CalcPointsLineOptionsEditor CalcPointsLineOptionsEditor1;
        internal System.Windows.Forms.TextBox txtRegions;
        internal System.Windows.Forms.TextBox txtLines;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentPointsGeometry;
        internal System.Windows.Forms.TextBox txtPoints;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentPointOptions;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionPoints;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionPointsOptions;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionPointsGeometry;
        internal Valrefen.UI.CalcPointsPointOptionsEditor CalcPointsPointOptionsEditor1;
        internal DevExpress.XtraEditors.CheckButton chkViewDaylightingMode;
        internal DevExpress.XtraEditors.CheckButton chkViewEmergencyMode;
        internal DevExpress.XtraEditors.CheckButton chkViewDefaultMode;
        internal System.Windows.Forms.Button btnSelectRegions;
        internal System.Windows.Forms.Panel pnlViewer;
        internal System.Windows.Forms.Button btnSelectLines;
        internal System.Windows.Forms.Button btnSaveDefaults;
        internal System.Windows.Forms.Button btnResetDefaults;
        internal System.Windows.Forms.ToolTip ToolTip1;
        internal System.Windows.Forms.CheckBox chkHorticultureMode;
        internal DevExpress.XtraEditors.CheckButton chkViewPPFDMode;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionMask;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer2;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer1;
        internal System.Windows.Forms.TextBox txtTargetElements;
        internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlMask;
        internal System.Windows.Forms.TextBox txtMasking;
        internal System.Windows.Forms.Button btnMaskCategoryForms;
        internal System.Windows.Forms.Button btnSelectMasking;
        internal Valrefen.UI.ValrefenNumericTextbox txtMaskSearchDistance;
        internal Valrefen.UI.ValrefenNumericTextbox txtMaskOffset;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralGeneral;
        internal Valrefen.UI.ValrefenNumericTextbox txtWorkplaneOffset;
        internal System.Windows.Forms.Button btnSyncName;
        internal Valrefen.UI.ValrefenNumericTextbox txtPointsSpacing;
        internal System.Windows.Forms.ComboBox cbxName;
        internal System.Windows.Forms.Label lblName;
        internal System.Windows.Forms.TextBox txtName;
        internal DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralMetrics;
        internal Valrefen.UI.CalcPointsMetricEditor CalcPointsMetricEditor1;
        internal Valrefen.UI.ValrefenButton btnRefreshViewer;

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            DevExpress.XtraBars.Navigation.AccordionContextButton btnContextResetCalcPoints = new DevExpress.XtraBars.Navigation.AccordionContextButton();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            this.txtDaylightingCondition = new System.Windows.Forms.TextBox();
            this.txtDaylightingSite = new System.Windows.Forms.TextBox();
            this.Label2 = new System.Windows.Forms.Label();
            this.prpStatistics = new DevExpress.XtraVerticalGrid.PropertyGridControl();
            this.BuiltInCategoryButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.txtStatus = new System.Windows.Forms.TextBox();
            this.AccordionMain = new DevExpress.XtraBars.Navigation.AccordionControl();
            this.ContentRegionOptions = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.CalcPointsRegionOptionsEditor1 = new Valrefen.UI.CalcPointsRegionOptionsEditor();
            this.ContentStatistics = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.ContentGeneralGeneral = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.txtWorkplaneOffset = new Valrefen.UI.ValrefenNumericTextbox();
            this.btnSyncName = new System.Windows.Forms.Button();
            this.txtPointsSpacing = new Valrefen.UI.ValrefenNumericTextbox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.cbxName = new System.Windows.Forms.ComboBox();
            this.lblName = new System.Windows.Forms.Label();
            this.ContentGeneralMetrics = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.CalcPointsMetricEditor1 = new Valrefen.UI.CalcPointsMetricEditor();
            this.ContentGeneralModes = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.chkHorticultureMode = new System.Windows.Forms.CheckBox();
            this.chkViewPPFDMode = new DevExpress.XtraEditors.CheckButton();
            this.chkDaylightingMode = new System.Windows.Forms.CheckBox();
            this.chkDefaultMode = new System.Windows.Forms.CheckBox();
            this.chkEmergencyMode = new System.Windows.Forms.CheckBox();
            this.chkViewDaylightingMode = new DevExpress.XtraEditors.CheckButton();
            this.chkViewDefaultMode = new DevExpress.XtraEditors.CheckButton();
            this.chkViewEmergencyMode = new DevExpress.XtraEditors.CheckButton();
            this.ContentRegionGeometry = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.btnSelectRegions = new System.Windows.Forms.Button();
            this.txtRegions = new System.Windows.Forms.TextBox();
            this.AccordionContentContainer2 = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.txtMaskOffset = new Valrefen.UI.ValrefenNumericTextbox();
            this.txtMaskSearchDistance = new Valrefen.UI.ValrefenNumericTextbox();
            this.btnMaskCategoryForms = new System.Windows.Forms.Button();
            this.btnSelectMasking = new System.Windows.Forms.Button();
            this.txtMasking = new System.Windows.Forms.TextBox();
            this.ContentLineOptions = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.CalcPointsLineOptionsEditor1 = new Valrefen.UI.CalcPointsLineOptionsEditor();
            this.ContentPointOptions = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.CalcPointsPointOptionsEditor1 = new Valrefen.UI.CalcPointsPointOptionsEditor();
            this.ContentLineGeometry = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.btnSelectLines = new System.Windows.Forms.Button();
            this.txtLines = new System.Windows.Forms.TextBox();
            this.ContentPointsGeometry = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.txtPoints = new System.Windows.Forms.TextBox();
            this.AccordionGeneral = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionGeneralGeneral = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionGeneralMetrics = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionGeneralModes = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionRegion = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionRegionGeometry = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionRegionOptions = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionLine = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionLineGeometry = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionLineOptions = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionMask = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionPoints = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionPointsGeometry = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionPointsOptions = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionStatistics = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.AccordionControlElement3 = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            this.pnlViewer = new System.Windows.Forms.Panel();
            this.btnRefreshViewer = new Valrefen.UI.ValrefenButton();
            this.btnSaveDefaults = new System.Windows.Forms.Button();
            this.btnResetDefaults = new System.Windows.Forms.Button();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.AccordionContentContainer1 = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
            this.txtTargetElements = new System.Windows.Forms.TextBox();
            this.AccordionControlMask = new DevExpress.XtraBars.Navigation.AccordionControlElement();
            ((System.ComponentModel.ISupportInitialize)(this.prpStatistics)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BuiltInCategoryButtonEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.AccordionMain)).BeginInit();
            this.AccordionMain.SuspendLayout();
            this.ContentRegionOptions.SuspendLayout();
            this.ContentStatistics.SuspendLayout();
            this.ContentGeneralGeneral.SuspendLayout();
            this.ContentGeneralMetrics.SuspendLayout();
            this.ContentGeneralModes.SuspendLayout();
            this.ContentRegionGeometry.SuspendLayout();
            this.AccordionContentContainer2.SuspendLayout();
            this.ContentLineOptions.SuspendLayout();
            this.ContentPointOptions.SuspendLayout();
            this.ContentLineGeometry.SuspendLayout();
            this.ContentPointsGeometry.SuspendLayout();
            this.pnlViewer.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(811, 694);
            this.btnOK.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "Ok";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(892, 694);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            this.ValrefenHelpButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.ValrefenHelpButton1.AutoSize = true;
            this.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
            this.ValrefenHelpButton1.Location = new System.Drawing.Point(973, 694);
            this.ValrefenHelpButton1.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
            this.ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            this.ValrefenHelpButton1.ShowParentFormHelp = true;
            this.ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
            this.ValrefenHelpButton1.TabIndex = 2;
            // 
            // txtDaylightingCondition
            // 
            this.txtDaylightingCondition.Location = new System.Drawing.Point(9, 203);
            this.txtDaylightingCondition.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.txtDaylightingCondition.Name = "txtDaylightingCondition";
            this.txtDaylightingCondition.ReadOnly = true;
            this.txtDaylightingCondition.Size = new System.Drawing.Size(266, 21);
            this.txtDaylightingCondition.TabIndex = 45;
            // 
            // txtDaylightingSite
            // 
            this.txtDaylightingSite.Location = new System.Drawing.Point(9, 180);
            this.txtDaylightingSite.Name = "txtDaylightingSite";
            this.txtDaylightingSite.ReadOnly = true;
            this.txtDaylightingSite.Size = new System.Drawing.Size(266, 21);
            this.txtDaylightingSite.TabIndex = 44;
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.BackColor = System.Drawing.Color.Transparent;
            this.Label2.Location = new System.Drawing.Point(9, 164);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(139, 13);
            this.Label2.TabIndex = 43;
            this.Label2.Text = "Daylighting Site && Condition";
            // 
            // prpStatistics
            // 
            this.prpStatistics.Appearance.Empty.BackColor = System.Drawing.SystemColors.Control;
            this.prpStatistics.Appearance.Empty.Options.UseBackColor = true;
            this.prpStatistics.Appearance.ModifiedRecordValue.Options.UseFont = true;
            this.prpStatistics.Appearance.ModifiedRow.BackColor = System.Drawing.SystemColors.Control;
            this.prpStatistics.Appearance.ModifiedRow.ForeColor = System.Drawing.SystemColors.ControlText;
            this.prpStatistics.Appearance.ModifiedRow.Options.UseBackColor = true;
            this.prpStatistics.Appearance.ModifiedRow.Options.UseFont = true;
            this.prpStatistics.Appearance.ModifiedRow.Options.UseForeColor = true;
            this.prpStatistics.Appearance.ReadOnlyRecordValue.BackColor = System.Drawing.SystemColors.Control;
            this.prpStatistics.Appearance.ReadOnlyRecordValue.ForeColor = System.Drawing.SystemColors.ControlText;
            this.prpStatistics.Appearance.ReadOnlyRecordValue.Options.UseBackColor = true;
            this.prpStatistics.Appearance.ReadOnlyRecordValue.Options.UseForeColor = true;
            this.prpStatistics.Appearance.ReadOnlyRow.BackColor = System.Drawing.SystemColors.Control;
            this.prpStatistics.Appearance.ReadOnlyRow.ForeColor = System.Drawing.SystemColors.ControlText;
            this.prpStatistics.Appearance.ReadOnlyRow.Options.UseBackColor = true;
            this.prpStatistics.Appearance.ReadOnlyRow.Options.UseForeColor = true;
            this.prpStatistics.Appearance.RecordValue.Options.UseTextOptions = true;
            this.prpStatistics.Appearance.RecordValue.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.prpStatistics.Location = new System.Drawing.Point(9, 32);
            this.prpStatistics.LookAndFeel.SkinName = "Office 2010 Silver";
            this.prpStatistics.LookAndFeel.UseDefaultLookAndFeel = false;
            this.prpStatistics.Name = "prpStatistics";
            this.prpStatistics.OptionsBehavior.PropertySort = DevExpress.XtraVerticalGrid.PropertySort.NoSort;
            this.prpStatistics.OptionsView.AllowReadOnlyRowAppearance = DevExpress.Utils.DefaultBoolean.True;
            this.prpStatistics.OptionsView.LevelIndent = 0;
            this.prpStatistics.OptionsView.ShowRootCategories = false;
            this.prpStatistics.RecordWidth = 50;
            this.prpStatistics.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { this.BuiltInCategoryButtonEdit });
            this.prpStatistics.RowHeaderWidth = 150;
            this.prpStatistics.Size = new System.Drawing.Size(266, 120);
            this.prpStatistics.TabIndex = 42;
            this.prpStatistics.CellValueChanged += new DevExpress.XtraVerticalGrid.Events.CellValueChangedEventHandler(this.prpStatistics_CellValueChanged);
            // 
            // BuiltInCategoryButtonEdit
            // 
            this.BuiltInCategoryButtonEdit.AutoHeight = false;
            this.BuiltInCategoryButtonEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton() });
            this.BuiltInCategoryButtonEdit.Name = "BuiltInCategoryButtonEdit";
            this.BuiltInCategoryButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // txtStatus
            // 
            this.txtStatus.Location = new System.Drawing.Point(9, 6);
            this.txtStatus.Name = "txtStatus";
            this.txtStatus.ReadOnly = true;
            this.txtStatus.Size = new System.Drawing.Size(266, 21);
            this.txtStatus.TabIndex = 40;
            // 
            // AccordionMain
            // 
            this.AccordionMain.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.AccordionMain.Appearance.AccordionControl.BackColor = System.Drawing.SystemColors.Control;
            this.AccordionMain.Appearance.AccordionControl.Options.UseBackColor = true;
            this.AccordionMain.Appearance.Group.Hovered.FontStyleDelta = System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline;
            this.AccordionMain.Appearance.Group.Hovered.Options.UseFont = true;
            this.AccordionMain.Controls.Add(this.ContentRegionOptions);
            this.AccordionMain.Controls.Add(this.ContentStatistics);
            this.AccordionMain.Controls.Add(this.ContentGeneralGeneral);
            this.AccordionMain.Controls.Add(this.ContentGeneralMetrics);
            this.AccordionMain.Controls.Add(this.ContentGeneralModes);
            this.AccordionMain.Controls.Add(this.ContentRegionGeometry);
            this.AccordionMain.Controls.Add(this.AccordionContentContainer2);
            this.AccordionMain.Controls.Add(this.ContentLineOptions);
            this.AccordionMain.Controls.Add(this.ContentPointOptions);
            this.AccordionMain.Controls.Add(this.ContentLineGeometry);
            this.AccordionMain.Controls.Add(this.ContentPointsGeometry);
            this.AccordionMain.DistanceBetweenRootGroups = 0;
            this.AccordionMain.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionGeneral, this.AccordionRegion, this.AccordionLine, this.AccordionMask, this.AccordionPoints, this.AccordionStatistics });
            this.AccordionMain.ExpandElementMode = DevExpress.XtraBars.Navigation.ExpandElementMode.Single;
            this.AccordionMain.Location = new System.Drawing.Point(13, 13);
            this.AccordionMain.LookAndFeel.SkinName = "Office 2010 Silver";
            this.AccordionMain.LookAndFeel.UseDefaultLookAndFeel = false;
            this.AccordionMain.Name = "AccordionMain";
            this.AccordionMain.Size = new System.Drawing.Size(300, 704);
            this.AccordionMain.TabIndex = 137;
            this.AccordionMain.ContextButtonClick += new DevExpress.Utils.ContextItemClickEventHandler(this.AccordionMain_ContextButtonClick);
            this.AccordionMain.ContextButtonCustomize += new DevExpress.XtraBars.Navigation.AccordionControlContextButtonCustomizeEventHandler(this.AccordionMain_ContextButtonCustomize);
            // 
            // ContentRegionOptions
            // 
            this.ContentRegionOptions.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentRegionOptions.Appearance.Options.UseBackColor = true;
            this.ContentRegionOptions.Controls.Add(this.CalcPointsRegionOptionsEditor1);
            this.ContentRegionOptions.Name = "ContentRegionOptions";
            this.ContentRegionOptions.Size = new System.Drawing.Size(283, 466);
            this.ContentRegionOptions.TabIndex = 2;
            // 
            // CalcPointsRegionOptionsEditor1
            // 
            this.CalcPointsRegionOptionsEditor1.AutoSize = true;
            this.CalcPointsRegionOptionsEditor1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CalcPointsRegionOptionsEditor1.Location = new System.Drawing.Point(3, 3);
            this.CalcPointsRegionOptionsEditor1.Name = "CalcPointsRegionOptionsEditor1";
            this.CalcPointsRegionOptionsEditor1.Padding = new System.Windows.Forms.Padding(3);
            this.CalcPointsRegionOptionsEditor1.Size = new System.Drawing.Size(278, 442);
            this.CalcPointsRegionOptionsEditor1.TabIndex = 0;
            this.CalcPointsRegionOptionsEditor1.OptionsChanged += new System.EventHandler(this.CalcPointsRegionOptionsEditor1_OptionsChanged);
            this.CalcPointsRegionOptionsEditor1.SizeChanged += new System.EventHandler(this.CalcPointsRegionOptionsEditor1_SizeChanged);
            this.CalcPointsRegionOptionsEditor1.SelectOrigin += new Valrefen.UI.CalcPointsRegionOptionsEditor.SelectOriginEventHandler(this.CalcPointsRegionOptionsEditor1_SelectOrigin);
            this.CalcPointsRegionOptionsEditor1.SelectMeterAimingDirection += new Valrefen.UI.CalcPointsRegionOptionsEditor.SelectMeterAimingDirectionEventHandler(this.CalcPointsRegionOptionsEditor1_SelectMeterAimingDirection);
            this.CalcPointsRegionOptionsEditor1.SelectMeterAimingPoint += new Valrefen.UI.CalcPointsRegionOptionsEditor.SelectMeterAimingPointEventHandler(this.CalcPointsRegionOptionsEditor1_SelectMeterAimingPoint);
            // 
            // ContentStatistics
            // 
            this.ContentStatistics.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentStatistics.Appearance.Options.UseBackColor = true;
            this.ContentStatistics.Controls.Add(this.prpStatistics);
            this.ContentStatistics.Controls.Add(this.txtDaylightingCondition);
            this.ContentStatistics.Controls.Add(this.txtStatus);
            this.ContentStatistics.Controls.Add(this.txtDaylightingSite);
            this.ContentStatistics.Controls.Add(this.Label2);
            this.ContentStatistics.Name = "ContentStatistics";
            this.ContentStatistics.Padding = new System.Windows.Forms.Padding(3);
            this.ContentStatistics.Size = new System.Drawing.Size(283, 256);
            this.ContentStatistics.TabIndex = 6;
            // 
            // ContentGeneralGeneral
            // 
            this.ContentGeneralGeneral.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentGeneralGeneral.Appearance.Options.UseBackColor = true;
            this.ContentGeneralGeneral.Controls.Add(this.txtWorkplaneOffset);
            this.ContentGeneralGeneral.Controls.Add(this.btnSyncName);
            this.ContentGeneralGeneral.Controls.Add(this.txtPointsSpacing);
            this.ContentGeneralGeneral.Controls.Add(this.txtName);
            this.ContentGeneralGeneral.Controls.Add(this.cbxName);
            this.ContentGeneralGeneral.Controls.Add(this.lblName);
            this.ContentGeneralGeneral.Name = "ContentGeneralGeneral";
            this.ContentGeneralGeneral.Padding = new System.Windows.Forms.Padding(3);
            this.ContentGeneralGeneral.Size = new System.Drawing.Size(283, 136);
            this.ContentGeneralGeneral.TabIndex = 9;
            // 
            // txtWorkplaneOffset
            // 
            this.txtWorkplaneOffset.BackColor = System.Drawing.Color.Transparent;
            this.txtWorkplaneOffset.BoundingMode = Valrefen.Core.ValueBoundingMode.None;
            this.txtWorkplaneOffset.DisplayUnits = Valrefen.Core.Units.Millimeters;
            this.txtWorkplaneOffset.DisplayValue = 0D;
            this.txtWorkplaneOffset.DisplayValueIncrement = 0D;
            this.txtWorkplaneOffset.DpiAware = true;
            this.txtWorkplaneOffset.Expression = null;
            this.txtWorkplaneOffset.Format = "0.###";
            this.txtWorkplaneOffset.HideText = false;
            this.txtWorkplaneOffset.Label = "Workplane Height / Grid Offset";
            this.txtWorkplaneOffset.LabelBold = false;
            this.txtWorkplaneOffset.LabelChecked = false;
            this.txtWorkplaneOffset.LabelMode = Valrefen.UI.NumericTextboxLabelMode.Default;
            this.txtWorkplaneOffset.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.txtWorkplaneOffset.LabelTooltip = "";
            this.txtWorkplaneOffset.LabelVisible = true;
            this.txtWorkplaneOffset.LabelWidth = 190;
            this.txtWorkplaneOffset.Location = new System.Drawing.Point(12, 89);
            this.txtWorkplaneOffset.MaximumValue = 0D;
            this.txtWorkplaneOffset.MinimumSize = new System.Drawing.Size(58, 20);
            this.txtWorkplaneOffset.MinimumValue = 0D;
            this.txtWorkplaneOffset.Name = "txtWorkplaneOffset";
            this.txtWorkplaneOffset.Parameters = null;
            this.txtWorkplaneOffset.Precision = 2;
            this.txtWorkplaneOffset.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.FixedDecimals;
            this.txtWorkplaneOffset.ReadOnly = false;
            this.txtWorkplaneOffset.ShowText = true;
            this.txtWorkplaneOffset.Size = new System.Drawing.Size(266, 21);
            this.txtWorkplaneOffset.TabIndex = 164;
            this.txtWorkplaneOffset.TextBoxBackColor = System.Drawing.SystemColors.Window;
            this.txtWorkplaneOffset.TextOverride = null;
            this.txtWorkplaneOffset.TextOverrideEnabled = false;
            this.txtWorkplaneOffset.UnitsVisible = true;
            this.txtWorkplaneOffset.UnitsWidth = 26;
            this.txtWorkplaneOffset.Value = 0D;
            this.txtWorkplaneOffset.ValueBold = false;
            this.txtWorkplaneOffset.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtWorkplaneOffset.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtWorkplaneOffset.ValueUpdateDelayInterval = 1000;
            this.txtWorkplaneOffset.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.Immediate;
            this.txtWorkplaneOffset.ValueVisible = true;
            this.txtWorkplaneOffset.ValueWidth = 50;
            this.txtWorkplaneOffset.Writeable = true;
            this.txtWorkplaneOffset.ValueChanged += new System.EventHandler(this.txtWorkplaneOffset_ValueChanged);
            // 
            // btnSyncName
            // 
            this.btnSyncName.Location = new System.Drawing.Point(58, 33);
            this.btnSyncName.Name = "btnSyncName";
            this.btnSyncName.Size = new System.Drawing.Size(180, 23);
            this.btnSyncName.TabIndex = 1001;
            this.btnSyncName.Text = "Synchronize Name with Model";
            this.btnSyncName.UseVisualStyleBackColor = true;
            this.btnSyncName.Click += new System.EventHandler(this.btnSyncName_Click);
            // 
            // txtPointsSpacing
            // 
            this.txtPointsSpacing.BackColor = System.Drawing.Color.Transparent;
            this.txtPointsSpacing.BoundingMode = Valrefen.Core.ValueBoundingMode.GreaterThanZero;
            this.txtPointsSpacing.DisplayUnits = Valrefen.Core.Units.Millimeters;
            this.txtPointsSpacing.DisplayValue = 304.8D;
            this.txtPointsSpacing.DisplayValueIncrement = 0D;
            this.txtPointsSpacing.DpiAware = true;
            this.txtPointsSpacing.Expression = null;
            this.txtPointsSpacing.Format = "0.###";
            this.txtPointsSpacing.HideText = false;
            this.txtPointsSpacing.Label = "Spacing";
            this.txtPointsSpacing.LabelBold = false;
            this.txtPointsSpacing.LabelChecked = false;
            this.txtPointsSpacing.LabelMode = Valrefen.UI.NumericTextboxLabelMode.Default;
            this.txtPointsSpacing.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.txtPointsSpacing.LabelTooltip = "";
            this.txtPointsSpacing.LabelVisible = true;
            this.txtPointsSpacing.LabelWidth = 190;
            this.txtPointsSpacing.Location = new System.Drawing.Point(12, 62);
            this.txtPointsSpacing.MaximumValue = 0D;
            this.txtPointsSpacing.MinimumSize = new System.Drawing.Size(58, 20);
            this.txtPointsSpacing.MinimumValue = 0D;
            this.txtPointsSpacing.Name = "txtPointsSpacing";
            this.txtPointsSpacing.Parameters = null;
            this.txtPointsSpacing.Precision = 2;
            this.txtPointsSpacing.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.FixedDecimals;
            this.txtPointsSpacing.ReadOnly = false;
            this.txtPointsSpacing.ShowText = true;
            this.txtPointsSpacing.Size = new System.Drawing.Size(266, 21);
            this.txtPointsSpacing.TabIndex = 163;
            this.txtPointsSpacing.TextBoxBackColor = System.Drawing.SystemColors.Window;
            this.txtPointsSpacing.TextOverride = null;
            this.txtPointsSpacing.TextOverrideEnabled = false;
            this.txtPointsSpacing.UnitsVisible = true;
            this.txtPointsSpacing.UnitsWidth = 26;
            this.txtPointsSpacing.Value = 1D;
            this.txtPointsSpacing.ValueBold = false;
            this.txtPointsSpacing.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtPointsSpacing.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtPointsSpacing.ValueUpdateDelayInterval = 750;
            this.txtPointsSpacing.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.Delayed;
            this.txtPointsSpacing.ValueVisible = true;
            this.txtPointsSpacing.ValueWidth = 50;
            this.txtPointsSpacing.Writeable = true;
            this.txtPointsSpacing.ValueChanged += new System.EventHandler(this.txtPointsSpacing_ValueChanged);
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(57, 9);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(204, 21);
            this.txtName.TabIndex = 166;
            this.txtName.Leave += new System.EventHandler(this.txtName_Leave);
            this.txtName.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtName_KeyDown);
            // 
            // cbxName
            // 
            this.cbxName.FormattingEnabled = true;
            this.cbxName.Location = new System.Drawing.Point(57, 9);
            this.cbxName.Name = "cbxName";
            this.cbxName.Size = new System.Drawing.Size(220, 21);
            this.cbxName.TabIndex = 1000;
            this.cbxName.SelectedIndexChanged += new System.EventHandler(this.cbxName_SelectedIndexChanged);
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.BackColor = System.Drawing.Color.Transparent;
            this.lblName.Location = new System.Drawing.Point(9, 12);
            this.lblName.Margin = new System.Windows.Forms.Padding(3, 9, 3, 0);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(34, 13);
            this.lblName.TabIndex = 128;
            this.lblName.Text = "Name";
            // 
            // ContentGeneralMetrics
            // 
            this.ContentGeneralMetrics.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentGeneralMetrics.Appearance.Options.UseBackColor = true;
            this.ContentGeneralMetrics.Controls.Add(this.CalcPointsMetricEditor1);
            this.ContentGeneralMetrics.Name = "ContentGeneralMetrics";
            this.ContentGeneralMetrics.Padding = new System.Windows.Forms.Padding(3);
            this.ContentGeneralMetrics.Size = new System.Drawing.Size(283, 248);
            this.ContentGeneralMetrics.TabIndex = 10;
            // 
            // CalcPointsMetricEditor1
            // 
            this.CalcPointsMetricEditor1.Location = new System.Drawing.Point(2, 0);
            this.CalcPointsMetricEditor1.Name = "CalcPointsMetricEditor1";
            this.CalcPointsMetricEditor1.Size = new System.Drawing.Size(278, 242);
            this.CalcPointsMetricEditor1.TabIndex = 0;
            this.CalcPointsMetricEditor1.MetricsChanged += new System.EventHandler(this.CalcPointsMetricEditor1_MetricsChanged);
            this.CalcPointsMetricEditor1.ViewMetricChanged += new System.EventHandler(this.CalcPointsMetricEditor1_ViewMetricChanged);
            this.CalcPointsMetricEditor1.DaylightExteriorOptionChanged += new System.EventHandler(this.CalcPointsMetricEditor1_DaylightExteriorOptionChanged);
            // 
            // ContentGeneralModes
            // 
            this.ContentGeneralModes.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentGeneralModes.Appearance.Options.UseBackColor = true;
            this.ContentGeneralModes.Controls.Add(this.chkHorticultureMode);
            this.ContentGeneralModes.Controls.Add(this.chkViewPPFDMode);
            this.ContentGeneralModes.Controls.Add(this.chkDaylightingMode);
            this.ContentGeneralModes.Controls.Add(this.chkDefaultMode);
            this.ContentGeneralModes.Controls.Add(this.chkEmergencyMode);
            this.ContentGeneralModes.Controls.Add(this.chkViewDaylightingMode);
            this.ContentGeneralModes.Controls.Add(this.chkViewDefaultMode);
            this.ContentGeneralModes.Controls.Add(this.chkViewEmergencyMode);
            this.ContentGeneralModes.Name = "ContentGeneralModes";
            this.ContentGeneralModes.Padding = new System.Windows.Forms.Padding(3);
            this.ContentGeneralModes.Size = new System.Drawing.Size(283, 109);
            this.ContentGeneralModes.TabIndex = 11;
            // 
            // chkHorticultureMode
            // 
            this.chkHorticultureMode.AutoSize = true;
            this.chkHorticultureMode.BackColor = System.Drawing.Color.Transparent;
            this.chkHorticultureMode.Location = new System.Drawing.Point(57, 75);
            this.chkHorticultureMode.Name = "chkHorticultureMode";
            this.chkHorticultureMode.Size = new System.Drawing.Size(82, 17);
            this.chkHorticultureMode.TabIndex = 158;
            this.chkHorticultureMode.Text = "Horticulture";
            this.chkHorticultureMode.UseVisualStyleBackColor = false;
            this.chkHorticultureMode.CheckedChanged += new System.EventHandler(this.chkGeneralUseMode_CheckedChanged);
            // 
            // chkViewPPFDMode
            // 
            this.chkViewPPFDMode.GroupIndex = 0;
            this.chkViewPPFDMode.Location = new System.Drawing.Point(6, 72);
            this.chkViewPPFDMode.LookAndFeel.SkinName = "Office 2013";
            this.chkViewPPFDMode.LookAndFeel.UseDefaultLookAndFeel = false;
            this.chkViewPPFDMode.Margin = new System.Windows.Forms.Padding(3, 3, 9, 3);
            this.chkViewPPFDMode.Name = "chkViewPPFDMode";
            this.chkViewPPFDMode.Size = new System.Drawing.Size(40, 20);
            this.chkViewPPFDMode.TabIndex = 159;
            this.chkViewPPFDMode.TabStop = false;
            this.chkViewPPFDMode.Text = "View";
            this.chkViewPPFDMode.CheckedChanged += new System.EventHandler(this.chkViewPPFDMode_CheckChanged);
            // 
            // chkDaylightingMode
            // 
            this.chkDaylightingMode.AutoSize = true;
            this.chkDaylightingMode.BackColor = System.Drawing.Color.Transparent;
            this.chkDaylightingMode.Location = new System.Drawing.Point(58, 52);
            this.chkDaylightingMode.Name = "chkDaylightingMode";
            this.chkDaylightingMode.Size = new System.Drawing.Size(79, 17);
            this.chkDaylightingMode.TabIndex = 151;
            this.chkDaylightingMode.Text = "Daylighting";
            this.chkDaylightingMode.UseVisualStyleBackColor = false;
            this.chkDaylightingMode.CheckedChanged += new System.EventHandler(this.chkGeneralUseMode_CheckedChanged);
            // 
            // chkDefaultMode
            // 
            this.chkDefaultMode.AutoSize = true;
            this.chkDefaultMode.BackColor = System.Drawing.Color.Transparent;
            this.chkDefaultMode.Location = new System.Drawing.Point(58, 6);
            this.chkDefaultMode.Name = "chkDefaultMode";
            this.chkDefaultMode.Size = new System.Drawing.Size(84, 17);
            this.chkDefaultMode.TabIndex = 149;
            this.chkDefaultMode.Text = "General Use";
            this.chkDefaultMode.UseVisualStyleBackColor = false;
            this.chkDefaultMode.CheckedChanged += new System.EventHandler(this.chkGeneralUseMode_CheckedChanged);
            // 
            // chkEmergencyMode
            // 
            this.chkEmergencyMode.AutoSize = true;
            this.chkEmergencyMode.BackColor = System.Drawing.Color.Transparent;
            this.chkEmergencyMode.Location = new System.Drawing.Point(58, 29);
            this.chkEmergencyMode.Name = "chkEmergencyMode";
            this.chkEmergencyMode.Size = new System.Drawing.Size(79, 17);
            this.chkEmergencyMode.TabIndex = 150;
            this.chkEmergencyMode.Text = "Emergency";
            this.chkEmergencyMode.UseVisualStyleBackColor = false;
            this.chkEmergencyMode.CheckedChanged += new System.EventHandler(this.chkGeneralUseMode_CheckedChanged);
            // 
            // chkViewDaylightingMode
            // 
            this.chkViewDaylightingMode.GroupIndex = 0;
            this.chkViewDaylightingMode.Location = new System.Drawing.Point(6, 50);
            this.chkViewDaylightingMode.LookAndFeel.SkinName = "Office 2013";
            this.chkViewDaylightingMode.LookAndFeel.UseDefaultLookAndFeel = false;
            this.chkViewDaylightingMode.Margin = new System.Windows.Forms.Padding(3, 3, 9, 3);
            this.chkViewDaylightingMode.Name = "chkViewDaylightingMode";
            this.chkViewDaylightingMode.Size = new System.Drawing.Size(40, 20);
            this.chkViewDaylightingMode.TabIndex = 157;
            this.chkViewDaylightingMode.TabStop = false;
            this.chkViewDaylightingMode.Text = "View";
            this.chkViewDaylightingMode.CheckedChanged += new System.EventHandler(this.chkViewDaylightingMode_CheckedChanged);
            // 
            // chkViewDefaultMode
            // 
            this.chkViewDefaultMode.GroupIndex = 0;
            this.chkViewDefaultMode.Location = new System.Drawing.Point(6, 4);
            this.chkViewDefaultMode.LookAndFeel.SkinName = "Office 2013";
            this.chkViewDefaultMode.LookAndFeel.UseDefaultLookAndFeel = false;
            this.chkViewDefaultMode.Margin = new System.Windows.Forms.Padding(3, 3, 9, 3);
            this.chkViewDefaultMode.Name = "chkViewDefaultMode";
            this.chkViewDefaultMode.Size = new System.Drawing.Size(40, 20);
            this.chkViewDefaultMode.TabIndex = 155;
            this.chkViewDefaultMode.TabStop = false;
            this.chkViewDefaultMode.Text = "View";
            this.chkViewDefaultMode.CheckedChanged += new System.EventHandler(this.chkViewGeneralUseMode_CheckedChanged);
            // 
            // chkViewEmergencyMode
            // 
            this.chkViewEmergencyMode.GroupIndex = 0;
            this.chkViewEmergencyMode.Location = new System.Drawing.Point(6, 27);
            this.chkViewEmergencyMode.LookAndFeel.SkinName = "Office 2013";
            this.chkViewEmergencyMode.LookAndFeel.UseDefaultLookAndFeel = false;
            this.chkViewEmergencyMode.Margin = new System.Windows.Forms.Padding(3, 3, 9, 3);
            this.chkViewEmergencyMode.Name = "chkViewEmergencyMode";
            this.chkViewEmergencyMode.Size = new System.Drawing.Size(40, 20);
            this.chkViewEmergencyMode.TabIndex = 156;
            this.chkViewEmergencyMode.TabStop = false;
            this.chkViewEmergencyMode.Text = "View";
            this.chkViewEmergencyMode.CheckedChanged += new System.EventHandler(this.chkViewEmergencyMode_CheckedChanged);
            // 
            // ContentRegionGeometry
            // 
            this.ContentRegionGeometry.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentRegionGeometry.Appearance.Options.UseBackColor = true;
            this.ContentRegionGeometry.Controls.Add(this.btnSelectRegions);
            this.ContentRegionGeometry.Controls.Add(this.txtRegions);
            this.ContentRegionGeometry.Name = "ContentRegionGeometry";
            this.ContentRegionGeometry.Padding = new System.Windows.Forms.Padding(3);
            this.ContentRegionGeometry.Size = new System.Drawing.Size(283, 110);
            this.ContentRegionGeometry.TabIndex = 4;
            // 
            // btnSelectRegions
            // 
            this.btnSelectRegions.Location = new System.Drawing.Point(197, 6);
            this.btnSelectRegions.Name = "btnSelectRegions";
            this.btnSelectRegions.Size = new System.Drawing.Size(80, 23);
            this.btnSelectRegions.TabIndex = 1;
            this.btnSelectRegions.Text = "Select +/-";
            this.btnSelectRegions.UseVisualStyleBackColor = true;
            this.btnSelectRegions.Click += new System.EventHandler(this.btnSelectRegions_Click);
            // 
            // txtRegions
            // 
            this.txtRegions.Location = new System.Drawing.Point(6, 35);
            this.txtRegions.Multiline = true;
            this.txtRegions.Name = "txtRegions";
            this.txtRegions.ReadOnly = true;
            this.txtRegions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtRegions.Size = new System.Drawing.Size(271, 60);
            this.txtRegions.TabIndex = 0;
            this.txtRegions.Text = "Room 1\r\nSpace 2\r\nArea 3\r\nFilled Region";
            // 
            // AccordionContentContainer2
            // 
            this.AccordionContentContainer2.Controls.Add(this.txtMaskOffset);
            this.AccordionContentContainer2.Controls.Add(this.txtMaskSearchDistance);
            this.AccordionContentContainer2.Controls.Add(this.btnMaskCategoryForms);
            this.AccordionContentContainer2.Controls.Add(this.btnSelectMasking);
            this.AccordionContentContainer2.Controls.Add(this.txtMasking);
            this.AccordionContentContainer2.Name = "AccordionContentContainer2";
            this.AccordionContentContainer2.Size = new System.Drawing.Size(283, 199);
            this.AccordionContentContainer2.TabIndex = 138;
            // 
            // txtMaskOffset
            // 
            this.txtMaskOffset.BackColor = System.Drawing.Color.Transparent;
            this.txtMaskOffset.BoundingMode = Valrefen.Core.ValueBoundingMode.None;
            this.txtMaskOffset.DisplayUnits = Valrefen.Core.Units.Millimeters;
            this.txtMaskOffset.DisplayValue = 0D;
            this.txtMaskOffset.DisplayValueIncrement = 0D;
            this.txtMaskOffset.DpiAware = true;
            this.txtMaskOffset.Expression = null;
            this.txtMaskOffset.Format = "0.###";
            this.txtMaskOffset.HideText = false;
            this.txtMaskOffset.Label = "Mask Offset";
            this.txtMaskOffset.LabelBold = false;
            this.txtMaskOffset.LabelChecked = false;
            this.txtMaskOffset.LabelMode = Valrefen.UI.NumericTextboxLabelMode.Default;
            this.txtMaskOffset.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.txtMaskOffset.LabelTooltip = "";
            this.txtMaskOffset.LabelVisible = true;
            this.txtMaskOffset.LabelWidth = 190;
            this.txtMaskOffset.Location = new System.Drawing.Point(9, 167);
            this.txtMaskOffset.MaximumValue = 0D;
            this.txtMaskOffset.MinimumSize = new System.Drawing.Size(50, 20);
            this.txtMaskOffset.MinimumValue = 0D;
            this.txtMaskOffset.Name = "txtMaskOffset";
            this.txtMaskOffset.Parameters = null;
            this.txtMaskOffset.Precision = 2;
            this.txtMaskOffset.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.FixedDecimals;
            this.txtMaskOffset.ReadOnly = false;
            this.txtMaskOffset.ShowText = true;
            this.txtMaskOffset.Size = new System.Drawing.Size(266, 21);
            this.txtMaskOffset.TabIndex = 166;
            this.txtMaskOffset.TextBoxBackColor = System.Drawing.SystemColors.Window;
            this.txtMaskOffset.TextOverride = null;
            this.txtMaskOffset.TextOverrideEnabled = false;
            this.txtMaskOffset.UnitsVisible = true;
            this.txtMaskOffset.UnitsWidth = 26;
            this.txtMaskOffset.Value = 0D;
            this.txtMaskOffset.ValueBold = false;
            this.txtMaskOffset.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtMaskOffset.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtMaskOffset.ValueUpdateDelayInterval = 1000;
            this.txtMaskOffset.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.Immediate;
            this.txtMaskOffset.ValueVisible = true;
            this.txtMaskOffset.ValueWidth = 50;
            this.txtMaskOffset.Writeable = true;
            this.txtMaskOffset.ValueChanged += new System.EventHandler(this.txtMaskOffset_ValueChanged);
            // 
            // txtMaskSearchDistance
            // 
            this.txtMaskSearchDistance.BackColor = System.Drawing.Color.Transparent;
            this.txtMaskSearchDistance.BoundingMode = Valrefen.Core.ValueBoundingMode.GreaterThanZero;
            this.txtMaskSearchDistance.DisplayUnits = Valrefen.Core.Units.Millimeters;
            this.txtMaskSearchDistance.DisplayValue = 304.8D;
            this.txtMaskSearchDistance.DisplayValueIncrement = 0D;
            this.txtMaskSearchDistance.DpiAware = true;
            this.txtMaskSearchDistance.Expression = null;
            this.txtMaskSearchDistance.Format = "0.###";
            this.txtMaskSearchDistance.HideText = false;
            this.txtMaskSearchDistance.Label = "Category Search Distance";
            this.txtMaskSearchDistance.LabelBold = false;
            this.txtMaskSearchDistance.LabelChecked = false;
            this.txtMaskSearchDistance.LabelMode = Valrefen.UI.NumericTextboxLabelMode.Default;
            this.txtMaskSearchDistance.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.txtMaskSearchDistance.LabelTooltip = "";
            this.txtMaskSearchDistance.LabelVisible = true;
            this.txtMaskSearchDistance.LabelWidth = 190;
            this.txtMaskSearchDistance.Location = new System.Drawing.Point(9, 140);
            this.txtMaskSearchDistance.Margin = new System.Windows.Forms.Padding(3, 9, 3, 3);
            this.txtMaskSearchDistance.MaximumValue = 0D;
            this.txtMaskSearchDistance.MinimumSize = new System.Drawing.Size(58, 20);
            this.txtMaskSearchDistance.MinimumValue = 0D;
            this.txtMaskSearchDistance.Name = "txtMaskSearchDistance";
            this.txtMaskSearchDistance.Parameters = null;
            this.txtMaskSearchDistance.Precision = 2;
            this.txtMaskSearchDistance.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.FixedDecimals;
            this.txtMaskSearchDistance.ReadOnly = false;
            this.txtMaskSearchDistance.ShowText = true;
            this.txtMaskSearchDistance.Size = new System.Drawing.Size(266, 21);
            this.txtMaskSearchDistance.TabIndex = 165;
            this.txtMaskSearchDistance.TextBoxBackColor = System.Drawing.SystemColors.Window;
            this.txtMaskSearchDistance.TextOverride = null;
            this.txtMaskSearchDistance.TextOverrideEnabled = false;
            this.txtMaskSearchDistance.UnitsVisible = true;
            this.txtMaskSearchDistance.UnitsWidth = 26;
            this.txtMaskSearchDistance.Value = 1D;
            this.txtMaskSearchDistance.ValueBold = false;
            this.txtMaskSearchDistance.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtMaskSearchDistance.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtMaskSearchDistance.ValueUpdateDelayInterval = 750;
            this.txtMaskSearchDistance.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.Delayed;
            this.txtMaskSearchDistance.ValueVisible = true;
            this.txtMaskSearchDistance.ValueWidth = 50;
            this.txtMaskSearchDistance.Writeable = true;
            this.txtMaskSearchDistance.ValueChanged += new System.EventHandler(this.txtMaskSearchDistance_ValueChanged);
            // 
            // btnMaskCategoryForms
            // 
            this.btnMaskCategoryForms.Location = new System.Drawing.Point(89, 105);
            this.btnMaskCategoryForms.Name = "btnMaskCategoryForms";
            this.btnMaskCategoryForms.Size = new System.Drawing.Size(80, 23);
            this.btnMaskCategoryForms.TabIndex = 4;
            this.btnMaskCategoryForms.Text = "Categories...";
            this.btnMaskCategoryForms.UseVisualStyleBackColor = true;
            this.btnMaskCategoryForms.Click += new System.EventHandler(this.btnMaskCategoryForms_Click);
            // 
            // btnSelectMasking
            // 
            this.btnSelectMasking.Location = new System.Drawing.Point(3, 105);
            this.btnSelectMasking.Name = "btnSelectMasking";
            this.btnSelectMasking.Size = new System.Drawing.Size(80, 23);
            this.btnSelectMasking.TabIndex = 5;
            this.btnSelectMasking.Text = "Select +/-";
            this.btnSelectMasking.UseVisualStyleBackColor = true;
            this.btnSelectMasking.Click += new System.EventHandler(this.btnSelectTargets_Click);
            // 
            // txtMasking
            // 
            this.txtMasking.Location = new System.Drawing.Point(3, 3);
            this.txtMasking.Multiline = true;
            this.txtMasking.Name = "txtMasking";
            this.txtMasking.ReadOnly = true;
            this.txtMasking.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtMasking.Size = new System.Drawing.Size(272, 97);
            this.txtMasking.TabIndex = 3;
            this.txtMasking.Text = "Room 1\r\nSpace 2\r\nArea 3\r\nFilled Region";
            // 
            // ContentLineOptions
            // 
            this.ContentLineOptions.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentLineOptions.Appearance.Options.UseBackColor = true;
            this.ContentLineOptions.Controls.Add(this.CalcPointsLineOptionsEditor1);
            this.ContentLineOptions.Name = "ContentLineOptions";
            this.ContentLineOptions.Size = new System.Drawing.Size(283, 410);
            this.ContentLineOptions.TabIndex = 14;
            // 
            // CalcPointsLineOptionsEditor1
            // 
            this.CalcPointsLineOptionsEditor1.AutoSize = true;
            this.CalcPointsLineOptionsEditor1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CalcPointsLineOptionsEditor1.Location = new System.Drawing.Point(3, 3);
            this.CalcPointsLineOptionsEditor1.Name = "CalcPointsLineOptionsEditor1";
            this.CalcPointsLineOptionsEditor1.Padding = new System.Windows.Forms.Padding(3);
            this.CalcPointsLineOptionsEditor1.Size = new System.Drawing.Size(278, 389);
            this.CalcPointsLineOptionsEditor1.TabIndex = 0;
            this.CalcPointsLineOptionsEditor1.OptionsChanged += new System.EventHandler(this.CalcPointsLineOptionsEditor1_OptionsChanged);
            this.CalcPointsLineOptionsEditor1.SizeChanged += new System.EventHandler(this.CalcPointsLineOptionsEditor1_SizeChanged);
            this.CalcPointsLineOptionsEditor1.SelectMeterAimingDirection += new Valrefen.UI.CalcPointsLineOptionsEditor.SelectMeterAimingDirectionEventHandler(this.CalcPointsLineOptionsEditor1_SelectMeterAimingDirection);
            this.CalcPointsLineOptionsEditor1.SelectMeterAimingPoint += new Valrefen.UI.CalcPointsLineOptionsEditor.SelectMeterAimingPointEventHandler(this.CalcPointsLineOptionsEditor1_SelectMeterAimingPoint);
            // 
            // ContentPointOptions
            // 
            this.ContentPointOptions.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentPointOptions.Appearance.Options.UseBackColor = true;
            this.ContentPointOptions.Controls.Add(this.CalcPointsPointOptionsEditor1);
            this.ContentPointOptions.Name = "ContentPointOptions";
            this.ContentPointOptions.Size = new System.Drawing.Size(0, 173);
            this.ContentPointOptions.TabIndex = 134;
            // 
            // CalcPointsPointOptionsEditor1
            // 
            this.CalcPointsPointOptionsEditor1.AutoSize = true;
            this.CalcPointsPointOptionsEditor1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CalcPointsPointOptionsEditor1.Location = new System.Drawing.Point(3, 3);
            this.CalcPointsPointOptionsEditor1.Name = "CalcPointsPointOptionsEditor1";
            this.CalcPointsPointOptionsEditor1.Padding = new System.Windows.Forms.Padding(3);
            this.CalcPointsPointOptionsEditor1.Size = new System.Drawing.Size(278, 149);
            this.CalcPointsPointOptionsEditor1.TabIndex = 0;
            this.CalcPointsPointOptionsEditor1.OptionsChanged += new System.EventHandler(this.CalcPointsPointOptionsEditor1_OptionsChanged);
            this.CalcPointsPointOptionsEditor1.SizeChanged += new System.EventHandler(this.CalcPointsPointOptionsEditor1_SizeChanged);
            this.CalcPointsPointOptionsEditor1.SelectMeterAimingDirection += new Valrefen.UI.CalcPointsPointOptionsEditor.SelectMeterAimingDirectionEventHandler(this.CalcPointsPointOptionsEditor1_SelectMeterAimingDirection);
            this.CalcPointsPointOptionsEditor1.SelectMeterAimingPoint += new Valrefen.UI.CalcPointsPointOptionsEditor.SelectMeterAimingPointEventHandler(this.CalcPointsPointOptionsEditor1_SelectMeterAimingPoint);
            // 
            // ContentLineGeometry
            // 
            this.ContentLineGeometry.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentLineGeometry.Appearance.Options.UseBackColor = true;
            this.ContentLineGeometry.Controls.Add(this.btnSelectLines);
            this.ContentLineGeometry.Controls.Add(this.txtLines);
            this.ContentLineGeometry.Name = "ContentLineGeometry";
            this.ContentLineGeometry.Padding = new System.Windows.Forms.Padding(3);
            this.ContentLineGeometry.Size = new System.Drawing.Size(283, 115);
            this.ContentLineGeometry.TabIndex = 13;
            // 
            // btnSelectLines
            // 
            this.btnSelectLines.Location = new System.Drawing.Point(197, 6);
            this.btnSelectLines.Name = "btnSelectLines";
            this.btnSelectLines.Size = new System.Drawing.Size(80, 23);
            this.btnSelectLines.TabIndex = 2;
            this.btnSelectLines.Text = "Select +/-";
            this.btnSelectLines.UseVisualStyleBackColor = true;
            this.btnSelectLines.Click += new System.EventHandler(this.btnSelectLines_Click);
            // 
            // txtLines
            // 
            this.txtLines.Location = new System.Drawing.Point(6, 35);
            this.txtLines.Multiline = true;
            this.txtLines.Name = "txtLines";
            this.txtLines.ReadOnly = true;
            this.txtLines.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtLines.Size = new System.Drawing.Size(271, 60);
            this.txtLines.TabIndex = 1;
            this.txtLines.Text = "Line\r\nLine\r\nLine\r\nLine";
            // 
            // ContentPointsGeometry
            // 
            this.ContentPointsGeometry.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.ContentPointsGeometry.Appearance.Options.UseBackColor = true;
            this.ContentPointsGeometry.Controls.Add(this.txtPoints);
            this.ContentPointsGeometry.Name = "ContentPointsGeometry";
            this.ContentPointsGeometry.Size = new System.Drawing.Size(0, 99);
            this.ContentPointsGeometry.TabIndex = 133;
            // 
            // txtPoints
            // 
            this.txtPoints.Location = new System.Drawing.Point(6, 35);
            this.txtPoints.Multiline = true;
            this.txtPoints.Name = "txtPoints";
            this.txtPoints.ReadOnly = true;
            this.txtPoints.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtPoints.Size = new System.Drawing.Size(271, 60);
            this.txtPoints.TabIndex = 2;
            this.txtPoints.Text = "Point XYZ\r\nPoint XYZ\r\nPoint XYZ\r\nPoint XYZ";
            // 
            // AccordionGeneral
            // 
            btnContextResetCalcPoints.AlignmentOptions.Panel = DevExpress.Utils.ContextItemPanel.Center;
            btnContextResetCalcPoints.AlignmentOptions.Position = DevExpress.Utils.ContextItemPosition.Far;
            btnContextResetCalcPoints.Id = new System.Guid("d6274a61-f6da-44f7-983f-bcb132592192");
            btnContextResetCalcPoints.ImageOptionsCollection.ItemNormal.Image = Valrefen.Revit.My.Resources.Images.ResetCalcPoints_Medium;
            btnContextResetCalcPoints.Name = "btnContextResetCalcPoints";
            btnContextResetCalcPoints.ToolTip = "Reset calc points and results.";
            btnContextResetCalcPoints.Visibility = DevExpress.Utils.ContextItemVisibility.Auto;
            this.AccordionGeneral.ContextButtons.Add(btnContextResetCalcPoints);
            this.AccordionGeneral.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionGeneralGeneral, this.AccordionGeneralMetrics, this.AccordionGeneralModes });
            this.AccordionGeneral.Expanded = true;
            this.AccordionGeneral.Name = "AccordionGeneral";
            this.AccordionGeneral.Text = "General";
            // 
            // AccordionGeneralGeneral
            // 
            this.AccordionGeneralGeneral.ContentContainer = this.ContentGeneralGeneral;
            this.AccordionGeneralGeneral.Expanded = true;
            this.AccordionGeneralGeneral.HeaderVisible = false;
            this.AccordionGeneralGeneral.Name = "AccordionGeneralGeneral";
            this.AccordionGeneralGeneral.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionGeneralGeneral.Text = "Info";
            // 
            // AccordionGeneralMetrics
            // 
            this.AccordionGeneralMetrics.ContentContainer = this.ContentGeneralMetrics;
            this.AccordionGeneralMetrics.Expanded = true;
            this.AccordionGeneralMetrics.Name = "AccordionGeneralMetrics";
            this.AccordionGeneralMetrics.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionGeneralMetrics.Text = "Metrics";
            // 
            // AccordionGeneralModes
            // 
            this.AccordionGeneralModes.ContentContainer = this.ContentGeneralModes;
            this.AccordionGeneralModes.Expanded = true;
            this.AccordionGeneralModes.Name = "AccordionGeneralModes";
            this.AccordionGeneralModes.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionGeneralModes.Text = "Calculation Modes";
            // 
            // AccordionRegion
            // 
            this.AccordionRegion.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionRegionGeometry, this.AccordionRegionOptions });
            this.AccordionRegion.Expanded = true;
            this.AccordionRegion.Name = "AccordionRegion";
            this.AccordionRegion.Text = "Area-Based";
            // 
            // AccordionRegionGeometry
            // 
            this.AccordionRegionGeometry.ContentContainer = this.ContentRegionGeometry;
            this.AccordionRegionGeometry.Expanded = true;
            this.AccordionRegionGeometry.Name = "AccordionRegionGeometry";
            this.AccordionRegionGeometry.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionRegionGeometry.Text = "Areas";
            // 
            // AccordionRegionOptions
            // 
            this.AccordionRegionOptions.ContentContainer = this.ContentRegionOptions;
            this.AccordionRegionOptions.Expanded = true;
            this.AccordionRegionOptions.Name = "AccordionRegionOptions";
            this.AccordionRegionOptions.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionRegionOptions.Text = "Options";
            // 
            // AccordionLine
            // 
            this.AccordionLine.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionLineGeometry, this.AccordionLineOptions });
            this.AccordionLine.Expanded = true;
            this.AccordionLine.Name = "AccordionLine";
            this.AccordionLine.Text = "Line-Based";
            // 
            // AccordionLineGeometry
            // 
            this.AccordionLineGeometry.ContentContainer = this.ContentLineGeometry;
            this.AccordionLineGeometry.Expanded = true;
            this.AccordionLineGeometry.Name = "AccordionLineGeometry";
            this.AccordionLineGeometry.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionLineGeometry.Text = "Lines";
            // 
            // AccordionLineOptions
            // 
            this.AccordionLineOptions.ContentContainer = this.ContentLineOptions;
            this.AccordionLineOptions.Expanded = true;
            this.AccordionLineOptions.Name = "AccordionLineOptions";
            this.AccordionLineOptions.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionLineOptions.Text = "Options";
            // 
            // AccordionMask
            // 
            this.AccordionMask.ContentContainer = this.AccordionContentContainer2;
            this.AccordionMask.Expanded = true;
            this.AccordionMask.HeaderTemplate.AddRange(new DevExpress.XtraBars.Navigation.HeaderElementInfo[] {
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.HeaderControl),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.ContextButtons),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.Text),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.Image) });
            this.AccordionMask.Name = "AccordionMask";
            this.AccordionMask.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionMask.Text = "Mask";
            // 
            // AccordionPoints
            // 
            this.AccordionPoints.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionPointsGeometry, this.AccordionPointsOptions });
            this.AccordionPoints.HeaderTemplate.AddRange(new DevExpress.XtraBars.Navigation.HeaderElementInfo[] {
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.ContextButtons),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.HeaderControl),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.Image),
                new DevExpress.XtraBars.Navigation.HeaderElementInfo(DevExpress.XtraBars.Navigation.HeaderElementType.Text) });
            this.AccordionPoints.Name = "AccordionPoints";
            this.AccordionPoints.Text = "Scattered Points";
            this.AccordionPoints.Visible = false;
            // 
            // AccordionPointsGeometry
            // 
            this.AccordionPointsGeometry.ContentContainer = this.ContentPointsGeometry;
            this.AccordionPointsGeometry.Expanded = true;
            this.AccordionPointsGeometry.Name = "AccordionPointsGeometry";
            this.AccordionPointsGeometry.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionPointsGeometry.Text = "Points";
            this.AccordionPointsGeometry.Visible = false;
            // 
            // AccordionPointsOptions
            // 
            this.AccordionPointsOptions.ContentContainer = this.ContentPointOptions;
            this.AccordionPointsOptions.Expanded = true;
            this.AccordionPointsOptions.HeaderVisible = false;
            this.AccordionPointsOptions.Name = "AccordionPointsOptions";
            this.AccordionPointsOptions.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionPointsOptions.Text = "Options";
            // 
            // AccordionStatistics
            // 
            this.AccordionStatistics.ContentContainer = this.ContentStatistics;
            this.AccordionStatistics.Expanded = true;
            this.AccordionStatistics.Name = "AccordionStatistics";
            this.AccordionStatistics.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionStatistics.Text = "Statistics";
            // 
            // AccordionControlElement3
            // 
            this.AccordionControlElement3.Expanded = true;
            this.AccordionControlElement3.Name = "AccordionControlElement3";
            this.AccordionControlElement3.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionControlElement3.Text = "Geometry";
            // 
            // pnlViewer
            // 
            this.pnlViewer.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.pnlViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlViewer.Controls.Add(this.btnRefreshViewer);
            this.pnlViewer.Location = new System.Drawing.Point(319, 13);
            this.pnlViewer.Name = "pnlViewer";
            this.pnlViewer.Size = new System.Drawing.Size(677, 666);
            this.pnlViewer.TabIndex = 138;
            // 
            // btnRefreshViewer
            // 
            this.btnRefreshViewer.FixedImageSize = false;
            this.btnRefreshViewer.HighResolutionImage = null;
            this.btnRefreshViewer.Image = Valrefen.Revit.My.Resources.Resources.Refresh_Large;
            this.btnRefreshViewer.Location = new System.Drawing.Point(321, 298);
            this.btnRefreshViewer.Name = "btnRefreshViewer";
            this.btnRefreshViewer.Size = new System.Drawing.Size(60, 60);
            this.btnRefreshViewer.TabIndex = 57;
            this.btnRefreshViewer.UseVisualStyleBackColor = true;
            this.btnRefreshViewer.Click += new System.EventHandler(this.btnRefreshViewer_Click);
            // 
            // btnSaveDefaults
            // 
            this.btnSaveDefaults.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnSaveDefaults.Location = new System.Drawing.Point(319, 694);
            this.btnSaveDefaults.Name = "btnSaveDefaults";
            this.btnSaveDefaults.Size = new System.Drawing.Size(100, 23);
            this.btnSaveDefaults.TabIndex = 139;
            this.btnSaveDefaults.Text = "Save as Defaults";
            this.ToolTip1.SetToolTip(this.btnSaveDefaults, "Save the current settings as defaults.");
            this.btnSaveDefaults.UseVisualStyleBackColor = true;
            this.btnSaveDefaults.Click += new System.EventHandler(this.btnSaveDefaults_Click);
            // 
            // btnResetDefaults
            // 
            this.btnResetDefaults.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnResetDefaults.Location = new System.Drawing.Point(425, 694);
            this.btnResetDefaults.Name = "btnResetDefaults";
            this.btnResetDefaults.Size = new System.Drawing.Size(100, 23);
            this.btnResetDefaults.TabIndex = 140;
            this.btnResetDefaults.Text = "Reset Defaults";
            this.ToolTip1.SetToolTip(this.btnResetDefaults, "Reset the defaults to factory settings.");
            this.btnResetDefaults.UseVisualStyleBackColor = true;
            this.btnResetDefaults.Click += new System.EventHandler(this.btnResetDefaults_Click);
            // 
            // AccordionContentContainer1
            // 
            this.AccordionContentContainer1.Name = "AccordionContentContainer1";
            this.AccordionContentContainer1.Size = new System.Drawing.Size(283, 133);
            this.AccordionContentContainer1.TabIndex = 136;
            // 
            // txtTargetElements
            // 
            this.txtTargetElements.Location = new System.Drawing.Point(12, 4);
            this.txtTargetElements.Multiline = true;
            this.txtTargetElements.Name = "txtTargetElements";
            this.txtTargetElements.ReadOnly = true;
            this.txtTargetElements.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtTargetElements.Size = new System.Drawing.Size(260, 93);
            this.txtTargetElements.TabIndex = 3;
            // 
            // AccordionControlMask
            // 
            this.AccordionControlMask.ContentContainer = this.AccordionContentContainer1;
            this.AccordionControlMask.Expanded = true;
            this.AccordionControlMask.Name = "AccordionControlMask";
            this.AccordionControlMask.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
            this.AccordionControlMask.Text = "Mask";
            this.AccordionControlMask.Visible = false;
            // 
            // CalcPointsForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(236, 236, 236);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1008, 730);
            this.Controls.Add(this.btnResetDefaults);
            this.Controls.Add(this.btnSaveDefaults);
            this.Controls.Add(this.pnlViewer);
            this.Controls.Add(this.AccordionMain);
            this.Controls.Add(this.ValrefenHelpButton1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(800, 600);
            this.Name = "CalcPointsForm";
            this.Padding = new System.Windows.Forms.Padding(1);
            this.Text = "Calculation Points";
            this.Load += new System.EventHandler(this.CalcPoints_Load);
            ((System.ComponentModel.ISupportInitialize)(this.prpStatistics)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BuiltInCategoryButtonEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.AccordionMain)).EndInit();
            this.AccordionMain.ResumeLayout(false);
            this.ContentRegionOptions.ResumeLayout(false);
            this.ContentRegionOptions.PerformLayout();
            this.ContentStatistics.ResumeLayout(false);
            this.ContentStatistics.PerformLayout();
            this.ContentGeneralGeneral.ResumeLayout(false);
            this.ContentGeneralGeneral.PerformLayout();
            this.ContentGeneralMetrics.ResumeLayout(false);
            this.ContentGeneralModes.ResumeLayout(false);
            this.ContentGeneralModes.PerformLayout();
            this.ContentRegionGeometry.ResumeLayout(false);
            this.ContentRegionGeometry.PerformLayout();
            this.AccordionContentContainer2.ResumeLayout(false);
            this.AccordionContentContainer2.PerformLayout();
            this.ContentLineOptions.ResumeLayout(false);
            this.ContentLineOptions.PerformLayout();
            this.ContentPointOptions.ResumeLayout(false);
            this.ContentPointOptions.PerformLayout();
            this.ContentLineGeometry.ResumeLayout(false);
            this.ContentLineGeometry.PerformLayout();
            this.ContentPointsGeometry.ResumeLayout(false);
            this.ContentPointsGeometry.PerformLayout();
            this.pnlViewer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
