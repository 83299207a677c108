/*
 * Drives a luminaire layout assistant on top of a HeliosStandalone calculation engine. The
 * constructor stores the engine, environment path and settings, and subscribes to engine events
 * through the Helios property. On Load the form is disabled while Initialize wires the viewer,
 * reads or creates the LuminaireLayoutAssistant from a file beside the environment file, and sets
 * units and precision. On Shown, InitializeAssistant runs the first calculation between
 * Calculating and Calculated, and the form is enabled again. Later changes to the display
 * parameters flow back through Display_PropertyChanged into the unit and precision settings, each
 * of which rebuilds the history list.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer;


[Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public partial class HeliosLayoutAssistantForm : ValrefenForm
{

    #region " Windows Form Designer generated code "
    /// <summary>
    /// Builds only the designer controls; Helios, the environment path and the viewer settings all
    /// stay unset.
    /// </summary>
    public HeliosLayoutAssistantForm() : base()
    {
        InitializeComponent();
    }

    public HeliosLayoutAssistantForm(HeliosStandalone helios, string environmentFilePath, HeliosViewerSettings heliosViewerSettings, bool autoCalc, bool autoSave) : base()
    {
        InitializeComponent();
        // Assigning through the Helios property, not the field, is what subscribes this form to
        // the engine's calculation events.
        Helios = helios;
        EnvironmentFilePath = environmentFilePath;
        HeliosViewerSettings = heliosViewerSettings;
        AutoCalc = autoCalc;
        AutoSave = autoSave;

        // The help topic provider is borrowed from the settings passed in, so the settings
        // argument must not be null.
        this.FormHelpTopicProvider = heliosViewerSettings.ParentFormHelpTopicProvider;
        this.FormSettingsProviderInfo = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "LayoutAssistantForm.settings", true);
        // LoadSettings runs only after FormSettingsProviderInfo is assigned, because that info
        // names the settings file ("LayoutAssistantForm.settings" under "Settings") that
        // LoadSettings uses.
        LoadSettings();
    }

    // Required by the Windows Form Designer
    private System.ComponentModel.IContainer components;
    internal ToolStripSeparator ToolStripSeparator9;
    internal ValrefenNumericTextbox txtGridOffsetY;
    internal ValrefenNumericTextbox txtGridOffsetX;
    internal ValrefenNumericTextbox txtOffsetY;
    internal ValrefenNumericTextbox txtOffsetX;
    internal CheckBox chkCenterGrid;
    internal CheckBox chkApplyGrid;
    internal ValrefenNumericTextbox txtLayoutRotation;
    internal ValrefenNumericTextbox txtBoundaryOffset;
    internal ValrefenNumericTextbox txtGridSizeY;
    internal ValrefenNumericTextbox txtGridSizeX;
    internal ValrefenNumericTextbox txtDesiredAverage;
    internal ValrefenNumericTextbox txtCalculatedAverage;
    internal ValrefenNumericTextbox txtCalculatedLuminaireCount;
    internal ValrefenNumericTextbox txtDesiredLuminaireCount;
    internal ValrefenNumericTextbox txtCalculatedLightingPowerDensity;
    internal ValrefenNumericTextbox txtDesiredLightingPowerDensity;
    internal Label Label1;
    internal Label Label2;
    internal ValrefenNumericTextbox txtSpacingY;
    internal ValrefenNumericTextbox txtSpacingX;
    internal ValrefenNumericTextbox txtCountY;
    internal ValrefenNumericTextbox txtCountX;
    internal Label Label3;
    internal Label Label4;
    internal CheckBox chkSpacingY;
    internal CheckBox chkCountY;
    internal CheckBox chkSpacingX;
    internal CheckBox chkCountX;
    internal Label labEstimated;
    internal CheckBox chkContinuousX;
    internal CheckBox chkContinuousY;
    internal Label labContinuous;
    internal Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
    internal Button btnCancel;
    internal Button btnOK;
    internal Button btnCalculate;
    internal LookUpEdit cbxHistory;
    internal ProgressBarControl prgConfidence0;
    /// <summary>
    /// The estimated fields and progress bars are grouped by suffix 0, 1 and 2, one average,
    /// luminaire count, power density, confidence bar and layout checkbox for each.
    /// </summary>
    internal ValrefenNumericTextbox txtEstimatedLightingPowerDensity2;
    internal ValrefenNumericTextbox txtEstimatedLuminaireCount2;
    internal ValrefenNumericTextbox txtEstimatedAverage2;
    internal ValrefenNumericTextbox txtEstimatedLightingPowerDensity1;
    internal ValrefenNumericTextbox txtEstimatedLuminaireCount1;
    internal ValrefenNumericTextbox txtEstimatedAverage1;
    internal Label Label12;
    internal Label Label11;
    internal Label lblIlluminationMetric;
    internal Label labLightingPowerDensityUnits;
    internal Label labIlluminanceUnits;
    internal Valrefen.UI.ValrefenComboBox cbxCriterionMode;
    internal ValrefenNumericTextbox txtEstimatedLightingPowerDensity0;
    internal ValrefenNumericTextbox txtEstimatedLuminaireCount0;
    internal ValrefenNumericTextbox txtEstimatedAverage0;
    internal ProgressBarControl prgConfidence2;
    internal ProgressBarControl prgConfidence1;
    internal DevExpress.XtraTab.XtraTabControl tabViews;
    internal DevExpress.XtraTab.XtraTabPage tabLayout;
    internal DevExpress.XtraTab.XtraTabPage tabRender;
    internal HeliosViewer HeliosViewer1;
    internal CheckBox chkCalculatedLayout;
    internal CheckBox chkEstimatedLayout2;
    internal CheckBox chkEstimatedLayout1;
    internal CheckBox chkEstimatedLayout0;
    internal ValrefenComboBox cbxEstimationDepth;
    internal PictureBox PictureBox3;
    internal PictureBox PictureBox4;
    internal PictureBox PictureBox1;
    internal PictureBox PictureBox2;
    internal Label Label7;
    internal Label Label8;
    internal ToolTip ToolTip1;
    internal ValrefenNumericTextbox txtMaskOffset;
    internal CheckBox chkOffsetY;
    internal CheckBox chkOffsetX;
    internal Label Label5;
    internal ValrefenComboBox cbxStagger;
    internal Button btnApply;
    internal ValrefenNumericTextbox txtLuminaireRotation;
    internal Valrefen.UI.OpenGL.Viewer LayoutViewer;
    internal DevExpress.XtraTab.XtraTabPage tabInitializing;
    internal Panel pnlInitializing;
    /// <summary>
    /// These four bars sit on the initializing panel, and Initialize resets each of them to
    /// position 0.
    /// </summary>
    internal ProgressBarControl prgProgressTotal2;
    internal ProgressBarControl prgProgress2;
    internal ProgressBarControl prgProgressTotal1;
    internal ProgressBarControl prgProgress1;
    internal Label lblInitializing;
    internal Panel pnlInitializingParent;
    internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer1;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement1;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement grpSpecify;
    internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer2;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement3;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement grpLayout;
    internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer3;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement5;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement grpGrid;
    internal DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer4;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement7;
    internal DevExpress.XtraBars.Navigation.AccordionControlElement grpAdvanced;
    internal DevExpress.XtraBars.Navigation.AccordionControl AccordionControl1;

    #endregion

    #region Fields
    private HeliosStandalone _Helios;
    /// <summary>
    /// Both accessors are Synchronized, so they lock on this form instance; the setter detaches the
    /// three handlers from the old engine before attaching them to the new one, so a replaced
    /// engine never calls back into this form.
    /// </summary>
    private HeliosStandalone Helios
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        get 
        { 
            return _Helios; 
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            // Null is allowed on either side: an unset engine is skipped on unsubscribe, and
            // assigning null leaves the form with no handlers attached.
            if (_Helios is not null)
            {
                _Helios.CalculationStarting -= Helios_CalculationStarting;
                _Helios.CalculationProgress -= Helios_CalculationProgress;
                _Helios.CalculationComplete -= Helios_CalculationComplete;
            }
            _Helios = value;
            if (_Helios is not null)
            {
                _Helios.CalculationStarting += new HeliosStandalone.CalculationStartingEventHandler(Helios_CalculationStarting);
                _Helios.CalculationProgress += new HeliosStandalone.CalculationProgressEventHandler(Helios_CalculationProgress);
                _Helios.CalculationComplete += new HeliosStandalone.CalculationCompleteEventHandler(Helios_CalculationComplete);
            }
        }
    }

    /// <summary>
    /// Follows the same pattern as Helios, moving the PropertyChanged handler from the old
    /// DisplayParameters to the new one on every assignment.
    /// </summary>
    private DisplayParameters Display
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        get
        {
            return _Display;
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            if (_Display is not null)
            {
                _Display.PropertyChanged -= Display_PropertyChanged;
            }
            _Display = value;
            if (_Display is not null)
            {
                _Display.PropertyChanged += Display_PropertyChanged;
            }
        }
    }
    private DisplayParameters _Display;
    /// <summary>
    /// Replaced rather than changed in place: InitializeAssistant stores the object returned by
    /// InitializeCalculatedResults.
    /// </summary>
    private LuminaireLayoutAssistant Assistant;

    private string EnvironmentFilePath;
    private HeliosViewerSettings HeliosViewerSettings;
    private bool AutoCalc;
    private bool AutoSave;

    /// <summary>
    /// Starts true and stays true until Initialize has loaded the assistant; InitializeAssistant
    /// raises it again while the first calculation runs.
    /// </summary>
    private bool Updating = true;
    /// <summary>
    /// Remains false through the first calculation, so Calculating keeps the initializing tab
    /// visible instead of switching to the render tab.
    /// </summary>
    private bool Initialized = false;

    private int InitialCalculationCount;

    /// <summary>
    /// The unit the stored values are in, as opposed to IlluminationDisplayUnits, the unit shown to
    /// the user; UpdateUnits sets both.
    /// </summary>
    private Units IlluminationValueUnits;
    private Units IlluminationDisplayUnits;
    #endregion

    #region UI
    /// <summary>
    /// Leaves the tab control out of auto-scaling by its name and adds the layout viewer to the
    /// list explicitly.
    /// </summary>
    public override IEnumerable<Control> AutoScaleControls => Controls.Cast<Control>().Where(x => x.Name != "tabViews").Append(LayoutViewer);

    /// <summary>
    /// The accordion group captions are localized here, each one falling back to its current text
    /// when no translation exists.
    /// </summary>
    public override void Localize()
    {
        base.Localize();
        this.grpSpecify.Text = grpSpecify.Text.LocalizeOrDefault();
        this.grpLayout.Text = grpLayout.Text.LocalizeOrDefault();
        this.grpGrid.Text = grpGrid.Text.LocalizeOrDefault();
        this.grpAdvanced.Text = grpAdvanced.Text.LocalizeOrDefault();
    }

    /// <summary>
    /// DoEvents before and after the wait-cursor and disable steps lets those changes paint before
    /// the long Initialize call blocks the UI thread.
    /// </summary>
    private void HeliosViewerForm_Load(object sender, EventArgs e)
    {
        Application.DoEvents();
        Application.UseWaitCursor = true;
        this.Cursor = Cursors.WaitCursor;
        this.Enabled = false;
        Application.DoEvents();

        Initialize();
        UpdateUnits();
        UpdateIlluminanceDisplayPrecision();

        // The form is left disabled on purpose; only the finally block in the Shown handler
        // enables it again.
        this.Enabled = false;
    }

    /// <summary>
    /// The first calculation runs here, after the form is visible, so the initializing tab can show
    /// progress; the finally block restores the layout tab, the cursor and the enabled state even
    /// if initialization throws.
    /// </summary>
    private void HeliosLayoutAssistantForm_Shown(object sender, EventArgs e)
    {
        try
        {
            InitializeAssistant();
        }
        finally
        {
            this.tabViews.SelectedTabPage = this.tabLayout;
            Application.DoEvents();
            this.Enabled = true;
            this.Cursor = Cursors.Default;
            Application.UseWaitCursor = false;
            Application.DoEvents();
        }
    }

    #endregion

    #region Initialization
    /// <summary>
    /// Runs from Load, so InitializeHelios must set Display here before UpdateUnits and
    /// UpdateIlluminanceDisplayPrecision read it.
    /// </summary>
    private void Initialize()
    {
        Updating = true;
        grpSpecify.Expanded = true;
        grpLayout.Expanded = true;
        grpGrid.Expanded = false;
        grpAdvanced.Expanded = false;
        // Toggling each element twice leaves its Expanded value as set just above, while passing
        // every element through one change of state.
        foreach (var element in AccordionControl1.Elements)
        {
            element.Expanded = !element.Expanded;
            element.Expanded = !element.Expanded;
        }

        // The layout viewer shows a plain top view, with the measurement, text-point and
        // floor-outline commands hidden.
        this.LayoutViewer.SetDefaultView(DefaultView.Above, true);
        this.LayoutViewer.ViewRenderer.DisplaySettings.GradientBackgroundEnabled = false;
        this.LayoutViewer.ViewToolbarVisible = true;
        this.LayoutViewer.StatusToolbarVisible = true;
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasureObjectDistance, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasureSceneDistance, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasureNodeAngles, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasureTriangle, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasureQuadrilateral, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasurePolyline, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.MeasurePolygon, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.ViewTextPoints, false);
        this.LayoutViewer.set_CommandVisible(ViewerCommand.ViewFloorOutlines, false);
        cbxStagger.DataSource = System.Enum.GetValues(typeof(StaggerSpacing));

        // The end state is the initializing page enabled and the render page disabled; tabRender
        // is enabled again only by Calculating once the form is initialized.
        tabRender.PageEnabled = true;
        tabInitializing.PageEnabled = true;
        tabRender.PageEnabled = false;

        prgProgress1.Position = 0;
        prgProgress2.Position = 0;
        prgProgressTotal1.Position = 0;
        prgProgressTotal2.Position = 0;
        // Refresh paints the initializing page right away, before the blocking work that follows.
        this.tabViews.SelectedTabPage = this.tabInitializing;
        this.tabViews.Refresh();

        // With no engine, the viewer is not initialized and Display stays null.
        if (this.Helios is not null)
        {
            InitializeHelios();
        }

        // The assistant file shares the environment file's path with a new extension, so
        // "room.env" is read from "room.layoutassistant".
        string fn = Path.ChangeExtension(EnvironmentFilePath, ".layoutassistant");
        ValrefenDataContractSerializer<LuminaireLayoutAssistant> serializer = new ValrefenDataContractSerializer<LuminaireLayoutAssistant>();
        this.Assistant = serializer.LoadFile(fn)?.DataObject;
        // When no file was loaded, LoadFile yields a null DataObject (and no result when the file
        // can't be read), and the assistant falls back to LuminaireLayoutAssistant.Test() on the
        // environment.
        Assistant = Assistant ?? LuminaireLayoutAssistant.Test(EnvironmentFilePath);
        // Updating is cleared before UpdateForm so the refresh runs as a normal update.
        Updating = false;
        UpdateForm();
    }

    /// <summary>
    /// Runs once from the Shown handler; Updating is held true across the whole calculation, and
    /// Initialized is set only afterwards so that UpdateForm sees the finished state.
    /// </summary>
    private void InitializeAssistant()
    {
        Updating = true;
        // Helios is set on the LuminaireLayoutAssistant type rather than on the instance, so the
        // engine is shared by every assistant in the process.
        LuminaireLayoutAssistant.Helios = this.Helios;
        Calculating();
        this.Assistant = Assistant.InitializeCalculatedResults();
        Calculated();
        Updating = false;
        this.Initialized = true;
        UpdateForm();
    }

    /// <summary>
    /// Locks out editing while a calculation runs: the layout tab, the accordion, OK and Apply are
    /// disabled, and only after the first calculation does it switch to the render tab.
    /// </summary>
    private void Calculating()
    {
        if (Initialized)
        {
            this.tabRender.PageEnabled = true;
            this.tabViews.SelectedTabPage = this.tabRender;
            this.tabViews.Refresh();
        }
        this.tabLayout.PageEnabled = false;
        this.AccordionControl1.Enabled = false;
        this.btnOK.Enabled = false;
        this.btnApply.Enabled = false;
    }

    /// <summary>
    /// Undoes Calculating after clearing the engine's contour styles, then rebuilds the history
    /// list from the assistant's new results.
    /// </summary>
    private void Calculated()
    {
        Helios.ClearContourStyles();
        this.tabLayout.PageEnabled = true;
        this.AccordionControl1.Enabled = true;
        this.btnOK.Enabled = true;
        this.btnApply.Enabled = true;
        UpdateCalculationHistory();
    }

    private void InitializeHelios()
    {
        // The form is handed to the engine as its synchronizing object before the viewer is
        // initialized with it.
        this.Helios.ThreadSyncronizingObject = this;
        this.HeliosViewer1.Initialize(this.Helios, this.HeliosViewerSettings, Globals.Mode.LayoutAssistant);
        // Going through the Display property subscribes Display_PropertyChanged to the viewer's
        // display parameters.
        this.Display = this.HeliosViewer1.Display;
    }

    /// <summary>
    /// Keeps the form title in step with the viewer's title; the icon is rebuilt from the settings
    /// bitmap only when both the settings and their icon exist.
    /// </summary>
    private void HeliosViewer1_TitleChanged(object sender, EventArgs e)
    {
        this.Text = HeliosViewer1.Title;
        if (this.HeliosViewerSettings is not null && this.HeliosViewerSettings.Icon is not null)
        {
            this.Icon = Icon.FromHandle(HeliosViewerSettings.Icon.GetHicon());
        }
    }

    /// <summary>
    /// Illuminance is stored in lux and shown in the display's units, while PPFD uses micromoles
    /// per second per square meter for both; any other metric leaves the previous units unchanged.
    /// </summary>
    private void UpdateUnits()
    {
        Metric metric = Assistant.Criteria.Primary.Metric;
        if (metric == Metric.Illuminance)
        {
            lblIlluminationMetric.Text = "Illuminance".LocalizeOrDefault();
            IlluminationValueUnits = Units.Lux;
            IlluminationDisplayUnits = Display.IlluminanceUnits;
        }
        else if (metric == Metric.PhotosyntheticPhotonFluxDensity)
        {
            lblIlluminationMetric.Text = "PPFD".LocalizeOrDefault();
            IlluminationValueUnits = Units.MicroMolesPerSecondPerSquareMeter;
            IlluminationDisplayUnits = Units.MicroMolesPerSecondPerSquareMeter;
        }

        // Criteria
        txtDesiredAverage.ValueUnits = IlluminationValueUnits;
        txtCalculatedAverage.ValueUnits = IlluminationValueUnits;
        txtEstimatedAverage0.ValueUnits = IlluminationValueUnits;
        txtEstimatedAverage1.ValueUnits = IlluminationValueUnits;
        txtEstimatedAverage2.ValueUnits = IlluminationValueUnits;

        txtDesiredAverage.DisplayUnits = IlluminationDisplayUnits;
        txtCalculatedAverage.DisplayUnits = IlluminationDisplayUnits;
        txtEstimatedAverage0.DisplayUnits = IlluminationDisplayUnits;
        txtEstimatedAverage1.DisplayUnits = IlluminationDisplayUnits;
        txtEstimatedAverage2.DisplayUnits = IlluminationDisplayUnits;

        // Power density and length fields set only their display units here; their value units stay
        // the designer's, those of the layout's values (watts per square foot, feet).
        txtDesiredLightingPowerDensity.DisplayUnits = HeliosViewerSettings.PowerDensityDisplayUnits;
        txtCalculatedLightingPowerDensity.DisplayUnits = HeliosViewerSettings.PowerDensityDisplayUnits;
        txtEstimatedLightingPowerDensity0.DisplayUnits = HeliosViewerSettings.PowerDensityDisplayUnits;
        txtEstimatedLightingPowerDensity1.DisplayUnits = HeliosViewerSettings.PowerDensityDisplayUnits;
        txtEstimatedLightingPowerDensity2.DisplayUnits = HeliosViewerSettings.PowerDensityDisplayUnits;

        // Layout
        txtBoundaryOffset.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtMaskOffset.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtGridSizeX.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtGridSizeY.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtOffsetX.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtOffsetY.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtGridOffsetX.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtGridOffsetY.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtSpacingX.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;
        txtSpacingY.DisplayUnits = HeliosViewerSettings.LengthDisplayUnits;

        // The unit labels follow the display units chosen above, not the value units.
        this.labIlluminanceUnits.Text = IlluminationDisplayUnits.Abbreviation();
        this.labLightingPowerDensityUnits.Text = HeliosViewerSettings.PowerDensityDisplayUnits.Abbreviation();

        // The history is rebuilt because each record captures the units at the time it is created.
        UpdateCalculationHistory();
    }

    /// <summary>
    /// All five illuminance-type fields take the same precision mode and digits from Display, so
    /// desired, calculated and estimated values round alike.
    /// </summary>
    private void UpdateIlluminanceDisplayPrecision()
    {
        // Criteria
        txtDesiredAverage.PrecisionMode = Display.CalcPointsPrecisionMode;
        txtCalculatedAverage.PrecisionMode = Display.CalcPointsPrecisionMode;
        txtEstimatedAverage0.PrecisionMode = Display.CalcPointsPrecisionMode;
        txtEstimatedAverage1.PrecisionMode = Display.CalcPointsPrecisionMode;
        txtEstimatedAverage2.PrecisionMode = Display.CalcPointsPrecisionMode;

        txtDesiredAverage.Precision = Display.CalcPointsPrecision;
        txtCalculatedAverage.Precision = Display.CalcPointsPrecision;
        txtEstimatedAverage0.Precision = Display.CalcPointsPrecision;
        txtEstimatedAverage1.Precision = Display.CalcPointsPrecision;
        txtEstimatedAverage2.Precision = Display.CalcPointsPrecision;

        // The history records also capture the precision, so they are rebuilt here as well.
        UpdateCalculationHistory();
    }

    /// <summary>
    /// Each calculated result is wrapped in a record that carries the current units and precision,
    /// which is why every unit or precision change rebuilds the whole list.
    /// </summary>
    private void UpdateCalculationHistory()
    {
        var list = Assistant.CalculatedResults.Select(r => new CalculatedResultRecord(r, IlluminationDisplayUnits, IlluminationValueUnits, HeliosViewerSettings.PowerDensityDisplayUnits, Display.CalcPointsPrecisionMode, Display.CalcPointsPrecision)).ToList();
        // Clearing the data source first forces the lookup to rebind even when the new list holds
        // the same results, and setting EditValue to null leaves nothing selected.
        this.cbxHistory.Properties.DataSource = null;
        this.cbxHistory.Properties.DataSource = list;
        this.cbxHistory.EditValue = null;
    }

    /// <summary>
    /// A null property name becomes "", which matches no case, so the change is ignored; precision
    /// changes reapply precision, and illuminance unit changes reapply all units.
    /// </summary>
    private void Display_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        switch (e.PropertyName ?? "")
        {
            case nameof(Display.CalcPointsPrecisionMode):
            case nameof(Display.CalcPointsPrecision):
                UpdateIlluminanceDisplayPrecision();
                break;
            case nameof(Display.IlluminanceUnits):
                UpdateUnits();
                break;
        }
    }

    #endregion
}
