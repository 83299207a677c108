using global::System;
using global::System.Collections.Generic;
using global::System.ComponentModel;
using global::System.Diagnostics;
using global::System.Drawing;
using global::System.Windows.Forms;
using global::Valrefen.Core;
using global::Valrefen.UI;
using global::Valrefen.UI.OpenGL;
using global::Valrefen.WeatherData;

namespace Valrefen.HeliosViewer;

public partial class HeliosViewer : UserControl
{
	[DebuggerStepThrough()]
	private void InitializeComponent()
	{
		ComponentResourceManager resources = new ComponentResourceManager(typeof(HeliosViewer));
		tlbHeliosViewer = new System.Windows.Forms.ToolStrip();
		mnuFile = new System.Windows.Forms.ToolStripDropDownButton();
		btnOpen = new System.Windows.Forms.ToolStripMenuItem();
		btnOpen.Click += new EventHandler(btnOpen_Click);
		btnSave = new System.Windows.Forms.ToolStripMenuItem();
		btnSave.Click += new EventHandler(btnSave_Click);
		ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
		btnDebug = new System.Windows.Forms.ToolStripMenuItem();
		btnHideSkyDome = new ToolStripMenuItem();
		btnHideSkyDome.Click += new EventHandler(btnHideSkyDome_Click);
		btnSingleThreadCalcPoints = new ToolStripMenuItem();
		btnSingleThreadCalcPoints.Click += new EventHandler(btnSingleThreadCalcPoints_Click);
		SaveDisplayToolStripMenuItem = new ToolStripMenuItem();
		SaveDisplayToolStripMenuItem.Click += new EventHandler(SaveDisplayToolStripMenuItem_Click);
		LoadDisplayToolStripMenuItem = new ToolStripMenuItem();
		LoadDisplayToolStripMenuItem.Click += new EventHandler(LoadDisplayToolStripMenuItem_Click);
		btnHelp = new System.Windows.Forms.ToolStripButton();
		btnHelp.Click += new EventHandler(btnHelp_Click);
		ToolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
		btnMeshOverlay = new ValrefenToolStripSplitButton();
		mnuDefaultMesh = new ValrefenToolStripMenuItem();
		mnuPatchElementMesh = new ValrefenToolStripMenuItem();
		mnuFalseColorMesh = new ValrefenToolStripMenuItem();
		ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
		btnColorMode = new ValrefenToolStripSplitButton();
		mnuPseudocolor = new ValrefenToolStripMenuItem();
		mnuGrayscale = new ValrefenToolStripMenuItem();
		ToolStripSeparator14 = new ToolStripSeparator();
		mnuLuminance = new ValrefenToolStripMenuItem();
		mnuLuminance.Click += new EventHandler(mnuLuminance_Click);
		mnuIlluminance = new ValrefenToolStripMenuItem();
		mnuIlluminance.Click += new EventHandler(mnuIlluminance_Click);
		ToolStripSeparator16 = new ToolStripSeparator();
		mnuDefault = new ValrefenToolStripNumericTextbox();
		mnuCustomMaximum = new ValrefenToolStripNumericTextbox();
		mnuInteriorMaximum = new ValrefenToolStripNumericTextbox();
		mnuExteriorMaximum = new ValrefenToolStripNumericTextbox();
		ToolStripSeparator4 = new ToolStripSeparator();
		mnuShowLinearScale = new ValrefenToolStripMenuItem();
		mnuShowPowerLawScale = new ValrefenToolStripMenuItem();
		ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
		mnuDisplayOptions = new System.Windows.Forms.ToolStripDropDownButton();
		mnuLuminousBox = new ValrefenToolStripMenuItem();
		mnuDaylightDirection = new ValrefenToolStripMenuItem();
		mnuDaylightMeters = new ValrefenToolStripMenuItem();
		ToolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
		mnuDisplayMode = new ValrefenToolStripComboBox();
		mnuLightComponent = new ValrefenToolStripComboBox();
		mnuLightComponent.SelectedIndexChanged += new EventHandler(mnuLightComponent_Click);
		ToolStripSeparator11 = new ToolStripSeparator();
		mnuEnvironment = new ValrefenToolStripComboBox();
		mnuEnvironment.SelectedIndexChanged += new EventHandler(mnuEnvironment_Click);
		mnuExposure = new ValrefenToolStripNumericTextbox();
		mnuGamma = new ValrefenToolStripNumericTextbox();
		ToolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
		mnuColorTemperatureMode = new ValrefenToolStripComboBox();
		mnuColorTemperature = new ValrefenToolStripNumericTextbox();
		ToolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
		mnuIlluminanceUnits = new ValrefenToolStripComboBox();
		mnuCalculate = new System.Windows.Forms.ToolStripDropDownButton();
		btnCalculate = new ValrefenToolStripMenuItem();
		btnCalculate.Click += new EventHandler(btnCalculate_Click);
		ToolStripSeparator13 = new ToolStripSeparator();
		btnPauseResume = new ValrefenToolStripMenuItem();
		btnPauseResume.Click += new EventHandler(btnPauseResume_Click);
		btnNextCalculationStep = new ValrefenToolStripMenuItem();
		btnNextCalculationStep.Click += new EventHandler(btnNextCalculationStep_Click);
		btnCancelCalculation = new ValrefenToolStripMenuItem();
		btnCancelCalculation.Click += new EventHandler(btnCancelCalculation_Click);
		ToolStripSeparator12 = new ToolStripSeparator();
		btnCalculationSettings = new ValrefenToolStripMenuItem();
		btnCalculationSettings.Click += new EventHandler(btnCalculationSettings_Click);
		btnDaylighting = new ValrefenToolStripMenuItem();
		btnDaylighting.Click += new EventHandler(btnDaylighting_Click);
		btnCalculationSummary = new ValrefenToolStripMenuItem();
		btnCalculationSummary.Click += new EventHandler(btnCalculationSummary_Click);
		mnuRaytrace = new ValrefenToolStripSplitButton();
		mnuRaytrace.ButtonClick += new EventHandler(mnuRaytrace_Click);
		btnRaytraceParameters = new System.Windows.Forms.ToolStripMenuItem();
		btnRaytraceParameters.Click += new EventHandler(btnRaytraceParameters_Click);
		btnCalculationPoints = new ValrefenToolStripSplitButton();
		mnuCalcPointsMetric = new ValrefenToolStripComboBox();
		mnuCalcPointsMetric.SelectedIndexChanged += new EventHandler(mnuCalcPointsMetric_SelectionChanged);
		mnuShowMetric = new ValrefenToolStripMenuItem();
		ToolStripSeparator15 = new ToolStripSeparator();
		mnuShowMeterIndicators = new ValrefenToolStripMenuItem();
		mnuShowMarkPoints = new ValrefenToolStripMenuItem();
		ToolStripSeparator7 = new ToolStripSeparator();
		mnuCalcPointsPrecisionMode = new ValrefenToolStripComboBox();
		mnuCalcPointsPrecision = new ValrefenToolStripNumericTextbox();
		mnuCalcPointsFont = new ValrefenToolStripMenuItem();
		mnuCalcPointsFont.Click += new EventHandler(mnuCalcPointsFont_Click);
		mnuCalcPointsColor = new ValrefenToolStripMenuItem();
		mnuCalcPointsColor.Click += new EventHandler(mnuCalcPointsColor_Click);
		mnuCalcPointsSizeFactor = new ValrefenToolStripNumericTextbox();
		btnContours = new ValrefenToolStripSplitButton();
		btnContours.CheckedChanged += new EventHandler(btnContours_CheckedChanged);
		mnuShowIsolines = new ValrefenToolStripMenuItem();
		mnuShowIsolines.CheckedChanged += new EventHandler(mnuShowIsolines_CheckedChanged);
		mnuShowSpatialMaps = new ValrefenToolStripMenuItem();
		mnuShowSpatialMaps.CheckedChanged += new EventHandler(mnuShowSpatialMaps_CheckedChanged);
		ToolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
		mnuContourStyles = new ValrefenToolStripMenuItem();
		mnuContourStyles.Click += new EventHandler(mnuContourStyles_Click);
		Viewer = new Viewer();
		btnStatisticalSummary = new System.Windows.Forms.ToolStripMenuItem();
		btnStatisticalSummary.Click += new EventHandler(btnStatisticalSummary_Click);
		ToolStripSeparator3 = new ToolStripSeparator();
		ToolStripSeparator8 = new ToolStripSeparator();
		tlbHeliosViewer.SuspendLayout();
		SuspendLayout();
		// 
		// tlbHeliosViewer
		// 
		tlbHeliosViewer.GripMargin = new Padding(2, 0, 2, 0);
		tlbHeliosViewer.GripStyle = ToolStripGripStyle.Hidden;
		tlbHeliosViewer.Items.AddRange(new ToolStripItem[] { mnuFile, btnHelp, ToolStripSeparator6, btnMeshOverlay, ToolStripSeparator1, btnColorMode, ToolStripSeparator2, mnuDisplayOptions, mnuCalculate, mnuRaytrace, btnCalculationPoints, btnContours });
		tlbHeliosViewer.Location = new System.Drawing.Point(0, 0);
		tlbHeliosViewer.Name = "tlbHeliosViewer";
		tlbHeliosViewer.Size = new System.Drawing.Size(1024, 25);
		tlbHeliosViewer.Stretch = true;
		tlbHeliosViewer.TabIndex = 5;
		tlbHeliosViewer.Text = "ToolStrip1";
		// 
		// mnuFile
		// 
		mnuFile.DisplayStyle = ToolStripItemDisplayStyle.Text;
		mnuFile.DropDownItems.AddRange(new ToolStripItem[] { btnOpen, btnSave, ToolStripSeparator5, btnDebug, btnHideSkyDome, btnSingleThreadCalcPoints, SaveDisplayToolStripMenuItem, LoadDisplayToolStripMenuItem });
		mnuFile.Image = (Image)(resources.GetObject("mnuFile.Image"));
		mnuFile.ImageTransparentColor = Color.Magenta;
		mnuFile.Name = "mnuFile";
		mnuFile.ShowDropDownArrow = false;
		mnuFile.Size = new Size(29, 22);
		mnuFile.Text = "File";
		mnuFile.Visible = false;
		// 
		// btnOpen
		// 
		btnOpen.Name = "btnOpen";
		btnOpen.Size = new Size(220, 22);
		btnOpen.Text = "Open";
		// 
		// btnSave
		// 
		btnSave.Name = "btnSave";
		btnSave.Size = new Size(220, 22);
		btnSave.Text = "Save";
		// 
		// ToolStripSeparator5
		// 
		ToolStripSeparator5.Name = "ToolStripSeparator5";
		ToolStripSeparator5.Size = new Size(217, 6);
		// 
		// btnDebug
		// 
		btnDebug.CheckOnClick = true;
		btnDebug.Name = "btnDebug";
		btnDebug.Size = new Size(220, 22);
		btnDebug.Text = "Debug Mode";
		// 
		// btnHideSkyDome
		// 
		btnHideSkyDome.CheckOnClick = true;
		btnHideSkyDome.Name = "btnHideSkyDome";
		btnHideSkyDome.Size = new Size(220, 22);
		btnHideSkyDome.Text = "Disable Skydome";
		// 
		// btnSingleThreadCalcPoints
		// 
		btnSingleThreadCalcPoints.CheckOnClick = true;
		btnSingleThreadCalcPoints.Name = "btnSingleThreadCalcPoints";
		btnSingleThreadCalcPoints.Size = new Size(220, 22);
		btnSingleThreadCalcPoints.Text = "Single Threaded Calc Points";
		// 
		// SaveDisplayToolStripMenuItem
		// 
		SaveDisplayToolStripMenuItem.Name = "SaveDisplayToolStripMenuItem";
		SaveDisplayToolStripMenuItem.Size = new Size(220, 22);
		SaveDisplayToolStripMenuItem.Text = "Save Display";
		// 
		// LoadDisplayToolStripMenuItem
		// 
		LoadDisplayToolStripMenuItem.Name = "LoadDisplayToolStripMenuItem";
		LoadDisplayToolStripMenuItem.Size = new Size(220, 22);
		LoadDisplayToolStripMenuItem.Text = "Load Display";
		// 
		// btnHelp
		// 
		btnHelp.Alignment = ToolStripItemAlignment.Right;
		btnHelp.DisplayStyle = ToolStripItemDisplayStyle.Image;
		btnHelp.Image = My.Resources.Resources.Help;
		btnHelp.ImageTransparentColor = Color.Magenta;
		btnHelp.Name = "btnHelp";
		btnHelp.Size = new Size(23, 22);
		btnHelp.Text = "Help";
		// 
		// ToolStripSeparator6
		// 
		ToolStripSeparator6.Alignment = ToolStripItemAlignment.Right;
		ToolStripSeparator6.Name = "ToolStripSeparator6";
		ToolStripSeparator6.Size = new Size(6, 25);
		// 
		// btnMeshOverlay
		// 
		btnMeshOverlay.Alignment = ToolStripItemAlignment.Right;
		btnMeshOverlay.ButtonMode = ValrefenToolStripSplitButton.Mode.OnOffOption;
		btnMeshOverlay.Checked = false;
		btnMeshOverlay.DropDownItems.AddRange(new ToolStripItem[] { mnuDefaultMesh, mnuPatchElementMesh, mnuFalseColorMesh });
		btnMeshOverlay.HighResolutionImage = null;
		btnMeshOverlay.Image = My.Resources.Resources.PseudoColorMeshOverlay;
		btnMeshOverlay.ImageTransparentColor = Color.Magenta;
		btnMeshOverlay.Name = "btnMeshOverlay";
		btnMeshOverlay.Size = new Size(68, 22);
		btnMeshOverlay.SyncronizeImage = true;
		btnMeshOverlay.SyncronizeText = false;
		btnMeshOverlay.Text = "Mesh";
		btnMeshOverlay.ToolTipText = "Mesh Overlay";
		// 
		// mnuDefaultMesh
		// 
		mnuDefaultMesh.CheckOnClick = true;
		mnuDefaultMesh.ChildMode = true;
		mnuDefaultMesh.Image = My.Resources.Resources.MeshOverlay;
		mnuDefaultMesh.Name = "mnuDefaultMesh";
		mnuDefaultMesh.OptionMode = false;
		mnuDefaultMesh.Size = new Size(184, 22);
		mnuDefaultMesh.Text = "Default Mesh";
		// 
		// mnuPatchElementMesh
		// 
		mnuPatchElementMesh.CheckOnClick = true;
		mnuPatchElementMesh.ChildMode = true;
		mnuPatchElementMesh.Image = My.Resources.Resources.PatchElementMeshOverlay;
		mnuPatchElementMesh.Name = "mnuPatchElementMesh";
		mnuPatchElementMesh.OptionMode = false;
		mnuPatchElementMesh.Size = new Size(184, 22);
		mnuPatchElementMesh.Text = "Patch/Element Mesh";
		// 
		// mnuFalseColorMesh
		// 
		mnuFalseColorMesh.CheckOnClick = true;
		mnuFalseColorMesh.ChildMode = true;
		mnuFalseColorMesh.Image = My.Resources.Resources.PseudoColorMeshOverlay;
		mnuFalseColorMesh.Name = "mnuFalseColorMesh";
		mnuFalseColorMesh.OptionMode = false;
		mnuFalseColorMesh.Size = new Size(184, 22);
		mnuFalseColorMesh.Text = "Color Mesh";
		// 
		// ToolStripSeparator1
		// 
		ToolStripSeparator1.Alignment = ToolStripItemAlignment.Right;
		ToolStripSeparator1.Name = "ToolStripSeparator1";
		ToolStripSeparator1.Size = new Size(6, 25);
		// 
		// btnColorMode
		// 
		btnColorMode.Alignment = ToolStripItemAlignment.Right;
		btnColorMode.ButtonMode = ValrefenToolStripSplitButton.Mode.OnOffOption;
		btnColorMode.Checked = false;
		btnColorMode.DropDownItems.AddRange(new ToolStripItem[] { mnuPseudocolor, mnuGrayscale, ToolStripSeparator14, mnuLuminance, mnuIlluminance, ToolStripSeparator16, mnuDefault, mnuCustomMaximum, mnuInteriorMaximum, mnuExteriorMaximum, ToolStripSeparator4, mnuShowLinearScale, mnuShowPowerLawScale });
		btnColorMode.HighResolutionImage = null;
		btnColorMode.Image = My.Resources.Resources.PsuedoColor;
		btnColorMode.ImageTransparentColor = Color.Magenta;
		btnColorMode.Name = "btnColorMode";
		btnColorMode.Size = new Size(78, 22);
		btnColorMode.SyncronizeImage = true;
		btnColorMode.SyncronizeText = true;
		btnColorMode.Text = "Pseudo";
		btnColorMode.ToolTipText = "Pseudocolor Rendering";
		// 
		// mnuPseudocolor
		// 
		mnuPseudocolor.ChildMode = true;
		mnuPseudocolor.Image = My.Resources.Resources.PsuedoColor;
		mnuPseudocolor.Name = "mnuPseudocolor";
		mnuPseudocolor.OptionMode = true;
		mnuPseudocolor.Size = new Size(360, 22);
		mnuPseudocolor.Text = "Pseudocolor";
		// 
		// mnuGrayscale
		// 
		mnuGrayscale.ChildMode = true;
		mnuGrayscale.Image = My.Resources.Resources.GrayScale;
		mnuGrayscale.Name = "mnuGrayscale";
		mnuGrayscale.OptionMode = true;
		mnuGrayscale.Size = new Size(360, 22);
		mnuGrayscale.Text = "Grayscale";
		// 
		// ToolStripSeparator14
		// 
		ToolStripSeparator14.Name = "ToolStripSeparator14";
		ToolStripSeparator14.Size = new Size(357, 6);
		// 
		// mnuLuminance
		// 
		mnuLuminance.Checked = true;
		mnuLuminance.CheckOnClick = true;
		mnuLuminance.CheckState = CheckState.Checked;
		mnuLuminance.ChildMode = false;
		mnuLuminance.Name = "mnuLuminance";
		mnuLuminance.OptionMode = false;
		mnuLuminance.Size = new Size(360, 22);
		mnuLuminance.Text = "Luminance";
		// 
		// mnuIlluminance
		// 
		mnuIlluminance.CheckOnClick = true;
		mnuIlluminance.ChildMode = false;
		mnuIlluminance.Name = "mnuIlluminance";
		mnuIlluminance.OptionMode = false;
		mnuIlluminance.Size = new Size(360, 22);
		mnuIlluminance.Text = "Illuminance";
		// 
		// ToolStripSeparator16
		// 
		ToolStripSeparator16.Name = "ToolStripSeparator16";
		ToolStripSeparator16.Size = new Size(357, 6);
		// 
		// mnuDefault
		// 
		mnuDefault.BackColor = Color.Transparent;
		mnuDefault.Name = "mnuDefault";
		mnuDefault.Size = new Size(150, 21);
		mnuDefault.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuDefault.Textbox
		// 
		mnuDefault.Textbox.AccessibleName = "mnuDefaultMaximumIlluminance";
		mnuDefault.Textbox.BackColor = Color.Transparent;
		mnuDefault.Textbox.BoundingMode = ValueBoundingMode.None;
		mnuDefault.Textbox.DisplayUnits = Units.None;
		mnuDefault.Textbox.DisplayValue = 0d;
		mnuDefault.Textbox.DisplayValueIncrement = 0d;
		mnuDefault.Textbox.DpiAware = true;
		mnuDefault.Textbox.Expression = null;
		mnuDefault.Textbox.Format = "0.###";
		mnuDefault.Textbox.HideText = false;
		mnuDefault.Textbox.Label = "Default";
		mnuDefault.Textbox.LabelBold = false;
		mnuDefault.Textbox.LabelChecked = false;
		mnuDefault.Textbox.LabelMode = NumericTextboxLabelMode.None;
		mnuDefault.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuDefault.Textbox.LabelTooltip = "";
		mnuDefault.Textbox.LabelVisible = true;
		mnuDefault.Textbox.LabelWidth = 150;
		mnuDefault.Textbox.Location = new Point(33, 103);
		mnuDefault.Textbox.MaximumValue = 0d;
		mnuDefault.Textbox.MinimumSize = new Size(50, 20);
		mnuDefault.Textbox.MinimumValue = 0d;
		mnuDefault.Textbox.Name = "ValrefenNumericTextbox";
		mnuDefault.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuDefault.Parameters");
		mnuDefault.Textbox.Precision = 2;
		mnuDefault.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuDefault.Textbox.ReadOnly = false;
		mnuDefault.Textbox.ShowText = true;
		mnuDefault.Textbox.Size = new Size(150, 21);
		mnuDefault.Textbox.TabIndex = 10;
		mnuDefault.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuDefault.Textbox.TextOverride = null;
		mnuDefault.Textbox.TextOverrideEnabled = false;
		mnuDefault.Textbox.UnitsVisible = false;
		mnuDefault.Textbox.UnitsWidth = 50;
		mnuDefault.Textbox.Value = 0d;
		mnuDefault.Textbox.ValueBold = false;
		mnuDefault.Textbox.ValueMode = NumericTextboxValueMode.Manual;
		mnuDefault.Textbox.ValueUnits = Units.None;
		mnuDefault.Textbox.ValueUpdateDelayInterval = 1000;
		mnuDefault.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuDefault.Textbox.ValueVisible = false;
		mnuDefault.Textbox.ValueWidth = 80;
		mnuDefault.Textbox.Writeable = true;
		// 
		// mnuCustomMaximum
		// 
		mnuCustomMaximum.BackColor = Color.Transparent;
		mnuCustomMaximum.Name = "mnuCustomMaximum";
		mnuCustomMaximum.Size = new Size(300, 21);
		mnuCustomMaximum.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuCustomMaximum.Textbox
		// 
		mnuCustomMaximum.Textbox.AccessibleName = "mnuCustomMaximumLuminance";
		mnuCustomMaximum.Textbox.BackColor = Color.Transparent;
		mnuCustomMaximum.Textbox.BoundingMode = ValueBoundingMode.MinimumInclusive;
		mnuCustomMaximum.Textbox.DisplayUnits = Units.CandelaPerSquareMeter;
		mnuCustomMaximum.Textbox.DisplayValue = 0d;
		mnuCustomMaximum.Textbox.DisplayValueIncrement = 0d;
		mnuCustomMaximum.Textbox.DpiAware = true;
		mnuCustomMaximum.Textbox.Expression = null;
		mnuCustomMaximum.Textbox.Format = "0.#";
		mnuCustomMaximum.Textbox.HideText = false;
		mnuCustomMaximum.Textbox.Label = "Custom Maximum";
		mnuCustomMaximum.Textbox.LabelBold = false;
		mnuCustomMaximum.Textbox.LabelChecked = false;
		mnuCustomMaximum.Textbox.LabelMode = NumericTextboxLabelMode.None;
		mnuCustomMaximum.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuCustomMaximum.Textbox.LabelTooltip = "";
		mnuCustomMaximum.Textbox.LabelVisible = true;
		mnuCustomMaximum.Textbox.LabelWidth = 150;
		mnuCustomMaximum.Textbox.Location = new Point(33, 127);
		mnuCustomMaximum.Textbox.MaximumValue = 0d;
		mnuCustomMaximum.Textbox.MinimumSize = new Size(50, 20);
		mnuCustomMaximum.Textbox.MinimumValue = 0d;
		mnuCustomMaximum.Textbox.Name = "ValrefenNumericTextbox";
		mnuCustomMaximum.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuCustomMaximum.Parameters");
		mnuCustomMaximum.Textbox.Precision = 2;
		mnuCustomMaximum.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuCustomMaximum.Textbox.ReadOnly = false;
		mnuCustomMaximum.Textbox.ShowText = true;
		mnuCustomMaximum.Textbox.Size = new Size(300, 21);
		mnuCustomMaximum.Textbox.TabIndex = 3;
		mnuCustomMaximum.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuCustomMaximum.Textbox.TextOverride = null;
		mnuCustomMaximum.Textbox.TextOverrideEnabled = false;
		mnuCustomMaximum.Textbox.UnitsVisible = true;
		mnuCustomMaximum.Textbox.UnitsWidth = 70;
		mnuCustomMaximum.Textbox.Value = 0d;
		mnuCustomMaximum.Textbox.ValueBold = false;
		mnuCustomMaximum.Textbox.ValueMode = NumericTextboxValueMode.Manual;
		mnuCustomMaximum.Textbox.ValueUnits = Units.CandelaPerSquareMeter;
		mnuCustomMaximum.Textbox.ValueUpdateDelayInterval = 1000;
		mnuCustomMaximum.Textbox.ValueUpdateMode = ValueUpdateMode.OnLostFocusOrEnterKey;
		mnuCustomMaximum.Textbox.ValueVisible = true;
		mnuCustomMaximum.Textbox.ValueWidth = 80;
		mnuCustomMaximum.Textbox.Writeable = true;
		// 
		// mnuInteriorMaximum
		// 
		mnuInteriorMaximum.BackColor = Color.Transparent;
		mnuInteriorMaximum.Name = "mnuInteriorMaximum";
		mnuInteriorMaximum.Size = new Size(300, 21);
		mnuInteriorMaximum.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuInteriorMaximum.Textbox
		// 
		mnuInteriorMaximum.Textbox.AccessibleName = "mnuInteriorMaximumLuminance";
		mnuInteriorMaximum.Textbox.BackColor = Color.Transparent;
		mnuInteriorMaximum.Textbox.BoundingMode = ValueBoundingMode.None;
		mnuInteriorMaximum.Textbox.DisplayUnits = Units.CandelaPerSquareMeter;
		mnuInteriorMaximum.Textbox.DisplayValue = 0d;
		mnuInteriorMaximum.Textbox.DisplayValueIncrement = 0d;
		mnuInteriorMaximum.Textbox.DpiAware = true;
		mnuInteriorMaximum.Textbox.Expression = null;
		mnuInteriorMaximum.Textbox.Format = "0.#";
		mnuInteriorMaximum.Textbox.HideText = false;
		mnuInteriorMaximum.Textbox.Label = "Interior Maximum";
		mnuInteriorMaximum.Textbox.LabelBold = false;
		mnuInteriorMaximum.Textbox.LabelChecked = false;
		mnuInteriorMaximum.Textbox.LabelMode = NumericTextboxLabelMode.None;
		mnuInteriorMaximum.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuInteriorMaximum.Textbox.LabelTooltip = "";
		mnuInteriorMaximum.Textbox.LabelVisible = true;
		mnuInteriorMaximum.Textbox.LabelWidth = 150;
		mnuInteriorMaximum.Textbox.Location = new Point(33, 151);
		mnuInteriorMaximum.Textbox.MaximumValue = 0d;
		mnuInteriorMaximum.Textbox.MinimumSize = new Size(50, 20);
		mnuInteriorMaximum.Textbox.MinimumValue = 0d;
		mnuInteriorMaximum.Textbox.Name = "ValrefenNumericTextbox";
		mnuInteriorMaximum.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuInteriorMaximum.Parameters");
		mnuInteriorMaximum.Textbox.Precision = 2;
		mnuInteriorMaximum.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuInteriorMaximum.Textbox.ReadOnly = true;
		mnuInteriorMaximum.Textbox.ShowText = true;
		mnuInteriorMaximum.Textbox.Size = new Size(300, 21);
		mnuInteriorMaximum.Textbox.TabIndex = 6;
		mnuInteriorMaximum.Textbox.TextBoxBackColor = SystemColors.Control;
		mnuInteriorMaximum.Textbox.TextOverride = null;
		mnuInteriorMaximum.Textbox.TextOverrideEnabled = false;
		mnuInteriorMaximum.Textbox.UnitsVisible = true;
		mnuInteriorMaximum.Textbox.UnitsWidth = 70;
		mnuInteriorMaximum.Textbox.Value = 0d;
		mnuInteriorMaximum.Textbox.ValueBold = false;
		mnuInteriorMaximum.Textbox.ValueMode = NumericTextboxValueMode.Manual;
		mnuInteriorMaximum.Textbox.ValueUnits = Units.CandelaPerSquareMeter;
		mnuInteriorMaximum.Textbox.ValueUpdateDelayInterval = 1000;
		mnuInteriorMaximum.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuInteriorMaximum.Textbox.ValueVisible = true;
		mnuInteriorMaximum.Textbox.ValueWidth = 80;
		mnuInteriorMaximum.Textbox.Writeable = false;
		// 
		// mnuExteriorMaximum
		// 
		mnuExteriorMaximum.BackColor = Color.Transparent;
		mnuExteriorMaximum.Name = "mnuExteriorMaximum";
		mnuExteriorMaximum.Size = new Size(300, 21);
		mnuExteriorMaximum.Text = "ValrefenToolStripNumericTextbox2";
		// 
		// mnuExteriorMaximum.Textbox
		// 
		mnuExteriorMaximum.Textbox.AccessibleName = "mnuExteriorMaximumLuminance";
		mnuExteriorMaximum.Textbox.BackColor = Color.Transparent;
		mnuExteriorMaximum.Textbox.BoundingMode = ValueBoundingMode.None;
		mnuExteriorMaximum.Textbox.DisplayUnits = Units.CandelaPerSquareMeter;
		mnuExteriorMaximum.Textbox.DisplayValue = 0d;
		mnuExteriorMaximum.Textbox.DisplayValueIncrement = 0d;
		mnuExteriorMaximum.Textbox.DpiAware = true;
		mnuExteriorMaximum.Textbox.Expression = null;
		mnuExteriorMaximum.Textbox.Format = "0.#";
		mnuExteriorMaximum.Textbox.HideText = false;
		mnuExteriorMaximum.Textbox.Label = "Exterior Maximum";
		mnuExteriorMaximum.Textbox.LabelBold = false;
		mnuExteriorMaximum.Textbox.LabelChecked = false;
		mnuExteriorMaximum.Textbox.LabelMode = NumericTextboxLabelMode.None;
		mnuExteriorMaximum.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuExteriorMaximum.Textbox.LabelTooltip = "";
		mnuExteriorMaximum.Textbox.LabelVisible = true;
		mnuExteriorMaximum.Textbox.LabelWidth = 150;
		mnuExteriorMaximum.Textbox.Location = new Point(33, 175);
		mnuExteriorMaximum.Textbox.MaximumValue = 0d;
		mnuExteriorMaximum.Textbox.MinimumSize = new Size(50, 20);
		mnuExteriorMaximum.Textbox.MinimumValue = 0d;
		mnuExteriorMaximum.Textbox.Name = "ValrefenNumericTextbox";
		mnuExteriorMaximum.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuExteriorMaximum.Parameters");
		mnuExteriorMaximum.Textbox.Precision = 2;
		mnuExteriorMaximum.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuExteriorMaximum.Textbox.ReadOnly = true;
		mnuExteriorMaximum.Textbox.ShowText = true;
		mnuExteriorMaximum.Textbox.Size = new Size(300, 21);
		mnuExteriorMaximum.Textbox.TabIndex = 7;
		mnuExteriorMaximum.Textbox.TextBoxBackColor = SystemColors.Control;
		mnuExteriorMaximum.Textbox.TextOverride = null;
		mnuExteriorMaximum.Textbox.TextOverrideEnabled = false;
		mnuExteriorMaximum.Textbox.UnitsVisible = true;
		mnuExteriorMaximum.Textbox.UnitsWidth = 70;
		mnuExteriorMaximum.Textbox.Value = 0d;
		mnuExteriorMaximum.Textbox.ValueBold = false;
		mnuExteriorMaximum.Textbox.ValueMode = NumericTextboxValueMode.Manual;
		mnuExteriorMaximum.Textbox.ValueUnits = Units.CandelaPerSquareMeter;
		mnuExteriorMaximum.Textbox.ValueUpdateDelayInterval = 1000;
		mnuExteriorMaximum.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuExteriorMaximum.Textbox.ValueVisible = true;
		mnuExteriorMaximum.Textbox.ValueWidth = 80;
		mnuExteriorMaximum.Textbox.Writeable = false;
		// 
		// ToolStripSeparator4
		// 
		ToolStripSeparator4.Name = "ToolStripSeparator4";
		ToolStripSeparator4.Size = new Size(357, 6);
		// 
		// mnuShowLinearScale
		// 
		mnuShowLinearScale.Checked = true;
		mnuShowLinearScale.CheckOnClick = true;
		mnuShowLinearScale.CheckState = CheckState.Checked;
		mnuShowLinearScale.ChildMode = false;
		mnuShowLinearScale.Name = "mnuShowLinearScale";
		mnuShowLinearScale.OptionMode = false;
		mnuShowLinearScale.Size = new Size(360, 22);
		mnuShowLinearScale.Text = "Show Linear Scale";
		mnuShowLinearScale.ToolTipText = "Custom, Interior, or Exterior Maximum Required";
		// 
		// mnuShowPowerLawScale
		// 
		mnuShowPowerLawScale.CheckOnClick = true;
		mnuShowPowerLawScale.ChildMode = false;
		mnuShowPowerLawScale.Name = "mnuShowPowerLawScale";
		mnuShowPowerLawScale.OptionMode = false;
		mnuShowPowerLawScale.Size = new Size(360, 22);
		mnuShowPowerLawScale.Text = "Show Power Law Scale";
		// 
		// ToolStripSeparator2
		// 
		ToolStripSeparator2.Alignment = ToolStripItemAlignment.Right;
		ToolStripSeparator2.Name = "ToolStripSeparator2";
		ToolStripSeparator2.Size = new Size(6, 25);
		// 
		// mnuDisplayOptions
		// 
		mnuDisplayOptions.DropDownItems.AddRange(new ToolStripItem[] { mnuLuminousBox, mnuDaylightDirection, mnuDaylightMeters, ToolStripSeparator10, mnuDisplayMode, mnuLightComponent, ToolStripSeparator11, mnuEnvironment, mnuExposure, mnuGamma, ToolStripSeparator17, mnuColorTemperatureMode, mnuColorTemperature, ToolStripSeparator9, mnuIlluminanceUnits });
		mnuDisplayOptions.Image = My.Resources.Resources.DisplayOptions;
		mnuDisplayOptions.ImageTransparentColor = Color.Magenta;
		mnuDisplayOptions.Name = "mnuDisplayOptions";
		mnuDisplayOptions.Size = new Size(119, 22);
		mnuDisplayOptions.Text = "Display Options";
		// 
		// mnuLuminousBox
		// 
		mnuLuminousBox.CheckOnClick = true;
		mnuLuminousBox.ChildMode = false;
		mnuLuminousBox.Name = "mnuLuminousBox";
		mnuLuminousBox.OptionMode = false;
		mnuLuminousBox.Size = new Size(360, 22);
		mnuLuminousBox.Text = "Show Luminaire Luminous Boxes";
		// 
		// mnuDaylightDirection
		// 
		mnuDaylightDirection.CheckOnClick = true;
		mnuDaylightDirection.ChildMode = false;
		mnuDaylightDirection.Name = "mnuDaylightDirection";
		mnuDaylightDirection.OptionMode = false;
		mnuDaylightDirection.Size = new Size(360, 22);
		mnuDaylightDirection.Text = "Show Daylight Transition Surface Direction";
		// 
		// mnuDaylightMeters
		// 
		mnuDaylightMeters.CheckOnClick = true;
		mnuDaylightMeters.ChildMode = false;
		mnuDaylightMeters.Name = "mnuDaylightMeters";
		mnuDaylightMeters.OptionMode = false;
		mnuDaylightMeters.Size = new Size(360, 22);
		mnuDaylightMeters.Text = "Show Annual Daylight Meters";
		// 
		// ToolStripSeparator10
		// 
		ToolStripSeparator10.Name = "ToolStripSeparator10";
		ToolStripSeparator10.Size = new Size(357, 6);
		// 
		// mnuDisplayMode
		// 
		mnuDisplayMode.BackColor = Color.Transparent;
		mnuDisplayMode.ComboBox.AccessibleName = "mnuDisplayMode";
		mnuDisplayMode.ComboBox.BackColor = Color.Transparent;
		mnuDisplayMode.ComboBox.DpiAware = true;
		mnuDisplayMode.ComboBox.Label = "Display Mode";
		mnuDisplayMode.ComboBox.LabelVisible = true;
		mnuDisplayMode.ComboBox.LabelWidth = 150;
		mnuDisplayMode.ComboBox.Location = new Point(33, 75);
		mnuDisplayMode.ComboBox.MinimumSize = new Size(50, 20);
		mnuDisplayMode.ComboBox.Name = "ValrefenLabelComboBox";
		mnuDisplayMode.ComboBox.Size = new Size(300, 21);
		mnuDisplayMode.ComboBox.TabIndex = 6;
		mnuDisplayMode.ComboBox.ValueWidth = 150;
		mnuDisplayMode.Name = "mnuDisplayMode";
		mnuDisplayMode.Size = new Size(300, 21);
		mnuDisplayMode.Text = "ValrefenToolStripComboBox1";
		// 
		// mnuLightComponent
		// 
		mnuLightComponent.BackColor = Color.Transparent;
		mnuLightComponent.ComboBox.AccessibleName = "mnuLightComponent";
		mnuLightComponent.ComboBox.BackColor = Color.Transparent;
		mnuLightComponent.ComboBox.DpiAware = true;
		mnuLightComponent.ComboBox.Label = "Light Component";
		mnuLightComponent.ComboBox.LabelVisible = true;
		mnuLightComponent.ComboBox.LabelWidth = 150;
		mnuLightComponent.ComboBox.Location = new Point(33, 99);
		mnuLightComponent.ComboBox.MinimumSize = new Size(50, 20);
		mnuLightComponent.ComboBox.Name = "ValrefenLabelComboBox";
		mnuLightComponent.ComboBox.Size = new Size(300, 21);
		mnuLightComponent.ComboBox.TabIndex = 9;
		mnuLightComponent.ComboBox.ValueWidth = 150;
		mnuLightComponent.Name = "mnuLightComponent";
		mnuLightComponent.Size = new Size(300, 21);
		mnuLightComponent.Text = "ValrefenToolStripComboBox1";
		// 
		// ToolStripSeparator11
		// 
		ToolStripSeparator11.Name = "ToolStripSeparator11";
		ToolStripSeparator11.Size = new Size(357, 6);
		// 
		// mnuEnvironment
		// 
		mnuEnvironment.BackColor = Color.Transparent;
		mnuEnvironment.ComboBox.AccessibleName = "mnuExposureDaylight";
		mnuEnvironment.ComboBox.BackColor = Color.Transparent;
		mnuEnvironment.ComboBox.DpiAware = true;
		mnuEnvironment.ComboBox.Label = "Exposure";
		mnuEnvironment.ComboBox.LabelVisible = true;
		mnuEnvironment.ComboBox.LabelWidth = 150;
		mnuEnvironment.ComboBox.Location = new Point(33, 129);
		mnuEnvironment.ComboBox.MinimumSize = new Size(50, 20);
		mnuEnvironment.ComboBox.Name = "ValrefenLabelComboBox";
		mnuEnvironment.ComboBox.Size = new Size(300, 21);
		mnuEnvironment.ComboBox.TabIndex = 9;
		mnuEnvironment.ComboBox.ValueWidth = 150;
		mnuEnvironment.Name = "mnuEnvironment";
		mnuEnvironment.Size = new Size(300, 21);
		mnuEnvironment.Text = "ValrefenToolStripComboBox1";
		// 
		// mnuExposure
		// 
		mnuExposure.BackColor = Color.Transparent;
		mnuExposure.Name = "mnuExposure";
		mnuExposure.Size = new Size(200, 21);
		mnuExposure.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuExposure.Textbox
		// 
		mnuExposure.Textbox.AccessibleName = "mnuExposure";
		mnuExposure.Textbox.BackColor = Color.Transparent;
		mnuExposure.Textbox.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
		mnuExposure.Textbox.DisplayUnits = Units.None;
		mnuExposure.Textbox.DisplayValue = 0d;
		mnuExposure.Textbox.DisplayValueIncrement = 0.25d;
		mnuExposure.Textbox.DpiAware = true;
		mnuExposure.Textbox.Expression = null;
		mnuExposure.Textbox.Format = "0.###";
		mnuExposure.Textbox.HideText = false;
		mnuExposure.Textbox.Label = "Exposure";
		mnuExposure.Textbox.LabelBold = false;
		mnuExposure.Textbox.LabelChecked = false;
		mnuExposure.Textbox.LabelMode = NumericTextboxLabelMode.Visible;
		mnuExposure.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuExposure.Textbox.LabelTooltip = "";
		mnuExposure.Textbox.LabelVisible = true;
		mnuExposure.Textbox.LabelWidth = 150;
		mnuExposure.Textbox.Location = new Point(33, 153);
		mnuExposure.Textbox.MaximumValue = 8d;
		mnuExposure.Textbox.MinimumSize = new Size(50, 20);
		mnuExposure.Textbox.MinimumValue = -8d;
		mnuExposure.Textbox.Name = "ValrefenNumericTextbox";
		mnuExposure.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuExposure.Parameters");
		mnuExposure.Textbox.Precision = 2;
		mnuExposure.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuExposure.Textbox.ReadOnly = false;
		mnuExposure.Textbox.ShowText = true;
		mnuExposure.Textbox.Size = new Size(200, 21);
		mnuExposure.Textbox.TabIndex = 2;
		mnuExposure.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuExposure.Textbox.TextOverride = null;
		mnuExposure.Textbox.TextOverrideEnabled = false;
		mnuExposure.Textbox.UnitsVisible = false;
		mnuExposure.Textbox.UnitsWidth = 20;
		mnuExposure.Textbox.Value = 0d;
		mnuExposure.Textbox.ValueBold = false;
		mnuExposure.Textbox.ValueMode = NumericTextboxValueMode.Golden;
		mnuExposure.Textbox.ValueUnits = Units.None;
		mnuExposure.Textbox.ValueUpdateDelayInterval = 1000;
		mnuExposure.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuExposure.Textbox.ValueVisible = true;
		mnuExposure.Textbox.ValueWidth = 50;
		mnuExposure.Textbox.Writeable = true;
		// 
		// mnuGamma
		// 
		mnuGamma.BackColor = Color.Transparent;
		mnuGamma.Name = "mnuGamma";
		mnuGamma.Size = new Size(200, 21);
		mnuGamma.Text = "ValrefenToolStripNumericTextbox2";
		// 
		// mnuGamma.Textbox
		// 
		mnuGamma.Textbox.AccessibleName = "mnuGamma";
		mnuGamma.Textbox.BackColor = Color.Transparent;
		mnuGamma.Textbox.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
		mnuGamma.Textbox.DisplayUnits = Units.None;
		mnuGamma.Textbox.DisplayValue = 1d;
		mnuGamma.Textbox.DisplayValueIncrement = 0.1d;
		mnuGamma.Textbox.DpiAware = true;
		mnuGamma.Textbox.Expression = null;
		mnuGamma.Textbox.Format = "0.###";
		mnuGamma.Textbox.HideText = false;
		mnuGamma.Textbox.Label = "Monitor Gamma Factor";
		mnuGamma.Textbox.LabelBold = false;
		mnuGamma.Textbox.LabelChecked = false;
		mnuGamma.Textbox.LabelMode = NumericTextboxLabelMode.Visible;
		mnuGamma.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuGamma.Textbox.LabelTooltip = "";
		mnuGamma.Textbox.LabelVisible = true;
		mnuGamma.Textbox.LabelWidth = 150;
		mnuGamma.Textbox.Location = new Point(33, 177);
		mnuGamma.Textbox.MaximumValue = 3d;
		mnuGamma.Textbox.MinimumSize = new Size(50, 20);
		mnuGamma.Textbox.MinimumValue = 1d;
		mnuGamma.Textbox.Name = "ValrefenNumericTextbox";
		mnuGamma.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuGamma.Parameters");
		mnuGamma.Textbox.Precision = 2;
		mnuGamma.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuGamma.Textbox.ReadOnly = false;
		mnuGamma.Textbox.ShowText = true;
		mnuGamma.Textbox.Size = new Size(200, 21);
		mnuGamma.Textbox.TabIndex = 3;
		mnuGamma.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuGamma.Textbox.TextOverride = null;
		mnuGamma.Textbox.TextOverrideEnabled = false;
		mnuGamma.Textbox.UnitsVisible = false;
		mnuGamma.Textbox.UnitsWidth = 20;
		mnuGamma.Textbox.Value = 1d;
		mnuGamma.Textbox.ValueBold = false;
		mnuGamma.Textbox.ValueMode = NumericTextboxValueMode.Golden;
		mnuGamma.Textbox.ValueUnits = Units.None;
		mnuGamma.Textbox.ValueUpdateDelayInterval = 1000;
		mnuGamma.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuGamma.Textbox.ValueVisible = true;
		mnuGamma.Textbox.ValueWidth = 50;
		mnuGamma.Textbox.Writeable = true;
		// 
		// ToolStripSeparator17
		// 
		ToolStripSeparator17.Name = "ToolStripSeparator17";
		ToolStripSeparator17.Size = new Size(357, 6);
		// 
		// mnuColorTemperatureMode
		// 
		mnuColorTemperatureMode.BackColor = Color.Transparent;
		mnuColorTemperatureMode.ComboBox.AccessibleName = "mnuColorTemperatureMode";
		mnuColorTemperatureMode.ComboBox.BackColor = Color.Transparent;
		mnuColorTemperatureMode.ComboBox.DpiAware = true;
		mnuColorTemperatureMode.ComboBox.Label = "Color Temperature Mode";
		mnuColorTemperatureMode.ComboBox.LabelVisible = true;
		mnuColorTemperatureMode.ComboBox.LabelWidth = 150;
		mnuColorTemperatureMode.ComboBox.Location = new Point(33, 207);
		mnuColorTemperatureMode.ComboBox.MinimumSize = new Size(50, 20);
		mnuColorTemperatureMode.ComboBox.Name = "ValrefenLabelComboBox";
		mnuColorTemperatureMode.ComboBox.Size = new Size(300, 21);
		mnuColorTemperatureMode.ComboBox.TabIndex = 6;
		mnuColorTemperatureMode.ComboBox.ValueWidth = 150;
		mnuColorTemperatureMode.Name = "mnuColorTemperatureMode";
		mnuColorTemperatureMode.Size = new Size(300, 21);
		mnuColorTemperatureMode.Text = "ValrefenToolStripComboBox1";
		// 
		// mnuColorTemperature
		// 
		mnuColorTemperature.BackColor = Color.Transparent;
		mnuColorTemperature.Name = "mnuColorTemperature";
		mnuColorTemperature.Size = new Size(230, 21);
		// 
		// mnuColorTemperature.Textbox
		// 
		mnuColorTemperature.Textbox.AccessibleName = "mnuColorTemperature";
		mnuColorTemperature.Textbox.BackColor = Color.Transparent;
		mnuColorTemperature.Textbox.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
		mnuColorTemperature.Textbox.DisplayUnits = Units.Kelvin;
		mnuColorTemperature.Textbox.DisplayValue = 1800d;
		mnuColorTemperature.Textbox.DisplayValueIncrement = 0d;
		mnuColorTemperature.Textbox.DpiAware = true;
		mnuColorTemperature.Textbox.Expression = null;
		mnuColorTemperature.Textbox.Format = "";
		mnuColorTemperature.Textbox.HideText = false;
		mnuColorTemperature.Textbox.Label = "Color Temperature";
		mnuColorTemperature.Textbox.LabelBold = false;
		mnuColorTemperature.Textbox.LabelChecked = false;
		mnuColorTemperature.Textbox.LabelMode = NumericTextboxLabelMode.Visible;
		mnuColorTemperature.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuColorTemperature.Textbox.LabelTooltip = "";
		mnuColorTemperature.Textbox.LabelVisible = true;
		mnuColorTemperature.Textbox.LabelWidth = 150;
		mnuColorTemperature.Textbox.Location = new Point(33, 231);
		mnuColorTemperature.Textbox.MaximumValue = 20000d;
		mnuColorTemperature.Textbox.MinimumSize = new Size(50, 20);
		mnuColorTemperature.Textbox.MinimumValue = 1800d;
		mnuColorTemperature.Textbox.Name = "ValrefenNumericTextbox";
		mnuColorTemperature.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuColorTemperature.Parameters");
		mnuColorTemperature.Textbox.Precision = 2;
		mnuColorTemperature.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuColorTemperature.Textbox.ReadOnly = false;
		mnuColorTemperature.Textbox.ShowText = true;
		mnuColorTemperature.Textbox.Size = new Size(230, 21);
		mnuColorTemperature.Textbox.TabIndex = 11;
		mnuColorTemperature.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuColorTemperature.Textbox.TextOverride = null;
		mnuColorTemperature.Textbox.TextOverrideEnabled = false;
		mnuColorTemperature.Textbox.UnitsVisible = true;
		mnuColorTemperature.Textbox.UnitsWidth = 30;
		mnuColorTemperature.Textbox.Value = 1800d;
		mnuColorTemperature.Textbox.ValueBold = false;
		mnuColorTemperature.Textbox.ValueMode = NumericTextboxValueMode.Manual;
		mnuColorTemperature.Textbox.ValueUnits = Units.Kelvin;
		mnuColorTemperature.Textbox.ValueUpdateDelayInterval = 1000;
		mnuColorTemperature.Textbox.ValueUpdateMode = ValueUpdateMode.OnLostFocusOrEnterKey;
		mnuColorTemperature.Textbox.ValueVisible = true;
		mnuColorTemperature.Textbox.ValueWidth = 50;
		mnuColorTemperature.Textbox.Writeable = true;
		// 
		// ToolStripSeparator9
		// 
		ToolStripSeparator9.Name = "ToolStripSeparator9";
		ToolStripSeparator9.Size = new Size(357, 6);
		// 
		// mnuIlluminanceUnits
		// 
		mnuIlluminanceUnits.BackColor = Color.Transparent;
		mnuIlluminanceUnits.ComboBox.AccessibleName = "mnuDisplayMode";
		mnuIlluminanceUnits.ComboBox.BackColor = Color.Transparent;
		mnuIlluminanceUnits.ComboBox.DpiAware = true;
		mnuIlluminanceUnits.ComboBox.Label = "Illuminance Units";
		mnuIlluminanceUnits.ComboBox.LabelVisible = true;
		mnuIlluminanceUnits.ComboBox.LabelWidth = 150;
		mnuIlluminanceUnits.ComboBox.Location = new Point(33, 261);
		mnuIlluminanceUnits.ComboBox.MinimumSize = new Size(50, 20);
		mnuIlluminanceUnits.ComboBox.Name = "mnuIlluminanceUnits";
		mnuIlluminanceUnits.ComboBox.Size = new Size(300, 21);
		mnuIlluminanceUnits.ComboBox.TabIndex = 6;
		mnuIlluminanceUnits.ComboBox.ValueWidth = 150;
		mnuIlluminanceUnits.Name = "mnuIlluminanceUnits";
		mnuIlluminanceUnits.Size = new Size(300, 21);
		mnuIlluminanceUnits.Text = "mnuIlluminanceUnits";
		// 
		// mnuCalculate
		// 
		mnuCalculate.DropDownItems.AddRange(new ToolStripItem[] { btnCalculate, ToolStripSeparator13, btnPauseResume, btnNextCalculationStep, btnCancelCalculation, ToolStripSeparator12, btnCalculationSettings, btnDaylighting, btnCalculationSummary });
		mnuCalculate.Image = My.Resources.Resources.Calculate;
		mnuCalculate.ImageTransparentColor = Color.Magenta;
		mnuCalculate.Name = "mnuCalculate";
		mnuCalculate.Size = new Size(96, 22);
		mnuCalculate.Text = "Calculation";
		// 
		// btnCalculate
		// 
		btnCalculate.ChildMode = false;
		btnCalculate.Image = My.Resources.Resources.Calculate;
		btnCalculate.Name = "btnCalculate";
		btnCalculate.OptionMode = false;
		btnCalculate.ShortcutKeyDisplayString = "F12";
		btnCalculate.Size = new Size(152, 22);
		btnCalculate.Text = "Calculate";
		// 
		// ToolStripSeparator13
		// 
		ToolStripSeparator13.Name = "ToolStripSeparator13";
		ToolStripSeparator13.Size = new Size(149, 6);
		// 
		// btnPauseResume
		// 
		btnPauseResume.ChildMode = false;
		btnPauseResume.Image = My.Resources.Resources.PauseCalculation;
		btnPauseResume.Name = "btnPauseResume";
		btnPauseResume.OptionMode = false;
		btnPauseResume.ShortcutKeyDisplayString = "";
		btnPauseResume.Size = new Size(152, 22);
		btnPauseResume.Text = "Pause/Resume";
		// 
		// btnNextCalculationStep
		// 
		btnNextCalculationStep.ChildMode = false;
		btnNextCalculationStep.Image = My.Resources.Resources.NextCalculationStep;
		btnNextCalculationStep.Name = "btnNextCalculationStep";
		btnNextCalculationStep.OptionMode = false;
		btnNextCalculationStep.ShortcutKeyDisplayString = "";
		btnNextCalculationStep.Size = new Size(152, 22);
		btnNextCalculationStep.Text = "Next";
		// 
		// btnCancelCalculation
		// 
		btnCancelCalculation.ChildMode = false;
		btnCancelCalculation.Image = My.Resources.Resources.CancelCalculation;
		btnCancelCalculation.Name = "btnCancelCalculation";
		btnCancelCalculation.OptionMode = false;
		btnCancelCalculation.ShortcutKeyDisplayString = "";
		btnCancelCalculation.Size = new Size(152, 22);
		btnCancelCalculation.Text = "Cancel";
		// 
		// ToolStripSeparator12
		// 
		ToolStripSeparator12.Name = "ToolStripSeparator12";
		ToolStripSeparator12.Size = new Size(149, 6);
		// 
		// btnCalculationSettings
		// 
		btnCalculationSettings.ChildMode = false;
		btnCalculationSettings.Name = "btnCalculationSettings";
		btnCalculationSettings.OptionMode = false;
		btnCalculationSettings.Size = new Size(152, 22);
		btnCalculationSettings.Text = "Settings...";
		// 
		// btnDaylighting
		// 
		btnDaylighting.ChildMode = false;
		btnDaylighting.Name = "btnDaylighting";
		btnDaylighting.OptionMode = false;
		btnDaylighting.Size = new Size(152, 22);
		btnDaylighting.Text = "Daylighting...";
		// 
		// btnCalculationSummary
		// 
		btnCalculationSummary.ChildMode = false;
		btnCalculationSummary.Name = "btnCalculationSummary";
		btnCalculationSummary.OptionMode = false;
		btnCalculationSummary.Size = new Size(152, 22);
		btnCalculationSummary.Text = "Summary...";
		// 
		// mnuRaytrace
		// 
		mnuRaytrace.ButtonMode = ValrefenToolStripSplitButton.Mode.Options;
		mnuRaytrace.Checked = false;
		mnuRaytrace.DropDownItems.AddRange(new ToolStripItem[] { btnRaytraceParameters });
		mnuRaytrace.HighResolutionImage = null;
		mnuRaytrace.Image = My.Resources.Resources.Raytrace_Small;
		mnuRaytrace.ImageTransparentColor = Color.Magenta;
		mnuRaytrace.Name = "mnuRaytrace";
		mnuRaytrace.Size = new Size(84, 22);
		mnuRaytrace.SyncronizeImage = false;
		mnuRaytrace.SyncronizeText = false;
		mnuRaytrace.Text = "Raytrace";
		// 
		// btnRaytraceParameters
		// 
		btnRaytraceParameters.Name = "btnRaytraceParameters";
		btnRaytraceParameters.Size = new Size(173, 22);
		btnRaytraceParameters.Text = "Raytrace Settings...";
		// 
		// btnCalculationPoints
		// 
		btnCalculationPoints.ButtonMode = ValrefenToolStripSplitButton.Mode.OnOffOption;
		btnCalculationPoints.Checked = false;
		btnCalculationPoints.DropDownItems.AddRange(new ToolStripItem[] { mnuCalcPointsMetric, mnuShowMetric, ToolStripSeparator15, mnuShowMeterIndicators, mnuShowMarkPoints, ToolStripSeparator7, mnuCalcPointsPrecisionMode, mnuCalcPointsPrecision, ToolStripSeparator3, mnuCalcPointsFont, mnuCalcPointsColor, mnuCalcPointsSizeFactor, ToolStripSeparator8, btnStatisticalSummary });
		btnCalculationPoints.HighResolutionImage = null;
		btnCalculationPoints.Image = My.Resources.Resources.CalculationPoints;
		btnCalculationPoints.ImageTransparentColor = Color.Magenta;
		btnCalculationPoints.Name = "btnCalculationPoints";
		btnCalculationPoints.Size = new Size(98, 22);
		btnCalculationPoints.SyncronizeImage = false;
		btnCalculationPoints.SyncronizeText = false;
		btnCalculationPoints.Text = "Calc Points";
		btnCalculationPoints.ToolTipText = "Calculation Points";
		// 
		// mnuCalcPointsMetric
		// 
		mnuCalcPointsMetric.BackColor = Color.Transparent;
		mnuCalcPointsMetric.ComboBox.AccessibleName = "mnuCalcPointsMetric";
		mnuCalcPointsMetric.ComboBox.BackColor = Color.Transparent;
		mnuCalcPointsMetric.ComboBox.DpiAware = true;
		mnuCalcPointsMetric.ComboBox.Label = "Metric";
		mnuCalcPointsMetric.ComboBox.LabelVisible = true;
		mnuCalcPointsMetric.ComboBox.LabelWidth = 70;
		mnuCalcPointsMetric.ComboBox.Location = new Point(33, 3);
		mnuCalcPointsMetric.ComboBox.MinimumSize = new Size(50, 20);
		mnuCalcPointsMetric.ComboBox.Name = "ValrefenLabelComboBox";
		mnuCalcPointsMetric.ComboBox.Size = new Size(270, 21);
		mnuCalcPointsMetric.ComboBox.TabIndex = 11;
		mnuCalcPointsMetric.ComboBox.ValueWidth = 200;
		mnuCalcPointsMetric.Name = "mnuCalcPointsMetric";
		mnuCalcPointsMetric.Size = new Size(270, 21);
		// 
		// mnuShowMetric
		// 
		mnuShowMetric.CheckOnClick = true;
		mnuShowMetric.ChildMode = false;
		mnuShowMetric.Name = "mnuShowMetric";
		mnuShowMetric.OptionMode = false;
		mnuShowMetric.Size = new Size(330, 22);
		mnuShowMetric.Text = "Show Metric";
		// 
		// ToolStripSeparator15
		// 
		ToolStripSeparator15.Name = "ToolStripSeparator15";
		ToolStripSeparator15.Size = new Size(327, 6);
		// 
		// mnuShowMeterIndicators
		// 
		mnuShowMeterIndicators.CheckOnClick = true;
		mnuShowMeterIndicators.ChildMode = false;
		mnuShowMeterIndicators.Name = "mnuShowMeterIndicators";
		mnuShowMeterIndicators.OptionMode = false;
		mnuShowMeterIndicators.Size = new Size(330, 22);
		mnuShowMeterIndicators.Text = "Show Meter Indicators";
		// 
		// mnuShowMarkPoints
		// 
		mnuShowMarkPoints.CheckOnClick = true;
		mnuShowMarkPoints.ChildMode = false;
		mnuShowMarkPoints.Name = "mnuShowMarkPoints";
		mnuShowMarkPoints.OptionMode = false;
		mnuShowMarkPoints.Size = new Size(330, 22);
		mnuShowMarkPoints.Text = "Show Mark Points";
		// 
		// ToolStripSeparator7
		// 
		ToolStripSeparator7.Name = "ToolStripSeparator7";
		ToolStripSeparator7.Size = new Size(327, 6);
		// 
		// mnuCalcPointsPrecisionMode
		// 
		mnuCalcPointsPrecisionMode.BackColor = Color.Transparent;
		mnuCalcPointsPrecisionMode.ComboBox.AccessibleName = "mnuPrecisionMode";
		mnuCalcPointsPrecisionMode.ComboBox.BackColor = Color.Transparent;
		mnuCalcPointsPrecisionMode.ComboBox.DpiAware = true;
		mnuCalcPointsPrecisionMode.ComboBox.Label = "Precision Mode";
		mnuCalcPointsPrecisionMode.ComboBox.LabelVisible = true;
		mnuCalcPointsPrecisionMode.ComboBox.LabelWidth = 120;
		mnuCalcPointsPrecisionMode.ComboBox.Location = new Point(33, 105);
		mnuCalcPointsPrecisionMode.ComboBox.MinimumSize = new Size(50, 20);
		mnuCalcPointsPrecisionMode.ComboBox.Name = "ValrefenLabelComboBox";
		mnuCalcPointsPrecisionMode.ComboBox.Size = new Size(270, 21);
		mnuCalcPointsPrecisionMode.ComboBox.TabIndex = 8;
		mnuCalcPointsPrecisionMode.ComboBox.ValueWidth = 150;
		mnuCalcPointsPrecisionMode.Name = "mnuCalcPointsPrecisionMode";
		mnuCalcPointsPrecisionMode.Size = new Size(270, 21);
		mnuCalcPointsPrecisionMode.Text = "ValrefenToolStripComboBox1";
		// 
		// mnuCalcPointsPrecision
		// 
		mnuCalcPointsPrecision.BackColor = Color.Transparent;
		mnuCalcPointsPrecision.Name = "mnuCalcPointsPrecision";
		mnuCalcPointsPrecision.Size = new Size(170, 21);
		mnuCalcPointsPrecision.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuCalcPointsPrecision.Textbox
		// 
		mnuCalcPointsPrecision.Textbox.AccessibleName = "mnuCalcPointsPrecision";
		mnuCalcPointsPrecision.Textbox.BackColor = Color.Transparent;
		mnuCalcPointsPrecision.Textbox.BoundingMode = ValueBoundingMode.MinAndMaxInclusive;
		mnuCalcPointsPrecision.Textbox.DisplayUnits = Units.None;
		mnuCalcPointsPrecision.Textbox.DisplayValue = 0d;
		mnuCalcPointsPrecision.Textbox.DisplayValueIncrement = 1d;
		mnuCalcPointsPrecision.Textbox.DpiAware = true;
		mnuCalcPointsPrecision.Textbox.Expression = null;
		mnuCalcPointsPrecision.Textbox.Format = "0.###";
		mnuCalcPointsPrecision.Textbox.HideText = false;
		mnuCalcPointsPrecision.Textbox.Label = "Display Precision";
		mnuCalcPointsPrecision.Textbox.LabelBold = false;
		mnuCalcPointsPrecision.Textbox.LabelChecked = false;
		mnuCalcPointsPrecision.Textbox.LabelMode = NumericTextboxLabelMode.Visible;
		mnuCalcPointsPrecision.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuCalcPointsPrecision.Textbox.LabelTooltip = "";
		mnuCalcPointsPrecision.Textbox.LabelVisible = true;
		mnuCalcPointsPrecision.Textbox.LabelWidth = 120;
		mnuCalcPointsPrecision.Textbox.Location = new Point(33, 129);
		mnuCalcPointsPrecision.Textbox.MaximumValue = 4d;
		mnuCalcPointsPrecision.Textbox.MinimumSize = new Size(50, 20);
		mnuCalcPointsPrecision.Textbox.MinimumValue = 0d;
		mnuCalcPointsPrecision.Textbox.Name = "ValrefenNumericTextbox";
		mnuCalcPointsPrecision.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuCalcPointsPrecision.Parameters");
		mnuCalcPointsPrecision.Textbox.Precision = 2;
		mnuCalcPointsPrecision.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuCalcPointsPrecision.Textbox.ReadOnly = false;
		mnuCalcPointsPrecision.Textbox.ShowText = true;
		mnuCalcPointsPrecision.Textbox.Size = new Size(170, 21);
		mnuCalcPointsPrecision.Textbox.TabIndex = 2;
		mnuCalcPointsPrecision.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuCalcPointsPrecision.Textbox.TextOverride = null;
		mnuCalcPointsPrecision.Textbox.TextOverrideEnabled = false;
		mnuCalcPointsPrecision.Textbox.UnitsVisible = false;
		mnuCalcPointsPrecision.Textbox.UnitsWidth = 20;
		mnuCalcPointsPrecision.Textbox.Value = 0d;
		mnuCalcPointsPrecision.Textbox.ValueBold = false;
		mnuCalcPointsPrecision.Textbox.ValueMode = NumericTextboxValueMode.Golden;
		mnuCalcPointsPrecision.Textbox.ValueUnits = Units.None;
		mnuCalcPointsPrecision.Textbox.ValueUpdateDelayInterval = 1000;
		mnuCalcPointsPrecision.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuCalcPointsPrecision.Textbox.ValueVisible = true;
		mnuCalcPointsPrecision.Textbox.ValueWidth = 50;
		mnuCalcPointsPrecision.Textbox.Writeable = true;
		// 
		// mnuCalcPointsFont
		// 
		mnuCalcPointsFont.ChildMode = false;
		mnuCalcPointsFont.Name = "mnuCalcPointsFont";
		mnuCalcPointsFont.OptionMode = false;
		mnuCalcPointsFont.Size = new Size(330, 22);
		mnuCalcPointsFont.Text = "Font...";
		// 
		// mnuCalcPointsColor
		// 
		mnuCalcPointsColor.ChildMode = false;
		mnuCalcPointsColor.Name = "mnuCalcPointsColor";
		mnuCalcPointsColor.OptionMode = false;
		mnuCalcPointsColor.Size = new Size(330, 22);
		mnuCalcPointsColor.Text = "Color...";
		// 
		// mnuCalcPointsSizeFactor
		// 
		mnuCalcPointsSizeFactor.BackColor = Color.Transparent;
		mnuCalcPointsSizeFactor.Name = "mnuCalcPointsSizeFactor";
		mnuCalcPointsSizeFactor.Size = new Size(170, 21);
		mnuCalcPointsSizeFactor.Text = "ValrefenToolStripNumericTextbox1";
		// 
		// mnuCalcPointsSizeFactor.Textbox
		// 
		mnuCalcPointsSizeFactor.Textbox.AccessibleName = "mnuCalcPointsSizeFactor";
		mnuCalcPointsSizeFactor.Textbox.BackColor = Color.Transparent;
		mnuCalcPointsSizeFactor.Textbox.BoundingMode = ValueBoundingMode.None;
		mnuCalcPointsSizeFactor.Textbox.DisplayUnits = Units.None;
		mnuCalcPointsSizeFactor.Textbox.DisplayValue = 0.05d;
		mnuCalcPointsSizeFactor.Textbox.DisplayValueIncrement = 0.05d;
		mnuCalcPointsSizeFactor.Textbox.DpiAware = true;
		mnuCalcPointsSizeFactor.Textbox.Expression = null;
		mnuCalcPointsSizeFactor.Textbox.Format = "0.00";
		mnuCalcPointsSizeFactor.Textbox.HideText = false;
		mnuCalcPointsSizeFactor.Textbox.Label = "Size Factor";
		mnuCalcPointsSizeFactor.Textbox.LabelBold = false;
		mnuCalcPointsSizeFactor.Textbox.LabelChecked = false;
		mnuCalcPointsSizeFactor.Textbox.LabelMode = NumericTextboxLabelMode.Visible;
		mnuCalcPointsSizeFactor.Textbox.LabelTextAlign = ContentAlignment.TopLeft;
		mnuCalcPointsSizeFactor.Textbox.LabelTooltip = "";
		mnuCalcPointsSizeFactor.Textbox.LabelVisible = true;
		mnuCalcPointsSizeFactor.Textbox.LabelWidth = 120;
		mnuCalcPointsSizeFactor.Textbox.Location = new Point(33, 203);
		mnuCalcPointsSizeFactor.Textbox.MaximumValue = 100d;
		mnuCalcPointsSizeFactor.Textbox.MinimumSize = new Size(50, 20);
		mnuCalcPointsSizeFactor.Textbox.MinimumValue = 0.05d;
		mnuCalcPointsSizeFactor.Textbox.Name = "ValrefenNumericTextbox";
		mnuCalcPointsSizeFactor.Textbox.Parameters = (Dictionary<string, double>)resources.GetObject("mnuCalcPointsSizeFactor.Parameters");
		mnuCalcPointsSizeFactor.Textbox.Precision = 2;
		mnuCalcPointsSizeFactor.Textbox.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.None;
		mnuCalcPointsSizeFactor.Textbox.ReadOnly = false;
		mnuCalcPointsSizeFactor.Textbox.ShowText = true;
		mnuCalcPointsSizeFactor.Textbox.Size = new Size(170, 21);
		mnuCalcPointsSizeFactor.Textbox.TabIndex = 5;
		mnuCalcPointsSizeFactor.Textbox.TextBoxBackColor = SystemColors.Window;
		mnuCalcPointsSizeFactor.Textbox.TextOverride = null;
		mnuCalcPointsSizeFactor.Textbox.TextOverrideEnabled = false;
		mnuCalcPointsSizeFactor.Textbox.UnitsVisible = false;
		mnuCalcPointsSizeFactor.Textbox.UnitsWidth = 20;
		mnuCalcPointsSizeFactor.Textbox.Value = 0.05d;
		mnuCalcPointsSizeFactor.Textbox.ValueBold = false;
		mnuCalcPointsSizeFactor.Textbox.ValueMode = NumericTextboxValueMode.Golden;
		mnuCalcPointsSizeFactor.Textbox.ValueUnits = Units.None;
		mnuCalcPointsSizeFactor.Textbox.ValueUpdateDelayInterval = 1000;
		mnuCalcPointsSizeFactor.Textbox.ValueUpdateMode = ValueUpdateMode.Default;
		mnuCalcPointsSizeFactor.Textbox.ValueVisible = true;
		mnuCalcPointsSizeFactor.Textbox.ValueWidth = 50;
		mnuCalcPointsSizeFactor.Textbox.Writeable = true;
		// 
		// btnContours
		// 
		btnContours.Alignment = ToolStripItemAlignment.Right;
		btnContours.ButtonMode = ValrefenToolStripSplitButton.Mode.OnOffOption;
		btnContours.Checked = false;
		btnContours.DropDownItems.AddRange(new ToolStripItem[] { mnuShowIsolines, mnuShowSpatialMaps, ToolStripSeparator18, mnuContourStyles });
		btnContours.HighResolutionImage = null;
		btnContours.Image = My.Resources.Resources.ShowIsolinesCommand;
		btnContours.ImageTransparentColor = Color.Magenta;
		btnContours.Name = "btnContours";
		btnContours.Size = new Size(88, 22);
		btnContours.SyncronizeImage = false;
		btnContours.SyncronizeText = false;
		btnContours.Text = "Contours";
		btnContours.ToolTipText = "Isoline and Spatial Map Settings";
		// 
		// mnuShowIsolines
		// 
		mnuShowIsolines.CheckOnClick = true;
		mnuShowIsolines.ChildMode = true;
		mnuShowIsolines.Name = "mnuShowIsolines";
		mnuShowIsolines.OptionMode = false;
		mnuShowIsolines.Size = new Size(173, 22);
		mnuShowIsolines.Text = "Show Isolines";
		// 
		// mnuShowSpatialMaps
		// 
		mnuShowSpatialMaps.CheckOnClick = true;
		mnuShowSpatialMaps.ChildMode = false;
		mnuShowSpatialMaps.Name = "mnuShowSpatialMaps";
		mnuShowSpatialMaps.OptionMode = false;
		mnuShowSpatialMaps.Size = new Size(173, 22);
		mnuShowSpatialMaps.Text = "Show Spatial Maps";
		// 
		// ToolStripSeparator18
		// 
		ToolStripSeparator18.Name = "ToolStripSeparator18";
		ToolStripSeparator18.Size = new Size(170, 6);
		// 
		// mnuContourStyles
		// 
		mnuContourStyles.ChildMode = false;
		mnuContourStyles.Name = "mnuContourStyles";
		mnuContourStyles.OptionMode = false;
		mnuContourStyles.Size = new Size(173, 22);
		mnuContourStyles.Text = "Settings...";
		// 
		// Viewer
		Viewer.DisableDrawing = false;
		Viewer.Dock = DockStyle.Fill;
		Viewer.InitialView = DefaultView.AboveSouthWest;
		Viewer.Location = new Point(0, 25);
		Viewer.ManualClippingPlaneFar = false;
		Viewer.ManualClippingPlaneNear = false;
		Viewer.Name = "Viewer";
		Viewer.ProgressTotalVisible = false;
		Viewer.ProgressVisible = false;
		Viewer.Projection = Valrefen.Core.ViewProjection.Orthographic;
		Viewer.Size = new Size(1024, 743);
		Viewer.TabIndex = 4;
		Viewer.ViewerName = "Viewer";
		// 
		// btnStatisticalSummary
		// 
		btnStatisticalSummary.Name = "StatisticalSummaryToolStripMenuItem";
		btnStatisticalSummary.Size = new Size(330, 22);
		btnStatisticalSummary.Text = "Statistical Summary...";
		// 
		// ToolStripSeparator3
		// 
		ToolStripSeparator3.Name = "ToolStripSeparator3";
		ToolStripSeparator3.Size = new Size(327, 6);
		// 
		// ToolStripSeparator8
		// 
		ToolStripSeparator8.Name = "ToolStripSeparator8";
		ToolStripSeparator8.Size = new Size(327, 6);
		// 
		// HeliosViewer
		// 
		AutoScaleDimensions = new SizeF(6f, 13f);
		AutoScaleMode = AutoScaleMode.Font;
		Controls.Add(Viewer);
		Controls.Add(tlbHeliosViewer);
		Name = "HeliosViewer";
		Size = new Size(1024, 768);
		tlbHeliosViewer.ResumeLayout(false);
		tlbHeliosViewer.PerformLayout();
		Resize += new EventHandler(HeliosViewer_Resize);
		ResumeLayout(false);
		PerformLayout();

	}
}
