using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq.Expressions;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraVerticalGrid;
using DevExpress.Utils;
using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.UI;
using Autodesk.Revit.DB;
using Valrefen.Revit.My.Resources;

namespace Valrefen.Revit
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public partial class ApplicationSettingsForm : ValrefenForm
    {
        private IContainer? components;

        private Document Document;

        private bool Initialized;

        public ApplicationSettings Settings { get; set; }

        public ExceptionSettings ExceptionSettings { get; set; }

        public ValrefenSettingsProvider<ApplicationSettings> SettingsProvider { get; set; }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    components?.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.RepositoryItemRadioGroup1 = new DevExpress.XtraEditors.Repository.RepositoryItemRadioGroup();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tabSettings = new System.Windows.Forms.TabControl();
            this.tabCalculation = new System.Windows.Forms.TabPage();
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.prpCalculation = new DevExpress.XtraVerticalGrid.PropertyGridControl();
            this.RepositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.BuiltInCategoryButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.FontButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.ColorPickEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit();
            this.PropertyDescriptionControl1 = new DevExpress.XtraVerticalGrid.PropertyDescriptionControl();
            this.tabFileSystem = new System.Windows.Forms.TabPage();
            this.grpFolderAccess = new System.Windows.Forms.GroupBox();
            this.btnOpenLicenseFiles = new System.Windows.Forms.Button();
            this.btnOpenLuminaireFamilies = new System.Windows.Forms.Button();
            this.btnOpenDaylightingFiles = new System.Windows.Forms.Button();
            this.btnOpenSharedParameters = new System.Windows.Forms.Button();
            this.btnOpenTemporaryFiles = new System.Windows.Forms.Button();
            this.btnOpenUserSettings = new System.Windows.Forms.Button();
            this.btnOpenProgramFiles = new System.Windows.Forms.Button();
            this.grpDefaultFileLocations = new System.Windows.Forms.GroupBox();
            this.txtDaylightingFolder = new System.Windows.Forms.TextBox();
            this.Label2 = new System.Windows.Forms.Label();
            this.btnSpecifyDaylightingFolder = new System.Windows.Forms.Button();
            this.txtTemporaryFolder = new System.Windows.Forms.TextBox();
            this.Label1 = new System.Windows.Forms.Label();
            this.btnSpecifyCalculationFolder = new System.Windows.Forms.Button();
            this.tabMiscellaneous = new System.Windows.Forms.TabPage();
            this.grpAdvanced = new System.Windows.Forms.GroupBox();
            this.chkAllowDowngrade = new System.Windows.Forms.CheckBox();
            this.chkDebug4 = new System.Windows.Forms.CheckBox();
            this.chkDebug3 = new System.Windows.Forms.CheckBox();
            this.chkDebug2 = new System.Windows.Forms.CheckBox();
            this.chkDebug1 = new System.Windows.Forms.CheckBox();
            this.chkShowTestCommands = new System.Windows.Forms.CheckBox();
            this.chkLegacyOpenGL = new System.Windows.Forms.CheckBox();
            this.grpMiscellaneous = new System.Windows.Forms.GroupBox();
            this.cbxLanguage = new System.Windows.Forms.ComboBox();
            this.chkUseLocalHelp = new System.Windows.Forms.CheckBox();
            this.lblLanguage = new System.Windows.Forms.Label();
            this.chkErrorReporting = new System.Windows.Forms.CheckBox();
            this.chkShowUpdateNotification = new System.Windows.Forms.CheckBox();
            this.btnResetToDefaults = new System.Windows.Forms.Button();
            this.Button1 = new System.Windows.Forms.Button();
            this.Button2 = new System.Windows.Forms.Button();
            this.ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            this.RepositoryItemCheckEditLeft = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.tabImportExport = new System.Windows.Forms.TabPage();
            this.btnImportSettings = new System.Windows.Forms.Button();
            this.btnExportSettings = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemRadioGroup1)).BeginInit();
            this.tabSettings.SuspendLayout();
            this.tabCalculation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.prpCalculation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BuiltInCategoryButtonEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.FontButtonEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ColorPickEdit1)).BeginInit();
            this.tabFileSystem.SuspendLayout();
            this.grpFolderAccess.SuspendLayout();
            this.grpDefaultFileLocations.SuspendLayout();
            this.tabMiscellaneous.SuspendLayout();
            this.grpAdvanced.SuspendLayout();
            this.grpMiscellaneous.SuspendLayout();
            this.tabImportExport.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEditLeft)).BeginInit();
            this.SuspendLayout();
            // 
            // RepositoryItemRadioGroup1
            // 
            this.RepositoryItemRadioGroup1.Name = "RepositoryItemRadioGroup1";
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(187, 527);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(268, 527);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // tabSettings
            // 
            this.tabSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.tabSettings.Controls.Add(this.tabCalculation);
            this.tabSettings.Controls.Add(this.tabFileSystem);
            this.tabSettings.Controls.Add(this.tabMiscellaneous);
            this.tabSettings.Controls.Add(this.tabImportExport);
            this.tabSettings.Location = new System.Drawing.Point(0, 0);
            this.tabSettings.Name = "tabSettings";
            this.tabSettings.SelectedIndex = 0;
            this.tabSettings.Size = new System.Drawing.Size(376, 517);
            this.tabSettings.TabIndex = 1;
            // 
            // tabCalculation
            // 
            this.tabCalculation.Controls.Add(this.SplitContainer1);
            this.tabCalculation.Location = new System.Drawing.Point(4, 22);
            this.tabCalculation.Name = "tabCalculation";
            this.tabCalculation.Padding = new System.Windows.Forms.Padding(3);
            this.tabCalculation.Size = new System.Drawing.Size(368, 491);
            this.tabCalculation.TabIndex = 1;
            this.tabCalculation.Text = "Calculation";
            this.tabCalculation.UseVisualStyleBackColor = true;
            // 
            // SplitContainer1
            // 
            this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitContainer1.Location = new System.Drawing.Point(3, 3);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            this.SplitContainer1.Panel1.Controls.Add(this.prpCalculation);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.PropertyDescriptionControl1);
            this.SplitContainer1.Size = new System.Drawing.Size(362, 485);
            this.SplitContainer1.SplitterDistance = 400;
            this.SplitContainer1.TabIndex = 0;
            // 
            // prpCalculation
            // 
            this.prpCalculation.Cursor = System.Windows.Forms.Cursors.Default;
            this.prpCalculation.DefaultEditors.AddRange(new DevExpress.XtraVerticalGrid.Rows.DefaultEditor[] {
            new DevExpress.XtraVerticalGrid.Rows.DefaultEditor(typeof(bool), this.RepositoryItemCheckEditLeft)});
            this.prpCalculation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.prpCalculation.Location = new System.Drawing.Point(0, 0);
            this.prpCalculation.LookAndFeel.SkinName = "Office 2010 Silver";
            this.prpCalculation.LookAndFeel.UseDefaultLookAndFeel = false;
            this.prpCalculation.Name = "prpCalculation";
            this.prpCalculation.OptionsBehavior.PropertySort = DevExpress.XtraVerticalGrid.PropertySort.NoSort;
            this.prpCalculation.OptionsView.AllowReadOnlyRowAppearance = DevExpress.Utils.DefaultBoolean.True;
            this.prpCalculation.OptionsView.ShowRootCategories = false;
            this.prpCalculation.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.BuiltInCategoryButtonEdit,
            this.FontButtonEdit,
            this.ColorPickEdit1,
            this.RepositoryItemCheckEdit1,
            this.RepositoryItemCheckEditLeft});
            this.prpCalculation.Size = new System.Drawing.Size(362, 400);
            this.prpCalculation.TabIndex = 0;
            // 
            // RepositoryItemCheckEdit1
            // 
            this.RepositoryItemCheckEdit1.AutoHeight = false;
            this.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1";
            // 
            // BuiltInCategoryButtonEdit
            // 
            this.BuiltInCategoryButtonEdit.AutoHeight = false;
            this.BuiltInCategoryButtonEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.BuiltInCategoryButtonEdit.Name = "BuiltInCategoryButtonEdit";
            this.BuiltInCategoryButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.BuiltInCategoryButtonEdit.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.BuiltInCategoryButtonEdit_ButtonClick);
            // 
            // FontButtonEdit
            // 
            this.FontButtonEdit.AutoHeight = false;
            this.FontButtonEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.FontButtonEdit.Name = "FontButtonEdit";
            this.FontButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.FontButtonEdit.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.FontButtonEdit_ButtonClick);
            // 
            // ColorPickEdit1
            // 
            this.ColorPickEdit1.AutoHeight = false;
            this.ColorPickEdit1.AutomaticColor = System.Drawing.Color.Black;
            this.ColorPickEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ColorPickEdit1.Name = "ColorPickEdit1";
            // 
            // PropertyDescriptionControl1
            // 
            this.PropertyDescriptionControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PropertyDescriptionControl1.Location = new System.Drawing.Point(0, 0);
            this.PropertyDescriptionControl1.Name = "PropertyDescriptionControl1";
            this.PropertyDescriptionControl1.PropertyGrid = this.prpCalculation;
            this.PropertyDescriptionControl1.Size = new System.Drawing.Size(362, 81);
            this.PropertyDescriptionControl1.TabIndex = 0;
            this.PropertyDescriptionControl1.TabStop = false;
            // 
            // tabFileSystem
            // 
            this.tabFileSystem.BackColor = System.Drawing.SystemColors.Control;
            this.tabFileSystem.Controls.Add(this.grpFolderAccess);
            this.tabFileSystem.Controls.Add(this.grpDefaultFileLocations);
            this.tabFileSystem.Location = new System.Drawing.Point(4, 22);
            this.tabFileSystem.Name = "tabFileSystem";
            this.tabFileSystem.Padding = new System.Windows.Forms.Padding(3);
            this.tabFileSystem.Size = new System.Drawing.Size(368, 491);
            this.tabFileSystem.TabIndex = 0;
            this.tabFileSystem.Text = "File System";
            // 
            // grpFolderAccess
            // 
            this.grpFolderAccess.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.grpFolderAccess.Controls.Add(this.btnOpenLicenseFiles);
            this.grpFolderAccess.Controls.Add(this.btnOpenLuminaireFamilies);
            this.grpFolderAccess.Controls.Add(this.btnOpenDaylightingFiles);
            this.grpFolderAccess.Controls.Add(this.btnOpenSharedParameters);
            this.grpFolderAccess.Controls.Add(this.btnOpenTemporaryFiles);
            this.grpFolderAccess.Controls.Add(this.btnOpenUserSettings);
            this.grpFolderAccess.Controls.Add(this.btnOpenProgramFiles);
            this.grpFolderAccess.Location = new System.Drawing.Point(6, 9);
            this.grpFolderAccess.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.grpFolderAccess.Name = "grpFolderAccess";
            this.grpFolderAccess.Size = new System.Drawing.Size(356, 140);
            this.grpFolderAccess.TabIndex = 10;
            this.grpFolderAccess.TabStop = false;
            this.grpFolderAccess.Text = "Open File Locations";
            // 
            // btnOpenLicenseFiles
            // 
            this.btnOpenLicenseFiles.Location = new System.Drawing.Point(6, 106);
            this.btnOpenLicenseFiles.Name = "btnOpenLicenseFiles";
            this.btnOpenLicenseFiles.Size = new System.Drawing.Size(119, 23);
            this.btnOpenLicenseFiles.TabIndex = 4;
            this.btnOpenLicenseFiles.Text = "License Files...";
            this.btnOpenLicenseFiles.UseVisualStyleBackColor = true;
            this.btnOpenLicenseFiles.Click += new System.EventHandler(this.btnOpenLicenseFiles_Click);
            // 
            // btnOpenLuminaireFamilies
            // 
            this.btnOpenLuminaireFamilies.Location = new System.Drawing.Point(132, 19);
            this.btnOpenLuminaireFamilies.Name = "btnOpenLuminaireFamilies";
            this.btnOpenLuminaireFamilies.Size = new System.Drawing.Size(120, 23);
            this.btnOpenLuminaireFamilies.TabIndex = 5;
            this.btnOpenLuminaireFamilies.Text = "Luminaire Families...";
            this.btnOpenLuminaireFamilies.UseVisualStyleBackColor = true;
            this.btnOpenLuminaireFamilies.Click += new System.EventHandler(this.btnOpenLuminaireFamilies_Click);
            // 
            // btnOpenDaylightingFiles
            // 
            this.btnOpenDaylightingFiles.Location = new System.Drawing.Point(131, 77);
            this.btnOpenDaylightingFiles.Name = "btnOpenDaylightingFiles";
            this.btnOpenDaylightingFiles.Size = new System.Drawing.Size(119, 23);
            this.btnOpenDaylightingFiles.TabIndex = 7;
            this.btnOpenDaylightingFiles.Text = "Daylighting Files...";
            this.btnOpenDaylightingFiles.UseVisualStyleBackColor = true;
            this.btnOpenDaylightingFiles.Click += new System.EventHandler(this.btnOpenDaylightingFiles_Click);
            // 
            // btnOpenSharedParameters
            // 
            this.btnOpenSharedParameters.Location = new System.Drawing.Point(132, 48);
            this.btnOpenSharedParameters.Name = "btnOpenSharedParameters";
            this.btnOpenSharedParameters.Size = new System.Drawing.Size(120, 23);
            this.btnOpenSharedParameters.TabIndex = 6;
            this.btnOpenSharedParameters.Text = "Shared Parameters...";
            this.btnOpenSharedParameters.UseVisualStyleBackColor = true;
            this.btnOpenSharedParameters.Click += new System.EventHandler(this.btnOpenSharedParameters_Click);
            // 
            // btnOpenTemporaryFiles
            // 
            this.btnOpenTemporaryFiles.Location = new System.Drawing.Point(6, 77);
            this.btnOpenTemporaryFiles.Name = "btnOpenTemporaryFiles";
            this.btnOpenTemporaryFiles.Size = new System.Drawing.Size(119, 23);
            this.btnOpenTemporaryFiles.TabIndex = 3;
            this.btnOpenTemporaryFiles.Text = "Temporary Files...";
            this.btnOpenTemporaryFiles.UseVisualStyleBackColor = true;
            this.btnOpenTemporaryFiles.Click += new System.EventHandler(this.btnOpenCalculationFiles_Click);
            // 
            // btnOpenUserSettings
            // 
            this.btnOpenUserSettings.Location = new System.Drawing.Point(6, 48);
            this.btnOpenUserSettings.Name = "btnOpenUserSettings";
            this.btnOpenUserSettings.Size = new System.Drawing.Size(120, 23);
            this.btnOpenUserSettings.TabIndex = 2;
            this.btnOpenUserSettings.Text = "User Settings...";
            this.btnOpenUserSettings.UseVisualStyleBackColor = true;
            this.btnOpenUserSettings.Click += new System.EventHandler(this.btnUserSettings_Click);
            // 
            // btnOpenProgramFiles
            // 
            this.btnOpenProgramFiles.Location = new System.Drawing.Point(6, 19);
            this.btnOpenProgramFiles.Name = "btnOpenProgramFiles";
            this.btnOpenProgramFiles.Size = new System.Drawing.Size(120, 23);
            this.btnOpenProgramFiles.TabIndex = 1;
            this.btnOpenProgramFiles.Text = "Program Files...";
            this.btnOpenProgramFiles.UseVisualStyleBackColor = true;
            this.btnOpenProgramFiles.Click += new System.EventHandler(this.btnOpenProgramFiles_Click);
            // 
            // grpDefaultFileLocations
            // 
            this.grpDefaultFileLocations.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.grpDefaultFileLocations.Controls.Add(this.txtDaylightingFolder);
            this.grpDefaultFileLocations.Controls.Add(this.Label2);
            this.grpDefaultFileLocations.Controls.Add(this.btnSpecifyDaylightingFolder);
            this.grpDefaultFileLocations.Controls.Add(this.txtTemporaryFolder);
            this.grpDefaultFileLocations.Controls.Add(this.Label1);
            this.grpDefaultFileLocations.Controls.Add(this.btnSpecifyCalculationFolder);
            this.grpDefaultFileLocations.Location = new System.Drawing.Point(6, 158);
            this.grpDefaultFileLocations.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.grpDefaultFileLocations.Name = "grpDefaultFileLocations";
            this.grpDefaultFileLocations.Size = new System.Drawing.Size(356, 144);
            this.grpDefaultFileLocations.TabIndex = 0;
            this.grpDefaultFileLocations.TabStop = false;
            this.grpDefaultFileLocations.Text = "Specify File Locations";
            // 
            // txtDaylightingFolder
            // 
            this.txtDaylightingFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtDaylightingFolder.BackColor = System.Drawing.SystemColors.Control;
            this.txtDaylightingFolder.Location = new System.Drawing.Point(6, 101);
            this.txtDaylightingFolder.Multiline = true;
            this.txtDaylightingFolder.Name = "txtDaylightingFolder";
            this.txtDaylightingFolder.ReadOnly = true;
            this.txtDaylightingFolder.Size = new System.Drawing.Size(320, 32);
            this.txtDaylightingFolder.TabIndex = 10;
            this.txtDaylightingFolder.Text = "C:\\Users\\user\\AppData\\Local\\Example Vendor\\ElumTools\\Calculations";
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.Location = new System.Drawing.Point(6, 85);
            this.Label2.Margin = new System.Windows.Forms.Padding(3, 12, 3, 0);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(83, 13);
            this.Label2.TabIndex = 12;
            this.Label2.Text = "Daylighting Files";
            // 
            // btnSpecifyDaylightingFolder
            // 
            this.btnSpecifyDaylightingFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSpecifyDaylightingFolder.Location = new System.Drawing.Point(324, 101);
            this.btnSpecifyDaylightingFolder.Name = "btnSpecifyDaylightingFolder";
            this.btnSpecifyDaylightingFolder.Size = new System.Drawing.Size(26, 32);
            this.btnSpecifyDaylightingFolder.TabIndex = 9;
            this.btnSpecifyDaylightingFolder.Text = "...";
            this.btnSpecifyDaylightingFolder.UseVisualStyleBackColor = true;
            this.btnSpecifyDaylightingFolder.Click += new System.EventHandler(this.btnSpecifyDaylightingFolder_Click);
            // 
            // txtTemporaryFolder
            // 
            this.txtTemporaryFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtTemporaryFolder.BackColor = System.Drawing.SystemColors.Control;
            this.txtTemporaryFolder.Location = new System.Drawing.Point(6, 38);
            this.txtTemporaryFolder.Multiline = true;
            this.txtTemporaryFolder.Name = "txtTemporaryFolder";
            this.txtTemporaryFolder.ReadOnly = true;
            this.txtTemporaryFolder.Size = new System.Drawing.Size(320, 32);
            this.txtTemporaryFolder.TabIndex = 4;
            this.txtTemporaryFolder.Text = "C:\\Users\\user\\AppData\\Local\\Example Vendor\\ElumTools\\Temporary";
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.Location = new System.Drawing.Point(6, 22);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(81, 13);
            this.Label1.TabIndex = 9;
            this.Label1.Text = "Temporary Files";
            // 
            // btnSpecifyCalculationFolder
            // 
            this.btnSpecifyCalculationFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSpecifyCalculationFolder.Location = new System.Drawing.Point(324, 38);
            this.btnSpecifyCalculationFolder.Name = "btnSpecifyCalculationFolder";
            this.btnSpecifyCalculationFolder.Size = new System.Drawing.Size(26, 32);
            this.btnSpecifyCalculationFolder.TabIndex = 8;
            this.btnSpecifyCalculationFolder.Text = "...";
            this.btnSpecifyCalculationFolder.UseVisualStyleBackColor = true;
            this.btnSpecifyCalculationFolder.Click += new System.EventHandler(this.btnSpecifyCalculationFolder_Click);
            // 
            // tabMiscellaneous
            // 
            this.tabMiscellaneous.BackColor = System.Drawing.SystemColors.Control;
            this.tabMiscellaneous.Controls.Add(this.grpAdvanced);
            this.tabMiscellaneous.Controls.Add(this.grpMiscellaneous);
            this.tabMiscellaneous.Location = new System.Drawing.Point(4, 22);
            this.tabMiscellaneous.Name = "tabMiscellaneous";
            this.tabMiscellaneous.Padding = new System.Windows.Forms.Padding(3);
            this.tabMiscellaneous.Size = new System.Drawing.Size(368, 491);
            this.tabMiscellaneous.TabIndex = 2;
            this.tabMiscellaneous.Text = "Miscellaneous";
            // 
            // grpAdvanced
            // 
            this.grpAdvanced.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.grpAdvanced.Controls.Add(this.chkAllowDowngrade);
            this.grpAdvanced.Controls.Add(this.chkDebug4);
            this.grpAdvanced.Controls.Add(this.chkDebug3);
            this.grpAdvanced.Controls.Add(this.chkDebug2);
            this.grpAdvanced.Controls.Add(this.chkDebug1);
            this.grpAdvanced.Controls.Add(this.chkShowTestCommands);
            this.grpAdvanced.Controls.Add(this.chkLegacyOpenGL);
            this.grpAdvanced.Location = new System.Drawing.Point(8, 352);
            this.grpAdvanced.Margin = new System.Windows.Forms.Padding(3, 6, 6, 3);
            this.grpAdvanced.Name = "grpAdvanced";
            this.grpAdvanced.Padding = new System.Windows.Forms.Padding(6);
            this.grpAdvanced.Size = new System.Drawing.Size(351, 133);
            this.grpAdvanced.TabIndex = 13;
            this.grpAdvanced.TabStop = false;
            this.grpAdvanced.Text = "Advanced";
            // 
            // chkAllowDowngrade
            // 
            this.chkAllowDowngrade.AutoSize = true;
            this.chkAllowDowngrade.Location = new System.Drawing.Point(9, 107);
            this.chkAllowDowngrade.Name = "chkAllowDowngrade";
            this.chkAllowDowngrade.Size = new System.Drawing.Size(109, 17);
            this.chkAllowDowngrade.TabIndex = 20;
            this.chkAllowDowngrade.Text = "Allow Downgrade";
            this.chkAllowDowngrade.UseVisualStyleBackColor = true;
            // 
            // chkDebug4
            // 
            this.chkDebug4.AutoSize = true;
            this.chkDebug4.CheckAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.chkDebug4.Location = new System.Drawing.Point(323, 93);
            this.chkDebug4.Margin = new System.Windows.Forms.Padding(1);
            this.chkDebug4.Name = "chkDebug4";
            this.chkDebug4.Size = new System.Drawing.Size(19, 31);
            this.chkDebug4.TabIndex = 19;
            this.chkDebug4.Text = "D";
            this.chkDebug4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkDebug4.UseVisualStyleBackColor = true;
            this.chkDebug4.Visible = false;
            // 
            // chkDebug3
            // 
            this.chkDebug3.AutoSize = true;
            this.chkDebug3.CheckAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.chkDebug3.Location = new System.Drawing.Point(303, 93);
            this.chkDebug3.Margin = new System.Windows.Forms.Padding(1);
            this.chkDebug3.Name = "chkDebug3";
            this.chkDebug3.Size = new System.Drawing.Size(18, 31);
            this.chkDebug3.TabIndex = 18;
            this.chkDebug3.Text = "C";
            this.chkDebug3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkDebug3.UseVisualStyleBackColor = true;
            this.chkDebug3.Visible = false;
            // 
            // chkDebug2
            // 
            this.chkDebug2.AutoSize = true;
            this.chkDebug2.CheckAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.chkDebug2.Location = new System.Drawing.Point(283, 93);
            this.chkDebug2.Margin = new System.Windows.Forms.Padding(1);
            this.chkDebug2.Name = "chkDebug2";
            this.chkDebug2.Size = new System.Drawing.Size(18, 31);
            this.chkDebug2.TabIndex = 17;
            this.chkDebug2.Text = "B";
            this.chkDebug2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkDebug2.UseVisualStyleBackColor = true;
            this.chkDebug2.Visible = false;
            // 
            // chkDebug1
            // 
            this.chkDebug1.AutoSize = true;
            this.chkDebug1.CheckAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.chkDebug1.Location = new System.Drawing.Point(263, 93);
            this.chkDebug1.Margin = new System.Windows.Forms.Padding(1);
            this.chkDebug1.Name = "chkDebug1";
            this.chkDebug1.Size = new System.Drawing.Size(18, 31);
            this.chkDebug1.TabIndex = 16;
            this.chkDebug1.Text = "A";
            this.chkDebug1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkDebug1.UseVisualStyleBackColor = true;
            this.chkDebug1.Visible = false;
            // 
            // chkShowTestCommands
            // 
            this.chkShowTestCommands.AutoSize = true;
            this.chkShowTestCommands.Location = new System.Drawing.Point(9, 84);
            this.chkShowTestCommands.Name = "chkShowTestCommands";
            this.chkShowTestCommands.Size = new System.Drawing.Size(154, 17);
            this.chkShowTestCommands.TabIndex = 3;
            this.chkShowTestCommands.Text = "Show Test Commands Tab";
            this.chkShowTestCommands.UseVisualStyleBackColor = true;
            this.chkShowTestCommands.Click += new System.EventHandler(this.chkShowTestCommands_Click);
            // 
            // chkLegacyOpenGL
            // 
            this.chkLegacyOpenGL.AutoSize = true;
            this.chkLegacyOpenGL.Location = new System.Drawing.Point(9, 22);
            this.chkLegacyOpenGL.Name = "chkLegacyOpenGL";
            this.chkLegacyOpenGL.Size = new System.Drawing.Size(126, 17);
            this.chkLegacyOpenGL.TabIndex = 4;
            this.chkLegacyOpenGL.Text = "Use Legacy OpenGL";
            this.chkLegacyOpenGL.UseVisualStyleBackColor = true;
            // 
            // grpMiscellaneous
            // 
            this.grpMiscellaneous.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.grpMiscellaneous.Controls.Add(this.cbxLanguage);
            this.grpMiscellaneous.Controls.Add(this.chkUseLocalHelp);
            this.grpMiscellaneous.Controls.Add(this.lblLanguage);
            this.grpMiscellaneous.Controls.Add(this.chkErrorReporting);
            this.grpMiscellaneous.Controls.Add(this.chkShowUpdateNotification);
            this.grpMiscellaneous.Location = new System.Drawing.Point(8, 9);
            this.grpMiscellaneous.Margin = new System.Windows.Forms.Padding(3, 6, 6, 3);
            this.grpMiscellaneous.Name = "grpMiscellaneous";
            this.grpMiscellaneous.Padding = new System.Windows.Forms.Padding(6);
            this.grpMiscellaneous.Size = new System.Drawing.Size(351, 129);
            this.grpMiscellaneous.TabIndex = 12;
            this.grpMiscellaneous.TabStop = false;
            this.grpMiscellaneous.Text = "Miscellaneous";
            // 
            // cbxLanguage
            // 
            this.cbxLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxLanguage.FormattingEnabled = true;
            this.cbxLanguage.Location = new System.Drawing.Point(70, 91);
            this.cbxLanguage.Name = "cbxLanguage";
            this.cbxLanguage.Size = new System.Drawing.Size(150, 21);
            this.cbxLanguage.TabIndex = 22;
            this.cbxLanguage.Visible = false;
            // 
            // chkUseLocalHelp
            // 
            this.chkUseLocalHelp.AutoSize = true;
            this.chkUseLocalHelp.Location = new System.Drawing.Point(9, 22);
            this.chkUseLocalHelp.Name = "chkUseLocalHelp";
            this.chkUseLocalHelp.Size = new System.Drawing.Size(135, 17);
            this.chkUseLocalHelp.TabIndex = 1;
            this.chkUseLocalHelp.Text = "Always Use Local Help";
            this.chkUseLocalHelp.UseVisualStyleBackColor = true;
            // 
            // lblLanguage
            // 
            this.lblLanguage.AutoSize = true;
            this.lblLanguage.Location = new System.Drawing.Point(9, 94);
            this.lblLanguage.Name = "lblLanguage";
            this.lblLanguage.Size = new System.Drawing.Size(55, 13);
            this.lblLanguage.TabIndex = 21;
            this.lblLanguage.Text = "Language";
            this.lblLanguage.Visible = false;
            // 
            // chkErrorReporting
            // 
            this.chkErrorReporting.AutoSize = true;
            this.chkErrorReporting.Checked = true;
            this.chkErrorReporting.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkErrorReporting.Location = new System.Drawing.Point(9, 45);
            this.chkErrorReporting.Name = "chkErrorReporting";
            this.chkErrorReporting.Size = new System.Drawing.Size(153, 17);
            this.chkErrorReporting.TabIndex = 0;
            this.chkErrorReporting.Text = "Automatically Report Errors";
            this.chkErrorReporting.UseVisualStyleBackColor = true;
            // 
            // chkShowUpdateNotification
            // 
            this.chkShowUpdateNotification.AutoSize = true;
            this.chkShowUpdateNotification.Checked = true;
            this.chkShowUpdateNotification.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowUpdateNotification.Location = new System.Drawing.Point(9, 68);
            this.chkShowUpdateNotification.Name = "chkShowUpdateNotification";
            this.chkShowUpdateNotification.Size = new System.Drawing.Size(193, 17);
            this.chkShowUpdateNotification.TabIndex = 2;
            this.chkShowUpdateNotification.Text = "Show Update Available Notification";
            this.chkShowUpdateNotification.UseVisualStyleBackColor = true;
            // 
            // btnResetToDefaults
            // 
            this.btnResetToDefaults.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnResetToDefaults.Location = new System.Drawing.Point(12, 527);
            this.btnResetToDefaults.Name = "btnResetToDefaults";
            this.btnResetToDefaults.Size = new System.Drawing.Size(100, 23);
            this.btnResetToDefaults.TabIndex = 4;
            this.btnResetToDefaults.Text = "Reset to Defaults";
            this.btnResetToDefaults.UseVisualStyleBackColor = true;
            this.btnResetToDefaults.Click += new System.EventHandler(this.btnResetToDefaults_Click);
            // 
            // Button1
            // 
            this.Button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Button1.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Button1.Location = new System.Drawing.Point(187, 527);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(75, 23);
            this.Button1.TabIndex = 0;
            this.Button1.Text = "Ok";
            this.Button1.UseVisualStyleBackColor = true;
            // 
            // Button2
            // 
            this.Button2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Button2.Location = new System.Drawing.Point(268, 527);
            this.Button2.Name = "Button2";
            this.Button2.Size = new System.Drawing.Size(75, 23);
            this.Button2.TabIndex = 1;
            this.Button2.Text = "Cancel";
            this.Button2.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            this.ValrefenHelpButton1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ValrefenHelpButton1.AutoSize = true;
            this.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
            this.ValrefenHelpButton1.Location = new System.Drawing.Point(349, 527);
            this.ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            this.ValrefenHelpButton1.ShowParentFormHelp = true;
            this.ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
            this.ValrefenHelpButton1.TabIndex = 5;
            // 
            // RepositoryItemCheckEditLeft
            // 
            this.RepositoryItemCheckEditLeft.AutoHeight = false;
            this.RepositoryItemCheckEditLeft.Caption = "";
            this.RepositoryItemCheckEditLeft.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near;
            this.RepositoryItemCheckEditLeft.Name = "RepositoryItemCheckEditLeft";
            // 
            // tabImportExport
            // 
            this.tabImportExport.Controls.Add(this.btnImportSettings);
            this.tabImportExport.Controls.Add(this.btnExportSettings);
            this.tabImportExport.Location = new System.Drawing.Point(4, 22);
            this.tabImportExport.Name = "tabImportExport";
            this.tabImportExport.Padding = new System.Windows.Forms.Padding(3);
            this.tabImportExport.Size = new System.Drawing.Size(368, 491);
            this.tabImportExport.TabIndex = 3;
            this.tabImportExport.Text = "Transfer";
            this.tabImportExport.UseVisualStyleBackColor = true;
            // 
            // btnImportSettings
            // 
            this.btnImportSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.btnImportSettings.Location = new System.Drawing.Point(20, 30);
            this.btnImportSettings.Name = "btnImportSettings";
            this.btnImportSettings.Size = new System.Drawing.Size(328, 40);
            this.btnImportSettings.TabIndex = 0;
            this.btnImportSettings.Text = "Import Settings";
            this.btnImportSettings.UseVisualStyleBackColor = true;
            this.btnImportSettings.Click += new System.EventHandler(this.btnImportSettings_Click);
            // 
            // btnExportSettings
            // 
            this.btnExportSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExportSettings.Location = new System.Drawing.Point(20, 80);
            this.btnExportSettings.Name = "btnExportSettings";
            this.btnExportSettings.Size = new System.Drawing.Size(328, 40);
            this.btnExportSettings.TabIndex = 1;
            this.btnExportSettings.Text = "Export Settings";
            this.btnExportSettings.UseVisualStyleBackColor = true;
            this.btnExportSettings.Click += new System.EventHandler(this.btnExportSettings_Click);
            // 
            // ApplicationSettingsForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(384, 562);
            this.Controls.Add(this.ValrefenHelpButton1);
            this.Controls.Add(this.btnResetToDefaults);
            this.Controls.Add(this.tabSettings);
            this.Controls.Add(this.Button2);
            this.Controls.Add(this.Button1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.MinimumSize = new System.Drawing.Size(400, 600);
            this.Name = "ApplicationSettingsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Settings";
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemRadioGroup1)).EndInit();
            this.tabSettings.ResumeLayout(false);
            this.tabCalculation.ResumeLayout(false);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.prpCalculation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BuiltInCategoryButtonEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.FontButtonEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ColorPickEdit1)).EndInit();
            this.tabFileSystem.ResumeLayout(false);
            this.grpFolderAccess.ResumeLayout(false);
            this.grpDefaultFileLocations.ResumeLayout(false);
            this.grpDefaultFileLocations.PerformLayout();
            this.tabMiscellaneous.ResumeLayout(false);
            this.grpAdvanced.ResumeLayout(false);
            this.grpAdvanced.PerformLayout();
            this.grpMiscellaneous.ResumeLayout(false);
            this.grpMiscellaneous.PerformLayout();
            this.tabImportExport.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEditLeft)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal System.Windows.Forms.Button btnOK;

        internal System.Windows.Forms.Button btnCancel;

        internal System.Windows.Forms.TabControl tabSettings;

        internal System.Windows.Forms.TabPage tabFileSystem;

        internal System.Windows.Forms.GroupBox grpDefaultFileLocations;

        internal System.Windows.Forms.TextBox txtTemporaryFolder;

        internal Button btnResetToDefaults;

        internal Button btnSpecifyCalculationFolder;

        internal Button btnOpenTemporaryFiles;

        internal Button btnOpenProgramFiles;

        internal GroupBox grpFolderAccess;
        internal Button btnOpenUserSettings;
        internal Label Label1;
        internal Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal Button Button1;
        internal Button Button2;
        internal TabPage tabMiscellaneous;
        internal CheckBox chkErrorReporting;
        internal CheckBox chkUseLocalHelp;
        internal DevExpress.XtraEditors.Repository.RepositoryItemRadioGroup RepositoryItemRadioGroup1;
        internal CheckBox chkShowUpdateNotification;
        internal Button btnOpenSharedParameters;
        internal TextBox txtDaylightingFolder;
        internal Label Label2;
        internal Button btnSpecifyDaylightingFolder;
        internal Button btnOpenDaylightingFiles;
        internal TabPage tabCalculation;
        internal SplitContainer SplitContainer1;
        internal PropertyGridControl prpCalculation;
        internal PropertyDescriptionControl PropertyDescriptionControl1;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit BuiltInCategoryButtonEdit;
        internal CheckBox chkShowTestCommands;
        internal CheckBox chkLegacyOpenGL;
        internal GroupBox grpAdvanced;
        internal GroupBox grpMiscellaneous;
        internal Button btnOpenLuminaireFamilies;
        internal CheckBox chkDebug4;
        internal CheckBox chkDebug3;
        internal CheckBox chkDebug2;
        internal CheckBox chkDebug1;
        internal CheckBox chkAllowDowngrade;
        internal Button btnOpenLicenseFiles;

        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit FontButtonEdit;
        internal DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit ColorPickEdit1;
        internal System.Windows.Forms.ComboBox cbxLanguage;
        internal System.Windows.Forms.Label lblLanguage;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit1;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEditLeft;
        internal System.Windows.Forms.TabPage tabImportExport;
        internal System.Windows.Forms.Button btnImportSettings;
        internal System.Windows.Forms.Button btnExportSettings;

        public ApplicationSettingsForm(Document document, ApplicationSettings settings, ExceptionSettings exceptionSettings, ValrefenSettingsProvider<ApplicationSettings> settingsProvider) : base(ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Settings))
        {
            InitializeComponent();

            Document = document;
            Settings = settings;
            ExceptionSettings = exceptionSettings;
            SettingsProvider = settingsProvider;
            Initialize();
        }

        private void Initialize()
        {
            Text = $"{ApplicationData.ProductNameId} Settings";

            Icon = Icon.FromHandle(Images.ApplicationSettingsCommand_Large.GetHicon());

            UpdateDataBindings();

            Initialized = true;
        }

        private void UpdateDataBindings()
        {
            ClearDataBindings();
            AddDataBindings();
        }

        private void ClearDataBindings()
        {
            chkErrorReporting.DataBindings.Clear();
            prpCalculation.SelectedObject = null;
            txtTemporaryFolder.DataBindings.Clear();
            txtDaylightingFolder.DataBindings.Clear();
            chkUseLocalHelp.DataBindings.Clear();
            chkShowUpdateNotification.DataBindings.Clear();
            cbxLanguage.DataBindings.Clear();
            chkLegacyOpenGL.DataBindings.Clear();
            chkShowTestCommands.DataBindings.Clear();
            chkAllowDowngrade.DataBindings.Clear();
            chkDebug1.DataBindings.Clear();
            chkDebug2.DataBindings.Clear();
            chkDebug3.DataBindings.Clear();
            chkDebug4.DataBindings.Clear();
        }

        /// <summary>
        /// The calculation settings grid edits the boolean mode categories and the calc points text
        /// style through their own dialogs (the button editors' handlers).
        /// </summary>
        private void InitializeControls()
        {
            if (prpCalculation.DefaultEditors.Any(e => e.Editor == BuiltInCategoryButtonEdit)) return;
            prpCalculation.DefaultEditors.Add(new DevExpress.XtraVerticalGrid.Rows.DefaultEditor(typeof(SpatialElementBooleanModeSettings), BuiltInCategoryButtonEdit));
            prpCalculation.DefaultEditors.Add(new DevExpress.XtraVerticalGrid.Rows.DefaultEditor(typeof(FontSettings), FontButtonEdit));
        }

        private void AddDataBindings()
        {
            chkErrorReporting.DataBindings.Add<CheckBox, bool, ExceptionSettings, bool>(x => x.Checked, ExceptionSettings, x => x.AutomaticallyReportExceptions);
            prpCalculation.SelectedObject = Settings.Calculation;
            prpCalculation.ExpandAllRows();
            prpCalculation.BestFit();
            InitializeControls();
            txtTemporaryFolder.DataBindings.Add<TextBox, string, FileSystemSettings, string>(x => x.Text, Settings.FileSystem, x => x.UserLocalTemporaryFolderPath);
            txtDaylightingFolder.DataBindings.Add<TextBox, string, FileSystemSettings, string>(x => x.Text, Settings.FileSystem, x => x.DaylightingDataFolderPath);
            chkUseLocalHelp.DataBindings.Add<CheckBox, bool, ApplicationSettings, bool>(x => x.Checked, Settings, x => x.UseLocalHelp);
            chkShowUpdateNotification.DataBindings.Add<CheckBox, bool, ApplicationSettings, bool>(x => x.Checked, Settings, x => x.ShowUpdateNotification);
            cbxLanguage.DataSource = Enum.GetValues(typeof(UILanguage));
            cbxLanguage.DataBindings.Add<ValrefenComboBox, object, ApplicationSettings, UILanguage>(x => x.SelectedItem, Settings, x => x.UILanguage);
            chkLegacyOpenGL.DataBindings.Add<CheckBox, bool, ApplicationSettings, bool>(x => x.Checked, Settings, x => x.LegacyOpenGL);
            chkShowTestCommands.DataBindings.Add<CheckBox, bool, ApplicationSettings, bool>(x => x.Checked, Settings, x => x.ShowTestCommands);
            chkAllowDowngrade.DataBindings.Add<CheckBox, bool, ApplicationSettings, bool>(x => x.Checked, Settings, x => x.AllowDowngrade);
        }

        private void btnResetToDefaults_Click(object sender, EventArgs e)
        {
            Settings = new ApplicationSettings();
            ExceptionSettings = new ExceptionSettings();
            UpdateDataBindings();
        }

        private void btnSpecifyCalculationFolder_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
            {
                folderBrowserDialog.SelectedPath = Settings.FileSystem.UserLocalTemporaryFolderPath;
                if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    Settings.FileSystem.UserLocalTemporaryFolderPath = folderBrowserDialog.SelectedPath;
                }
            }

            UpdateDataBindings();
        }

        private void btnSpecifyDaylightingFolder_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
            {
                folderBrowserDialog.SelectedPath = Settings.FileSystem.DaylightingDataFolderPath;
                if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    Settings.FileSystem.DaylightingDataFolderPath = folderBrowserDialog.SelectedPath;
                }
            }

            UpdateDataBindings();
        }

        private void btnOpenCalculationFiles_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", Settings.FileSystem.UserLocalTemporaryFolderPath);
        }

        private void btnOpenDaylightingFiles_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", Settings.FileSystem.DaylightingDataFolderPath);
        }

        private void btnUserSettings_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", ApplicationData.FileSystem.UserLocalApplicationSettingsFolder.FullName);
        }

        private void btnOpenProgramFiles_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", ApplicationData.ElumToolsProgramFilesFolder.FullName);
        }

        private void btnOpenSharedParameters_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", ApplicationData.SharedParametersFileInfo.Directory.FullName);
        }

        private void btnOpenLuminaireFamilies_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", ApplicationData.LuminaireFamiliesFolderPath);
        }

        private void btnOpenLicenseFiles_Click(object sender, EventArgs e)
        {
            Process.Start("Explorer.exe", ApplicationData.FileSystem.SharedLicensingFolder.FullName);
        }

        private void BuiltInCategoryButtonEdit_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            if (Document == null || Document.IsFamilyDocument)
            {
                MessageBox.Show("A project must be open/active to edit this setting.");
                return;
            }
            using (BooleanModeSettingsForm booleanModeSettingsForm = new BooleanModeSettingsForm(Document, Settings.Calculation.SpatialElements.BooleanMode))
            {
                booleanModeSettingsForm.ShowDialog();
            }
        }

        private void FontButtonEdit_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            using (FontDialog fontDialog = new FontDialog())
            using (Font initialFont = Settings.Calculation.ViewerDefaults.CalcPointsTextStyle.CreateDrawingFont())
            {
                fontDialog.ShowEffects = false;
                fontDialog.AllowScriptChange = false;
                fontDialog.Font = initialFont;
                fontDialog.MinSize = 10;
                fontDialog.MaxSize = 10;

                if (fontDialog.ShowDialog() == DialogResult.OK)
                    Settings.Calculation.ViewerDefaults.CalcPointsTextStyle = fontDialog.Font.FontSettings();
            }
        }

        private void chkShowTestCommands_Click(object sender, EventArgs e)
        {
            MessageBox.Show($"Show Test Commands:  {Settings.ShowTestCommands}{Environment.NewLine}{Environment.NewLine}Revit must be restarted for this change to take effect.");
        }

        private void btnExportSettings_Click(object sender, EventArgs e)
        {
            try
            {
                using (var saveFileDialog = new SaveFileDialog())
                {
                    saveFileDialog.Filter = ElumToolsSettingsManager.GetFilterString();
                    saveFileDialog.Title = "Export Settings File";
                    saveFileDialog.FileName = "elumtoolsettings" + ElumToolsSettingsManager.SettingsFileExtension;

                    if (saveFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        var filePath = saveFileDialog.FileName;
                        ElumToolsSettingsManager.ExportSettings(Settings, ExceptionSettings, filePath);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Failed to export settings: {ex.Message}", "Export Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnImportSettings_Click(object sender, EventArgs e)
        {
            try
            {
                using (var openFileDialog = new OpenFileDialog())
                {
                    openFileDialog.Filter = ElumToolsSettingsManager.GetFilterString();
                    openFileDialog.Title = "Import Settings File";

                    if (openFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        var filePath = openFileDialog.FileName;
                        var (importedSettings, importedExceptionSettings) = ElumToolsSettingsManager.ImportSettings(filePath);
                        
                        if (importedSettings != null)
                        {
                            Settings = importedSettings;
                        }
                        if (importedExceptionSettings != null)
                        {
                            ExceptionSettings = importedExceptionSettings;
                        }
                        
                        UpdateDataBindings();
                        MessageBox.Show("ElumTools Settings imported successfully.", "Import Successful", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Failed to import settings: {ex.Message}", "Import Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
