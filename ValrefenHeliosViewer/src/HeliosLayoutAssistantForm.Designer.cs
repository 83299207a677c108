using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using Microsoft.VisualBasic.CompilerServices;
using Valrefen.Core;
using Valrefen.UI;
using Valrefen.UI.OpenGL;

namespace Valrefen.HeliosViewer;

public partial class HeliosLayoutAssistantForm : ValrefenForm
{
    [DebuggerStepThrough]
    private void InitializeComponent()
    {
        this.components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Valrefen.HeliosViewer.HeliosLayoutAssistantForm));
        this.ToolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
        this.chkCenterGrid = new System.Windows.Forms.CheckBox();
        this.chkCenterGrid.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.chkApplyGrid = new System.Windows.Forms.CheckBox();
        this.chkApplyGrid.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.Label1 = new System.Windows.Forms.Label();
        this.Label2 = new System.Windows.Forms.Label();
        this.Label3 = new System.Windows.Forms.Label();
        this.Label4 = new System.Windows.Forms.Label();
        this.chkSpacingY = new System.Windows.Forms.CheckBox();
        this.chkSpacingY.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.chkCountY = new System.Windows.Forms.CheckBox();
        this.chkCountY.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.chkSpacingX = new System.Windows.Forms.CheckBox();
        this.chkSpacingX.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.chkCountX = new System.Windows.Forms.CheckBox();
        this.chkCountX.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtCountY = new ValrefenNumericTextbox();
        this.txtCountY.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtCountX = new ValrefenNumericTextbox();
        this.txtCountX.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtSpacingY = new ValrefenNumericTextbox();
        this.txtSpacingY.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtSpacingX = new ValrefenNumericTextbox();
        this.txtSpacingX.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtCalculatedLightingPowerDensity = new ValrefenNumericTextbox();
        this.txtDesiredLightingPowerDensity = new ValrefenNumericTextbox();
        this.txtDesiredLightingPowerDensity.ValueChanged += new System.EventHandler(this.txtDesiredLightingPowerDensity_ValueChanged);
        this.txtCalculatedLuminaireCount = new ValrefenNumericTextbox();
        this.txtDesiredLuminaireCount = new ValrefenNumericTextbox();
        this.txtDesiredLuminaireCount.ValueChanged += new System.EventHandler(this.txtDesiredLuminaireCount_ValueChanged);
        this.txtCalculatedAverage = new ValrefenNumericTextbox();
        this.txtDesiredAverage = new ValrefenNumericTextbox();
        this.txtDesiredAverage.ValueChanged += new System.EventHandler(this.txtDesiredIlluminance_ValueChanged);
        this.txtGridOffsetY = new ValrefenNumericTextbox();
        this.txtGridOffsetY.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtGridOffsetX = new ValrefenNumericTextbox();
        this.txtGridOffsetX.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtOffsetY = new ValrefenNumericTextbox();
        this.txtOffsetY.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtOffsetX = new ValrefenNumericTextbox();
        this.txtOffsetX.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtLayoutRotation = new ValrefenNumericTextbox();
        this.txtLayoutRotation.ValueChanged += new System.EventHandler(this.txtLayoutRotation_ValueChanged);
        this.txtBoundaryOffset = new ValrefenNumericTextbox();
        this.txtBoundaryOffset.ValueChanged += new System.EventHandler(this.txtBoundaryOffset_ValueChanged);
        this.txtGridSizeY = new ValrefenNumericTextbox();
        this.txtGridSizeY.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.txtGridSizeX = new ValrefenNumericTextbox();
        this.txtGridSizeX.ValueChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.labEstimated = new System.Windows.Forms.Label();
        this.labIlluminanceUnits = new System.Windows.Forms.Label();
        this.chkCalculatedLayout = new System.Windows.Forms.CheckBox();
        this.chkCalculatedLayout.CheckedChanged += new System.EventHandler(this.chkCalculatedLayout_CheckedChanged);
        this.chkEstimatedLayout2 = new System.Windows.Forms.CheckBox();
        this.chkEstimatedLayout2.CheckedChanged += new System.EventHandler(this.chkEstimatedLayout2_CheckedChanged);
        this.chkEstimatedLayout1 = new System.Windows.Forms.CheckBox();
        this.chkEstimatedLayout1.CheckedChanged += new System.EventHandler(this.chkEstimatedLayout1_CheckedChanged);
        this.chkEstimatedLayout0 = new System.Windows.Forms.CheckBox();
        this.chkEstimatedLayout0.CheckedChanged += new System.EventHandler(this.chkEstimatedLayout0_CheckedChanged);
        this.prgConfidence2 = new ProgressBarControl();
        this.prgConfidence2.Paint += new System.Windows.Forms.PaintEventHandler(this.ProgressBarControl_Paint);
        this.prgConfidence1 = new ProgressBarControl();
        this.prgConfidence1.Paint += new System.Windows.Forms.PaintEventHandler(this.ProgressBarControl_Paint);
        this.txtEstimatedLightingPowerDensity0 = new ValrefenNumericTextbox();
        this.txtEstimatedLuminaireCount0 = new ValrefenNumericTextbox();
        this.txtEstimatedAverage0 = new ValrefenNumericTextbox();
        this.labLightingPowerDensityUnits = new System.Windows.Forms.Label();
        this.Label12 = new System.Windows.Forms.Label();
        this.Label11 = new System.Windows.Forms.Label();
        this.lblIlluminationMetric = new System.Windows.Forms.Label();
        this.txtEstimatedLightingPowerDensity2 = new ValrefenNumericTextbox();
        this.txtEstimatedLuminaireCount2 = new ValrefenNumericTextbox();
        this.txtEstimatedAverage2 = new ValrefenNumericTextbox();
        this.txtEstimatedLightingPowerDensity1 = new ValrefenNumericTextbox();
        this.txtEstimatedLuminaireCount1 = new ValrefenNumericTextbox();
        this.txtEstimatedAverage1 = new ValrefenNumericTextbox();
        this.prgConfidence0 = new ProgressBarControl();
        this.prgConfidence0.Paint += new System.Windows.Forms.PaintEventHandler(this.ProgressBarControl_Paint);
        this.cbxHistory = new LookUpEdit();
        this.cbxHistory.EditValueChanged += new System.EventHandler(this.cbxHistory_EditValueChanged);
        this.btnCalculate = new Button();
        this.btnCalculate.Click += new System.EventHandler(this.btnCalculate_Click);
        this.txtLuminaireRotation = new ValrefenNumericTextbox();
        this.txtLuminaireRotation.ValueChanged += new System.EventHandler(this.txtLuminaireRotation_ValueChanged);
        this.cbxStagger = new ValrefenComboBox();
        this.cbxStagger.SelectedIndexChanged += new System.EventHandler(this.cbxStagger_SelectedIndexChanged);
        this.Label5 = new System.Windows.Forms.Label();
        this.txtMaskOffset = new ValrefenNumericTextbox();
        this.txtMaskOffset.ValueChanged += new System.EventHandler(this.txtMaskOffset_ValueChanged);
        this.chkOffsetY = new System.Windows.Forms.CheckBox();
        this.chkOffsetY.CheckedChanged += new System.EventHandler(this.chkOffsetY_CheckedChanged);
        this.chkOffsetX = new System.Windows.Forms.CheckBox();
        this.chkOffsetX.CheckedChanged += new System.EventHandler(this.chkOffsetX_CheckedChanged);
        this.labContinuous = new System.Windows.Forms.Label();
        this.chkContinuousX = new System.Windows.Forms.CheckBox();
        this.chkContinuousX.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.chkContinuousY = new System.Windows.Forms.CheckBox();
        this.chkContinuousY.CheckedChanged += new System.EventHandler(this.RectangularLayout_Changed);
        this.PictureBox3 = new System.Windows.Forms.PictureBox();
        this.PictureBox4 = new System.Windows.Forms.PictureBox();
        this.PictureBox1 = new System.Windows.Forms.PictureBox();
        this.PictureBox2 = new System.Windows.Forms.PictureBox();
        this.Label7 = new System.Windows.Forms.Label();
        this.Label8 = new System.Windows.Forms.Label();
        this.cbxEstimationDepth = new ValrefenComboBox();
        this.cbxCriterionMode = new ValrefenComboBox();
        this.ValrefenHelpButton1 = new ValrefenHelpButton();
        this.btnCancel = new Button();
        this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
        this.btnOK = new Button();
        this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
        this.tabViews = new DevExpress.XtraTab.XtraTabControl();
        this.tabLayout = new DevExpress.XtraTab.XtraTabPage();
        this.LayoutViewer = new Viewer();
        this.tabRender = new DevExpress.XtraTab.XtraTabPage();
        this.HeliosViewer1 = new HeliosViewer();
        this.HeliosViewer1.TitleChanged += new System.EventHandler(this.HeliosViewer1_TitleChanged);
        this.tabInitializing = new DevExpress.XtraTab.XtraTabPage();
        this.pnlInitializingParent = new System.Windows.Forms.Panel();
        this.pnlInitializingParent.SizeChanged += new System.EventHandler(this.pnlInitializingParent_SizeChanged);
        this.pnlInitializing = new System.Windows.Forms.Panel();
        this.prgProgressTotal2 = new ProgressBarControl();
        this.prgProgress2 = new ProgressBarControl();
        this.prgProgressTotal1 = new ProgressBarControl();
        this.prgProgress1 = new ProgressBarControl();
        this.lblInitializing = new System.Windows.Forms.Label();
        this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
        this.btnApply = new Button();
        this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
        this.AccordionContentContainer1 = new AccordionContentContainer();
        this.AccordionControlElement1 = new AccordionControlElement();
        this.grpSpecify = new AccordionControlElement();
        this.AccordionContentContainer2 = new AccordionContentContainer();
        this.AccordionControlElement3 = new AccordionControlElement();
        this.grpLayout = new AccordionControlElement();
        this.AccordionContentContainer3 = new AccordionContentContainer();
        this.AccordionControlElement5 = new AccordionControlElement();
        this.grpGrid = new AccordionControlElement();
        this.AccordionContentContainer4 = new AccordionContentContainer();
        this.AccordionControlElement7 = new AccordionControlElement();
        this.grpAdvanced = new AccordionControlElement();
        this.AccordionControl1 = new AccordionControl();
        this.AccordionControl1.ExpandStateChanged += new ExpandStateChangedEventHandler(this.AccordionControl1_Click);
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence2.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence1.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence0.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.cbxHistory.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox3)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox4)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.tabViews)).BeginInit();
        this.tabViews.SuspendLayout();
        this.tabLayout.SuspendLayout();
        this.tabRender.SuspendLayout();
        this.tabInitializing.SuspendLayout();
        this.pnlInitializingParent.SuspendLayout();
        this.pnlInitializing.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgressTotal2.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgress2.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgressTotal1.Properties)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgress1.Properties)).BeginInit();
        this.AccordionContentContainer1.SuspendLayout();
        this.AccordionContentContainer2.SuspendLayout();
        this.AccordionContentContainer3.SuspendLayout();
        this.AccordionContentContainer4.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.AccordionControl1)).BeginInit();
        this.AccordionControl1.SuspendLayout();
        this.SuspendLayout();
        // 
        // ToolStripSeparator9
        // 
        this.ToolStripSeparator9.Name = "ToolStripSeparator9";
        this.ToolStripSeparator9.Size = new System.Drawing.Size(6, 6);
        // 
        // chkCenterGrid
        // 
        this.chkCenterGrid.AutoSize = true;
        this.chkCenterGrid.BackColor = System.Drawing.Color.Transparent;
        this.chkCenterGrid.Location = new System.Drawing.Point(64, 6);
        this.chkCenterGrid.Name = "chkCenterGrid";
        this.chkCenterGrid.Size = new System.Drawing.Size(59, 17);
        this.chkCenterGrid.TabIndex = 51;
        this.chkCenterGrid.Text = "Center";
        this.chkCenterGrid.UseVisualStyleBackColor = false;
        // 
        // chkApplyGrid
        // 
        this.chkApplyGrid.AutoSize = true;
        this.chkApplyGrid.BackColor = System.Drawing.Color.Transparent;
        this.chkApplyGrid.Location = new System.Drawing.Point(6, 6);
        this.chkApplyGrid.Name = "chkApplyGrid";
        this.chkApplyGrid.Size = new System.Drawing.Size(53, 17);
        this.chkApplyGrid.TabIndex = 50;
        this.chkApplyGrid.Text = "Apply";
        this.chkApplyGrid.UseVisualStyleBackColor = false;
        // 
        // Label1
        // 
        this.Label1.AutoSize = true;
        this.Label1.BackColor = System.Drawing.Color.Transparent;
        this.Label1.Location = new System.Drawing.Point(6, 37);
        this.Label1.Name = "Label1";
        this.Label1.Size = new System.Drawing.Size(43, 13);
        this.Label1.TabIndex = 53;
        this.Label1.Text = "Desired";
        // 
        // Label2
        // 
        this.Label2.AutoSize = true;
        this.Label2.BackColor = System.Drawing.Color.Transparent;
        this.Label2.Location = new System.Drawing.Point(6, 63);
        this.Label2.Name = "Label2";
        this.Label2.Size = new System.Drawing.Size(57, 13);
        this.Label2.TabIndex = 54;
        this.Label2.Text = "Calculated";
        // 
        // Label3
        // 
        this.Label3.AutoSize = true;
        this.Label3.BackColor = System.Drawing.Color.Transparent;
        this.Label3.Location = new System.Drawing.Point(228, 6);
        this.Label3.Name = "Label3";
        this.Label3.Size = new System.Drawing.Size(33, 13);
        this.Label3.TabIndex = 60;
        this.Label3.Text = "Rows";
        // 
        // Label4
        // 
        this.Label4.AutoSize = true;
        this.Label4.BackColor = System.Drawing.Color.Transparent;
        this.Label4.Location = new System.Drawing.Point(124, 6);
        this.Label4.Name = "Label4";
        this.Label4.Size = new System.Drawing.Size(47, 13);
        this.Label4.TabIndex = 59;
        this.Label4.Text = "Columns";
        // 
        // chkSpacingY
        // 
        this.chkSpacingY.AutoSize = true;
        this.chkSpacingY.BackColor = System.Drawing.Color.Transparent;
        this.chkSpacingY.Location = new System.Drawing.Point(189, 51);
        this.chkSpacingY.Name = "chkSpacingY";
        this.chkSpacingY.Size = new System.Drawing.Size(15, 14);
        this.chkSpacingY.TabIndex = 36;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkSpacingY, "Specify Row Spacing");
        this.chkSpacingY.UseVisualStyleBackColor = true;
        // 
        // chkCountY
        // 
        this.chkCountY.AutoSize = true;
        this.chkCountY.BackColor = System.Drawing.Color.Transparent;
        this.chkCountY.Location = new System.Drawing.Point(189, 25);
        this.chkCountY.Name = "chkCountY";
        this.chkCountY.Size = new System.Drawing.Size(15, 14);
        this.chkCountY.TabIndex = 32;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkCountY, "Specify Row Quantity");
        this.chkCountY.UseVisualStyleBackColor = true;
        // 
        // chkSpacingX
        // 
        this.chkSpacingX.AutoSize = true;
        this.chkSpacingX.BackColor = System.Drawing.Color.Transparent;
        this.chkSpacingX.Location = new System.Drawing.Point(85, 51);
        this.chkSpacingX.Name = "chkSpacingX";
        this.chkSpacingX.Size = new System.Drawing.Size(15, 14);
        this.chkSpacingX.TabIndex = 34;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkSpacingX, "Specify Column Spacing");
        this.chkSpacingX.UseVisualStyleBackColor = true;
        // 
        // chkCountX
        // 
        this.chkCountX.AutoSize = true;
        this.chkCountX.BackColor = System.Drawing.Color.Transparent;
        this.chkCountX.Location = new System.Drawing.Point(85, 25);
        this.chkCountX.Name = "chkCountX";
        this.chkCountX.Size = new System.Drawing.Size(15, 14);
        this.chkCountX.TabIndex = 30;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkCountX, "Specify Column Quantity");
        this.chkCountX.UseVisualStyleBackColor = true;
        // 
        // txtCountY
        // 
        this.txtCountY.BackColor = System.Drawing.Color.Transparent;
        this.txtCountY.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtCountY.DisplayUnits = Core.Units.None;
        this.txtCountY.DisplayValue = 0.0;
        this.txtCountY.DisplayValueIncrement = 0.0;
        this.txtCountY.DpiAware = true;
        this.txtCountY.Expression = null;
        this.txtCountY.Format = "";
        this.txtCountY.HideText = false;
        this.txtCountY.Label = "Quantity";
        this.txtCountY.LabelBold = false;
        this.txtCountY.LabelChecked = false;
        this.txtCountY.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtCountY.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtCountY.LabelTooltip = "";
        this.txtCountY.LabelVisible = false;
        this.txtCountY.LabelWidth = 100;
        this.txtCountY.Location = new System.Drawing.Point(210, 22);
        this.txtCountY.MaximumValue = 0.0;
        this.txtCountY.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtCountY.MinimumValue = 0.0;
        this.txtCountY.Name = "txtCountY";
        this.txtCountY.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtCountY.Parameters")));
        this.txtCountY.Precision = 0;
        this.txtCountY.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtCountY.ReadOnly = false;
        this.txtCountY.ShowText = true;
        this.txtCountY.Size = new System.Drawing.Size(80, 20);
        this.txtCountY.TabIndex = 33;
        this.txtCountY.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtCountY.TextOverride = null;
        this.txtCountY.TextOverrideEnabled = false;
        this.txtCountY.UnitsVisible = true;
        this.txtCountY.UnitsWidth = 30;
        this.txtCountY.Value = 0.0;
        this.txtCountY.ValueBold = false;
        this.txtCountY.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtCountY.ValueUnits = Core.Units.None;
        this.txtCountY.ValueUpdateDelayInterval = 750;
        this.txtCountY.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtCountY.ValueVisible = true;
        this.txtCountY.ValueWidth = 50;
        this.txtCountY.Writeable = true;
        // 
        // txtCountX
        // 
        this.txtCountX.BackColor = System.Drawing.Color.Transparent;
        this.txtCountX.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtCountX.DisplayUnits = Core.Units.None;
        this.txtCountX.DisplayValue = 0.0;
        this.txtCountX.DisplayValueIncrement = 0.0;
        this.txtCountX.DpiAware = true;
        this.txtCountX.Expression = null;
        this.txtCountX.Format = "";
        this.txtCountX.HideText = false;
        this.txtCountX.Label = "Quantity";
        this.txtCountX.LabelBold = false;
        this.txtCountX.LabelChecked = false;
        this.txtCountX.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtCountX.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtCountX.LabelTooltip = "";
        this.txtCountX.LabelVisible = true;
        this.txtCountX.LabelWidth = 120;
        this.txtCountX.Location = new System.Drawing.Point(6, 22);
        this.txtCountX.MaximumValue = 0.0;
        this.txtCountX.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtCountX.MinimumValue = 0.0;
        this.txtCountX.Name = "txtCountX";
        this.txtCountX.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtCountX.Parameters")));
        this.txtCountX.Precision = 0;
        this.txtCountX.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtCountX.ReadOnly = false;
        this.txtCountX.ShowText = true;
        this.txtCountX.Size = new System.Drawing.Size(150, 20);
        this.txtCountX.TabIndex = 31;
        this.txtCountX.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtCountX.TextOverride = null;
        this.txtCountX.TextOverrideEnabled = false;
        this.txtCountX.UnitsVisible = false;
        this.txtCountX.UnitsWidth = 25;
        this.txtCountX.Value = 0.0;
        this.txtCountX.ValueBold = false;
        this.txtCountX.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtCountX.ValueUnits = Core.Units.None;
        this.txtCountX.ValueUpdateDelayInterval = 750;
        this.txtCountX.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtCountX.ValueVisible = true;
        this.txtCountX.ValueWidth = 50;
        this.txtCountX.Writeable = true;
        // 
        // txtSpacingY
        // 
        this.txtSpacingY.BackColor = System.Drawing.Color.Transparent;
        this.txtSpacingY.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtSpacingY.DisplayUnits = Core.Units.Meters;
        this.txtSpacingY.DisplayValue = 0.0;
        this.txtSpacingY.DisplayValueIncrement = 0.0;
        this.txtSpacingY.DpiAware = true;
        this.txtSpacingY.Expression = null;
        this.txtSpacingY.Format = "0.###";
        this.txtSpacingY.HideText = false;
        this.txtSpacingY.Label = "Spacing";
        this.txtSpacingY.LabelBold = false;
        this.txtSpacingY.LabelChecked = false;
        this.txtSpacingY.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtSpacingY.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtSpacingY.LabelTooltip = "";
        this.txtSpacingY.LabelVisible = false;
        this.txtSpacingY.LabelWidth = 100;
        this.txtSpacingY.Location = new System.Drawing.Point(210, 48);
        this.txtSpacingY.MaximumValue = 0.0;
        this.txtSpacingY.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtSpacingY.MinimumValue = 0.0;
        this.txtSpacingY.Name = "txtSpacingY";
        this.txtSpacingY.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtSpacingY.Parameters")));
        this.txtSpacingY.Precision = 2;
        this.txtSpacingY.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtSpacingY.ReadOnly = false;
        this.txtSpacingY.ShowText = true;
        this.txtSpacingY.Size = new System.Drawing.Size(80, 20);
        this.txtSpacingY.TabIndex = 37;
        this.txtSpacingY.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtSpacingY.TextOverride = null;
        this.txtSpacingY.TextOverrideEnabled = false;
        this.txtSpacingY.UnitsVisible = true;
        this.txtSpacingY.UnitsWidth = 30;
        this.txtSpacingY.Value = 0.0;
        this.txtSpacingY.ValueBold = false;
        this.txtSpacingY.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtSpacingY.ValueUnits = Core.Units.Feet;
        this.txtSpacingY.ValueUpdateDelayInterval = 750;
        this.txtSpacingY.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtSpacingY.ValueVisible = true;
        this.txtSpacingY.ValueWidth = 50;
        this.txtSpacingY.Writeable = true;
        // 
        // txtSpacingX
        // 
        this.txtSpacingX.BackColor = System.Drawing.Color.Transparent;
        this.txtSpacingX.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtSpacingX.DisplayUnits = Core.Units.Meters;
        this.txtSpacingX.DisplayValue = 0.0;
        this.txtSpacingX.DisplayValueIncrement = 0.0;
        this.txtSpacingX.DpiAware = true;
        this.txtSpacingX.Expression = null;
        this.txtSpacingX.Format = "0.###";
        this.txtSpacingX.HideText = false;
        this.txtSpacingX.Label = "Spacing";
        this.txtSpacingX.LabelBold = false;
        this.txtSpacingX.LabelChecked = false;
        this.txtSpacingX.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtSpacingX.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtSpacingX.LabelTooltip = "";
        this.txtSpacingX.LabelVisible = true;
        this.txtSpacingX.LabelWidth = 120;
        this.txtSpacingX.Location = new System.Drawing.Point(6, 48);
        this.txtSpacingX.MaximumValue = 0.0;
        this.txtSpacingX.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtSpacingX.MinimumValue = 0.0;
        this.txtSpacingX.Name = "txtSpacingX";
        this.txtSpacingX.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtSpacingX.Parameters")));
        this.txtSpacingX.Precision = 2;
        this.txtSpacingX.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtSpacingX.ReadOnly = false;
        this.txtSpacingX.ShowText = true;
        this.txtSpacingX.Size = new System.Drawing.Size(150, 20);
        this.txtSpacingX.TabIndex = 35;
        this.txtSpacingX.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtSpacingX.TextOverride = null;
        this.txtSpacingX.TextOverrideEnabled = false;
        this.txtSpacingX.UnitsVisible = false;
        this.txtSpacingX.UnitsWidth = 25;
        this.txtSpacingX.Value = 0.0;
        this.txtSpacingX.ValueBold = false;
        this.txtSpacingX.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtSpacingX.ValueUnits = Core.Units.Feet;
        this.txtSpacingX.ValueUpdateDelayInterval = 750;
        this.txtSpacingX.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtSpacingX.ValueVisible = true;
        this.txtSpacingX.ValueWidth = 50;
        this.txtSpacingX.Writeable = true;
        // 
        // txtCalculatedLightingPowerDensity
        // 
        this.txtCalculatedLightingPowerDensity.BackColor = System.Drawing.Color.Transparent;
        this.txtCalculatedLightingPowerDensity.BoundingMode = ValueBoundingMode.None;
        this.txtCalculatedLightingPowerDensity.DisplayUnits = Core.Units.WattsPerSquareMeter;
        this.txtCalculatedLightingPowerDensity.DisplayValue = 0.0;
        this.txtCalculatedLightingPowerDensity.DisplayValueIncrement = 0.0;
        this.txtCalculatedLightingPowerDensity.DpiAware = true;
        this.txtCalculatedLightingPowerDensity.Expression = null;
        this.txtCalculatedLightingPowerDensity.Format = "";
        this.txtCalculatedLightingPowerDensity.HideText = false;
        this.txtCalculatedLightingPowerDensity.Label = "LPD";
        this.txtCalculatedLightingPowerDensity.LabelBold = false;
        this.txtCalculatedLightingPowerDensity.LabelChecked = false;
        this.txtCalculatedLightingPowerDensity.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtCalculatedLightingPowerDensity.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtCalculatedLightingPowerDensity.LabelTooltip = "";
        this.txtCalculatedLightingPowerDensity.LabelVisible = false;
        this.txtCalculatedLightingPowerDensity.LabelWidth = 100;
        this.txtCalculatedLightingPowerDensity.Location = new System.Drawing.Point(218, 60);
        this.txtCalculatedLightingPowerDensity.MaximumValue = 0.0;
        this.txtCalculatedLightingPowerDensity.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtCalculatedLightingPowerDensity.MinimumValue = 0.0;
        this.txtCalculatedLightingPowerDensity.Name = "txtCalculatedLightingPowerDensity";
        this.txtCalculatedLightingPowerDensity.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtCalculatedLightingPowerDensity.Parameters")));
        this.txtCalculatedLightingPowerDensity.Precision = 2;
        this.txtCalculatedLightingPowerDensity.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
        this.txtCalculatedLightingPowerDensity.ReadOnly = true;
        this.txtCalculatedLightingPowerDensity.ShowText = true;
        this.txtCalculatedLightingPowerDensity.Size = new System.Drawing.Size(50, 20);
        this.txtCalculatedLightingPowerDensity.TabIndex = 8;
        this.txtCalculatedLightingPowerDensity.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtCalculatedLightingPowerDensity.TextOverride = null;
        this.txtCalculatedLightingPowerDensity.TextOverrideEnabled = false;
        this.txtCalculatedLightingPowerDensity.UnitsVisible = false;
        this.txtCalculatedLightingPowerDensity.UnitsWidth = 40;
        this.txtCalculatedLightingPowerDensity.Value = 0.0;
        this.txtCalculatedLightingPowerDensity.ValueBold = false;
        this.txtCalculatedLightingPowerDensity.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtCalculatedLightingPowerDensity.ValueUnits = Core.Units.WattsPerSquareFoot;
        this.txtCalculatedLightingPowerDensity.ValueUpdateDelayInterval = 1000;
        this.txtCalculatedLightingPowerDensity.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtCalculatedLightingPowerDensity.ValueVisible = true;
        this.txtCalculatedLightingPowerDensity.ValueWidth = 50;
        this.txtCalculatedLightingPowerDensity.Writeable = false;
        // 
        // txtDesiredLightingPowerDensity
        // 
        this.txtDesiredLightingPowerDensity.BackColor = System.Drawing.Color.Transparent;
        this.txtDesiredLightingPowerDensity.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtDesiredLightingPowerDensity.DisplayUnits = Core.Units.WattsPerSquareMeter;
        this.txtDesiredLightingPowerDensity.DisplayValue = 0.0;
        this.txtDesiredLightingPowerDensity.DisplayValueIncrement = 0.0;
        this.txtDesiredLightingPowerDensity.DpiAware = true;
        this.txtDesiredLightingPowerDensity.Expression = null;
        this.txtDesiredLightingPowerDensity.Format = "";
        this.txtDesiredLightingPowerDensity.HideText = false;
        this.txtDesiredLightingPowerDensity.Label = "LPD";
        this.txtDesiredLightingPowerDensity.LabelBold = false;
        this.txtDesiredLightingPowerDensity.LabelChecked = false;
        this.txtDesiredLightingPowerDensity.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtDesiredLightingPowerDensity.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtDesiredLightingPowerDensity.LabelTooltip = "";
        this.txtDesiredLightingPowerDensity.LabelVisible = false;
        this.txtDesiredLightingPowerDensity.LabelWidth = 100;
        this.txtDesiredLightingPowerDensity.Location = new System.Drawing.Point(218, 34);
        this.txtDesiredLightingPowerDensity.MaximumValue = 0.0;
        this.txtDesiredLightingPowerDensity.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtDesiredLightingPowerDensity.MinimumValue = 0.0;
        this.txtDesiredLightingPowerDensity.Name = "txtDesiredLightingPowerDensity";
        this.txtDesiredLightingPowerDensity.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtDesiredLightingPowerDensity.Parameters")));
        this.txtDesiredLightingPowerDensity.Precision = 2;
        this.txtDesiredLightingPowerDensity.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
        this.txtDesiredLightingPowerDensity.ReadOnly = false;
        this.txtDesiredLightingPowerDensity.ShowText = true;
        this.txtDesiredLightingPowerDensity.Size = new System.Drawing.Size(50, 20);
        this.txtDesiredLightingPowerDensity.TabIndex = 5;
        this.txtDesiredLightingPowerDensity.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtDesiredLightingPowerDensity.TextOverride = null;
        this.txtDesiredLightingPowerDensity.TextOverrideEnabled = false;
        this.txtDesiredLightingPowerDensity.UnitsVisible = false;
        this.txtDesiredLightingPowerDensity.UnitsWidth = 30;
        this.txtDesiredLightingPowerDensity.Value = 0.0;
        this.txtDesiredLightingPowerDensity.ValueBold = false;
        this.txtDesiredLightingPowerDensity.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtDesiredLightingPowerDensity.ValueUnits = Core.Units.WattsPerSquareFoot;
        this.txtDesiredLightingPowerDensity.ValueUpdateDelayInterval = 750;
        this.txtDesiredLightingPowerDensity.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtDesiredLightingPowerDensity.ValueVisible = true;
        this.txtDesiredLightingPowerDensity.ValueWidth = 50;
        this.txtDesiredLightingPowerDensity.Writeable = true;
        // 
        // txtCalculatedLuminaireCount
        // 
        this.txtCalculatedLuminaireCount.BackColor = System.Drawing.Color.Transparent;
        this.txtCalculatedLuminaireCount.BoundingMode = ValueBoundingMode.None;
        this.txtCalculatedLuminaireCount.DisplayUnits = Core.Units.None;
        this.txtCalculatedLuminaireCount.DisplayValue = 0.0;
        this.txtCalculatedLuminaireCount.DisplayValueIncrement = 0.0;
        this.txtCalculatedLuminaireCount.DpiAware = true;
        this.txtCalculatedLuminaireCount.Expression = null;
        this.txtCalculatedLuminaireCount.Format = "";
        this.txtCalculatedLuminaireCount.HideText = false;
        this.txtCalculatedLuminaireCount.Label = "# Luminaires";
        this.txtCalculatedLuminaireCount.LabelBold = false;
        this.txtCalculatedLuminaireCount.LabelChecked = false;
        this.txtCalculatedLuminaireCount.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtCalculatedLuminaireCount.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtCalculatedLuminaireCount.LabelTooltip = "";
        this.txtCalculatedLuminaireCount.LabelVisible = false;
        this.txtCalculatedLuminaireCount.LabelWidth = 100;
        this.txtCalculatedLuminaireCount.Location = new System.Drawing.Point(162, 60);
        this.txtCalculatedLuminaireCount.MaximumValue = 0.0;
        this.txtCalculatedLuminaireCount.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtCalculatedLuminaireCount.MinimumValue = 0.0;
        this.txtCalculatedLuminaireCount.Name = "txtCalculatedLuminaireCount";
        this.txtCalculatedLuminaireCount.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtCalculatedLuminaireCount.Parameters")));
        this.txtCalculatedLuminaireCount.Precision = 0;
        this.txtCalculatedLuminaireCount.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtCalculatedLuminaireCount.ReadOnly = true;
        this.txtCalculatedLuminaireCount.ShowText = true;
        this.txtCalculatedLuminaireCount.Size = new System.Drawing.Size(50, 20);
        this.txtCalculatedLuminaireCount.TabIndex = 7;
        this.txtCalculatedLuminaireCount.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtCalculatedLuminaireCount.TextOverride = null;
        this.txtCalculatedLuminaireCount.TextOverrideEnabled = false;
        this.txtCalculatedLuminaireCount.UnitsVisible = false;
        this.txtCalculatedLuminaireCount.UnitsWidth = 30;
        this.txtCalculatedLuminaireCount.Value = 0.0;
        this.txtCalculatedLuminaireCount.ValueBold = false;
        this.txtCalculatedLuminaireCount.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtCalculatedLuminaireCount.ValueUnits = Core.Units.None;
        this.txtCalculatedLuminaireCount.ValueUpdateDelayInterval = 1000;
        this.txtCalculatedLuminaireCount.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtCalculatedLuminaireCount.ValueVisible = true;
        this.txtCalculatedLuminaireCount.ValueWidth = 50;
        this.txtCalculatedLuminaireCount.Writeable = false;
        // 
        // txtDesiredLuminaireCount
        // 
        this.txtDesiredLuminaireCount.BackColor = System.Drawing.Color.Transparent;
        this.txtDesiredLuminaireCount.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtDesiredLuminaireCount.DisplayUnits = Core.Units.None;
        this.txtDesiredLuminaireCount.DisplayValue = 0.0;
        this.txtDesiredLuminaireCount.DisplayValueIncrement = 0.0;
        this.txtDesiredLuminaireCount.DpiAware = true;
        this.txtDesiredLuminaireCount.Expression = null;
        this.txtDesiredLuminaireCount.Format = "";
        this.txtDesiredLuminaireCount.HideText = false;
        this.txtDesiredLuminaireCount.Label = "# Luminaires";
        this.txtDesiredLuminaireCount.LabelBold = false;
        this.txtDesiredLuminaireCount.LabelChecked = false;
        this.txtDesiredLuminaireCount.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtDesiredLuminaireCount.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtDesiredLuminaireCount.LabelTooltip = "";
        this.txtDesiredLuminaireCount.LabelVisible = false;
        this.txtDesiredLuminaireCount.LabelWidth = 100;
        this.txtDesiredLuminaireCount.Location = new System.Drawing.Point(162, 34);
        this.txtDesiredLuminaireCount.MaximumValue = 0.0;
        this.txtDesiredLuminaireCount.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtDesiredLuminaireCount.MinimumValue = 0.0;
        this.txtDesiredLuminaireCount.Name = "txtDesiredLuminaireCount";
        this.txtDesiredLuminaireCount.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtDesiredLuminaireCount.Parameters")));
        this.txtDesiredLuminaireCount.Precision = 0;
        this.txtDesiredLuminaireCount.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtDesiredLuminaireCount.ReadOnly = false;
        this.txtDesiredLuminaireCount.ShowText = true;
        this.txtDesiredLuminaireCount.Size = new System.Drawing.Size(50, 20);
        this.txtDesiredLuminaireCount.TabIndex = 4;
        this.txtDesiredLuminaireCount.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtDesiredLuminaireCount.TextOverride = null;
        this.txtDesiredLuminaireCount.TextOverrideEnabled = false;
        this.txtDesiredLuminaireCount.UnitsVisible = false;
        this.txtDesiredLuminaireCount.UnitsWidth = 30;
        this.txtDesiredLuminaireCount.Value = 0.0;
        this.txtDesiredLuminaireCount.ValueBold = false;
        this.txtDesiredLuminaireCount.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtDesiredLuminaireCount.ValueUnits = Core.Units.None;
        this.txtDesiredLuminaireCount.ValueUpdateDelayInterval = 750;
        this.txtDesiredLuminaireCount.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtDesiredLuminaireCount.ValueVisible = true;
        this.txtDesiredLuminaireCount.ValueWidth = 50;
        this.txtDesiredLuminaireCount.Writeable = true;
        // 
        // txtCalculatedAverage
        // 
        this.txtCalculatedAverage.BackColor = System.Drawing.Color.Transparent;
        this.txtCalculatedAverage.BoundingMode = ValueBoundingMode.None;
        this.txtCalculatedAverage.DisplayUnits = Core.Units.Lux;
        this.txtCalculatedAverage.DisplayValue = 0.0;
        this.txtCalculatedAverage.DisplayValueIncrement = 0.0;
        this.txtCalculatedAverage.DpiAware = true;
        this.txtCalculatedAverage.Expression = null;
        this.txtCalculatedAverage.Format = "";
        this.txtCalculatedAverage.HideText = false;
        this.txtCalculatedAverage.Label = "Illuminance";
        this.txtCalculatedAverage.LabelBold = false;
        this.txtCalculatedAverage.LabelChecked = false;
        this.txtCalculatedAverage.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtCalculatedAverage.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtCalculatedAverage.LabelTooltip = "";
        this.txtCalculatedAverage.LabelVisible = false;
        this.txtCalculatedAverage.LabelWidth = 100;
        this.txtCalculatedAverage.Location = new System.Drawing.Point(106, 60);
        this.txtCalculatedAverage.MaximumValue = 0.0;
        this.txtCalculatedAverage.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtCalculatedAverage.MinimumValue = 0.0;
        this.txtCalculatedAverage.Name = "txtCalculatedAverage";
        this.txtCalculatedAverage.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtCalculatedAverage.Parameters")));
        this.txtCalculatedAverage.Precision = 2;
        this.txtCalculatedAverage.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtCalculatedAverage.ReadOnly = true;
        this.txtCalculatedAverage.ShowText = true;
        this.txtCalculatedAverage.Size = new System.Drawing.Size(50, 20);
        this.txtCalculatedAverage.TabIndex = 6;
        this.txtCalculatedAverage.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtCalculatedAverage.TextOverride = null;
        this.txtCalculatedAverage.TextOverrideEnabled = false;
        this.txtCalculatedAverage.UnitsVisible = false;
        this.txtCalculatedAverage.UnitsWidth = 30;
        this.txtCalculatedAverage.Value = 0.0;
        this.txtCalculatedAverage.ValueBold = false;
        this.txtCalculatedAverage.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtCalculatedAverage.ValueUnits = Core.Units.Lux;
        this.txtCalculatedAverage.ValueUpdateDelayInterval = 1000;
        this.txtCalculatedAverage.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtCalculatedAverage.ValueVisible = true;
        this.txtCalculatedAverage.ValueWidth = 50;
        this.txtCalculatedAverage.Writeable = false;
        // 
        // txtDesiredAverage
        // 
        this.txtDesiredAverage.BackColor = System.Drawing.Color.Transparent;
        this.txtDesiredAverage.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtDesiredAverage.DisplayUnits = Core.Units.Lux;
        this.txtDesiredAverage.DisplayValue = 0.0;
        this.txtDesiredAverage.DisplayValueIncrement = 0.0;
        this.txtDesiredAverage.DpiAware = true;
        this.txtDesiredAverage.Expression = null;
        this.txtDesiredAverage.Format = "";
        this.txtDesiredAverage.HideText = false;
        this.txtDesiredAverage.Label = "Illuminance";
        this.txtDesiredAverage.LabelBold = false;
        this.txtDesiredAverage.LabelChecked = false;
        this.txtDesiredAverage.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtDesiredAverage.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtDesiredAverage.LabelTooltip = "";
        this.txtDesiredAverage.LabelVisible = false;
        this.txtDesiredAverage.LabelWidth = 100;
        this.txtDesiredAverage.Location = new System.Drawing.Point(106, 34);
        this.txtDesiredAverage.MaximumValue = 0.0;
        this.txtDesiredAverage.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtDesiredAverage.MinimumValue = 0.0;
        this.txtDesiredAverage.Name = "txtDesiredAverage";
        this.txtDesiredAverage.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtDesiredAverage.Parameters")));
        this.txtDesiredAverage.Precision = 2;
        this.txtDesiredAverage.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtDesiredAverage.ReadOnly = false;
        this.txtDesiredAverage.ShowText = true;
        this.txtDesiredAverage.Size = new System.Drawing.Size(50, 20);
        this.txtDesiredAverage.TabIndex = 3;
        this.txtDesiredAverage.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtDesiredAverage.TextOverride = null;
        this.txtDesiredAverage.TextOverrideEnabled = false;
        this.txtDesiredAverage.UnitsVisible = false;
        this.txtDesiredAverage.UnitsWidth = 30;
        this.txtDesiredAverage.Value = 0.0;
        this.txtDesiredAverage.ValueBold = false;
        this.txtDesiredAverage.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtDesiredAverage.ValueUnits = Core.Units.Lux;
        this.txtDesiredAverage.ValueUpdateDelayInterval = 750;
        this.txtDesiredAverage.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtDesiredAverage.ValueVisible = true;
        this.txtDesiredAverage.ValueWidth = 50;
        this.txtDesiredAverage.Writeable = true;
        // 
        // txtGridOffsetY
        // 
        this.txtGridOffsetY.BackColor = System.Drawing.Color.Transparent;
        this.txtGridOffsetY.BoundingMode = ValueBoundingMode.None;
        this.txtGridOffsetY.DisplayUnits = Core.Units.Meters;
        this.txtGridOffsetY.DisplayValue = 0.0;
        this.txtGridOffsetY.DisplayValueIncrement = 0.0;
        this.txtGridOffsetY.DpiAware = true;
        this.txtGridOffsetY.Expression = null;
        this.txtGridOffsetY.Format = "0.###";
        this.txtGridOffsetY.HideText = false;
        this.txtGridOffsetY.Label = "Offset";
        this.txtGridOffsetY.LabelBold = false;
        this.txtGridOffsetY.LabelChecked = false;
        this.txtGridOffsetY.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtGridOffsetY.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtGridOffsetY.LabelTooltip = "";
        this.txtGridOffsetY.LabelVisible = false;
        this.txtGridOffsetY.LabelWidth = 100;
        this.txtGridOffsetY.Location = new System.Drawing.Point(210, 75);
        this.txtGridOffsetY.MaximumValue = 0.0;
        this.txtGridOffsetY.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtGridOffsetY.MinimumValue = 0.0;
        this.txtGridOffsetY.Name = "txtGridOffsetY";
        this.txtGridOffsetY.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridOffsetY.Parameters")));
        this.txtGridOffsetY.Precision = 2;
        this.txtGridOffsetY.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtGridOffsetY.ReadOnly = false;
        this.txtGridOffsetY.ShowText = true;
        this.txtGridOffsetY.Size = new System.Drawing.Size(80, 20);
        this.txtGridOffsetY.TabIndex = 55;
        this.txtGridOffsetY.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtGridOffsetY.TextOverride = null;
        this.txtGridOffsetY.TextOverrideEnabled = false;
        this.txtGridOffsetY.UnitsVisible = true;
        this.txtGridOffsetY.UnitsWidth = 30;
        this.txtGridOffsetY.Value = 0.0;
        this.txtGridOffsetY.ValueBold = false;
        this.txtGridOffsetY.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtGridOffsetY.ValueUnits = Core.Units.Feet;
        this.txtGridOffsetY.ValueUpdateDelayInterval = 750;
        this.txtGridOffsetY.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtGridOffsetY.ValueVisible = true;
        this.txtGridOffsetY.ValueWidth = 50;
        this.txtGridOffsetY.Writeable = true;
        // 
        // txtGridOffsetX
        // 
        this.txtGridOffsetX.BackColor = System.Drawing.Color.Transparent;
        this.txtGridOffsetX.BoundingMode = ValueBoundingMode.None;
        this.txtGridOffsetX.DisplayUnits = Core.Units.Meters;
        this.txtGridOffsetX.DisplayValue = 0.0;
        this.txtGridOffsetX.DisplayValueIncrement = 0.0;
        this.txtGridOffsetX.DpiAware = true;
        this.txtGridOffsetX.Expression = null;
        this.txtGridOffsetX.Format = "0.###";
        this.txtGridOffsetX.HideText = false;
        this.txtGridOffsetX.Label = "Offset";
        this.txtGridOffsetX.LabelBold = false;
        this.txtGridOffsetX.LabelChecked = false;
        this.txtGridOffsetX.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtGridOffsetX.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtGridOffsetX.LabelTooltip = "";
        this.txtGridOffsetX.LabelVisible = true;
        this.txtGridOffsetX.LabelWidth = 100;
        this.txtGridOffsetX.Location = new System.Drawing.Point(6, 75);
        this.txtGridOffsetX.MaximumValue = 0.0;
        this.txtGridOffsetX.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtGridOffsetX.MinimumValue = 0.0;
        this.txtGridOffsetX.Name = "txtGridOffsetX";
        this.txtGridOffsetX.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridOffsetX.Parameters")));
        this.txtGridOffsetX.Precision = 2;
        this.txtGridOffsetX.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtGridOffsetX.ReadOnly = false;
        this.txtGridOffsetX.ShowText = true;
        this.txtGridOffsetX.Size = new System.Drawing.Size(150, 20);
        this.txtGridOffsetX.TabIndex = 54;
        this.txtGridOffsetX.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtGridOffsetX.TextOverride = null;
        this.txtGridOffsetX.TextOverrideEnabled = false;
        this.txtGridOffsetX.UnitsVisible = false;
        this.txtGridOffsetX.UnitsWidth = 25;
        this.txtGridOffsetX.Value = 0.0;
        this.txtGridOffsetX.ValueBold = false;
        this.txtGridOffsetX.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtGridOffsetX.ValueUnits = Core.Units.Feet;
        this.txtGridOffsetX.ValueUpdateDelayInterval = 750;
        this.txtGridOffsetX.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtGridOffsetX.ValueVisible = true;
        this.txtGridOffsetX.ValueWidth = 50;
        this.txtGridOffsetX.Writeable = true;
        // 
        // txtOffsetY
        // 
        this.txtOffsetY.BackColor = System.Drawing.Color.Transparent;
        this.txtOffsetY.BoundingMode = ValueBoundingMode.None;
        this.txtOffsetY.DisplayUnits = Core.Units.Meters;
        this.txtOffsetY.DisplayValue = 0.0;
        this.txtOffsetY.DisplayValueIncrement = 0.0;
        this.txtOffsetY.DpiAware = true;
        this.txtOffsetY.Expression = null;
        this.txtOffsetY.Format = "0.###";
        this.txtOffsetY.HideText = false;
        this.txtOffsetY.Label = "Offset";
        this.txtOffsetY.LabelBold = false;
        this.txtOffsetY.LabelChecked = false;
        this.txtOffsetY.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtOffsetY.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtOffsetY.LabelTooltip = "";
        this.txtOffsetY.LabelVisible = false;
        this.txtOffsetY.LabelWidth = 100;
        this.txtOffsetY.Location = new System.Drawing.Point(210, 74);
        this.txtOffsetY.MaximumValue = 0.0;
        this.txtOffsetY.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtOffsetY.MinimumValue = 0.0;
        this.txtOffsetY.Name = "txtOffsetY";
        this.txtOffsetY.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtOffsetY.Parameters")));
        this.txtOffsetY.Precision = 2;
        this.txtOffsetY.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtOffsetY.ReadOnly = false;
        this.txtOffsetY.ShowText = true;
        this.txtOffsetY.Size = new System.Drawing.Size(80, 20);
        this.txtOffsetY.TabIndex = 65;
        this.txtOffsetY.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtOffsetY.TextOverride = null;
        this.txtOffsetY.TextOverrideEnabled = false;
        this.txtOffsetY.UnitsVisible = true;
        this.txtOffsetY.UnitsWidth = 30;
        this.txtOffsetY.Value = 0.0;
        this.txtOffsetY.ValueBold = false;
        this.txtOffsetY.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtOffsetY.ValueUnits = Core.Units.Feet;
        this.txtOffsetY.ValueUpdateDelayInterval = 750;
        this.txtOffsetY.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtOffsetY.ValueVisible = true;
        this.txtOffsetY.ValueWidth = 50;
        this.txtOffsetY.Writeable = true;
        // 
        // txtOffsetX
        // 
        this.txtOffsetX.BackColor = System.Drawing.Color.Transparent;
        this.txtOffsetX.BoundingMode = ValueBoundingMode.None;
        this.txtOffsetX.DisplayUnits = Core.Units.Meters;
        this.txtOffsetX.DisplayValue = 0.0;
        this.txtOffsetX.DisplayValueIncrement = 0.0;
        this.txtOffsetX.DpiAware = true;
        this.txtOffsetX.Expression = null;
        this.txtOffsetX.Format = "0.###";
        this.txtOffsetX.HideText = false;
        this.txtOffsetX.Label = "Layout Offset";
        this.txtOffsetX.LabelBold = false;
        this.txtOffsetX.LabelChecked = false;
        this.txtOffsetX.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtOffsetX.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtOffsetX.LabelTooltip = "";
        this.txtOffsetX.LabelVisible = true;
        this.txtOffsetX.LabelWidth = 120;
        this.txtOffsetX.Location = new System.Drawing.Point(6, 74);
        this.txtOffsetX.MaximumValue = 0.0;
        this.txtOffsetX.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtOffsetX.MinimumValue = 0.0;
        this.txtOffsetX.Name = "txtOffsetX";
        this.txtOffsetX.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtOffsetX.Parameters")));
        this.txtOffsetX.Precision = 2;
        this.txtOffsetX.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtOffsetX.ReadOnly = false;
        this.txtOffsetX.ShowText = true;
        this.txtOffsetX.Size = new System.Drawing.Size(150, 20);
        this.txtOffsetX.TabIndex = 64;
        this.txtOffsetX.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtOffsetX.TextOverride = null;
        this.txtOffsetX.TextOverrideEnabled = false;
        this.txtOffsetX.UnitsVisible = false;
        this.txtOffsetX.UnitsWidth = 30;
        this.txtOffsetX.Value = 0.0;
        this.txtOffsetX.ValueBold = false;
        this.txtOffsetX.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtOffsetX.ValueUnits = Core.Units.Feet;
        this.txtOffsetX.ValueUpdateDelayInterval = 750;
        this.txtOffsetX.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtOffsetX.ValueVisible = true;
        this.txtOffsetX.ValueWidth = 50;
        this.txtOffsetX.Writeable = true;
        // 
        // txtLayoutRotation
        // 
        this.txtLayoutRotation.BackColor = System.Drawing.Color.Transparent;
        this.txtLayoutRotation.BoundingMode = ValueBoundingMode.Angle;
        this.txtLayoutRotation.DisplayUnits = Core.Units.Degrees;
        this.txtLayoutRotation.DisplayValue = 0.0;
        this.txtLayoutRotation.DisplayValueIncrement = 0.0;
        this.txtLayoutRotation.DpiAware = true;
        this.txtLayoutRotation.Expression = null;
        this.txtLayoutRotation.Format = "0.###";
        this.txtLayoutRotation.HideText = false;
        this.txtLayoutRotation.Label = "Layout Rotation";
        this.txtLayoutRotation.LabelBold = false;
        this.txtLayoutRotation.LabelChecked = false;
        this.txtLayoutRotation.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtLayoutRotation.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtLayoutRotation.LabelTooltip = "";
        this.txtLayoutRotation.LabelVisible = true;
        this.txtLayoutRotation.LabelWidth = 204;
        this.txtLayoutRotation.Location = new System.Drawing.Point(6, 6);
        this.txtLayoutRotation.MaximumValue = 359.0;
        this.txtLayoutRotation.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtLayoutRotation.MinimumValue = -359.0;
        this.txtLayoutRotation.Name = "txtLayoutRotation";
        this.txtLayoutRotation.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtLayoutRotation.Parameters")));
        this.txtLayoutRotation.Precision = 2;
        this.txtLayoutRotation.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtLayoutRotation.ReadOnly = false;
        this.txtLayoutRotation.ShowText = true;
        this.txtLayoutRotation.Size = new System.Drawing.Size(284, 20);
        this.txtLayoutRotation.TabIndex = 61;
        this.txtLayoutRotation.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtLayoutRotation.TextOverride = null;
        this.txtLayoutRotation.TextOverrideEnabled = false;
        this.txtLayoutRotation.UnitsVisible = true;
        this.txtLayoutRotation.UnitsWidth = 30;
        this.txtLayoutRotation.Value = 0.0;
        this.txtLayoutRotation.ValueBold = false;
        this.txtLayoutRotation.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtLayoutRotation.ValueUnits = Core.Units.Degrees;
        this.txtLayoutRotation.ValueUpdateDelayInterval = 750;
        this.txtLayoutRotation.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtLayoutRotation.ValueVisible = true;
        this.txtLayoutRotation.ValueWidth = 50;
        this.txtLayoutRotation.Writeable = true;
        // 
        // txtBoundaryOffset
        // 
        this.txtBoundaryOffset.BackColor = System.Drawing.Color.Transparent;
        this.txtBoundaryOffset.BoundingMode = ValueBoundingMode.None;
        this.txtBoundaryOffset.DisplayUnits = Core.Units.Meters;
        this.txtBoundaryOffset.DisplayValue = 0.0;
        this.txtBoundaryOffset.DisplayValueIncrement = 0.0;
        this.txtBoundaryOffset.DpiAware = true;
        this.txtBoundaryOffset.Expression = null;
        this.txtBoundaryOffset.Format = "0.###";
        this.txtBoundaryOffset.HideText = false;
        this.txtBoundaryOffset.Label = "Boundary Offset";
        this.txtBoundaryOffset.LabelBold = false;
        this.txtBoundaryOffset.LabelChecked = false;
        this.txtBoundaryOffset.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtBoundaryOffset.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtBoundaryOffset.LabelTooltip = "";
        this.txtBoundaryOffset.LabelVisible = true;
        this.txtBoundaryOffset.LabelWidth = 204;
        this.txtBoundaryOffset.Location = new System.Drawing.Point(6, 58);
        this.txtBoundaryOffset.MaximumValue = 0.0;
        this.txtBoundaryOffset.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtBoundaryOffset.MinimumValue = 0.0;
        this.txtBoundaryOffset.Name = "txtBoundaryOffset";
        this.txtBoundaryOffset.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtBoundaryOffset.Parameters")));
        this.txtBoundaryOffset.Precision = 2;
        this.txtBoundaryOffset.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtBoundaryOffset.ReadOnly = false;
        this.txtBoundaryOffset.ShowText = true;
        this.txtBoundaryOffset.Size = new System.Drawing.Size(284, 20);
        this.txtBoundaryOffset.TabIndex = 63;
        this.txtBoundaryOffset.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtBoundaryOffset.TextOverride = null;
        this.txtBoundaryOffset.TextOverrideEnabled = false;
        this.txtBoundaryOffset.UnitsVisible = true;
        this.txtBoundaryOffset.UnitsWidth = 30;
        this.txtBoundaryOffset.Value = 0.0;
        this.txtBoundaryOffset.ValueBold = false;
        this.txtBoundaryOffset.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtBoundaryOffset.ValueUnits = Core.Units.Feet;
        this.txtBoundaryOffset.ValueUpdateDelayInterval = 750;
        this.txtBoundaryOffset.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtBoundaryOffset.ValueVisible = true;
        this.txtBoundaryOffset.ValueWidth = 50;
        this.txtBoundaryOffset.Writeable = true;
        // 
        // txtGridSizeY
        // 
        this.txtGridSizeY.BackColor = System.Drawing.Color.Transparent;
        this.txtGridSizeY.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtGridSizeY.DisplayUnits = Core.Units.Meters;
        this.txtGridSizeY.DisplayValue = 0.0;
        this.txtGridSizeY.DisplayValueIncrement = 0.0;
        this.txtGridSizeY.DpiAware = true;
        this.txtGridSizeY.Expression = null;
        this.txtGridSizeY.Format = "0.###";
        this.txtGridSizeY.HideText = false;
        this.txtGridSizeY.Label = "Size";
        this.txtGridSizeY.LabelBold = false;
        this.txtGridSizeY.LabelChecked = false;
        this.txtGridSizeY.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtGridSizeY.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtGridSizeY.LabelTooltip = "";
        this.txtGridSizeY.LabelVisible = false;
        this.txtGridSizeY.LabelWidth = 100;
        this.txtGridSizeY.Location = new System.Drawing.Point(210, 49);
        this.txtGridSizeY.MaximumValue = 0.0;
        this.txtGridSizeY.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtGridSizeY.MinimumValue = 0.0;
        this.txtGridSizeY.Name = "txtGridSizeY";
        this.txtGridSizeY.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridSizeY.Parameters")));
        this.txtGridSizeY.Precision = 2;
        this.txtGridSizeY.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtGridSizeY.ReadOnly = false;
        this.txtGridSizeY.ShowText = true;
        this.txtGridSizeY.Size = new System.Drawing.Size(80, 20);
        this.txtGridSizeY.TabIndex = 53;
        this.txtGridSizeY.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtGridSizeY.TextOverride = null;
        this.txtGridSizeY.TextOverrideEnabled = false;
        this.txtGridSizeY.UnitsVisible = true;
        this.txtGridSizeY.UnitsWidth = 30;
        this.txtGridSizeY.Value = 0.0;
        this.txtGridSizeY.ValueBold = false;
        this.txtGridSizeY.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtGridSizeY.ValueUnits = Core.Units.Feet;
        this.txtGridSizeY.ValueUpdateDelayInterval = 750;
        this.txtGridSizeY.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtGridSizeY.ValueVisible = true;
        this.txtGridSizeY.ValueWidth = 50;
        this.txtGridSizeY.Writeable = true;
        // 
        // txtGridSizeX
        // 
        this.txtGridSizeX.BackColor = System.Drawing.Color.Transparent;
        this.txtGridSizeX.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
        this.txtGridSizeX.DisplayUnits = Core.Units.Meters;
        this.txtGridSizeX.DisplayValue = 0.0;
        this.txtGridSizeX.DisplayValueIncrement = 0.0;
        this.txtGridSizeX.DpiAware = true;
        this.txtGridSizeX.Expression = null;
        this.txtGridSizeX.Format = "0.###";
        this.txtGridSizeX.HideText = false;
        this.txtGridSizeX.Label = "Size";
        this.txtGridSizeX.LabelBold = false;
        this.txtGridSizeX.LabelChecked = false;
        this.txtGridSizeX.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtGridSizeX.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtGridSizeX.LabelTooltip = "";
        this.txtGridSizeX.LabelVisible = true;
        this.txtGridSizeX.LabelWidth = 100;
        this.txtGridSizeX.Location = new System.Drawing.Point(6, 49);
        this.txtGridSizeX.MaximumValue = 0.0;
        this.txtGridSizeX.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtGridSizeX.MinimumValue = 0.0;
        this.txtGridSizeX.Name = "txtGridSizeX";
        this.txtGridSizeX.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridSizeX.Parameters")));
        this.txtGridSizeX.Precision = 2;
        this.txtGridSizeX.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtGridSizeX.ReadOnly = false;
        this.txtGridSizeX.ShowText = true;
        this.txtGridSizeX.Size = new System.Drawing.Size(150, 20);
        this.txtGridSizeX.TabIndex = 52;
        this.txtGridSizeX.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtGridSizeX.TextOverride = null;
        this.txtGridSizeX.TextOverrideEnabled = false;
        this.txtGridSizeX.UnitsVisible = false;
        this.txtGridSizeX.UnitsWidth = 25;
        this.txtGridSizeX.Value = 0.0;
        this.txtGridSizeX.ValueBold = false;
        this.txtGridSizeX.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtGridSizeX.ValueUnits = Core.Units.Feet;
        this.txtGridSizeX.ValueUpdateDelayInterval = 750;
        this.txtGridSizeX.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtGridSizeX.ValueVisible = true;
        this.txtGridSizeX.ValueWidth = 50;
        this.txtGridSizeX.Writeable = true;
        // 
        // labEstimated
        // 
        this.labEstimated.AutoSize = true;
        this.labEstimated.BackColor = System.Drawing.Color.Transparent;
        this.labEstimated.Location = new System.Drawing.Point(6, 101);
        this.labEstimated.Name = "labEstimated";
        this.labEstimated.Size = new System.Drawing.Size(54, 13);
        this.labEstimated.TabIndex = 84;
        this.labEstimated.Text = "Estimated";
        // 
        // labIlluminanceUnits
        // 
        this.labIlluminanceUnits.BackColor = System.Drawing.Color.Transparent;
        this.labIlluminanceUnits.ForeColor = System.Drawing.SystemColors.ControlText;
        this.labIlluminanceUnits.Location = new System.Drawing.Point(98, 18);
        this.labIlluminanceUnits.Name = "labIlluminanceUnits";
        this.labIlluminanceUnits.Size = new System.Drawing.Size(68, 13);
        this.labIlluminanceUnits.TabIndex = 111;
        this.labIlluminanceUnits.Text = "lx";
        this.labIlluminanceUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // chkCalculatedLayout
        // 
        this.chkCalculatedLayout.Appearance = System.Windows.Forms.Appearance.Button;
        this.chkCalculatedLayout.AutoSize = true;
        this.chkCalculatedLayout.Image = My.Resources.Resources.Layout;
        this.chkCalculatedLayout.Location = new System.Drawing.Point(274, 59);
        this.chkCalculatedLayout.Name = "chkCalculatedLayout";
        this.chkCalculatedLayout.Size = new System.Drawing.Size(22, 22);
        this.chkCalculatedLayout.TabIndex = 9;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkCalculatedLayout, "View Calculated Layout");
        this.chkCalculatedLayout.UseVisualStyleBackColor = true;
        // 
        // chkEstimatedLayout2
        // 
        this.chkEstimatedLayout2.Appearance = System.Windows.Forms.Appearance.Button;
        this.chkEstimatedLayout2.AutoSize = true;
        this.chkEstimatedLayout2.Image = My.Resources.Resources.Layout;
        this.chkEstimatedLayout2.Location = new System.Drawing.Point(274, 149);
        this.chkEstimatedLayout2.Name = "chkEstimatedLayout2";
        this.chkEstimatedLayout2.Size = new System.Drawing.Size(22, 22);
        this.chkEstimatedLayout2.TabIndex = 24;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkEstimatedLayout2, "View Estimated Layout");
        this.chkEstimatedLayout2.UseVisualStyleBackColor = true;
        // 
        // chkEstimatedLayout1
        // 
        this.chkEstimatedLayout1.Appearance = System.Windows.Forms.Appearance.Button;
        this.chkEstimatedLayout1.AutoSize = true;
        this.chkEstimatedLayout1.Image = My.Resources.Resources.Layout;
        this.chkEstimatedLayout1.Location = new System.Drawing.Point(274, 123);
        this.chkEstimatedLayout1.Name = "chkEstimatedLayout1";
        this.chkEstimatedLayout1.Size = new System.Drawing.Size(22, 22);
        this.chkEstimatedLayout1.TabIndex = 19;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkEstimatedLayout1, "View Estimated Layout");
        this.chkEstimatedLayout1.UseVisualStyleBackColor = true;
        // 
        // chkEstimatedLayout0
        // 
        this.chkEstimatedLayout0.Appearance = System.Windows.Forms.Appearance.Button;
        this.chkEstimatedLayout0.AutoSize = true;
        this.chkEstimatedLayout0.Image = My.Resources.Resources.Layout;
        this.chkEstimatedLayout0.Location = new System.Drawing.Point(274, 97);
        this.chkEstimatedLayout0.Name = "chkEstimatedLayout0";
        this.chkEstimatedLayout0.Size = new System.Drawing.Size(22, 22);
        this.chkEstimatedLayout0.TabIndex = 14;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkEstimatedLayout0, "View Estimated Layout");
        this.chkEstimatedLayout0.UseVisualStyleBackColor = true;
        // 
        // prgConfidence2
        // 
        this.prgConfidence2.EditValue = 100;
        this.prgConfidence2.Location = new System.Drawing.Point(82, 151);
        this.prgConfidence2.Name = "prgConfidence2";
        this.prgConfidence2.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
        this.prgConfidence2.Properties.Appearance.ForeColor = System.Drawing.SystemColors.ControlText;
        this.prgConfidence2.Properties.Appearance.ForeColor2 = System.Drawing.SystemColors.ControlText;
        this.prgConfidence2.Properties.BorderStyle = BorderStyles.NoBorder;
        this.prgConfidence2.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
        this.prgConfidence2.Properties.EndColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence2.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat;
        this.prgConfidence2.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgConfidence2.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgConfidence2.Properties.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence2.Properties.Step = 1;
        this.prgConfidence2.Size = new System.Drawing.Size(18, 18);
        this.prgConfidence2.TabIndex = 20;
        this.prgConfidence2.ToolTip = "Estimate Confidence";
        // 
        // prgConfidence1
        // 
        this.prgConfidence1.EditValue = 100;
        this.prgConfidence1.Location = new System.Drawing.Point(82, 125);
        this.prgConfidence1.Name = "prgConfidence1";
        this.prgConfidence1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
        this.prgConfidence1.Properties.Appearance.ForeColor = System.Drawing.SystemColors.ControlText;
        this.prgConfidence1.Properties.Appearance.ForeColor2 = System.Drawing.SystemColors.ControlText;
        this.prgConfidence1.Properties.BorderStyle = BorderStyles.NoBorder;
        this.prgConfidence1.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
        this.prgConfidence1.Properties.EndColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence1.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat;
        this.prgConfidence1.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgConfidence1.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgConfidence1.Properties.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence1.Properties.Step = 1;
        this.prgConfidence1.Size = new System.Drawing.Size(18, 18);
        this.prgConfidence1.TabIndex = 15;
        this.prgConfidence1.ToolTip = "Estimate Confidence";
        // 
        // txtEstimatedLightingPowerDensity0
        // 
        this.txtEstimatedLightingPowerDensity0.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLightingPowerDensity0.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLightingPowerDensity0.DisplayUnits = Core.Units.WattsPerSquareMeter;
        this.txtEstimatedLightingPowerDensity0.DisplayValue = 0.0;
        this.txtEstimatedLightingPowerDensity0.DisplayValueIncrement = 0.0;
        this.txtEstimatedLightingPowerDensity0.DpiAware = true;
        this.txtEstimatedLightingPowerDensity0.Expression = null;
        this.txtEstimatedLightingPowerDensity0.Format = "";
        this.txtEstimatedLightingPowerDensity0.HideText = false;
        this.txtEstimatedLightingPowerDensity0.Label = "LPD";
        this.txtEstimatedLightingPowerDensity0.LabelBold = false;
        this.txtEstimatedLightingPowerDensity0.LabelChecked = false;
        this.txtEstimatedLightingPowerDensity0.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLightingPowerDensity0.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLightingPowerDensity0.LabelTooltip = "";
        this.txtEstimatedLightingPowerDensity0.LabelVisible = false;
        this.txtEstimatedLightingPowerDensity0.LabelWidth = 100;
        this.txtEstimatedLightingPowerDensity0.Location = new System.Drawing.Point(218, 98);
        this.txtEstimatedLightingPowerDensity0.MaximumValue = 0.0;
        this.txtEstimatedLightingPowerDensity0.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity0.MinimumValue = 0.0;
        this.txtEstimatedLightingPowerDensity0.Name = "txtEstimatedLightingPowerDensity0";
        this.txtEstimatedLightingPowerDensity0.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLightingPowerDensity0.Parameters")));
        this.txtEstimatedLightingPowerDensity0.Precision = 2;
        this.txtEstimatedLightingPowerDensity0.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
        this.txtEstimatedLightingPowerDensity0.ReadOnly = true;
        this.txtEstimatedLightingPowerDensity0.ShowText = true;
        this.txtEstimatedLightingPowerDensity0.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity0.TabIndex = 13;
        this.txtEstimatedLightingPowerDensity0.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLightingPowerDensity0.TextOverride = null;
        this.txtEstimatedLightingPowerDensity0.TextOverrideEnabled = false;
        this.txtEstimatedLightingPowerDensity0.UnitsVisible = false;
        this.txtEstimatedLightingPowerDensity0.UnitsWidth = 30;
        this.txtEstimatedLightingPowerDensity0.Value = 0.0;
        this.txtEstimatedLightingPowerDensity0.ValueBold = false;
        this.txtEstimatedLightingPowerDensity0.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLightingPowerDensity0.ValueUnits = Core.Units.WattsPerSquareFoot;
        this.txtEstimatedLightingPowerDensity0.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLightingPowerDensity0.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLightingPowerDensity0.ValueVisible = true;
        this.txtEstimatedLightingPowerDensity0.ValueWidth = 50;
        this.txtEstimatedLightingPowerDensity0.Writeable = false;
        // 
        // txtEstimatedLuminaireCount0
        // 
        this.txtEstimatedLuminaireCount0.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLuminaireCount0.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLuminaireCount0.DisplayUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount0.DisplayValue = 0.0;
        this.txtEstimatedLuminaireCount0.DisplayValueIncrement = 0.0;
        this.txtEstimatedLuminaireCount0.DpiAware = true;
        this.txtEstimatedLuminaireCount0.Expression = null;
        this.txtEstimatedLuminaireCount0.Format = "";
        this.txtEstimatedLuminaireCount0.HideText = false;
        this.txtEstimatedLuminaireCount0.Label = "# Luminaires";
        this.txtEstimatedLuminaireCount0.LabelBold = false;
        this.txtEstimatedLuminaireCount0.LabelChecked = false;
        this.txtEstimatedLuminaireCount0.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLuminaireCount0.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLuminaireCount0.LabelTooltip = "";
        this.txtEstimatedLuminaireCount0.LabelVisible = false;
        this.txtEstimatedLuminaireCount0.LabelWidth = 100;
        this.txtEstimatedLuminaireCount0.Location = new System.Drawing.Point(162, 98);
        this.txtEstimatedLuminaireCount0.MaximumValue = 0.0;
        this.txtEstimatedLuminaireCount0.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount0.MinimumValue = 0.0;
        this.txtEstimatedLuminaireCount0.Name = "txtEstimatedLuminaireCount0";
        this.txtEstimatedLuminaireCount0.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLuminaireCount0.Parameters")));
        this.txtEstimatedLuminaireCount0.Precision = 0;
        this.txtEstimatedLuminaireCount0.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedLuminaireCount0.ReadOnly = true;
        this.txtEstimatedLuminaireCount0.ShowText = true;
        this.txtEstimatedLuminaireCount0.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount0.TabIndex = 12;
        this.txtEstimatedLuminaireCount0.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLuminaireCount0.TextOverride = null;
        this.txtEstimatedLuminaireCount0.TextOverrideEnabled = false;
        this.txtEstimatedLuminaireCount0.UnitsVisible = false;
        this.txtEstimatedLuminaireCount0.UnitsWidth = 30;
        this.txtEstimatedLuminaireCount0.Value = 0.0;
        this.txtEstimatedLuminaireCount0.ValueBold = false;
        this.txtEstimatedLuminaireCount0.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLuminaireCount0.ValueUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount0.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLuminaireCount0.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLuminaireCount0.ValueVisible = true;
        this.txtEstimatedLuminaireCount0.ValueWidth = 50;
        this.txtEstimatedLuminaireCount0.Writeable = false;
        // 
        // txtEstimatedAverage0
        // 
        this.txtEstimatedAverage0.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedAverage0.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedAverage0.DisplayUnits = Core.Units.Lux;
        this.txtEstimatedAverage0.DisplayValue = 0.0;
        this.txtEstimatedAverage0.DisplayValueIncrement = 0.0;
        this.txtEstimatedAverage0.DpiAware = true;
        this.txtEstimatedAverage0.Expression = null;
        this.txtEstimatedAverage0.Format = "";
        this.txtEstimatedAverage0.HideText = false;
        this.txtEstimatedAverage0.Label = "Illuminance";
        this.txtEstimatedAverage0.LabelBold = false;
        this.txtEstimatedAverage0.LabelChecked = false;
        this.txtEstimatedAverage0.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedAverage0.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedAverage0.LabelTooltip = "";
        this.txtEstimatedAverage0.LabelVisible = false;
        this.txtEstimatedAverage0.LabelWidth = 100;
        this.txtEstimatedAverage0.Location = new System.Drawing.Point(106, 98);
        this.txtEstimatedAverage0.MaximumValue = 0.0;
        this.txtEstimatedAverage0.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage0.MinimumValue = 0.0;
        this.txtEstimatedAverage0.Name = "txtEstimatedAverage0";
        this.txtEstimatedAverage0.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedAverage0.Parameters")));
        this.txtEstimatedAverage0.Precision = 2;
        this.txtEstimatedAverage0.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedAverage0.ReadOnly = true;
        this.txtEstimatedAverage0.ShowText = true;
        this.txtEstimatedAverage0.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage0.TabIndex = 11;
        this.txtEstimatedAverage0.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedAverage0.TextOverride = null;
        this.txtEstimatedAverage0.TextOverrideEnabled = false;
        this.txtEstimatedAverage0.UnitsVisible = false;
        this.txtEstimatedAverage0.UnitsWidth = 30;
        this.txtEstimatedAverage0.Value = 0.0;
        this.txtEstimatedAverage0.ValueBold = false;
        this.txtEstimatedAverage0.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedAverage0.ValueUnits = Core.Units.Lux;
        this.txtEstimatedAverage0.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedAverage0.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedAverage0.ValueVisible = true;
        this.txtEstimatedAverage0.ValueWidth = 50;
        this.txtEstimatedAverage0.Writeable = false;
        // 
        // labLightingPowerDensityUnits
        // 
        this.labLightingPowerDensityUnits.BackColor = System.Drawing.Color.Transparent;
        this.labLightingPowerDensityUnits.ForeColor = System.Drawing.SystemColors.ControlText;
        this.labLightingPowerDensityUnits.Location = new System.Drawing.Point(218, 18);
        this.labLightingPowerDensityUnits.Name = "labLightingPowerDensityUnits";
        this.labLightingPowerDensityUnits.Size = new System.Drawing.Size(50, 13);
        this.labLightingPowerDensityUnits.TabIndex = 113;
        this.labLightingPowerDensityUnits.Text = "W/m²";
        this.labLightingPowerDensityUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // Label12
        // 
        this.Label12.AutoSize = true;
        this.Label12.BackColor = System.Drawing.Color.Transparent;
        this.Label12.Location = new System.Drawing.Point(229, 3);
        this.Label12.Name = "Label12";
        this.Label12.Size = new System.Drawing.Size(25, 13);
        this.Label12.TabIndex = 107;
        this.Label12.Text = "LPD";
        this.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // Label11
        // 
        this.Label11.AutoSize = true;
        this.Label11.BackColor = System.Drawing.Color.Transparent;
        this.Label11.Location = new System.Drawing.Point(169, 3);
        this.Label11.Name = "Label11";
        this.Label11.Size = new System.Drawing.Size(37, 13);
        this.Label11.TabIndex = 106;
        this.Label11.Text = "# Lum";
        this.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // lblIlluminationMetric
        // 
        this.lblIlluminationMetric.BackColor = System.Drawing.Color.Transparent;
        this.lblIlluminationMetric.Location = new System.Drawing.Point(101, 3);
        this.lblIlluminationMetric.Name = "lblIlluminationMetric";
        this.lblIlluminationMetric.Size = new System.Drawing.Size(62, 15);
        this.lblIlluminationMetric.TabIndex = 105;
        this.lblIlluminationMetric.Text = "Illuminance";
        this.lblIlluminationMetric.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // txtEstimatedLightingPowerDensity2
        // 
        this.txtEstimatedLightingPowerDensity2.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLightingPowerDensity2.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLightingPowerDensity2.DisplayUnits = Core.Units.WattsPerSquareMeter;
        this.txtEstimatedLightingPowerDensity2.DisplayValue = 0.0;
        this.txtEstimatedLightingPowerDensity2.DisplayValueIncrement = 0.0;
        this.txtEstimatedLightingPowerDensity2.DpiAware = true;
        this.txtEstimatedLightingPowerDensity2.Expression = null;
        this.txtEstimatedLightingPowerDensity2.Format = "";
        this.txtEstimatedLightingPowerDensity2.HideText = false;
        this.txtEstimatedLightingPowerDensity2.Label = "LPD";
        this.txtEstimatedLightingPowerDensity2.LabelBold = false;
        this.txtEstimatedLightingPowerDensity2.LabelChecked = false;
        this.txtEstimatedLightingPowerDensity2.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLightingPowerDensity2.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLightingPowerDensity2.LabelTooltip = "";
        this.txtEstimatedLightingPowerDensity2.LabelVisible = false;
        this.txtEstimatedLightingPowerDensity2.LabelWidth = 100;
        this.txtEstimatedLightingPowerDensity2.Location = new System.Drawing.Point(218, 150);
        this.txtEstimatedLightingPowerDensity2.MaximumValue = 0.0;
        this.txtEstimatedLightingPowerDensity2.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity2.MinimumValue = 0.0;
        this.txtEstimatedLightingPowerDensity2.Name = "txtEstimatedLightingPowerDensity2";
        this.txtEstimatedLightingPowerDensity2.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLightingPowerDensity2.Parameters")));
        this.txtEstimatedLightingPowerDensity2.Precision = 2;
        this.txtEstimatedLightingPowerDensity2.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
        this.txtEstimatedLightingPowerDensity2.ReadOnly = true;
        this.txtEstimatedLightingPowerDensity2.ShowText = true;
        this.txtEstimatedLightingPowerDensity2.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity2.TabIndex = 23;
        this.txtEstimatedLightingPowerDensity2.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLightingPowerDensity2.TextOverride = null;
        this.txtEstimatedLightingPowerDensity2.TextOverrideEnabled = false;
        this.txtEstimatedLightingPowerDensity2.UnitsVisible = false;
        this.txtEstimatedLightingPowerDensity2.UnitsWidth = 30;
        this.txtEstimatedLightingPowerDensity2.Value = 0.0;
        this.txtEstimatedLightingPowerDensity2.ValueBold = false;
        this.txtEstimatedLightingPowerDensity2.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLightingPowerDensity2.ValueUnits = Core.Units.WattsPerSquareFoot;
        this.txtEstimatedLightingPowerDensity2.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLightingPowerDensity2.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLightingPowerDensity2.ValueVisible = true;
        this.txtEstimatedLightingPowerDensity2.ValueWidth = 50;
        this.txtEstimatedLightingPowerDensity2.Writeable = false;
        // 
        // txtEstimatedLuminaireCount2
        // 
        this.txtEstimatedLuminaireCount2.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLuminaireCount2.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLuminaireCount2.DisplayUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount2.DisplayValue = 0.0;
        this.txtEstimatedLuminaireCount2.DisplayValueIncrement = 0.0;
        this.txtEstimatedLuminaireCount2.DpiAware = true;
        this.txtEstimatedLuminaireCount2.Expression = null;
        this.txtEstimatedLuminaireCount2.Format = "";
        this.txtEstimatedLuminaireCount2.HideText = false;
        this.txtEstimatedLuminaireCount2.Label = "# Luminaires";
        this.txtEstimatedLuminaireCount2.LabelBold = false;
        this.txtEstimatedLuminaireCount2.LabelChecked = false;
        this.txtEstimatedLuminaireCount2.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLuminaireCount2.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLuminaireCount2.LabelTooltip = "";
        this.txtEstimatedLuminaireCount2.LabelVisible = false;
        this.txtEstimatedLuminaireCount2.LabelWidth = 100;
        this.txtEstimatedLuminaireCount2.Location = new System.Drawing.Point(162, 150);
        this.txtEstimatedLuminaireCount2.MaximumValue = 0.0;
        this.txtEstimatedLuminaireCount2.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount2.MinimumValue = 0.0;
        this.txtEstimatedLuminaireCount2.Name = "txtEstimatedLuminaireCount2";
        this.txtEstimatedLuminaireCount2.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLuminaireCount2.Parameters")));
        this.txtEstimatedLuminaireCount2.Precision = 0;
        this.txtEstimatedLuminaireCount2.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedLuminaireCount2.ReadOnly = true;
        this.txtEstimatedLuminaireCount2.ShowText = true;
        this.txtEstimatedLuminaireCount2.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount2.TabIndex = 22;
        this.txtEstimatedLuminaireCount2.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLuminaireCount2.TextOverride = null;
        this.txtEstimatedLuminaireCount2.TextOverrideEnabled = false;
        this.txtEstimatedLuminaireCount2.UnitsVisible = false;
        this.txtEstimatedLuminaireCount2.UnitsWidth = 30;
        this.txtEstimatedLuminaireCount2.Value = 0.0;
        this.txtEstimatedLuminaireCount2.ValueBold = false;
        this.txtEstimatedLuminaireCount2.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLuminaireCount2.ValueUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount2.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLuminaireCount2.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLuminaireCount2.ValueVisible = true;
        this.txtEstimatedLuminaireCount2.ValueWidth = 50;
        this.txtEstimatedLuminaireCount2.Writeable = false;
        // 
        // txtEstimatedAverage2
        // 
        this.txtEstimatedAverage2.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedAverage2.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedAverage2.DisplayUnits = Core.Units.Lux;
        this.txtEstimatedAverage2.DisplayValue = 0.0;
        this.txtEstimatedAverage2.DisplayValueIncrement = 0.0;
        this.txtEstimatedAverage2.DpiAware = true;
        this.txtEstimatedAverage2.Expression = null;
        this.txtEstimatedAverage2.Format = "";
        this.txtEstimatedAverage2.HideText = false;
        this.txtEstimatedAverage2.Label = "Illuminance";
        this.txtEstimatedAverage2.LabelBold = false;
        this.txtEstimatedAverage2.LabelChecked = false;
        this.txtEstimatedAverage2.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedAverage2.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedAverage2.LabelTooltip = "";
        this.txtEstimatedAverage2.LabelVisible = false;
        this.txtEstimatedAverage2.LabelWidth = 100;
        this.txtEstimatedAverage2.Location = new System.Drawing.Point(106, 150);
        this.txtEstimatedAverage2.MaximumValue = 0.0;
        this.txtEstimatedAverage2.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage2.MinimumValue = 0.0;
        this.txtEstimatedAverage2.Name = "txtEstimatedAverage2";
        this.txtEstimatedAverage2.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedAverage2.Parameters")));
        this.txtEstimatedAverage2.Precision = 2;
        this.txtEstimatedAverage2.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedAverage2.ReadOnly = true;
        this.txtEstimatedAverage2.ShowText = true;
        this.txtEstimatedAverage2.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage2.TabIndex = 21;
        this.txtEstimatedAverage2.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedAverage2.TextOverride = null;
        this.txtEstimatedAverage2.TextOverrideEnabled = false;
        this.txtEstimatedAverage2.UnitsVisible = false;
        this.txtEstimatedAverage2.UnitsWidth = 30;
        this.txtEstimatedAverage2.Value = 0.0;
        this.txtEstimatedAverage2.ValueBold = false;
        this.txtEstimatedAverage2.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedAverage2.ValueUnits = Core.Units.Lux;
        this.txtEstimatedAverage2.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedAverage2.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedAverage2.ValueVisible = true;
        this.txtEstimatedAverage2.ValueWidth = 50;
        this.txtEstimatedAverage2.Writeable = false;
        // 
        // txtEstimatedLightingPowerDensity1
        // 
        this.txtEstimatedLightingPowerDensity1.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLightingPowerDensity1.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLightingPowerDensity1.DisplayUnits = Core.Units.WattsPerSquareMeter;
        this.txtEstimatedLightingPowerDensity1.DisplayValue = 0.0;
        this.txtEstimatedLightingPowerDensity1.DisplayValueIncrement = 0.0;
        this.txtEstimatedLightingPowerDensity1.DpiAware = true;
        this.txtEstimatedLightingPowerDensity1.Expression = null;
        this.txtEstimatedLightingPowerDensity1.Format = "";
        this.txtEstimatedLightingPowerDensity1.HideText = false;
        this.txtEstimatedLightingPowerDensity1.Label = "LPD";
        this.txtEstimatedLightingPowerDensity1.LabelBold = false;
        this.txtEstimatedLightingPowerDensity1.LabelChecked = false;
        this.txtEstimatedLightingPowerDensity1.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLightingPowerDensity1.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLightingPowerDensity1.LabelTooltip = "";
        this.txtEstimatedLightingPowerDensity1.LabelVisible = false;
        this.txtEstimatedLightingPowerDensity1.LabelWidth = 100;
        this.txtEstimatedLightingPowerDensity1.Location = new System.Drawing.Point(218, 124);
        this.txtEstimatedLightingPowerDensity1.MaximumValue = 0.0;
        this.txtEstimatedLightingPowerDensity1.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity1.MinimumValue = 0.0;
        this.txtEstimatedLightingPowerDensity1.Name = "txtEstimatedLightingPowerDensity1";
        this.txtEstimatedLightingPowerDensity1.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLightingPowerDensity1.Parameters")));
        this.txtEstimatedLightingPowerDensity1.Precision = 2;
        this.txtEstimatedLightingPowerDensity1.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
        this.txtEstimatedLightingPowerDensity1.ReadOnly = true;
        this.txtEstimatedLightingPowerDensity1.ShowText = true;
        this.txtEstimatedLightingPowerDensity1.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLightingPowerDensity1.TabIndex = 18;
        this.txtEstimatedLightingPowerDensity1.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLightingPowerDensity1.TextOverride = null;
        this.txtEstimatedLightingPowerDensity1.TextOverrideEnabled = false;
        this.txtEstimatedLightingPowerDensity1.UnitsVisible = false;
        this.txtEstimatedLightingPowerDensity1.UnitsWidth = 30;
        this.txtEstimatedLightingPowerDensity1.Value = 0.0;
        this.txtEstimatedLightingPowerDensity1.ValueBold = false;
        this.txtEstimatedLightingPowerDensity1.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLightingPowerDensity1.ValueUnits = Core.Units.WattsPerSquareFoot;
        this.txtEstimatedLightingPowerDensity1.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLightingPowerDensity1.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLightingPowerDensity1.ValueVisible = true;
        this.txtEstimatedLightingPowerDensity1.ValueWidth = 50;
        this.txtEstimatedLightingPowerDensity1.Writeable = false;
        // 
        // txtEstimatedLuminaireCount1
        // 
        this.txtEstimatedLuminaireCount1.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedLuminaireCount1.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedLuminaireCount1.DisplayUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount1.DisplayValue = 0.0;
        this.txtEstimatedLuminaireCount1.DisplayValueIncrement = 0.0;
        this.txtEstimatedLuminaireCount1.DpiAware = true;
        this.txtEstimatedLuminaireCount1.Expression = null;
        this.txtEstimatedLuminaireCount1.Format = "";
        this.txtEstimatedLuminaireCount1.HideText = false;
        this.txtEstimatedLuminaireCount1.Label = "# Luminaires";
        this.txtEstimatedLuminaireCount1.LabelBold = false;
        this.txtEstimatedLuminaireCount1.LabelChecked = false;
        this.txtEstimatedLuminaireCount1.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedLuminaireCount1.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedLuminaireCount1.LabelTooltip = "";
        this.txtEstimatedLuminaireCount1.LabelVisible = false;
        this.txtEstimatedLuminaireCount1.LabelWidth = 100;
        this.txtEstimatedLuminaireCount1.Location = new System.Drawing.Point(162, 124);
        this.txtEstimatedLuminaireCount1.MaximumValue = 0.0;
        this.txtEstimatedLuminaireCount1.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount1.MinimumValue = 0.0;
        this.txtEstimatedLuminaireCount1.Name = "txtEstimatedLuminaireCount1";
        this.txtEstimatedLuminaireCount1.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedLuminaireCount1.Parameters")));
        this.txtEstimatedLuminaireCount1.Precision = 0;
        this.txtEstimatedLuminaireCount1.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedLuminaireCount1.ReadOnly = true;
        this.txtEstimatedLuminaireCount1.ShowText = true;
        this.txtEstimatedLuminaireCount1.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedLuminaireCount1.TabIndex = 17;
        this.txtEstimatedLuminaireCount1.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedLuminaireCount1.TextOverride = null;
        this.txtEstimatedLuminaireCount1.TextOverrideEnabled = false;
        this.txtEstimatedLuminaireCount1.UnitsVisible = false;
        this.txtEstimatedLuminaireCount1.UnitsWidth = 30;
        this.txtEstimatedLuminaireCount1.Value = 0.0;
        this.txtEstimatedLuminaireCount1.ValueBold = false;
        this.txtEstimatedLuminaireCount1.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedLuminaireCount1.ValueUnits = Core.Units.None;
        this.txtEstimatedLuminaireCount1.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedLuminaireCount1.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedLuminaireCount1.ValueVisible = true;
        this.txtEstimatedLuminaireCount1.ValueWidth = 50;
        this.txtEstimatedLuminaireCount1.Writeable = false;
        // 
        // txtEstimatedAverage1
        // 
        this.txtEstimatedAverage1.BackColor = System.Drawing.Color.Transparent;
        this.txtEstimatedAverage1.BoundingMode = ValueBoundingMode.None;
        this.txtEstimatedAverage1.DisplayUnits = Core.Units.Lux;
        this.txtEstimatedAverage1.DisplayValue = 0.0;
        this.txtEstimatedAverage1.DisplayValueIncrement = 0.0;
        this.txtEstimatedAverage1.DpiAware = true;
        this.txtEstimatedAverage1.Expression = null;
        this.txtEstimatedAverage1.Format = "";
        this.txtEstimatedAverage1.HideText = false;
        this.txtEstimatedAverage1.Label = "Illuminance";
        this.txtEstimatedAverage1.LabelBold = false;
        this.txtEstimatedAverage1.LabelChecked = false;
        this.txtEstimatedAverage1.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtEstimatedAverage1.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtEstimatedAverage1.LabelTooltip = "";
        this.txtEstimatedAverage1.LabelVisible = false;
        this.txtEstimatedAverage1.LabelWidth = 100;
        this.txtEstimatedAverage1.Location = new System.Drawing.Point(106, 124);
        this.txtEstimatedAverage1.MaximumValue = 0.0;
        this.txtEstimatedAverage1.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage1.MinimumValue = 0.0;
        this.txtEstimatedAverage1.Name = "txtEstimatedAverage1";
        this.txtEstimatedAverage1.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtEstimatedAverage1.Parameters")));
        this.txtEstimatedAverage1.Precision = 2;
        this.txtEstimatedAverage1.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtEstimatedAverage1.ReadOnly = true;
        this.txtEstimatedAverage1.ShowText = true;
        this.txtEstimatedAverage1.Size = new System.Drawing.Size(50, 20);
        this.txtEstimatedAverage1.TabIndex = 16;
        this.txtEstimatedAverage1.TextBoxBackColor = System.Drawing.SystemColors.Control;
        this.txtEstimatedAverage1.TextOverride = null;
        this.txtEstimatedAverage1.TextOverrideEnabled = false;
        this.txtEstimatedAverage1.UnitsVisible = false;
        this.txtEstimatedAverage1.UnitsWidth = 30;
        this.txtEstimatedAverage1.Value = 0.0;
        this.txtEstimatedAverage1.ValueBold = false;
        this.txtEstimatedAverage1.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtEstimatedAverage1.ValueUnits = Core.Units.Lux;
        this.txtEstimatedAverage1.ValueUpdateDelayInterval = 1000;
        this.txtEstimatedAverage1.ValueUpdateMode = ValueUpdateMode.Always;
        this.txtEstimatedAverage1.ValueVisible = true;
        this.txtEstimatedAverage1.ValueWidth = 50;
        this.txtEstimatedAverage1.Writeable = false;
        // 
        // prgConfidence0
        // 
        this.prgConfidence0.EditValue = 100;
        this.prgConfidence0.Location = new System.Drawing.Point(82, 99);
        this.prgConfidence0.Name = "prgConfidence0";
        this.prgConfidence0.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
        this.prgConfidence0.Properties.Appearance.ForeColor = System.Drawing.SystemColors.ControlText;
        this.prgConfidence0.Properties.Appearance.ForeColor2 = System.Drawing.SystemColors.ControlText;
        this.prgConfidence0.Properties.BorderStyle = BorderStyles.NoBorder;
        this.prgConfidence0.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
        this.prgConfidence0.Properties.EndColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence0.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat;
        this.prgConfidence0.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgConfidence0.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgConfidence0.Properties.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(192)))), ((int)(((byte)(64)))));
        this.prgConfidence0.Properties.Step = 1;
        this.prgConfidence0.Size = new System.Drawing.Size(18, 18);
        this.prgConfidence0.TabIndex = 10;
        this.prgConfidence0.ToolTip = "Estimate Confidence";
        // 
        // cbxHistory
        // 
        this.cbxHistory.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        this.cbxHistory.Location = new System.Drawing.Point(106, 188);
        this.cbxHistory.Name = "cbxHistory";
        this.cbxHistory.Properties.AppearanceDropDownHeader.Options.UseTextOptions = true;
        this.cbxHistory.Properties.AppearanceDropDownHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
        this.cbxHistory.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
        this.cbxHistory.Properties.Columns.AddRange(new DevExpress.XtraEditors.Controls.LookUpColumnInfo[] { new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceAverageText", "Avg", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("LuminaireCountText", "Luminaires", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("LightingPowerDensityText", "LPD", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceMinimumText", "Min", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceMaximumText", "Max", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceAvgMinRatioText", "Avg/Min", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceMaxMinRatioText", "Max/Min", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default), new DevExpress.XtraEditors.Controls.LookUpColumnInfo("IlluminanceMaxAvgRatioText", "Max/Avg", 30, DevExpress.Utils.FormatType.None, "", true, DevExpress.Utils.HorzAlignment.Center, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.Default) });
        this.cbxHistory.Properties.NullText = "Show Previous Calculation...";
        this.cbxHistory.Properties.PopupWidth = 500;
        this.cbxHistory.Size = new System.Drawing.Size(190, 20);
        this.cbxHistory.TabIndex = 26;
        // 
        // btnCalculate
        // 
        this.btnCalculate.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        this.btnCalculate.BackColor = System.Drawing.Color.Transparent;
        this.btnCalculate.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark;
        this.btnCalculate.FlatAppearance.BorderSize = 0;
        this.btnCalculate.Image = My.Resources.Resources.Calculate;
        this.btnCalculate.Location = new System.Drawing.Point(9, 186);
        this.btnCalculate.Name = "btnCalculate";
        this.btnCalculate.Size = new System.Drawing.Size(91, 23);
        this.btnCalculate.TabIndex = 25;
        this.btnCalculate.Text = "Calculate";
        this.btnCalculate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
        this.btnCalculate.UseVisualStyleBackColor = false;
        // 
        // txtLuminaireRotation
        // 
        this.txtLuminaireRotation.BackColor = System.Drawing.Color.Transparent;
        this.txtLuminaireRotation.BoundingMode = ValueBoundingMode.Angle;
        this.txtLuminaireRotation.DisplayUnits = Core.Units.Degrees;
        this.txtLuminaireRotation.DisplayValue = 0.0;
        this.txtLuminaireRotation.DisplayValueIncrement = 0.0;
        this.txtLuminaireRotation.DpiAware = true;
        this.txtLuminaireRotation.Expression = null;
        this.txtLuminaireRotation.Format = "0.###";
        this.txtLuminaireRotation.HideText = false;
        this.txtLuminaireRotation.Label = "Luminaire Rotation";
        this.txtLuminaireRotation.LabelBold = false;
        this.txtLuminaireRotation.LabelChecked = false;
        this.txtLuminaireRotation.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtLuminaireRotation.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtLuminaireRotation.LabelTooltip = "";
        this.txtLuminaireRotation.LabelVisible = true;
        this.txtLuminaireRotation.LabelWidth = 204;
        this.txtLuminaireRotation.Location = new System.Drawing.Point(6, 32);
        this.txtLuminaireRotation.MaximumValue = 359.0;
        this.txtLuminaireRotation.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtLuminaireRotation.MinimumValue = -359.0;
        this.txtLuminaireRotation.Name = "txtLuminaireRotation";
        this.txtLuminaireRotation.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtLuminaireRotation.Parameters")));
        this.txtLuminaireRotation.Precision = 2;
        this.txtLuminaireRotation.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtLuminaireRotation.ReadOnly = false;
        this.txtLuminaireRotation.ShowText = true;
        this.txtLuminaireRotation.Size = new System.Drawing.Size(284, 20);
        this.txtLuminaireRotation.TabIndex = 62;
        this.txtLuminaireRotation.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtLuminaireRotation.TextOverride = null;
        this.txtLuminaireRotation.TextOverrideEnabled = false;
        this.txtLuminaireRotation.UnitsVisible = true;
        this.txtLuminaireRotation.UnitsWidth = 30;
        this.txtLuminaireRotation.Value = 0.0;
        this.txtLuminaireRotation.ValueBold = false;
        this.txtLuminaireRotation.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtLuminaireRotation.ValueUnits = Core.Units.Degrees;
        this.txtLuminaireRotation.ValueUpdateDelayInterval = 750;
        this.txtLuminaireRotation.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtLuminaireRotation.ValueVisible = true;
        this.txtLuminaireRotation.ValueWidth = 50;
        this.txtLuminaireRotation.Writeable = true;
        // 
        // cbxStagger
        // 
        this.cbxStagger.DropDownStyle = ComboBoxStyle.DropDownList;
        this.cbxStagger.FormattingEnabled = true;
        this.cbxStagger.Location = new System.Drawing.Point(106, 110);
        this.cbxStagger.Name = "cbxStagger";
        this.cbxStagger.Size = new System.Drawing.Size(156, 21);
        this.cbxStagger.TabIndex = 65;
        // 
        // Label5
        // 
        this.Label5.AutoSize = true;
        this.Label5.BackColor = System.Drawing.Color.Transparent;
        this.Label5.Location = new System.Drawing.Point(6, 113);
        this.Label5.Name = "Label5";
        this.Label5.Size = new System.Drawing.Size(45, 13);
        this.Label5.TabIndex = 156;
        this.Label5.Text = "Stagger";
        // 
        // txtMaskOffset
        // 
        this.txtMaskOffset.BackColor = System.Drawing.Color.Transparent;
        this.txtMaskOffset.BoundingMode = ValueBoundingMode.None;
        this.txtMaskOffset.DisplayUnits = Core.Units.Meters;
        this.txtMaskOffset.DisplayValue = 0.0;
        this.txtMaskOffset.DisplayValueIncrement = 0.0;
        this.txtMaskOffset.DpiAware = true;
        this.txtMaskOffset.Expression = null;
        this.txtMaskOffset.Format = "0.###";
        this.txtMaskOffset.HideText = false;
        this.txtMaskOffset.Label = "Mask Offset";
        this.txtMaskOffset.LabelBold = false;
        this.txtMaskOffset.LabelChecked = false;
        this.txtMaskOffset.LabelMode = NumericTextboxLabelMode.Normal;
        this.txtMaskOffset.LabelTextAlign = System.Drawing.ContentAlignment.TopLeft;
        this.txtMaskOffset.LabelTooltip = "";
        this.txtMaskOffset.LabelVisible = true;
        this.txtMaskOffset.LabelWidth = 204;
        this.txtMaskOffset.Location = new System.Drawing.Point(6, 84);
        this.txtMaskOffset.MaximumValue = 0.0;
        this.txtMaskOffset.MinimumSize = new System.Drawing.Size(50, 20);
        this.txtMaskOffset.MinimumValue = 0.0;
        this.txtMaskOffset.Name = "txtMaskOffset";
        this.txtMaskOffset.Parameters = ((System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtMaskOffset.Parameters")));
        this.txtMaskOffset.Precision = 2;
        this.txtMaskOffset.PrecisionMode = DisplayPrecisionMode.Automatic;
        this.txtMaskOffset.ReadOnly = false;
        this.txtMaskOffset.ShowText = true;
        this.txtMaskOffset.Size = new System.Drawing.Size(284, 20);
        this.txtMaskOffset.TabIndex = 64;
        this.txtMaskOffset.TextBoxBackColor = System.Drawing.SystemColors.Window;
        this.txtMaskOffset.TextOverride = null;
        this.txtMaskOffset.TextOverrideEnabled = false;
        this.txtMaskOffset.UnitsVisible = true;
        this.txtMaskOffset.UnitsWidth = 30;
        this.txtMaskOffset.Value = 0.0;
        this.txtMaskOffset.ValueBold = false;
        this.txtMaskOffset.ValueMode = NumericTextboxValueMode.DisplayValue;
        this.txtMaskOffset.ValueUnits = Core.Units.Feet;
        this.txtMaskOffset.ValueUpdateDelayInterval = 750;
        this.txtMaskOffset.ValueUpdateMode = ValueUpdateMode.AfterDelay;
        this.txtMaskOffset.ValueVisible = true;
        this.txtMaskOffset.ValueWidth = 50;
        this.txtMaskOffset.Writeable = true;
        // 
        // chkOffsetY
        // 
        this.chkOffsetY.AutoSize = true;
        this.chkOffsetY.BackColor = System.Drawing.Color.Transparent;
        this.chkOffsetY.Location = new System.Drawing.Point(189, 77);
        this.chkOffsetY.Name = "chkOffsetY";
        this.chkOffsetY.Size = new System.Drawing.Size(15, 14);
        this.chkOffsetY.TabIndex = 155;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkOffsetY, "Specify Column Spacing");
        this.chkOffsetY.UseVisualStyleBackColor = true;
        // 
        // chkOffsetX
        // 
        this.chkOffsetX.AutoSize = true;
        this.chkOffsetX.BackColor = System.Drawing.Color.Transparent;
        this.chkOffsetX.Location = new System.Drawing.Point(85, 77);
        this.chkOffsetX.Name = "chkOffsetX";
        this.chkOffsetX.Size = new System.Drawing.Size(15, 14);
        this.chkOffsetX.TabIndex = 154;
        this.ToolTip1.SetToolTip((System.Windows.Forms.Control)this.chkOffsetX, "Specify Column Spacing");
        this.chkOffsetX.UseVisualStyleBackColor = true;
        // 
        // labContinuous
        // 
        this.labContinuous.AutoSize = true;
        this.labContinuous.BackColor = System.Drawing.Color.Transparent;
        this.labContinuous.Location = new System.Drawing.Point(6, 104);
        this.labContinuous.Name = "labContinuous";
        this.labContinuous.Size = new System.Drawing.Size(61, 13);
        this.labContinuous.TabIndex = 95;
        this.labContinuous.Text = "Continuous";
        // 
        // chkContinuousX
        // 
        this.chkContinuousX.AutoSize = true;
        this.chkContinuousX.BackColor = System.Drawing.Color.Transparent;
        this.chkContinuousX.Location = new System.Drawing.Point(85, 103);
        this.chkContinuousX.Name = "chkContinuousX";
        this.chkContinuousX.Size = new System.Drawing.Size(66, 17);
        this.chkContinuousX.TabIndex = 38;
        this.chkContinuousX.Text = "Columns";
        this.chkContinuousX.UseVisualStyleBackColor = false;
        // 
        // chkContinuousY
        // 
        this.chkContinuousY.AutoSize = true;
        this.chkContinuousY.BackColor = System.Drawing.Color.Transparent;
        this.chkContinuousY.Location = new System.Drawing.Point(189, 103);
        this.chkContinuousY.Name = "chkContinuousY";
        this.chkContinuousY.Size = new System.Drawing.Size(52, 17);
        this.chkContinuousY.TabIndex = 39;
        this.chkContinuousY.Text = "Rows";
        this.chkContinuousY.UseVisualStyleBackColor = false;
        // 
        // PictureBox3
        // 
        this.PictureBox3.BackColor = System.Drawing.Color.Transparent;
        this.PictureBox3.Image = My.Resources.Resources.DirectionV;
        this.PictureBox3.Location = new System.Drawing.Point(210, 4);
        this.PictureBox3.Name = "PictureBox3";
        this.PictureBox3.Size = new System.Drawing.Size(16, 16);
        this.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
        this.PictureBox3.TabIndex = 153;
        this.PictureBox3.TabStop = false;
        // 
        // PictureBox4
        // 
        this.PictureBox4.BackColor = System.Drawing.Color.Transparent;
        this.PictureBox4.Image = My.Resources.Resources.DirectionU;
        this.PictureBox4.Location = new System.Drawing.Point(106, 4);
        this.PictureBox4.Name = "PictureBox4";
        this.PictureBox4.Size = new System.Drawing.Size(16, 16);
        this.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
        this.PictureBox4.TabIndex = 152;
        this.PictureBox4.TabStop = false;
        // 
        // PictureBox1
        // 
        this.PictureBox1.BackColor = System.Drawing.Color.Transparent;
        this.PictureBox1.Image = My.Resources.Resources.DirectionV;
        this.PictureBox1.Location = new System.Drawing.Point(210, 31);
        this.PictureBox1.Name = "PictureBox1";
        this.PictureBox1.Size = new System.Drawing.Size(16, 16);
        this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
        this.PictureBox1.TabIndex = 157;
        this.PictureBox1.TabStop = false;
        // 
        // PictureBox2
        // 
        this.PictureBox2.BackColor = System.Drawing.Color.Transparent;
        this.PictureBox2.Image = My.Resources.Resources.DirectionU;
        this.PictureBox2.Location = new System.Drawing.Point(106, 31);
        this.PictureBox2.Name = "PictureBox2";
        this.PictureBox2.Size = new System.Drawing.Size(16, 16);
        this.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
        this.PictureBox2.TabIndex = 156;
        this.PictureBox2.TabStop = false;
        // 
        // Label7
        // 
        this.Label7.AutoSize = true;
        this.Label7.BackColor = System.Drawing.Color.Transparent;
        this.Label7.Location = new System.Drawing.Point(124, 33);
        this.Label7.Name = "Label7";
        this.Label7.Size = new System.Drawing.Size(47, 13);
        this.Label7.TabIndex = 154;
        this.Label7.Text = "Columns";
        // 
        // Label8
        // 
        this.Label8.AutoSize = true;
        this.Label8.BackColor = System.Drawing.Color.Transparent;
        this.Label8.Location = new System.Drawing.Point(228, 33);
        this.Label8.Name = "Label8";
        this.Label8.Size = new System.Drawing.Size(33, 13);
        this.Label8.TabIndex = 155;
        this.Label8.Text = "Rows";
        // 
        // cbxEstimationDepth
        // 
        this.cbxEstimationDepth.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        this.cbxEstimationDepth.DropDownStyle = ComboBoxStyle.DropDownList;
        this.cbxEstimationDepth.FormattingEnabled = true;
        this.cbxEstimationDepth.Location = new System.Drawing.Point(447, 629);
        this.cbxEstimationDepth.Name = "cbxEstimationDepth";
        this.cbxEstimationDepth.Size = new System.Drawing.Size(100, 21);
        this.cbxEstimationDepth.TabIndex = 74;
        this.cbxEstimationDepth.Visible = false;
        // 
        // cbxCriterionMode
        // 
        this.cbxCriterionMode.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        this.cbxCriterionMode.DropDownStyle = ComboBoxStyle.DropDownList;
        this.cbxCriterionMode.FormattingEnabled = true;
        this.cbxCriterionMode.Location = new System.Drawing.Point(341, 629);
        this.cbxCriterionMode.Name = "cbxCriterionMode";
        this.cbxCriterionMode.Size = new System.Drawing.Size(100, 21);
        this.cbxCriterionMode.TabIndex = 73;
        this.cbxCriterionMode.Visible = false;
        // 
        // ValrefenHelpButton1
        // 
        this.ValrefenHelpButton1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.ValrefenHelpButton1.AutoSize = true;
        this.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
        this.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
        this.ValrefenHelpButton1.Location = new System.Drawing.Point(949, 627);
        this.ValrefenHelpButton1.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
        this.ValrefenHelpButton1.Name = "ValrefenHelpButton1";
        this.ValrefenHelpButton1.ShowParentFormHelp = true;
        this.ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
        this.ValrefenHelpButton1.TabIndex = 2;
        // 
        // btnCancel
        // 
        this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.btnCancel.Location = new System.Drawing.Point(868, 627);
        this.btnCancel.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
        this.btnCancel.Name = "btnCancel";
        this.btnCancel.Size = new System.Drawing.Size(75, 23);
        this.btnCancel.TabIndex = 1;
        this.btnCancel.Text = "Cancel";
        this.btnCancel.UseVisualStyleBackColor = true;
        // 
        // btnOK
        // 
        this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.btnOK.Location = new System.Drawing.Point(706, 627);
        this.btnOK.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
        this.btnOK.Name = "btnOK";
        this.btnOK.Size = new System.Drawing.Size(75, 23);
        this.btnOK.TabIndex = 0;
        this.btnOK.Text = "OK";
        this.btnOK.UseVisualStyleBackColor = true;
        // 
        // tabViews
        // 
        this.tabViews.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        this.tabViews.Location = new System.Drawing.Point(331, 12);
        this.tabViews.Margin = new System.Windows.Forms.Padding(0);
        this.tabViews.Name = "tabViews";
        this.tabViews.SelectedTabPage = this.tabLayout;
        this.tabViews.Size = new System.Drawing.Size(644, 603);
        this.tabViews.TabIndex = 70;
        this.tabViews.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] { this.tabLayout, this.tabRender, this.tabInitializing });
        // 
        // tabLayout
        // 
        this.tabLayout.Controls.Add((System.Windows.Forms.Control)this.LayoutViewer);
        this.tabLayout.ImageOptions.Image = My.Resources.Resources.Layout;
        this.tabLayout.Name = "tabLayout";
        this.tabLayout.Size = new System.Drawing.Size(642, 575);
        this.tabLayout.Text = "Layout";
        // 
        // LayoutViewer
        // 
        this.LayoutViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.LayoutViewer.DisableDrawing = false;
        this.LayoutViewer.Dock = System.Windows.Forms.DockStyle.Fill;
        this.LayoutViewer.InitialView = DefaultView.Above;
        this.LayoutViewer.Location = new System.Drawing.Point(0, 0);
        this.LayoutViewer.ManualClippingPlaneFar = false;
        this.LayoutViewer.ManualClippingPlaneNear = false;
        this.LayoutViewer.Name = "LayoutViewer";
        this.LayoutViewer.ProgressTotalVisible = false;
        this.LayoutViewer.ProgressVisible = false;
        this.LayoutViewer.Projection = ViewProjection.Orthographic;
        this.LayoutViewer.Size = new System.Drawing.Size(642, 575);
        this.LayoutViewer.TabIndex = 0;
        this.LayoutViewer.ViewerName = "Viewer";
        // 
        // tabRender
        // 
        this.tabRender.Controls.Add((System.Windows.Forms.Control)this.HeliosViewer1);
        this.tabRender.Name = "tabRender";
        this.tabRender.Size = new System.Drawing.Size(642, 575);
        this.tabRender.Text = "Render";
        // 
        // HeliosViewer1
        // 
        this.HeliosViewer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.HeliosViewer1.Dock = System.Windows.Forms.DockStyle.Fill;
        this.HeliosViewer1.Initialized = false;
        this.HeliosViewer1.Location = new System.Drawing.Point(0, 0);
        this.HeliosViewer1.Margin = new System.Windows.Forms.Padding(0);
        this.HeliosViewer1.Name = "HeliosViewer1";
        this.HeliosViewer1.Size = new System.Drawing.Size(642, 575);
        this.HeliosViewer1.TabIndex = 72;
        this.HeliosViewer1.Title = null;
        // 
        // tabInitializing
        // 
        this.tabInitializing.Controls.Add((System.Windows.Forms.Control)this.pnlInitializingParent);
        this.tabInitializing.Name = "tabInitializing";
        this.tabInitializing.Size = new System.Drawing.Size(642, 575);
        this.tabInitializing.Text = "Initializing...";
        // 
        // pnlInitializingParent
        // 
        this.pnlInitializingParent.BackColor = System.Drawing.SystemColors.ControlDark;
        this.pnlInitializingParent.Controls.Add((System.Windows.Forms.Control)this.pnlInitializing);
        this.pnlInitializingParent.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlInitializingParent.Location = new System.Drawing.Point(0, 0);
        this.pnlInitializingParent.Name = "pnlInitializingParent";
        this.pnlInitializingParent.Size = new System.Drawing.Size(642, 575);
        this.pnlInitializingParent.TabIndex = 1;
        // 
        // pnlInitializing
        // 
        this.pnlInitializing.AutoSize = true;
        this.pnlInitializing.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
        this.pnlInitializing.BackColor = System.Drawing.SystemColors.Control;
        this.pnlInitializing.Controls.Add((System.Windows.Forms.Control)this.prgProgressTotal2);
        this.pnlInitializing.Controls.Add((System.Windows.Forms.Control)this.prgProgress2);
        this.pnlInitializing.Controls.Add((System.Windows.Forms.Control)this.prgProgressTotal1);
        this.pnlInitializing.Controls.Add((System.Windows.Forms.Control)this.prgProgress1);
        this.pnlInitializing.Controls.Add((System.Windows.Forms.Control)this.lblInitializing);
        this.pnlInitializing.Location = new System.Drawing.Point(169, 213);
        this.pnlInitializing.Name = "pnlInitializing";
        this.pnlInitializing.Padding = new System.Windows.Forms.Padding(9);
        this.pnlInitializing.Size = new System.Drawing.Size(330, 115);
        this.pnlInitializing.TabIndex = 0;
        // 
        // prgProgressTotal2
        // 
        this.prgProgressTotal2.EditValue = 65;
        this.prgProgressTotal2.Location = new System.Drawing.Point(168, 73);
        this.prgProgressTotal2.Name = "prgProgressTotal2";
        this.prgProgressTotal2.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
        this.prgProgressTotal2.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgProgressTotal2.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgProgressTotal2.Size = new System.Drawing.Size(150, 30);
        this.prgProgressTotal2.TabIndex = 4;
        // 
        // prgProgress2
        // 
        this.prgProgress2.EditValue = 65;
        this.prgProgress2.Location = new System.Drawing.Point(12, 73);
        this.prgProgress2.Name = "prgProgress2";
        this.prgProgress2.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
        this.prgProgress2.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgProgress2.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgProgress2.Size = new System.Drawing.Size(150, 30);
        this.prgProgress2.TabIndex = 3;
        // 
        // prgProgressTotal1
        // 
        this.prgProgressTotal1.EditValue = 65;
        this.prgProgressTotal1.Location = new System.Drawing.Point(168, 37);
        this.prgProgressTotal1.Name = "prgProgressTotal1";
        this.prgProgressTotal1.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
        this.prgProgressTotal1.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgProgressTotal1.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgProgressTotal1.Size = new System.Drawing.Size(150, 30);
        this.prgProgressTotal1.TabIndex = 2;
        // 
        // prgProgress1
        // 
        this.prgProgress1.EditValue = 65;
        this.prgProgress1.Location = new System.Drawing.Point(12, 37);
        this.prgProgress1.Name = "prgProgress1";
        this.prgProgress1.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
        this.prgProgress1.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
        this.prgProgress1.Properties.ProgressViewStyle = ProgressViewStyle.Broken;
        this.prgProgress1.Size = new System.Drawing.Size(150, 30);
        this.prgProgress1.TabIndex = 1;
        // 
        // lblInitializing
        // 
        this.lblInitializing.AutoSize = true;
        this.lblInitializing.Font = new System.Drawing.Font("Tahoma", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.lblInitializing.Location = new System.Drawing.Point(12, 12);
        this.lblInitializing.Margin = new System.Windows.Forms.Padding(3);
        this.lblInitializing.Name = "lblInitializing";
        this.lblInitializing.Size = new System.Drawing.Size(97, 19);
        this.lblInitializing.TabIndex = 0;
        this.lblInitializing.Text = "Initializing...";
        // 
        // btnApply
        // 
        this.btnApply.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.btnApply.Location = new System.Drawing.Point(787, 627);
        this.btnApply.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
        this.btnApply.Name = "btnApply";
        this.btnApply.Size = new System.Drawing.Size(75, 23);
        this.btnApply.TabIndex = 75;
        this.btnApply.Text = "Apply";
        this.btnApply.UseVisualStyleBackColor = true;
        // 
        // AccordionContentContainer1
        // 
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.labIlluminanceUnits);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.chkCalculatedLayout);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.chkEstimatedLayout2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.chkEstimatedLayout1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.chkEstimatedLayout0);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.prgConfidence2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.prgConfidence1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLightingPowerDensity0);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLuminaireCount0);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedAverage0);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.labLightingPowerDensityUnits);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.Label12);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.Label11);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.lblIlluminationMetric);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLightingPowerDensity2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLuminaireCount2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedAverage2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLightingPowerDensity1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedLuminaireCount1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtEstimatedAverage1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.prgConfidence0);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.cbxHistory);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.btnCalculate);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtDesiredAverage);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtCalculatedAverage);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtDesiredLuminaireCount);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtCalculatedLuminaireCount);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtDesiredLightingPowerDensity);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.txtCalculatedLightingPowerDensity);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.Label1);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.Label2);
        this.AccordionContentContainer1.Controls.Add((System.Windows.Forms.Control)this.labEstimated);
        this.AccordionContentContainer1.Name = "AccordionContentContainer1";
        this.AccordionContentContainer1.Size = new System.Drawing.Size(301, 214);
        this.AccordionContentContainer1.TabIndex = 1;
        // 
        // AccordionControlElement1
        // 
        this.AccordionControlElement1.ContentContainer = this.AccordionContentContainer1;
        this.AccordionControlElement1.Expanded = true;
        this.AccordionControlElement1.HeaderVisible = false;
        this.AccordionControlElement1.Name = "AccordionControlElement1";
        this.AccordionControlElement1.Style = ElementStyle.Item;
        // 
        // grpSpecify
        // 
        this.grpSpecify.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionControlElement1 });
        this.grpSpecify.Expanded = true;
        this.grpSpecify.Name = "grpSpecify";
        this.grpSpecify.Text = "Specify";
        // 
        // AccordionContentContainer2
        // 
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkOffsetY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkOffsetX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.labContinuous);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkContinuousX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkContinuousY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkCountY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtOffsetX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtOffsetY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkSpacingY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkCountX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.chkSpacingX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtSpacingY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtCountY);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtCountX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.txtSpacingX);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.PictureBox3);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.PictureBox4);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.Label4);
        this.AccordionContentContainer2.Controls.Add((System.Windows.Forms.Control)this.Label3);
        this.AccordionContentContainer2.Name = "AccordionContentContainer2";
        this.AccordionContentContainer2.Size = new System.Drawing.Size(301, 135);
        this.AccordionContentContainer2.TabIndex = 2;
        // 
        // AccordionControlElement3
        // 
        this.AccordionControlElement3.ContentContainer = this.AccordionContentContainer2;
        this.AccordionControlElement3.Expanded = true;
        this.AccordionControlElement3.HeaderVisible = false;
        this.AccordionControlElement3.Name = "AccordionControlElement3";
        this.AccordionControlElement3.Style = ElementStyle.Item;
        // 
        // grpLayout
        // 
        this.grpLayout.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionControlElement3 });
        this.grpLayout.Expanded = true;
        this.grpLayout.Name = "grpLayout";
        this.grpLayout.Text = "Layout";
        // 
        // AccordionContentContainer3
        // 
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.chkApplyGrid);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.txtGridSizeX);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.txtGridSizeY);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.chkCenterGrid);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.txtGridOffsetX);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.txtGridOffsetY);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.PictureBox1);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.PictureBox2);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.Label7);
        this.AccordionContentContainer3.Controls.Add((System.Windows.Forms.Control)this.Label8);
        this.AccordionContentContainer3.Name = "AccordionContentContainer3";
        this.AccordionContentContainer3.Size = new System.Drawing.Size(260, 101);
        this.AccordionContentContainer3.TabIndex = 3;
        // 
        // AccordionControlElement5
        // 
        this.AccordionControlElement5.ContentContainer = this.AccordionContentContainer3;
        this.AccordionControlElement5.Expanded = true;
        this.AccordionControlElement5.HeaderVisible = false;
        this.AccordionControlElement5.Name = "AccordionControlElement5";
        this.AccordionControlElement5.Style = ElementStyle.Item;
        // 
        // grpGrid
        // 
        this.grpGrid.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionControlElement5 });
        this.grpGrid.Name = "grpGrid";
        this.grpGrid.Text = "Ceiling Grid";
        // 
        // AccordionContentContainer4
        // 
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.txtLuminaireRotation);
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.cbxStagger);
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.Label5);
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.txtMaskOffset);
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.txtLayoutRotation);
        this.AccordionContentContainer4.Controls.Add((System.Windows.Forms.Control)this.txtBoundaryOffset);
        this.AccordionContentContainer4.Name = "AccordionContentContainer4";
        this.AccordionContentContainer4.Size = new System.Drawing.Size(260, 146);
        this.AccordionContentContainer4.TabIndex = 4;
        // 
        // AccordionControlElement7
        // 
        this.AccordionControlElement7.ContentContainer = this.AccordionContentContainer4;
        this.AccordionControlElement7.Expanded = true;
        this.AccordionControlElement7.HeaderVisible = false;
        this.AccordionControlElement7.Name = "AccordionControlElement7";
        this.AccordionControlElement7.Style = ElementStyle.Item;
        // 
        // grpAdvanced
        // 
        this.grpAdvanced.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.AccordionControlElement7 });
        this.grpAdvanced.Name = "grpAdvanced";
        this.grpAdvanced.Text = "Advanced";
        // 
        // AccordionControl1
        // 
        this.AccordionControl1.AllowHtmlText = false;
        this.AccordionControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        this.AccordionControl1.Appearance.AccordionControl.BackColor = System.Drawing.SystemColors.Control;
        this.AccordionControl1.Appearance.AccordionControl.Options.UseBackColor = true;
        this.AccordionControl1.Appearance.Group.Hovered.FontStyleDelta = System.Drawing.FontStyle.Bold;
        this.AccordionControl1.Appearance.Group.Hovered.Options.UseFont = true;
        this.AccordionControl1.Controls.Add((System.Windows.Forms.Control)this.AccordionContentContainer1);
        this.AccordionControl1.Controls.Add((System.Windows.Forms.Control)this.AccordionContentContainer2);
        this.AccordionControl1.Controls.Add((System.Windows.Forms.Control)this.AccordionContentContainer3);
        this.AccordionControl1.Controls.Add((System.Windows.Forms.Control)this.AccordionContentContainer4);
        this.AccordionControl1.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] { this.grpSpecify, this.grpLayout, this.grpGrid, this.grpAdvanced });
        this.AccordionControl1.ExpandElementMode = ExpandElementMode.Single;
        this.AccordionControl1.Location = new System.Drawing.Point(12, 12);
        this.AccordionControl1.LookAndFeel.SkinName = "Office 2010 Silver";
        this.AccordionControl1.LookAndFeel.UseDefaultLookAndFeel = false;
        this.AccordionControl1.Name = "AccordionControl1";
        this.AccordionControl1.OptionsFooter.ActiveGroupDisplayMode = DevExpress.XtraBars.Navigation.ActiveGroupDisplayMode.Default;
        this.AccordionControl1.RightToLeft = System.Windows.Forms.RightToLeft.No;
        this.AccordionControl1.Size = new System.Drawing.Size(320, 638);
        this.AccordionControl1.TabIndex = 76;
        // 
        // HeliosLayoutAssistantForm
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6.0F, 13.0F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(984, 662);
        this.Controls.Add((System.Windows.Forms.Control)this.btnApply);
        this.Controls.Add((System.Windows.Forms.Control)this.cbxEstimationDepth);
        this.Controls.Add((System.Windows.Forms.Control)this.tabViews);
        this.Controls.Add((System.Windows.Forms.Control)this.ValrefenHelpButton1);
        this.Controls.Add((System.Windows.Forms.Control)this.btnCancel);
        this.Controls.Add((System.Windows.Forms.Control)this.btnOK);
        this.Controls.Add((System.Windows.Forms.Control)this.AccordionControl1);
        this.Controls.Add((System.Windows.Forms.Control)this.cbxCriterionMode);
        this.MinimumSize = new System.Drawing.Size(800, 600);
        this.Name = "HeliosLayoutAssistantForm";
        this.Text = "Radiosity Solution Viewer";
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence2.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence1.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgConfidence0.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.cbxHistory.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox3)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox4)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.tabViews)).EndInit();
        this.tabViews.ResumeLayout(false);
        this.tabLayout.ResumeLayout(false);
        this.tabRender.ResumeLayout(false);
        this.tabInitializing.ResumeLayout(false);
        this.pnlInitializingParent.ResumeLayout(false);
        this.pnlInitializingParent.PerformLayout();
        this.pnlInitializing.ResumeLayout(false);
        this.pnlInitializing.PerformLayout();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgressTotal2.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgress2.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgressTotal1.Properties)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.prgProgress1.Properties)).EndInit();
        this.AccordionContentContainer1.ResumeLayout(false);
        this.AccordionContentContainer1.PerformLayout();
        this.AccordionContentContainer2.ResumeLayout(false);
        this.AccordionContentContainer2.PerformLayout();
        this.AccordionContentContainer3.ResumeLayout(false);
        this.AccordionContentContainer3.PerformLayout();
        this.AccordionContentContainer4.ResumeLayout(false);
        this.AccordionContentContainer4.PerformLayout();
        ((System.ComponentModel.ISupportInitialize)(this.AccordionControl1)).EndInit();
        this.AccordionControl1.ResumeLayout(false);
        this.Load += new System.EventHandler(this.HeliosViewerForm_Load);
        this.Shown += new System.EventHandler(this.HeliosLayoutAssistantForm_Shown);
        this.ResumeLayout(false);
        this.PerformLayout();
    }
}
