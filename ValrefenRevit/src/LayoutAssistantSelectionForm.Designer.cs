using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using static Valrefen.Core.EnumerableExtensions;
using static Valrefen.Core.EnumResourceConverterModule;
using static Valrefen.Core.ValrefenUnitConversion;
using static Valrefen.UI.ValrefenNumericTextboxExtensions;
using static Valrefen.UI.StringExtensions;

using Color = System.Drawing.Color;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class LayoutAssistantSelectionForm : Valrefen.UI.ValrefenForm
    {
        
        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure the base form is disposed even if disposing the
            // component container throws.
            try
            {
                // components stays null when the designer created no components that need it, so
                // it is checked before use.
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LayoutAssistantSelectionForm));
            this._btnSelectLuminaire = new Button();
            this._btnSelectLuminaire.Click += new EventHandler(this.btnSelectLuminaire_Click);
            this._btnSelectGrid = new Button();
            this._btnSelectGrid.Click += new EventHandler(this.btnSelectGrid_Click);
            this.ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            this._btnCancel = new Button();
            this._btnOK = new Button();
            this.txtGridU = new Valrefen.UI.ValrefenNumericTextbox();
            this.txtGridV = new Valrefen.UI.ValrefenNumericTextbox();
            this.txtRotation = new Valrefen.UI.ValrefenNumericTextbox();
            this.pnlSpatialElements = new FlowLayoutPanel();
            this.Label4 = new Label();
            this.Label9 = new Label();
            this.Label10 = new Label();
            this.pnlLuminaire = new FlowLayoutPanel();
            this.Label5 = new Label();
            this.Label7 = new Label();
            this.Label1 = new Label();
            this._btnRotation = new Button();
            this._btnRotation.Click += new EventHandler(this.btnRotation_Click);
            this.Label2 = new Label();
            this.Label3 = new Label();
            this._btnSelectMaskElements = new Button();
            this._btnSelectMaskElements.Click += new EventHandler(this.btnSelectMaskElements_Click);
            this.pnlExclusionMasks = new FlowLayoutPanel();
            this.Label6 = new Label();
            this.Label8 = new Label();
            this._btnSelectMaskRegions = new Button();
            this._btnSelectMaskRegions.Click += new EventHandler(this.btnSelectMaskRegions_Click);
            this._btnSelectBoundaries = new Button();
            this._btnSelectBoundaries.Click += new EventHandler(this.btnSelectBoundaries_Click);
            this._btnSelectBoundary = new Button();
            this._btnSelectBoundary.Click += new EventHandler(this.btnSelectBoundary_Click);
            this.Label11 = new Label();
            this.Label12 = new Label();
            this._btnSelectSingleCalcPointsGrid = new Button();
            this._btnSelectSingleCalcPointsGrid.Click += new EventHandler(this.btnSelectSingleCalcPointsGrid_Click);
            this._btnSelectMultipleCalcPointsGrid = new Button();
            this._btnSelectMultipleCalcPointsGrid.Click += new EventHandler(this.btnSelectMultipleCalcPointsGrid_Click);
            this.Label14 = new Label();
            this.Label13 = new Label();
            this.pnlCalcPoints = new FlowLayoutPanel();
            this.lblCalcPointRequirements = new Label();
            this.pnlSpatialElements.SuspendLayout();
            this.pnlLuminaire.SuspendLayout();
            this.pnlExclusionMasks.SuspendLayout();
            this.pnlCalcPoints.SuspendLayout();
            this.SuspendLayout();
            //
            //btnSelectLuminaire
            //
            this._btnSelectLuminaire.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._btnSelectLuminaire.Location = new Point(12, 285);
            this._btnSelectLuminaire.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectLuminaire.Name = "_btnSelectLuminaire";
            this._btnSelectLuminaire.Size = new Size(132, 23);
            this._btnSelectLuminaire.TabIndex = 5;
            this._btnSelectLuminaire.Text = "Luminaire...";
            this._btnSelectLuminaire.UseVisualStyleBackColor = true;
            //
            //btnSelectGrid
            //
            this._btnSelectGrid.Location = new Point(12, 489);
            this._btnSelectGrid.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectGrid.Name = "_btnSelectGrid";
            this._btnSelectGrid.Size = new Size(200, 23);
            this._btnSelectGrid.TabIndex = 9;
            this._btnSelectGrid.Text = "Ceiling Grid Tile (Select 3 points)...";
            this._btnSelectGrid.UseVisualStyleBackColor = true;
            //
            //ValrefenHelpButton1
            //
            this.ValrefenHelpButton1.BackColor = Color.Transparent;
            this.ValrefenHelpButton1.Anchor = (AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ValrefenHelpButton1.Location = new Point(259, 642);
            this.ValrefenHelpButton1.Margin = new Padding(3, 30, 3, 3);
            this.ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            this.ValrefenHelpButton1.ShowParentFormHelp = true;
            this.ValrefenHelpButton1.Size = new Size(23, 23);
            this.ValrefenHelpButton1.TabIndex = 16;
            //
            //btnCancel
            //
            this._btnCancel.DialogResult = DialogResult.Cancel;
            this._btnCancel.Location = new Point(178, 642);
            this._btnCancel.Margin = new Padding(3, 30, 3, 20);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new Size(75, 23);
            this._btnCancel.TabIndex = 15;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            //
            //btnOK
            //
            this._btnOK.DialogResult = DialogResult.OK;
            this._btnOK.Location = new Point(12, 642);
            this._btnOK.Margin = new Padding(3, 30, 3, 20);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new Size(160, 23);
            this._btnOK.TabIndex = 14;
            this._btnOK.Text = "Layout Assistant...";
            this._btnOK.UseVisualStyleBackColor = true;
            //
            //txtGridU
            //
            this.txtGridU.BackColor = Color.Transparent;
            this.txtGridU.BoundingMode = Valrefen.Core.ValueBoundingMode.MinAndMaxInclusive;
            this.txtGridU.DisplayUnits = Valrefen.Core.Units.Feet;
            this.txtGridU.DisplayValue = 0.0;
            this.txtGridU.DisplayValueIncrement = 0.0;
            this.txtGridU.DpiAware = true;
            this.txtGridU.Expression = null;
            this.txtGridU.Format = "0.###";
            this.txtGridU.HideText = false;
            this.txtGridU.Label = "Grid Size U";
            this.txtGridU.LabelBold = false;
            this.txtGridU.LabelChecked = false;
            this.txtGridU.LabelMode = Valrefen.UI.NumericTextboxLabelMode.None;
            this.txtGridU.LabelTextAlign = ContentAlignment.TopLeft;
            this.txtGridU.LabelTooltip = "";
            this.txtGridU.LabelVisible = true;
            this.txtGridU.LabelWidth = 150;
            this.txtGridU.Location = new Point(12, 547);
            this.txtGridU.MaximumValue = 0.0;
            this.txtGridU.MinimumSize = new Size(50, 20);
            this.txtGridU.MinimumValue = 0.0;
            this.txtGridU.Name = "txtGridU";
            this.txtGridU.Parameters = (System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridU.Parameters"));
            this.txtGridU.Precision = 2;
            this.txtGridU.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.SignificantFigures;
            this.txtGridU.ReadOnly = true;
            this.txtGridU.ShowText = true;
            this.txtGridU.Size = new Size(230, 21);
            this.txtGridU.TabIndex = 11;
            this.txtGridU.TextBoxBackColor = SystemColors.Control;
            this.txtGridU.TextOverride = null;
            this.txtGridU.TextOverrideEnabled = false;
            this.txtGridU.UnitsVisible = true;
            this.txtGridU.UnitsWidth = 30;
            this.txtGridU.Value = 0.0;
            this.txtGridU.ValueBold = false;
            this.txtGridU.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtGridU.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtGridU.ValueUpdateDelayInterval = 1000;
            this.txtGridU.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.OnInput;
            this.txtGridU.ValueVisible = true;
            this.txtGridU.ValueWidth = 50;
            this.txtGridU.Writeable = false;
            //
            //txtGridV
            //
            this.txtGridV.BackColor = Color.Transparent;
            this.txtGridV.BoundingMode = Valrefen.Core.ValueBoundingMode.MinAndMaxInclusive;
            this.txtGridV.DisplayUnits = Valrefen.Core.Units.Feet;
            this.txtGridV.DisplayValue = 0.0;
            this.txtGridV.DisplayValueIncrement = 0.0;
            this.txtGridV.DpiAware = true;
            this.txtGridV.Expression = null;
            this.txtGridV.Format = "0.###";
            this.txtGridV.HideText = false;
            this.txtGridV.Label = "Grid Size V";
            this.txtGridV.LabelBold = false;
            this.txtGridV.LabelChecked = false;
            this.txtGridV.LabelMode = Valrefen.UI.NumericTextboxLabelMode.None;
            this.txtGridV.LabelTextAlign = ContentAlignment.TopLeft;
            this.txtGridV.LabelTooltip = "";
            this.txtGridV.LabelVisible = true;
            this.txtGridV.LabelWidth = 150;
            this.txtGridV.Location = new Point(12, 573);
            this.txtGridV.MaximumValue = 0.0;
            this.txtGridV.MinimumSize = new Size(50, 20);
            this.txtGridV.MinimumValue = 0.0;
            this.txtGridV.Name = "txtGridV";
            this.txtGridV.Parameters = (System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtGridV.Parameters"));
            this.txtGridV.Precision = 2;
            this.txtGridV.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.SignificantFigures;
            this.txtGridV.ReadOnly = true;
            this.txtGridV.ShowText = true;
            this.txtGridV.Size = new Size(230, 21);
            this.txtGridV.TabIndex = 12;
            this.txtGridV.TextBoxBackColor = SystemColors.Control;
            this.txtGridV.TextOverride = null;
            this.txtGridV.TextOverrideEnabled = false;
            this.txtGridV.UnitsVisible = true;
            this.txtGridV.UnitsWidth = 30;
            this.txtGridV.Value = 0.0;
            this.txtGridV.ValueBold = false;
            this.txtGridV.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtGridV.ValueUnits = Valrefen.Core.Units.Feet;
            this.txtGridV.ValueUpdateDelayInterval = 1000;
            this.txtGridV.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.OnInput;
            this.txtGridV.ValueVisible = true;
            this.txtGridV.ValueWidth = 50;
            this.txtGridV.Writeable = false;
            //
            //txtRotation
            //
            this.txtRotation.BackColor = Color.Transparent;
            this.txtRotation.BoundingMode = Valrefen.Core.ValueBoundingMode.MinAndMaxInclusive;
            this.txtRotation.DisplayUnits = Valrefen.Core.Units.Degrees;
            this.txtRotation.DisplayValue = 0.0;
            this.txtRotation.DisplayValueIncrement = 0.0;
            this.txtRotation.DpiAware = true;
            this.txtRotation.Expression = null;
            this.txtRotation.Format = "0.###";
            this.txtRotation.HideText = false;
            this.txtRotation.Label = "Rotation θ";
            this.txtRotation.LabelBold = false;
            this.txtRotation.LabelChecked = false;
            this.txtRotation.LabelMode = Valrefen.UI.NumericTextboxLabelMode.None;
            this.txtRotation.LabelTextAlign = ContentAlignment.TopLeft;
            this.txtRotation.LabelTooltip = "";
            this.txtRotation.LabelVisible = true;
            this.txtRotation.LabelWidth = 150;
            this.txtRotation.Location = new Point(12, 599);
            this.txtRotation.MaximumValue = 0.0;
            this.txtRotation.MinimumSize = new Size(50, 20);
            this.txtRotation.MinimumValue = 0.0;
            this.txtRotation.Name = "txtRotation";
            this.txtRotation.Parameters = (System.Collections.Generic.Dictionary<string, double>)(resources.GetObject("txtRotation.Parameters"));
            this.txtRotation.Precision = 2;
            this.txtRotation.PrecisionMode = Valrefen.Core.DisplayPrecisionMode.SignificantFigures;
            this.txtRotation.ReadOnly = true;
            this.txtRotation.ShowText = true;
            this.txtRotation.Size = new Size(230, 21);
            this.txtRotation.TabIndex = 13;
            this.txtRotation.TextBoxBackColor = SystemColors.Control;
            this.txtRotation.TextOverride = null;
            this.txtRotation.TextOverrideEnabled = false;
            this.txtRotation.UnitsVisible = true;
            this.txtRotation.UnitsWidth = 30;
            this.txtRotation.Value = 0.0;
            this.txtRotation.ValueBold = false;
            this.txtRotation.ValueMode = Valrefen.UI.NumericTextboxValueMode.Default;
            this.txtRotation.ValueUnits = Valrefen.Core.Units.Degrees;
            this.txtRotation.ValueUpdateDelayInterval = 1000;
            this.txtRotation.ValueUpdateMode = Valrefen.UI.ValueUpdateMode.OnInput;
            this.txtRotation.ValueVisible = true;
            this.txtRotation.ValueWidth = 50;
            this.txtRotation.Writeable = false;
            //
            //pnlSpatialElements
            //
            this.pnlSpatialElements.AutoScroll = true;
            this.pnlSpatialElements.BackColor = Color.Transparent;
            this.pnlSpatialElements.BorderStyle = BorderStyle.FixedSingle;
            this.pnlSpatialElements.Controls.Add(this.Label4);
            this.pnlSpatialElements.Controls.Add(this.Label9);
            this.pnlSpatialElements.Controls.Add(this.Label10);
            this.pnlSpatialElements.FlowDirection = FlowDirection.TopDown;
            this.pnlSpatialElements.Location = new Point(12, 50);
            this.pnlSpatialElements.Name = "pnlSpatialElements";
            this.pnlSpatialElements.Size = new Size(270, 80);
            this.pnlSpatialElements.TabIndex = 4;
            this.pnlSpatialElements.WrapContents = false;
            //
            //Label4
            //
            this.Label4.AutoSize = true;
            this.Label4.BackColor = Color.Transparent;
            this.Label4.Enabled = false;
            this.Label4.Location = new Point(3, 0);
            this.Label4.Name = "Label4";
            this.Label4.Size = new Size(50, 13);
            this.Label4.TabIndex = 107;
            this.Label4.Text = "Required";
            //
            //Label9
            //
            this.Label9.AutoSize = true;
            this.Label9.BackColor = Color.Transparent;
            this.Label9.Enabled = false;
            this.Label9.Location = new Point(3, 13);
            this.Label9.Name = "Label9";
            this.Label9.Size = new Size(151, 13);
            this.Label9.TabIndex = 108;
            this.Label9.Text = "Select one or more contiguous";
            //
            //Label10
            //
            this.Label10.AutoSize = true;
            this.Label10.BackColor = Color.Transparent;
            this.Label10.Enabled = false;
            this.Label10.Location = new Point(3, 26);
            this.Label10.Name = "Label10";
            this.Label10.Size = new Size(175, 13);
            this.Label10.TabIndex = 109;
            this.Label10.Text = "Rooms, Spaces, Areas, or Regions.";
            //
            //pnlLuminaire
            //
            this.pnlLuminaire.AutoScroll = true;
            this.pnlLuminaire.BackColor = Color.Transparent;
            this.pnlLuminaire.BorderStyle = BorderStyle.FixedSingle;
            this.pnlLuminaire.Controls.Add(this.Label5);
            this.pnlLuminaire.Controls.Add(this.Label7);
            this.pnlLuminaire.FlowDirection = FlowDirection.TopDown;
            this.pnlLuminaire.Location = new Point(12, 314);
            this.pnlLuminaire.Name = "pnlLuminaire";
            this.pnlLuminaire.Size = new Size(270, 40);
            this.pnlLuminaire.TabIndex = 6;
            this.pnlLuminaire.WrapContents = false;
            //
            //Label5
            //
            this.Label5.AutoSize = true;
            this.Label5.BackColor = Color.Transparent;
            this.Label5.Enabled = false;
            this.Label5.Location = new Point(3, 0);
            this.Label5.Name = "Label5";
            this.Label5.Size = new Size(50, 13);
            this.Label5.TabIndex = 108;
            this.Label5.Text = "Required";
            //
            //Label7
            //
            this.Label7.AutoSize = true;
            this.Label7.BackColor = Color.Transparent;
            this.Label7.Enabled = false;
            this.Label7.Location = new Point(3, 13);
            this.Label7.Name = "Label7";
            this.Label7.Size = new Size(246, 13);
            this.Label7.TabIndex = 109;
            this.Label7.Text = "Select the luminaire to layout in the selected areas.";
            //
            //Label1
            //
            this.Label1.AutoSize = true;
            this.Label1.BackColor = Color.Transparent;
            this.Label1.Enabled = false;
            this.Label1.Location = new Point(12, 523);
            this.Label1.Name = "Label1";
            this.Label1.Size = new Size(23, 13);
            this.Label1.TabIndex = 101;
            this.Label1.Text = "OR";
            //
            //btnRotation
            //
            this._btnRotation.Location = new Point(41, 518);
            this._btnRotation.Name = "_btnRotation";
            this._btnRotation.Size = new Size(170, 23);
            this._btnRotation.TabIndex = 10;
            this._btnRotation.Text = "Rotation (Select 2 points)...";
            this._btnRotation.UseVisualStyleBackColor = true;
            //
            //Label2
            //
            this.Label2.BackColor = Color.Transparent;
            this.Label2.Enabled = false;
            this.Label2.Location = new Point(218, 494);
            this.Label2.Name = "Label2";
            this.Label2.Size = new Size(50, 13);
            this.Label2.TabIndex = 106;
            this.Label2.Text = "Optional";
            this.Label2.TextAlign = ContentAlignment.TopRight;
            //
            //Label3
            //
            this.Label3.BackColor = Color.Transparent;
            this.Label3.Enabled = false;
            this.Label3.Location = new Point(218, 523);
            this.Label3.Name = "Label3";
            this.Label3.Size = new Size(50, 13);
            this.Label3.TabIndex = 107;
            this.Label3.Text = "Optional";
            this.Label3.TextAlign = ContentAlignment.TopRight;
            //
            //btnSelectMaskElements
            //
            this._btnSelectMaskElements.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._btnSelectMaskElements.Location = new Point(12, 377);
            this._btnSelectMaskElements.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectMaskElements.Name = "_btnSelectMaskElements";
            this._btnSelectMaskElements.Size = new Size(132, 23);
            this._btnSelectMaskElements.TabIndex = 7;
            this._btnSelectMaskElements.Text = "Mask Elements...";
            this._btnSelectMaskElements.UseVisualStyleBackColor = true;
            //
            //pnlExclusionMasks
            //
            this.pnlExclusionMasks.AutoScroll = true;
            this.pnlExclusionMasks.BackColor = Color.Transparent;
            this.pnlExclusionMasks.BorderStyle = BorderStyle.FixedSingle;
            this.pnlExclusionMasks.Controls.Add(this.Label6);
            this.pnlExclusionMasks.Controls.Add(this.Label8);
            this.pnlExclusionMasks.FlowDirection = FlowDirection.TopDown;
            this.pnlExclusionMasks.Location = new Point(12, 406);
            this.pnlExclusionMasks.Name = "pnlExclusionMasks";
            this.pnlExclusionMasks.Size = new Size(270, 60);
            this.pnlExclusionMasks.TabIndex = 8;
            this.pnlExclusionMasks.WrapContents = false;
            //
            //Label6
            //
            this.Label6.AutoSize = true;
            this.Label6.BackColor = Color.Transparent;
            this.Label6.Enabled = false;
            this.Label6.Location = new Point(3, 0);
            this.Label6.Name = "Label6";
            this.Label6.Size = new Size(46, 13);
            this.Label6.TabIndex = 108;
            this.Label6.Text = "Optional";
            //
            //Label8
            //
            this.Label8.AutoSize = true;
            this.Label8.BackColor = Color.Transparent;
            this.Label8.Enabled = false;
            this.Label8.Location = new Point(3, 13);
            this.Label8.Name = "Label8";
            this.Label8.Size = new Size(225, 13);
            this.Label8.TabIndex = 110;
            this.Label8.Text = "Select areas where luminaires are not allowed.";
            //
            //btnSelectMaskRegions
            //
            this._btnSelectMaskRegions.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._btnSelectMaskRegions.Location = new Point(150, 377);
            this._btnSelectMaskRegions.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectMaskRegions.Name = "_btnSelectMaskRegions";
            this._btnSelectMaskRegions.Size = new Size(132, 23);
            this._btnSelectMaskRegions.TabIndex = 8;
            this._btnSelectMaskRegions.Text = "Mask Regions...";
            this._btnSelectMaskRegions.UseVisualStyleBackColor = true;
            //
            //btnSelectBoundaries
            //
            this._btnSelectBoundaries.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._btnSelectBoundaries.Location = new Point(217, 21);
            this._btnSelectBoundaries.Margin = new Padding(3, 12, 3, 3);
            this._btnSelectBoundaries.Name = "_btnSelectBoundaries";
            this._btnSelectBoundaries.Size = new Size(65, 23);
            this._btnSelectBoundaries.TabIndex = 2;
            this._btnSelectBoundaries.Text = "Multiple...";
            this._btnSelectBoundaries.UseVisualStyleBackColor = true;
            //
            //btnSelectBoundary
            //
            this._btnSelectBoundary.Location = new Point(150, 21);
            this._btnSelectBoundary.Margin = new Padding(3, 12, 3, 3);
            this._btnSelectBoundary.Name = "_btnSelectBoundary";
            this._btnSelectBoundary.Size = new Size(65, 23);
            this._btnSelectBoundary.TabIndex = 0;
            this._btnSelectBoundary.Text = "Single...";
            this._btnSelectBoundary.UseVisualStyleBackColor = true;
            //
            //Label11
            //
            this.Label11.AutoSize = true;
            this.Label11.Location = new Point(12, 26);
            this.Label11.Name = "Label11";
            this.Label11.Size = new Size(84, 13);
            this.Label11.TabIndex = 108;
            this.Label11.Text = "Calculation Area";
            //
            //Label12
            //
            this.Label12.AutoSize = true;
            this.Label12.Location = new Point(9, 158);
            this.Label12.Name = "Label12";
            this.Label12.Size = new Size(91, 13);
            this.Label12.TabIndex = 112;
            this.Label12.Text = "Calculation Points";
            //
            //btnSelectSingleCalcPointsGrid
            //
            this._btnSelectSingleCalcPointsGrid.Location = new Point(150, 153);
            this._btnSelectSingleCalcPointsGrid.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectSingleCalcPointsGrid.Name = "_btnSelectSingleCalcPointsGrid";
            this._btnSelectSingleCalcPointsGrid.Size = new Size(65, 23);
            this._btnSelectSingleCalcPointsGrid.TabIndex = 109;
            this._btnSelectSingleCalcPointsGrid.Text = "Single...";
            this._btnSelectSingleCalcPointsGrid.UseVisualStyleBackColor = true;
            //
            //btnSelectMultipleCalcPointsGrid
            //
            this._btnSelectMultipleCalcPointsGrid.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._btnSelectMultipleCalcPointsGrid.Location = new Point(217, 153);
            this._btnSelectMultipleCalcPointsGrid.Margin = new Padding(3, 20, 3, 3);
            this._btnSelectMultipleCalcPointsGrid.Name = "_btnSelectMultipleCalcPointsGrid";
            this._btnSelectMultipleCalcPointsGrid.Size = new Size(65, 23);
            this._btnSelectMultipleCalcPointsGrid.TabIndex = 110;
            this._btnSelectMultipleCalcPointsGrid.Text = "Multiple...";
            this._btnSelectMultipleCalcPointsGrid.UseVisualStyleBackColor = true;
            //
            //Label14
            //
            this.Label14.AutoSize = true;
            this.Label14.BackColor = Color.Transparent;
            this.Label14.Enabled = false;
            this.Label14.Location = new Point(3, 13);
            this.Label14.Name = "Label14";
            this.Label14.Size = new Size(173, 13);
            this.Label14.TabIndex = 108;
            this.Label14.Text = "Select calculation points instances.";
            //
            //Label13
            //
            this.Label13.AutoSize = true;
            this.Label13.BackColor = Color.Transparent;
            this.Label13.Enabled = false;
            this.Label13.Location = new Point(3, 0);
            this.Label13.Name = "Label13";
            this.Label13.Size = new Size(50, 13);
            this.Label13.TabIndex = 107;
            this.Label13.Text = "Required";
            //
            //pnlCalcPoints
            //
            this.pnlCalcPoints.AutoScroll = true;
            this.pnlCalcPoints.BackColor = Color.Transparent;
            this.pnlCalcPoints.BorderStyle = BorderStyle.FixedSingle;
            this.pnlCalcPoints.Controls.Add(this.Label13);
            this.pnlCalcPoints.Controls.Add(this.Label14);
            this.pnlCalcPoints.Controls.Add(this.lblCalcPointRequirements);
            this.pnlCalcPoints.FlowDirection = FlowDirection.TopDown;
            this.pnlCalcPoints.Location = new Point(12, 182);
            this.pnlCalcPoints.Name = "pnlCalcPoints";
            this.pnlCalcPoints.Size = new Size(270, 80);
            this.pnlCalcPoints.TabIndex = 111;
            this.pnlCalcPoints.WrapContents = false;
            //
            //lblCalcPointRequirements
            //
            this.lblCalcPointRequirements.AutoSize = true;
            this.lblCalcPointRequirements.BackColor = Color.Transparent;
            this.lblCalcPointRequirements.Enabled = false;
            this.lblCalcPointRequirements.Location = new Point(3, 26);
            this.lblCalcPointRequirements.Name = "lblCalcPointRequirements";
            this.lblCalcPointRequirements.Size = new Size(15, 13);
            this.lblCalcPointRequirements.TabIndex = 109;
            this.lblCalcPointRequirements.Text = "{}";
            //
            //LayoutAssistantSelectionForm
            //
            this.AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new Size(309, 687);
            this.Controls.Add(this.Label12);
            this.Controls.Add(this.pnlCalcPoints);
            this.Controls.Add(this._btnSelectSingleCalcPointsGrid);
            this.Controls.Add(this._btnSelectMultipleCalcPointsGrid);
            this.Controls.Add(this.Label11);
            this.Controls.Add(this._btnSelectMaskRegions);
            this.Controls.Add(this._btnSelectMaskElements);
            this.Controls.Add(this.pnlExclusionMasks);
            this.Controls.Add(this._btnRotation);
            this.Controls.Add(this.pnlSpatialElements);
            this.Controls.Add(this._btnSelectGrid);
            this.Controls.Add(this.txtGridU);
            this.Controls.Add(this._btnSelectLuminaire);
            this.Controls.Add(this.ValrefenHelpButton1);
            this.Controls.Add(this.pnlLuminaire);
            this.Controls.Add(this.txtRotation);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this.txtGridV);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.Label3);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this._btnSelectBoundary);
            this.Controls.Add(this._btnSelectBoundaries);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.MinimumSize = new Size(309, 687);
            this.Name = "LayoutAssistantSelectionForm";
            this.Text = "Layout Assistant – Selection";
            this.pnlSpatialElements.ResumeLayout(false);
            this.pnlSpatialElements.PerformLayout();
            this.pnlLuminaire.ResumeLayout(false);
            this.pnlLuminaire.PerformLayout();
            this.pnlExclusionMasks.ResumeLayout(false);
            this.pnlExclusionMasks.PerformLayout();
            this.pnlCalcPoints.ResumeLayout(false);
            this.pnlCalcPoints.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        /// <summary>
        /// The OK button has no Click handler. Its DialogResult of OK closes the dialog, and
        /// AcceptButton ties it to Enter.
        /// </summary>
        private Button _btnOK;

        public virtual Button btnOK
        {
            // Synchronized locks on the form instance for each get and set, so swapping a button
            // never interleaves with a read.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnOK;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _btnOK = value;
            }
        }

        private Button _btnSelectLuminaire;

        public virtual Button btnSelectLuminaire
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectLuminaire;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Unhooking the old button first matters because InitializeComponent already
                // subscribed this handler. When the constructor assigns the same button again, the
                // handler stays attached once, not twice.
                if (_btnSelectLuminaire != null)
                {
                    _btnSelectLuminaire.Click -= btnSelectLuminaire_Click;
                }

                // A null value leaves no button wired. The next non-null assignment subscribes
                // again.
                _btnSelectLuminaire = value;
                if (_btnSelectLuminaire != null)
                {
                    _btnSelectLuminaire.Click += btnSelectLuminaire_Click;
                }
            }
        }

        private Button _btnSelectGrid;

        public virtual Button btnSelectGrid
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectGrid;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectGrid != null)
                {
                    _btnSelectGrid.Click -= btnSelectGrid_Click;
                }

                _btnSelectGrid = value;
                if (_btnSelectGrid != null)
                {
                    _btnSelectGrid.Click += btnSelectGrid_Click;
                }
            }
        }

        /// <summary>
        /// The fields below are only assigned in InitializeComponent and have no wiring logic.
        /// </summary>
        internal Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal Valrefen.UI.ValrefenNumericTextbox txtGridU;
        internal Valrefen.UI.ValrefenNumericTextbox txtGridV;
        internal Valrefen.UI.ValrefenNumericTextbox txtRotation;
        internal FlowLayoutPanel pnlSpatialElements;
        internal Label Label4;
        internal Label Label9;
        internal Label Label10;
        internal FlowLayoutPanel pnlLuminaire;
        internal Label Label5;
        internal Label Label7;
        internal Label Label1;
        /// <summary>
        /// Cancel has no Click handler. Its DialogResult of Cancel closes the dialog, and
        /// CancelButton ties it to Esc.
        /// </summary>
        private Button _btnCancel;

        public virtual Button btnCancel
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnCancel;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _btnCancel = value;
            }
        }

        /// <summary>
        /// This button is an alternative to the ceiling grid button. Both can set txtRotation, and
        /// the "OR" label sits between them.
        /// </summary>
        private Button _btnRotation;

        public virtual Button btnRotation
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnRotation;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnRotation != null)
                {
                    _btnRotation.Click -= btnRotation_Click;
                }

                _btnRotation = value;
                if (_btnRotation != null)
                {
                    _btnRotation.Click += btnRotation_Click;
                }
            }
        }

        internal Label Label2;
        internal Label Label3;
        private Button _btnSelectMaskElements;

        public virtual Button btnSelectMaskElements
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectMaskElements;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectMaskElements != null)
                {
                    _btnSelectMaskElements.Click -= btnSelectMaskElements_Click;
                }

                _btnSelectMaskElements = value;
                if (_btnSelectMaskElements != null)
                {
                    _btnSelectMaskElements.Click += btnSelectMaskElements_Click;
                }
            }
        }

        internal FlowLayoutPanel pnlExclusionMasks;
        internal Label Label6;
        internal Label Label8;
        private Button _btnSelectMaskRegions;

        public virtual Button btnSelectMaskRegions
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectMaskRegions;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectMaskRegions != null)
                {
                    _btnSelectMaskRegions.Click -= btnSelectMaskRegions_Click;
                }

                _btnSelectMaskRegions = value;
                if (_btnSelectMaskRegions != null)
                {
                    _btnSelectMaskRegions.Click += btnSelectMaskRegions_Click;
                }
            }
        }

        private Button _btnSelectBoundaries;

        public virtual Button btnSelectBoundaries
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectBoundaries;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectBoundaries != null)
                {
                    _btnSelectBoundaries.Click -= btnSelectBoundaries_Click;
                }

                _btnSelectBoundaries = value;
                if (_btnSelectBoundaries != null)
                {
                    _btnSelectBoundaries.Click += btnSelectBoundaries_Click;
                }
            }
        }

        private Button _btnSelectBoundary;

        public virtual Button btnSelectBoundary
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectBoundary;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectBoundary != null)
                {
                    _btnSelectBoundary.Click -= btnSelectBoundary_Click;
                }

                _btnSelectBoundary = value;
                if (_btnSelectBoundary != null)
                {
                    _btnSelectBoundary.Click += btnSelectBoundary_Click;
                }
            }
        }

        internal Label Label11;
        internal Label Label12;
        /// <summary>
        /// The calculation-point buttons follow the same single and multiple pattern as the
        /// boundary buttons above.
        /// </summary>
        private Button _btnSelectSingleCalcPointsGrid;

        public virtual Button btnSelectSingleCalcPointsGrid
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectSingleCalcPointsGrid;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectSingleCalcPointsGrid != null)
                {
                    _btnSelectSingleCalcPointsGrid.Click -= btnSelectSingleCalcPointsGrid_Click;
                }

                _btnSelectSingleCalcPointsGrid = value;
                if (_btnSelectSingleCalcPointsGrid != null)
                {
                    _btnSelectSingleCalcPointsGrid.Click += btnSelectSingleCalcPointsGrid_Click;
                }
            }
        }

        private Button _btnSelectMultipleCalcPointsGrid;

        public virtual Button btnSelectMultipleCalcPointsGrid
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _btnSelectMultipleCalcPointsGrid;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_btnSelectMultipleCalcPointsGrid != null)
                {
                    _btnSelectMultipleCalcPointsGrid.Click -= btnSelectMultipleCalcPointsGrid_Click;
                }

                _btnSelectMultipleCalcPointsGrid = value;
                if (_btnSelectMultipleCalcPointsGrid != null)
                {
                    _btnSelectMultipleCalcPointsGrid.Click += btnSelectMultipleCalcPointsGrid_Click;
                }
            }
        }

        internal Label Label14;
        internal Label Label13;
        internal FlowLayoutPanel pnlCalcPoints;
        /// <summary>
        /// The Text of this label is a placeholder. Initialize(CalculationMode) replaces it with
        /// the requirement for the active calculation mode.
        /// </summary>
        internal Label lblCalcPointRequirements;
    }
}
