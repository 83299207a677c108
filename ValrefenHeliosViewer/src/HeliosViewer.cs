/*
 * A user control that hosts a calculation viewer for a HeliosStandalone instance, made of an
 * OpenGL Viewer and the toolbar tlbHeliosViewer. The constructor builds, localizes and DPI-scales
 * the designer controls, but the control is only usable after one of the Initialize overloads has
 * run, because later steps read Helios and HeliosViewerSettings without null checks. Initialize
 * stores the Helios instance, the settings and any saved display state, then configures the
 * viewer, its menus, the display parameters and the data bindings, in that order. The Helios and
 * _Display property setters move event subscriptions from the old object to the new one. Title
 * joins a product and mode name with the Helios version and raises TitleChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;
using DevExpress.Utils;
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.UI.OpenGL;
using Microsoft.VisualBasic.CompilerServices;
using DisplayParameters = Valrefen.Helios.DisplayParameters;
using StringExtensions = Valrefen.Core.StringExtensions;
using Viewer = Valrefen.UI.OpenGL.Viewer;

namespace Valrefen.HeliosViewer;

[SupportedOSPlatform("windows")]
[DesignerGenerated()]
public partial class HeliosViewer : System.Windows.Forms.UserControl
{
    public HeliosViewer()
    {
        // The tooltip controller is created before InitializeComponent, so it already exists while
        // the designer code runs.
        ToolTipController = new ToolTipController();
        InitializeComponent();
        // Localization runs after InitializeComponent because it walks the child controls and
        // toolbar items, and those exist only once the designer code has created them.
        Localize();
        ControlExtensions.ScaleToDpi(tlbHeliosViewer, ControlExtensions.CalculateDpiFactor(this));
        // ToolStripManager.Renderer is a process-wide static setting, so this assignment changes
        // the default renderer for every tool strip in the application that uses the manager's
        // render mode, not only this control's.
        ToolStripManager.Renderer = new ValrefenToolStripRendererVisualStudio2010();
    }

    private void Localize()
    {
        ControlExtensions.Localize(Controls.Cast<Control>());
        ControlExtensions.Localize(tlbHeliosViewer);
    }

    private HeliosStandalone _Helios;

    /// <summary>
    /// Every assignment unhooks the sixteen handlers from the previous instance before hooking them
    /// to the new one. Without that, a replaced instance would keep calling into this control. Both
    /// accessors lock on this control instance.
    /// </summary>
    private HeliosStandalone Helios
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get => _Helios;
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (_Helios is not null)
            {
                _Helios.CalculationParametersInitialized -= Helios_CalculationParametersInitialized;
                _Helios.CalculationProgress -= Helios_UpdateProgress;
                _Helios.UpdateDisplayViewer -= Helios_UpdateDisplayViewer;
                _Helios.EnvironmentOpened -= Helios_EnvironmentOpened;
                _Helios.EnvironmentLoaded -= Helios_EnvironmentLoaded;
                _Helios.EnvironmentClosed -= Helios_EnvironmentClosed;
                _Helios.CalculationStarting -= Helios_CalculationStarting;
                _Helios.CalculationCanceled -= Helios_CalculationCanceled;
                _Helios.CalculationComplete -= Helios_CalculationComplete;
                _Helios.CalcPointsCalculated -= Helios_CalcPointsCalculated;
                // CalcPointsLoaded and CalcPointsCalculated share one handler, so loaded points
                // are shown the same way as newly calculated ones.
                _Helios.CalcPointsLoaded -= Helios_CalcPointsCalculated;
                _Helios.AnnualDaylightResultsCalculated -= Helios_AnnualDaylightResultsCalculated;
                _Helios.DaylightingSunBelowHorizon -= Helios_DaylightingSunBelowHorizon;
                _Helios.RaytraceStarting -= Helios_RaytraceStarting;
                _Helios.RaytraceComplete -= Helios_RaytraceComplete;
                _Helios.RaytraceCanceled -= Helios_RaytraceCanceled;
            }

            _Helios = value;
            if (_Helios is not null)
            {
                _Helios.CalculationParametersInitialized += Helios_CalculationParametersInitialized;
                _Helios.CalculationProgress += Helios_UpdateProgress;
                _Helios.UpdateDisplayViewer += Helios_UpdateDisplayViewer;
                _Helios.EnvironmentOpened += Helios_EnvironmentOpened;
                _Helios.EnvironmentLoaded += Helios_EnvironmentLoaded;
                _Helios.EnvironmentClosed += Helios_EnvironmentClosed;
                _Helios.CalculationStarting += Helios_CalculationStarting;
                _Helios.CalculationCanceled += Helios_CalculationCanceled;
                _Helios.CalculationComplete += Helios_CalculationComplete;
                _Helios.CalcPointsCalculated += Helios_CalcPointsCalculated;
                _Helios.CalcPointsLoaded += Helios_CalcPointsCalculated;
                _Helios.AnnualDaylightResultsCalculated += Helios_AnnualDaylightResultsCalculated;
                _Helios.DaylightingSunBelowHorizon += Helios_DaylightingSunBelowHorizon;
                _Helios.RaytraceStarting += Helios_RaytraceStarting;
                _Helios.RaytraceComplete += Helios_RaytraceComplete;
                _Helios.RaytraceCanceled += Helios_RaytraceCanceled;
            }
        }
    }

    /// <summary>
    /// Created at construction, so Renderer is never null, but it has no Helios instance until
    /// Initialize assigns one.
    /// </summary>
    private HeliosRenderer _Renderer = new();

    public HeliosRenderer Renderer
    {
        get => _Renderer;
        private set => _Renderer = value;
    }

    /// <summary>
    /// Set to true only as the last step of Initialize, so it stays false if any earlier setup step
    /// throws.
    /// </summary>
    public bool Initialized { get; set; }
    
    public Globals.Mode ViewerMode { get; private set; } 

    private List<RaytraceViewerForm> RaytraceViewers = new();

    /// <summary>
    /// Passes a null DisplayInfo, which gives the defaults: the AboveSouthWest view, an unchanged
    /// navigation mode, default display settings, and new display parameters named after this
    /// control.
    /// </summary>
    public void Initialize(HeliosStandalone helios, HeliosViewerSettings heliosViewerSettings, Globals.Mode viewerMode)
    {
        Initialize(helios, heliosViewerSettings, viewerMode, null);
    }

    /// <summary>
    /// The order matters. Helios and the settings are stored first because InitializeViewer reads
    /// HeliosViewerSettings.LengthDisplayUnits, and InitializeDisplay reads the illuminance units
    /// and calls Helios.AddDisplay. _Display is assigned before InitializeDisplay so that a
    /// supplied display is kept rather than replaced.
    /// </summary>
    public void Initialize(HeliosStandalone helios, HeliosViewerSettings heliosViewerSettings, Globals.Mode viewerMode, DisplayInfo displayInformation)
    {
        Helios = helios;
        HeliosViewerSettings = heliosViewerSettings;
        Renderer.Helios = helios;

        // The null-conditional leaves _Display null when no DisplayInfo is given, and
        // InitializeDisplay then creates a fresh DisplayParameters.
        _Display = displayInformation?.DisplayParameters;
        ViewerMode = viewerMode;

        InitializeHeliosViewerSettings();
        InitializeViewer(Viewer, displayInformation);
        ControlExtensions.ScaleToDpi(Viewer, ControlExtensions.CalculateDpiFactor(this));
        InitializeDisplay();

        AddDataBindings();
        AddViewerDataBindings(Viewer);

        Helios.EnvironmentOpened += Helios_EnvironmentOpened;
        Helios.EnvironmentLoaded += Helios_EnvironmentLoaded;
        Helios.EnvironmentClosed += Helios_EnvironmentClosed;

        Initialized = true;
    }

    private HeliosViewerSettings HeliosViewerSettings;
    /// <summary>
    /// This localized default only lasts until InitializeHeliosViewerSettings replaces it with the
    /// product name and mode name.
    /// </summary>
    private string TitleBase = ControlExtensions.LocalizeOrDefault("Calculation Viewer");
    private string _Title;

    /// <summary>
    /// The stored value includes the version suffix whenever Helios is set. For example, setting
    /// "Calculation Viewer" yields that text, twenty-four spaces and HeliosVersion, and the getter
    /// returns the whole string. Before Initialize has set Helios, the value is stored as given.
    /// </summary>
    public string Title
    {
        get => _Title;
        set
        {
            _Title = value;
            if (Helios is not null)
            {
                _Title = _Title + "                        " + Helios.HeliosVersion;
            }

            TitleChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>
    /// A null settings object is replaced with a default instance, so later steps can read its unit
    /// properties without null checks.
    /// </summary>
    private void InitializeHeliosViewerSettings()
    {
        if (HeliosViewerSettings is null)
        {
            HeliosViewerSettings = new HeliosViewerSettings();
        }

        // The help button is shown only when a help topic provider has been configured.
        if (HeliosViewerSettings.CalculationViewerHelpTopicProvider is null)
        {
            btnHelp.Visible = false;
        }
        else
        {
            btnHelp.Visible = true;
        }

        TitleBase = Globals.ProductNameId + " " + Globals.ProgramModeName().LocalizeOrDefault();
        Title = TitleBase;

        ControlExtensions.RemoveUnnecessarySeparators(tlbHeliosViewer.Items);

        // These five drop-downs share one Closing handler. Each call to this method adds the
        // subscriptions again.
        mnuDisplayOptions.DropDown.Closing += DropDown_Closing;
        btnCalculationPoints.DropDown.Closing += DropDown_Closing;
        btnContours.DropDown.Closing += DropDown_Closing;
        btnColorMode.DropDown.Closing += DropDown_Closing;
        btnMeshOverlay.DropDown.Closing += DropDown_Closing;
    }

    /// <summary>
    /// Default display settings are applied first. If the DisplayInfo carries its own
    /// DisplaySettings, that object replaces the whole settings instance, so its own length units
    /// and background colour take effect instead of the defaults set just above.
    /// </summary>
    private void InitializeViewer(Viewer viewer, DisplayInfo displayInfo)
    {
        InitializeViewPoint(displayInfo);
        InitializeNavigationMode(displayInfo);

        viewer.ViewRenderer.DisplaySettings.LengthUnits = HeliosViewerSettings.LengthDisplayUnits;
        viewer.ViewRenderer.DisplaySettings.BackgroundColor = HeliosStandalone.DefaultBackgroundColor;
        if (displayInfo?.DisplaySettings is not null)
        {
            viewer.ViewRenderer.DisplaySettings = displayInfo?.DisplaySettings;
        }

        viewer.ViewToolbarVisible = true;
        viewer.StatusToolbarVisible = true;
        // Each Insert at index 0 pushes earlier items down, so the status bar ends up starting
        // with pause/resume, then next step, then cancel. This is the reverse of the call order.
        viewer.tlbStatus.Items.Insert(0, CreateCancelCalculationButton());
        viewer.tlbStatus.Items.Insert(0, CreateNextCalculationStepButton());
        viewer.tlbStatus.Items.Insert(0, CreatePauseResumeCalculationButton());
        // The menu is built the same way, in reverse. From the top it reads: separator, luminous
        // box, daylight direction, daylight meters, separator, display mode, light component,
        // separator, environment, exposure, gamma, separator, colour temperature mode, colour
        // temperature, separator, and then the viewer's existing items.
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, new ToolStripSeparator());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateColorTemperatureMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateColorTemperatureModeMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, new ToolStripSeparator());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateGammaMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateExposureMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateEnvironmentMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, new ToolStripSeparator());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateLightComponentMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateDisplayModeMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, new ToolStripSeparator());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateShowDaylightMetersMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateShowDaylightDirectionMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, CreateShowLuminousBoxMenuItem());
        viewer.mnuDisplayOptions.DropDownItems.Insert(0, new ToolStripSeparator());
        // The illuminance units combo box is kept in a field and appended at the end of the menu,
        // after the viewer's own items, rather than at the top.
        IlluminanceUnitsControl = CreateIlluminanceUnitsMenuItem(true);
        viewer.mnuDisplayOptions.DropDownItems.Insert(viewer.mnuDisplayOptions.DropDownItems.Count, IlluminanceUnitsControl);

        SetModeSpecificControlVisibility(viewer, false);

        // This control's own display-options drop-down is hidden, while the viewer's menu receives
        // the added items.
        mnuDisplayOptions.Visible = false;
        ExtraneousCommandsVisible = false;
    }

    /// <summary>
    /// When a saved viewpoint exists, the default view is set to None and the saved viewpoint is
    /// assigned last, so the saved camera is the final setting. Without one, the viewer starts from
    /// and resets to AboveSouthWest.
    /// </summary>
    private void InitializeViewPoint(DisplayInfo displayInfo)
    {
        if (displayInfo?.Viewpoint is null)
        {
            Viewer.InitialView = DefaultView.AboveSouthWest;
            Viewer.SetDefaultView(DefaultView.AboveSouthWest, true);
        }
        else
        {
            Viewer.InitialView = DefaultView.None;
            Viewer.SetDefaultView(DefaultView.None, true);
            Viewer.Viewpoint = displayInfo.Viewpoint;
        }
    }

    private void InitializeNavigationMode(DisplayInfo displayInfo)
    {
        // NavigationMode.None counts as unset, so the viewer keeps its current navigation mode.
        if (displayInfo?.NavigationType is { } type and not NavigationMode.None)
        {
            Viewer.NavigationMode = displayInfo.NavigationType;
        }
    }

    /// <summary>
    /// Assigning through _Display moves the PropertyChanged subscription to the new object.
    /// InitializeDisplay then fills in defaults and registers the display with Helios. A null
    /// argument results in a new DisplayParameters named after this control.
    /// </summary>
    public void SetDisplay(DisplayParameters display)
    {
        _Display = display;
        InitializeDisplay();
    }

    /// <summary>
    /// This step needs Helios and HeliosViewerSettings to be set already, so it only works once
    /// Initialize has stored them. An empty display name falls back to the control's Name.
    /// </summary>
    private void InitializeDisplay()
    {
        _Display = Display ?? new DisplayParameters(Name);

        if (Display.Name.IsNullOrEmpty())
        {
            Display.Name = Name;
        }

        // The illuminance units always come from the viewer settings, overriding whatever the
        // supplied display carried.
        Display.IlluminanceUnits = HeliosViewerSettings.IlluminanceDisplayUnits;
        Helios.AddDisplay(Display);
    }

    /// <summary>
    /// A read-only public view of the current display. Replacing it goes through SetDisplay so that
    /// the subscription and registration steps run.
    /// </summary>
    public DisplayParameters Display => _Display;

    /// <summary>
    /// Every assignment detaches Display_PropertyChanged from the previous object before attaching
    /// it to the new one. A null value leaves no subscription. Both accessors lock on this control
    /// instance.
    /// </summary>
    private DisplayParameters _Display
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get => __Display;
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (__Display is not null)
            {
                __Display.PropertyChanged -= Display_PropertyChanged;
            }

            __Display = value;
            if (__Display is not null)
            {
                __Display.PropertyChanged += Display_PropertyChanged;
            }
        }
    }

    private DisplayParameters __Display;

    /// <summary>
    /// Raised by the Title setter after the version suffix has been appended, so handlers read the
    /// final text.
    /// </summary>
    public event EventHandler TitleChanged;

    public event EventHandler<PropertyChangedEventArgs> DisplayPropertyChanged;

    private ToolTipController ToolTipController;

    private bool RecalcHintShown;
    private Form ChildForm;
    private ValrefenToolStripComboBox IlluminanceUnitsControl;
    private ContourStylesForm IsolinesDialog;
    private bool _ExtraneousCommandsVisible;

    /// <summary>
    /// These three names are fixed strings with a suffix specific to this viewer.
    /// </summary>
    private const string PauseResumeButtonName = "btnPauseResume_HeliosViewerForm";
    private const string NextCalculationStepButtonName = "btnNextCalculationStep_HeliosViewerForm";
    private const string CancelCalculationButtonName = "btnCancelCalculation_HeliosViewerForm";

    // Required by the Windows Form Designer
    private System.ComponentModel.IContainer components;

    internal System.Windows.Forms.ToolStrip tlbHeliosViewer;
    internal System.Windows.Forms.ToolStripDropDownButton mnuFile;
    internal System.Windows.Forms.ToolStripMenuItem btnOpen;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
    internal System.Windows.Forms.ToolStripMenuItem btnDebug;
    internal System.Windows.Forms.ToolStripButton btnHelp;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator6;
    internal ValrefenToolStripSplitButton btnMeshOverlay;
    internal ValrefenToolStripMenuItem mnuDefaultMesh;
    internal ValrefenToolStripMenuItem mnuFalseColorMesh;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
    internal System.Windows.Forms.ToolStripDropDownButton mnuCalculate;
    internal ValrefenToolStripMenuItem btnCalculate;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator13;
    internal ValrefenToolStripMenuItem btnPauseResume;
    internal ValrefenToolStripMenuItem btnNextCalculationStep;
    internal ValrefenToolStripMenuItem btnCancelCalculation;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator12;
    internal ValrefenToolStripMenuItem btnCalculationSettings;
    internal ValrefenToolStripMenuItem btnDaylighting;
    internal ValrefenToolStripMenuItem btnCalculationSummary;
    internal System.Windows.Forms.ToolStripDropDownButton mnuDisplayOptions;
    internal ValrefenToolStripMenuItem mnuLuminousBox;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator10;
    internal ValrefenToolStripComboBox mnuDisplayMode;
    internal ValrefenToolStripComboBox mnuLightComponent;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator11;
    internal ValrefenToolStripNumericTextbox mnuExposure;
    internal ValrefenToolStripNumericTextbox mnuGamma;
    internal ValrefenToolStripSplitButton btnCalculationPoints;
    internal ValrefenToolStripMenuItem mnuShowMeterIndicators;
    internal ValrefenToolStripMenuItem mnuShowMarkPoints;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator7;
    internal ValrefenToolStripComboBox mnuCalcPointsPrecisionMode;
    internal ValrefenToolStripNumericTextbox mnuCalcPointsPrecision;
    internal ValrefenToolStripMenuItem mnuCalcPointsFont;
    internal ValrefenToolStripMenuItem mnuCalcPointsColor;
    internal ValrefenToolStripNumericTextbox mnuCalcPointsSizeFactor;
    internal ValrefenToolStripMenuItem mnuPatchElementMesh;
    internal ValrefenToolStripMenuItem mnuDaylightDirection;
    internal System.Windows.Forms.ToolStripMenuItem btnSave;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator9;
    internal ValrefenToolStripComboBox mnuColorTemperatureMode;
    internal ValrefenToolStripNumericTextbox mnuColorTemperature;
    internal ValrefenToolStripSplitButton mnuRaytrace;
    internal System.Windows.Forms.ToolStripMenuItem btnRaytraceParameters;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator15;
    internal ValrefenToolStripMenuItem mnuShowMetric;
    internal System.Windows.Forms.ToolStripMenuItem btnSingleThreadCalcPoints;
    internal ValrefenToolStripMenuItem mnuDaylightMeters;
    internal ValrefenToolStripComboBox mnuEnvironment;
    internal ValrefenToolStripComboBox mnuIlluminanceUnits;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator17;
    internal ValrefenToolStripSplitButton btnColorMode;
    internal ValrefenToolStripMenuItem mnuPseudocolor;
    internal ValrefenToolStripMenuItem mnuGrayscale;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator14;
    internal ValrefenToolStripMenuItem mnuLuminance;
    internal ValrefenToolStripMenuItem mnuIlluminance;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator16;
    internal ValrefenToolStripNumericTextbox mnuDefault;
    internal ValrefenToolStripNumericTextbox mnuInteriorMaximum;
    internal ValrefenToolStripNumericTextbox mnuExteriorMaximum;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
    internal ValrefenToolStripMenuItem mnuShowLinearScale;
    internal ValrefenToolStripMenuItem mnuShowPowerLawScale;
    internal ValrefenToolStripSplitButton btnContours;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator18;
    internal ValrefenToolStripMenuItem mnuShowIsolines;
    internal ValrefenToolStripMenuItem mnuContourStyles;
    internal ValrefenToolStripMenuItem mnuShowSpatialMaps;
    internal ValrefenToolStripNumericTextbox mnuCustomMaximum;
    internal ValrefenToolStripComboBox mnuCalcPointsMetric;
    internal System.Windows.Forms.ToolStripMenuItem btnHideSkyDome;
    internal System.Windows.Forms.ToolStripMenuItem SaveDisplayToolStripMenuItem;
    internal System.Windows.Forms.ToolStripMenuItem LoadDisplayToolStripMenuItem;
    /// <summary>
    /// This is the OpenGL viewer that Initialize configures. The Viewer alias at the top of the
    /// file makes the unqualified name refer to this type.
    /// </summary>
    internal Valrefen.UI.OpenGL.Viewer Viewer;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
    internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator8;
    internal System.Windows.Forms.ToolStripMenuItem btnStatisticalSummary;
}
