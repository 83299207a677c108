/*
 * Shows and edits the photometric definition of a luminaire, loaded either from a family symbol or
 * from one light-source record, in a Windows Forms control with data-bound text boxes, a polar
 * plot and a 3D photometric web viewer. The load methods fill the view model, choose which
 * luminaire instance and source index the viewer shows, and then rebuild every binding through
 * UpdateControls. Edits made afterwards raise the view model's PropertyChanged, which only sets a
 * flag; a 100 ms UI timer polls that flag and runs one update pass. That pass recomputes the view
 * model, raises SourceDefinitionChanged, and refreshes the unbound controls, the viewer and the
 * plot. The Loading and Updating flags keep changes made by the control itself from scheduling
 * another pass.
 */
#pragma warning disable COM0000
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Threading;
using System.Windows.Forms;

using Autodesk.Revit.DB;

using Valrefen.Core;
using static Valrefen.Core.EnumExtensions;
using static Valrefen.Core.NumberExtensions;
using static Valrefen.Core.StringExtensions;
using Valrefen.Graphics.OpenGL;
using Valrefen.UI;
using static Valrefen.Core.ExceptionExtensions;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public partial class PhotometricDataViewer : UserControl
    {
        /// <summary>
        /// All bound controls read from and write to this one view model; its PropertyChanged
        /// event, hooked in the constructor, is what drives the timer-based refresh.
        /// </summary>
        private PhotometricDataViewerViewModel ViewModel = new PhotometricDataViewerViewModel();

        /// <summary>
        /// Instance the 3D viewer draws; a load with a placed, valid instance uses that instance,
        /// otherwise the symbol's proxy, and a clear sets it to null.
        /// </summary>
        private LuminaireInstance ViewerInstance;
        /// <summary>
        /// Light-source index within ViewerInstance: 0 for the proxy, the instance's own index when
        /// one is found, the record's index for a record load, and -1 after a clear.
        /// </summary>
        private int ViewerSourceIndex;
        /// <summary>
        /// Notice kept for the viewer when it has to fall back to the proxy; null whenever a real
        /// instance or record supplies the geometry.
        /// </summary>
        private string ViewerMessage;
        /// <summary>
        /// True only while a load overload runs, so the PropertyChanged events raised by
        /// ViewModel.Update(symbol or record) and by rebinding do not mark the view as stale.
        /// </summary>
        private bool Loading = false;
        /// <summary>
        /// Guards UpdateViewModel against re-entry and stops changes raised during an update pass
        /// from scheduling another pass.
        /// </summary>
        private bool Updating = false;

        /// <summary>
        /// This field and the four below are set only by Initialize; the two booleans stay false
        /// until it is called.
        /// </summary>
        private System.Version MinimumPhotometricToolboxVersion;
        private ValrefenHelpTopicProvider LightLossFactorHelp;
        private ValrefenSettingsProviderInfo LightLossFactorSettings;
        private bool ColorFiltersEnabled;
        private bool ColorTemeratureEnabled;

        private System.Windows.Forms.Timer _UpdateTimer;
        /// <summary>
        /// The synchronized accessors lock on this control instance, so a get and a set cannot
        /// overlap.
        /// </summary>
        private System.Windows.Forms.Timer UpdateTimer
        {
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            get
            {
                return _UpdateTimer;
            }

            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            set
            {
                // The handler is removed from the old timer before the swap, so only the current
                // timer calls UpdateTimer_Tick and a replaced timer cannot fire a second update.
                if (_UpdateTimer != null)
                {
                    _UpdateTimer.Tick -= UpdateTimer_Tick;
                }

                _UpdateTimer = value;
                if (_UpdateTimer != null)
                {
                    _UpdateTimer.Tick += UpdateTimer_Tick;
                }
            }
        }

        /// <summary>
        /// Dirty flag set by OnViewModelChanged and cleared by UpdateTimer_Tick. Any number of
        /// changes between two ticks therefore collapse into one update pass.
        /// </summary>
        private bool ViewModelInvalidated;

        /// <summary>
        /// Starts at feet; every assignment through DisplayUnits, including one that repeats the
        /// current value, calls UpdateUnits.
        /// </summary>
        private Valrefen.Core.Units _DisplayUnits = Valrefen.Core.Units.Feet;

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.TabControl tabLuminaireDefinition;
        internal System.Windows.Forms.TabPage tabDefinition;
        internal System.Windows.Forms.Label lblPhotometricFile;
        internal System.Windows.Forms.Label lblUserModified;
        internal System.Windows.Forms.Label lblBallastFactor;
        internal System.Windows.Forms.Label lblTotalLampLumens;
        internal System.Windows.Forms.Button btnSpecifyLLF;
        internal System.Windows.Forms.Label lblEfficiency;
        internal System.Windows.Forms.Label lblLampCount;
        internal System.Windows.Forms.Label lblTotalLLF;
        internal System.Windows.Forms.Label lblLuminaireWatts;
        internal System.Windows.Forms.Label lblLuminaireLumens;
        internal System.Windows.Forms.Label lblLampLumens;
        internal System.Windows.Forms.TabPage tabEmergency;
        internal System.Windows.Forms.TabPage tabDescription;
        internal System.Windows.Forms.TextBox txtDescription;
        internal System.Windows.Forms.TabControl tabLuminaireGraphics;
        internal System.Windows.Forms.TabPage tabPolarPlot;
        internal System.Windows.Forms.TextBox txtPhotometricFilename;
        internal Valrefen.UI.ValrefenButton btnPhotometricToolbox;
        internal System.Windows.Forms.TabPage tabLightSource;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Label Label2;
        private System.Windows.Forms.PictureBox _picPolarPlot;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLuminousHeight;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLuminousWidth;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLuminousLength;
        internal System.Windows.Forms.TabControl tabSourceInfo;
        internal System.Windows.Forms.TabPage tabSourceSize;
        internal System.Windows.Forms.CheckBox chkShowLuminousShape;
        private Valrefen.UI.ValrefenNumericTextbox _txtCustomLuminousHeight;
        private Valrefen.UI.ValrefenNumericTextbox _txtCustomLuminousWidth;
        private Valrefen.UI.ValrefenNumericTextbox _txtCustomLuminousLength;
        internal System.Windows.Forms.Label lblCDVerticalAngle;
        internal System.Windows.Forms.Label lblCDHorizonalAngle;
        internal System.Windows.Forms.ComboBox cbxVerticalAngle;
        internal System.Windows.Forms.ComboBox cbxHorizontalAngle;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLampLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomLampLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomBallastFactor;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomLuminaireWatts;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomEfficiency;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomLuminaireLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomTotalLampLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomLampCount;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalBallastFactor;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLuminaireWatts;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalEfficiency;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLuminaireLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalTotalLampLumens;
        internal Valrefen.UI.ValrefenNumericTextbox txtOriginalLampCount;
        internal System.Windows.Forms.CheckBox chkShowLuminaireGeometry;
        internal System.Windows.Forms.TabPage tabSourceLuminousArea;
        internal System.Windows.Forms.Label lblLuminousAreaDisplayMode;
        internal Valrefen.UI.ValrefenComboBox cbxLuminousAreaDisplayMode;
        internal Valrefen.UI.ValrefenNumericTextbox txtEmergencyOutputFactor;
        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.CheckBox chkEmergencyOnly;
        internal System.Windows.Forms.RadioButton optNotEmergency;
        internal System.Windows.Forms.RadioButton optEmergency;
        internal Valrefen.UI.ValrefenButton btnPhotometricToolboxEmergency;
        internal System.Windows.Forms.TextBox txtEmergencyPhotometricFilename;
        internal System.Windows.Forms.Label lblEmergencyPhotometry;
        internal Valrefen.UI.ValrefenButton btnSelectEmergencyPhotometry;
        internal System.Windows.Forms.Button btnClearEmergencyPhotometry;
        internal System.Windows.Forms.ToolTip ToolTip1;
        internal Valrefen.UI.ValrefenButton btnSelectPhotometry;
        internal System.Windows.Forms.TabPage tabPhotometricWeb;
        internal Valrefen.UI.OpenGL.Viewer PhotometricWebViewer;
        internal System.Windows.Forms.Label lblTitle;
        internal DevExpress.XtraVerticalGrid.PropertyGridControl prpClassification;
        private Valrefen.UI.ValrefenNumericTextbox _txtColorTemperature;
        private Valrefen.UI.ValrefenNumericTextbox _txtColorFactor;
        private Valrefen.UI.ValrefenNumericTextbox _txtColorFilter;
        private Valrefen.UI.ValrefenNumericTextbox _txtColorTemperatureColor;
        internal System.Windows.Forms.CheckBox chkShowRevitPhotometricWeb;
        internal System.Windows.Forms.Label lblColorSettings;
        internal System.Windows.Forms.FlowLayoutPanel pnlColorSettings;
        internal System.Windows.Forms.PictureBox picColorSettings;
        internal System.Windows.Forms.CheckBox chkColorFactorOverride;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomProrationFactor;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.TabPage tabHorticulture;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomPhotoSyntheticPhotonFluxFactor;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.CheckBox chkHorticultureOnly;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.Label Label5;
        internal DevExpress.XtraEditors.SeparatorControl SeparatorControl1;
        internal System.Windows.Forms.FlowLayoutPanel pnlHorticultureToolTip;
        internal System.Windows.Forms.PictureBox PictureBox1;
        internal System.Windows.Forms.Label Label8;
        internal System.Windows.Forms.Label Label10;
        internal System.Windows.Forms.Label Label11;
        internal Valrefen.UI.ValrefenNumericTextbox txtCustomPhotosyntheticPhotonFlux;
        internal System.Windows.Forms.Label Label12;
        internal System.Windows.Forms.CheckBox chkHorticulture;
        internal System.Windows.Forms.Button btnNotes;
        internal System.Windows.Forms.Label lblNotes;

        public event NewPhotometricFileEventHandler NewPhotometricFile;

        public event NewEmergencyPhotometricFileEventHandler NewEmergencyPhotometricFile;

        /// <summary>
        /// Raised with the view model after each timer-driven update pass, once ViewModel.Update
        /// has recomputed the values and before the controls are refreshed.
        /// </summary>
        public event SourceDefinitionChangedEventHandler SourceDefinitionChanged;

        /// <summary>
        /// Recomputed from the control on every read rather than cached, so it follows the current
        /// DPI at the moment it is asked.
        /// </summary>
        private float DpiFactor
        {
            get
            {
                return ControlExtensions.CalculateDpiFactor(this);
            }
        }

        public PhotometricDataViewer() : base()
        {
            // The controls must exist before they are localized, scaled or configured, so
            // InitializeComponent has to come first.
            InitializeComponent();
            Localize();
            ScaleToDpi();
            PhotometricWebViewer.ViewToolbarVisible = true;
            PhotometricWebViewer.StatusToolbarVisible = true;
            // Sets the overflow flag on four viewer commands; the view and status toolbars are
            // made visible just above.
            PhotometricWebViewer.set_CommandOverflow(ViewerCommand.CommandRendering, true);
            PhotometricWebViewer.set_CommandOverflow(ViewerCommand.CommandSampleDisplay, true);
            PhotometricWebViewer.set_CommandOverflow(ViewerCommand.CommandSample, true);
            PhotometricWebViewer.set_CommandOverflow(ViewerCommand.CommandManualPhotometricShading, true);
            // Units are applied once here, before any definition is loaded.
            UpdateUnits();
            // The combo box lists every value of the enum, in declared order, as its items.
            cbxLuminousAreaDisplayMode.DataSource = Enum.GetValues(typeof(LuminaireLuminousAreaDisplayMode));
            ((INotifyPropertyChanged)ViewModel).PropertyChanged += OnViewModelChanged;
            // Assigning the property rather than the field is what hooks Tick, so polling starts
            // at once with a 100 ms interval: a change is picked up within roughly one tenth of a
            // second.
            UpdateTimer = new System.Windows.Forms.Timer() { Interval = 100, Enabled = true };

            this.txtCustomLuminousLength = _txtCustomLuminousLength;
            this.txtCustomLuminousWidth = _txtCustomLuminousWidth;
            this.txtCustomLuminousHeight = _txtCustomLuminousHeight;
            this.txtColorTemperatureColor = _txtColorTemperatureColor;
            this.txtColorFactor = _txtColorFactor;
            this.txtColorFilter = _txtColorFilter;
            this.txtColorTemperature = _txtColorTemperature;
            this.picPolarPlot = _picPolarPlot;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            this._txtCustomLuminousLength.Name = "txtCustomLuminousLength";
            DisplayUnits = _DisplayUnits;
            this._txtCustomLuminousWidth.Name = "txtCustomLuminousWidth";
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            this._txtCustomLuminousHeight.Name = "txtCustomLuminousHeight";
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            DisplayUnits = _DisplayUnits;
            this._txtColorTemperatureColor.Name = "txtColorTemperatureColor";
            DisplayUnits = _DisplayUnits;
            this._txtColorFactor.Name = "txtColorFactor";
            DisplayUnits = _DisplayUnits;
            this._txtColorFilter.Name = "txtColorFilter";
            DisplayUnits = _DisplayUnits;
            this._txtColorTemperature.Name = "txtColorTemperature";
            this._picPolarPlot.Name = "picPolarPlot";
        }

        private void Localize()
        {
            // Starts from the control's direct children and hands them, together with ToolTip1, to
            // LocalizeToolTips.
            Controls.Cast<Control>().LocalizeToolTips(ToolTip1);
        }

        private void ScaleToDpi()
        {
            // Only when the DPI factor differs from 1.0, for example 1.5 at 144 DPI, the Bottom
            // flag is cleared from the graphics tab control's anchors, so that control no longer
            // stretches with the bottom edge. At exactly 1.0 its anchors stay as set.
            if (DpiFactor != 1.0f)
            {
                tabLuminaireGraphics.Anchor = tabLuminaireGraphics.Anchor.SetEnumFlag(AnchorStyles.Bottom, false);
            }
        }

        /// <summary>
        /// The form's designer sets this control's size in the form's design units, after the control has
        /// scaled its own parts to its font; so when the form scales to its font, the size scales with the
        /// place, as on .NET. Mono's Control.Scale hands a nested container the place alone.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified) =>
            base.ScaleControl(factor, specified == BoundsSpecified.Location ? BoundsSpecified.All : specified);

        /// <summary>
        /// Does no work besides setting a flag. The real update happens later on the timer tick, on
        /// the UI thread, and only for changes the user makes outside a load or an update pass.
        /// </summary>
        private void OnViewModelChanged(object sender, PropertyChangedEventArgs e)
        {
            if (!Loading && !Updating)
            {
                ViewModelInvalidated = true;
            }
        }

        /// <summary>
        /// If the flag is set, runs one update pass and then clears the flag. Changes raised during
        /// the pass are already ignored because Updating is true, so clearing the flag after the
        /// pass loses no edit.
        /// </summary>
        private void UpdateTimer_Tick(object sender, EventArgs e)
        {
            if (ViewModelInvalidated)
            {
                UpdateViewModel();
                ViewModelInvalidated = false;
            }
        }

        /// <summary>
        /// Runs the steps in dependency order: the view model recomputes first, then listeners get
        /// the new values, then the unbound controls, the 3D viewer and the polar plot are redrawn
        /// from them.
        /// </summary>
        private void UpdateViewModel()
        {
            // Stops a nested call, for example one started from a SourceDefinitionChanged handler,
            // from running a second pass inside the first.
            if (Updating)
            {
                return;
            }

            Updating = true;
            ViewModel.Update();
            SourceDefinitionChanged?.Invoke(ViewModel);
            UpdateNonDataBoundControls();
            UpdateViewer();
            UpdatePolarPlot();
            Updating = false;
        }

        /// <summary>
        /// Loads a family symbol and chooses what the viewer shows. With no placed instances it
        /// uses the symbol's proxy at index 0 and a notice. With instances but none in
        /// validInstanceIds it also uses the proxy, with a notice naming the luminaires working
        /// view. Otherwise it uses the first valid instance. Example: instances A, B, C with valid
        /// ids {B, C} pick B.
        /// </summary>
        public void LoadLuminaireDefinition(LuminaireFamilySymbol symbol, HashSet<ElementId> validInstanceIds)
        {
            Loading = true;
            ViewModel.Update(symbol);
            // The notes button is updated from whether the symbol's notes are null or empty.
            UpdateBtnNotes(symbol.Notes.IsNullOrEmpty());
            if (symbol.Instances.Count == 0)
            {
                ViewerInstance = symbol.LuminaireInstanceProxy;
                ViewerSourceIndex = 0;
                ViewerMessage = "Luminaire may not display correctly until at least one instance is placed in the model.";
            }
            else
            {
                // FirstOrDefault keeps the order of symbol.Instances. validInstanceIds is read
                // only on this branch, so it must be non-null only when the symbol has instances.
                var instance = symbol.Instances.Where(i => validInstanceIds.Contains(i.Instance.Id)).FirstOrDefault();
                if (instance == null)
                {
                    ViewerInstance = symbol.LuminaireInstanceProxy;
                    ViewerSourceIndex = 0;
                    ViewerMessage = string.Format("Luminaire may not display correctly until at least one instance is visible in the {0}.", ApplicationData.get_ElumToolsWorkingViewName(ElumToolsWorkingView.LuminairesView));
                }
                else
                {
                    // The instance gets the loaded symbol before its instance and light-source
                    // data are cleared, and both happen before LuminaireInstance and the source
                    // index are read below, so those reads follow the symbol just loaded.
                    instance.Symbol = symbol;
                    instance.ClearLuminaireInstanceAndLightSourceData(true, false);
                    ViewerInstance = instance.LuminaireInstance;
                    ViewerSourceIndex = instance.SymbolFbxLightSourceIndex();
                    ViewerMessage = null;
                }
            }

            // Rebuilds the bindings and redraws while Loading is still true, so the rebinding
            // causes no extra timer-driven pass.
            UpdateControls();
            // Zooms only after UpdateControls has given the viewer its content, so the extents are
            // measured on the newly loaded luminaire.
            PhotometricWebViewer.ZoomExtents(true);
            Loading = false;
        }

        /// <summary>
        /// The record names its instance and source index directly, so no instance search or
        /// fallback notice is needed here.
        /// </summary>
        public void LoadLuminaireDefinition(FbxInstanceLightSourceRecord record)
        {
            Loading = true;
            ViewModel.Update(record);
            ViewerInstance = record.Instance.LuminaireInstance;
            ViewerSourceIndex = record.SourceIndex;
            ViewerMessage = null;
            UpdateControls();
            PhotometricWebViewer.ZoomExtents(true);
            Loading = false;
        }

        /// <summary>
        /// Empties the view model, points the viewer at nothing with source index -1, and lets
        /// UpdateControls choose its branch from ViewModel.SourceDefinitionExists.
        /// </summary>
        public void ClearLuminaireDefinition()
        {
            ViewModel.Clear();
            ViewerInstance = null;
            ViewerSourceIndex = -1;
            ViewerMessage = null;
            UpdateControls();
        }

        /// <summary>
        /// Must be called after construction to supply the settings and help providers; only the
        /// color-settings label is refreshed right away from the two flags.
        /// </summary>
        public void Initialize(Version minimumPhotometricToolboxVersion,
                               ValrefenSettingsProviderInfo lightLossFactorSettings,
                               ValrefenHelpTopicProvider lightLossFactorHelp,
                               bool colorFiltersEnabled,
                               bool colorTemeratureEnabled)
        {
            MinimumPhotometricToolboxVersion = minimumPhotometricToolboxVersion;
            LightLossFactorHelp = lightLossFactorHelp;
            LightLossFactorSettings = lightLossFactorSettings;
            ColorFiltersEnabled = colorFiltersEnabled;
            ColorTemeratureEnabled = colorTemeratureEnabled;
            InitializeColorSettingsLabel();
        }

        /// <summary>
        /// The panel is shown when either feature is off. The text covers all four cases: both off
        /// gives the combined message, only filters off or only temperature off gives the single
        /// message, and both on gives empty text with the panel hidden.
        /// </summary>
        private void InitializeColorSettingsLabel()
        {
            pnlColorSettings.Visible = !ColorFiltersEnabled || !ColorTemeratureEnabled;
            if (!ColorFiltersEnabled && !ColorTemeratureEnabled)
            {
                lblColorSettings.Text = "Color Filters and Color Temperature are disabled in Settings.";
            }
            else
            {
                if (!ColorFiltersEnabled)
                {
                    lblColorSettings.Text = "Color Filters are disabled in Settings.";
                }
                else
                {
                    if (!ColorTemeratureEnabled)
                    {
                        lblColorSettings.Text = "Color Temperature is disabled in Settings.";
                    }
                    else
                    {
                        lblColorSettings.Text = "";
                    }
                }
            }
        }

        /// <summary>
        /// Setting this property applies the units immediately through UpdateUnits.
        /// </summary>
        public Valrefen.Core.Units DisplayUnits
        {
            get
            {
                return _DisplayUnits;
            }
            set
            {
                _DisplayUnits = value;
                UpdateUnits();
            }
        }

        /// <summary>
        /// Rebuilds the whole view from the view model. When a source definition exists, the custom
        /// fields can be edited only if OtherDefinitionExists is true. Bindings are cleared before
        /// the controls are emptied, so emptying them passes through no old binding. The bindings
        /// are then re-added and the unbound parts redrawn.
        /// </summary>
        private void UpdateControls()
        {
            if (ViewModel.SourceDefinitionExists)
            {
                tabLuminaireDefinition.Enabled = true;
                tabPolarPlot.Enabled = true;
                bool otherDefinition = ViewModel.OtherDefinitionExists;
                txtCustomLampCount.ReadOnly = otherDefinition == false;
                // Lamp lumens have one more condition: with another definition present but
                // absolute photometry, the field still stays read-only, while with relative
                // photometry it becomes editable.
                txtCustomLampLumens.ReadOnly = otherDefinition == false || ViewModel.IsAbsolutePhotometry == true;
                txtCustomProrationFactor.ReadOnly = otherDefinition == false;
                txtCustomLuminaireWatts.ReadOnly = otherDefinition == false;
                txtCustomBallastFactor.ReadOnly = otherDefinition == false;
                // The light loss factor button and the emergency, horticulture and luminous-area
                // tabs follow the same OtherDefinitionExists rule as the text fields.
                btnSpecifyLLF.Enabled = otherDefinition;
                tabEmergency.Enabled = otherDefinition;
                tabHorticulture.Enabled = otherDefinition;
                txtCustomLuminousLength.ReadOnly = otherDefinition == false;
                txtCustomLuminousWidth.ReadOnly = otherDefinition == false;
                txtCustomLuminousHeight.ReadOnly = otherDefinition == false;
                tabSourceLuminousArea.Enabled = otherDefinition;
                ClearDataBindings();
                ClearControls();
                AddDataBindings();
                UpdateNonDataBoundControls();
                UpdateViewer();
                UpdatePolarPlot();
            }
            else
            {
                // With no definition, the first tabs are selected before they are disabled, so a
                // later load opens on the definition page and the photometric web. Only the viewer
                // is redrawn, because there is nothing to plot.
                tabLuminaireDefinition.SelectedTab = tabDefinition;
                tabLuminaireGraphics.SelectedTab = tabPhotometricWeb;
                tabLuminaireDefinition.Enabled = false;
                tabPolarPlot.Enabled = false;
                ClearDataBindings();
                ClearControls();
                UpdateViewer();
            }

            // Applied in both branches, so the photometry buttons follow CanAssignPhotometry even
            // when no definition exists.
            btnSelectPhotometry.Enabled = ViewModel.CanAssignPhotometry;
            btnPhotometricToolbox.Enabled = ViewModel.CanAssignPhotometry;
        }

        /// <summary>
        /// Empties the values shown by the controls, not their bindings; callers clear the bindings
        /// first.
        /// </summary>
        private void ClearControls()
        {
            txtPhotometricFilename.Clear();
            txtCustomLampCount.Clear();
            txtCustomLampLumens.Clear();
            txtCustomProrationFactor.Clear();
            txtCustomTotalLampLumens.Clear();
            txtCustomLuminaireLumens.Clear();
            txtCustomEfficiency.Clear();
            txtCustomLuminaireWatts.Clear();
            txtCustomBallastFactor.Clear();
            btnSpecifyLLF.Text = "";
            txtOriginalLampCount.Clear();
            txtOriginalLampLumens.Clear();
            txtOriginalTotalLampLumens.Clear();
            txtOriginalLuminaireLumens.Clear();
            txtOriginalEfficiency.Clear();
            txtOriginalLuminaireWatts.Clear();
            txtOriginalBallastFactor.Clear();
            prpClassification.SelectedObject = null;
            txtDescription.Clear();
            optNotEmergency.Checked = false;
            optEmergency.Checked = false;
            chkEmergencyOnly.Checked = false;
            txtEmergencyOutputFactor.Clear();
            txtEmergencyPhotometricFilename.Clear();
            txtOriginalLuminousLength.Clear();
            txtOriginalLuminousWidth.Clear();
            txtOriginalLuminousHeight.Clear();
            txtCustomLuminousLength.Clear();
            txtCustomLuminousWidth.Clear();
            txtCustomLuminousHeight.Clear();
            cbxLuminousAreaDisplayMode.Text = null;
            picPolarPlot.Image = null;
            // The renderer is detached only when a view renderer exists, so calling this before
            // the viewer has one does nothing to it.
            if (PhotometricWebViewer.ViewRenderer != null)
            {
                PhotometricWebViewer.ViewRenderer.Renderer = null;
            }
            // Dropping the angle lists' data sources empties their items along with their text.
            cbxHorizontalAngle.DataSource = null;
            cbxVerticalAngle.DataSource = null;
            // Forces an immediate repaint, so the cleared state is visible before the new bindings
            // fill the controls.
            this.Refresh();
        }

        /// <summary>
        /// Covers more controls than ClearControls, including the color and horticulture fields, so
        /// no control keeps a binding to an earlier view model state when new ones are added.
        /// </summary>
        private void ClearDataBindings()
        {
            txtPhotometricFilename.DataBindings.Clear();
            txtOriginalLampCount.DataBindings.Clear();
            txtOriginalLampLumens.DataBindings.Clear();
            txtOriginalTotalLampLumens.DataBindings.Clear();
            txtOriginalLuminaireLumens.DataBindings.Clear();
            txtOriginalEfficiency.DataBindings.Clear();
            txtOriginalLuminaireWatts.DataBindings.Clear();
            txtOriginalBallastFactor.DataBindings.Clear();
            txtCustomLampCount.DataBindings.Clear();
            txtCustomLampLumens.DataBindings.Clear();
            txtCustomProrationFactor.DataBindings.Clear();
            txtCustomTotalLampLumens.DataBindings.Clear();
            txtCustomLuminaireLumens.DataBindings.Clear();
            txtCustomEfficiency.DataBindings.Clear();
            txtCustomLuminaireWatts.DataBindings.Clear();
            txtCustomBallastFactor.DataBindings.Clear();
            btnSpecifyLLF.DataBindings.Clear();
            prpClassification.DataBindings.Clear();
            txtDescription.DataBindings.Clear();
            optNotEmergency.DataBindings.Clear();
            optEmergency.DataBindings.Clear();
            chkEmergencyOnly.DataBindings.Clear();
            txtEmergencyOutputFactor.DataBindings.Clear();
            txtEmergencyPhotometricFilename.DataBindings.Clear();
            cbxLuminousAreaDisplayMode.DataBindings.Clear();
            txtColorFilter.DataBindings.Clear();
            txtColorFactor.DataBindings.Clear();
            txtCustomPhotosyntheticPhotonFlux.DataBindings.Clear();
            txtCustomPhotoSyntheticPhotonFluxFactor.DataBindings.Clear();
            chkHorticulture.DataBindings.Clear();
            chkHorticultureOnly.DataBindings.Clear();
            pnlHorticultureToolTip.DataBindings.Clear();
            chkColorFactorOverride.DataBindings.Clear();
            txtColorTemperature.DataBindings.Clear();
            txtColorTemperatureColor.DataBindings.Clear();
            txtOriginalLuminousLength.DataBindings.Clear();
            txtOriginalLuminousWidth.DataBindings.Clear();
            txtOriginalLuminousHeight.DataBindings.Clear();
            txtCustomLuminousLength.DataBindings.Clear();
            txtCustomLuminousWidth.DataBindings.Clear();
            txtCustomLuminousHeight.DataBindings.Clear();
            // The angle combos lose their data sources before their bindings are removed, so the
            // bindings are not updated against a list that is being removed.
            cbxHorizontalAngle.DataSource = null;
            cbxVerticalAngle.DataSource = null;
            cbxHorizontalAngle.DataBindings.Clear();
            cbxVerticalAngle.DataBindings.Clear();
        }

        /// <summary>
        /// Read-write bindings are added before read-only ones. It is the counterpart of
        /// ClearDataBindings and runs in UpdateControls only when a source definition exists.
        /// </summary>
        private void AddDataBindings()
        {
            AddReadWriteDataBindings();
            AddReadOnlyDataBindings();
        }
    }
}
#pragma warning restore COM0000
