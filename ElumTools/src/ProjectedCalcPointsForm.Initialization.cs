/*
 * Sets up the dialog that edits one or more projected calculation point definitions in Revit. The
 * full constructor copies the passed instances, units and view settings. Initialize then fills the
 * name list and gathers the target, excluded and masking elements and categories from every
 * instance, then prepares the accordion, the units and the view mode. Updating stays true for all
 * of construction and during LoadForm, and Initialized becomes true only when construction did not
 * end with DialogResult.Cancel. Each Load event builds and draws the viewer. From the second Load
 * on, it first passes a pending selection result to UpdateAllDefinitions and then clears that
 * selection state.
 */
using Valrefen.Core;
using Valrefen.Revit;
using Valrefen.UI;

namespace ElumTools
{
    [global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class ProjectedCalcPointsForm : Valrefen.UI.ValrefenForm
    {
        /// <summary>
        /// Counts Load events. CalcPoints_Load adds one as its last step, so the count is 0 for the
        /// whole first load and the selection-result block there runs only on later loads.
        /// </summary>
        public int LoadedCount = 0;

        /// <summary>
        /// Set true only as the last step of the full constructor, after UpdateForm. It stays false
        /// if Initialize leaves DialogResult at Cancel, and the parameterless constructor never
        /// sets it.
        /// </summary>
        private bool Initialized;
        /// <summary>
        /// True while the full constructor runs and while base.LoadForm runs. If construction stops
        /// on Cancel, it is never reset to false.
        /// </summary>
        private bool Updating;
        private bool UpdateViewerOnly;
        /// <summary>
        /// Data source of cbxName, with one name per instance in Instances order. With more than
        /// one instance an "All (n)" entry is inserted at index 0, so combo indexes are then one
        /// ahead of instance indexes.
        /// </summary>
        private global::System.ComponentModel.BindingList<string> Names;

        private global::Autodesk.Revit.UI.UIApplication UIApp;
        /// <summary>
        /// Holds the active UIDocument, not a Document; its Document property is what Initialize
        /// uses to look up categories.
        /// </summary>
        private global::Autodesk.Revit.UI.UIDocument Doc;

        private global::Valrefen.Revit.ElumToolsSettingsType DefaultCalcPointSettings;
        private global::System.Collections.Generic.IEnumerable<global::DevExpress.XtraBars.Navigation.AccordionControlElement> _AccordionControlElements;
        private bool ViewerDisabled;
        private global::Valrefen.Revit.CalculationMode _ViewMode;
        private global::Valrefen.Core.CalcPoints.Metric _ViewMetric;
        private global::Valrefen.Helios.HR_DisplayComponent _ViewLightComponent;
        /// <summary>
        /// These defaults (feet, footcandles, fresh statistics settings) only last until the full
        /// constructor overwrites them with the passed values.
        /// </summary>
        public global::Valrefen.Core.Units LengthUnits { get; private set; }
            = global::Valrefen.Core.Units.Feet;
        public global::Valrefen.Core.Units IlluminanceUnits { get; private set; }
            = global::Valrefen.Core.Units.Footcandles;
        public global::Valrefen.Core.CalcPointsStatisticsSettings StatisticsSettings { get; private set; }
            = new global::Valrefen.Core.CalcPointsStatisticsSettings();

        private global::Valrefen.UI.OpenGL.Viewer Viewer1;
        private bool ViewerInitialized;

        private global::System.Collections.Generic.IReadOnlyList<global::Valrefen.Revit.CalcPointsDefinitionInstance> SelectedInstances;

        private global::System.ComponentModel.IContainer components;
        internal global::System.Windows.Forms.Button btnOK;
        internal global::System.Windows.Forms.Button btnCancel;
        internal global::Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal global::System.Windows.Forms.Label lblName;
        internal global::System.Windows.Forms.TextBox txtStatus;
        internal global::DevExpress.XtraVerticalGrid.PropertyGridControl prpStatistics;
        internal global::DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit BuiltInCategoryButtonEdit;
        internal global::System.Windows.Forms.Label Label2;
        internal global::System.Windows.Forms.TextBox txtDaylightingCondition;
        internal global::System.Windows.Forms.TextBox txtDaylightingSite;
        internal global::DevExpress.XtraBars.Navigation.AccordionControl AccordionMain;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneral;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionTargetElements;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentRegionGeometry;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionTargets;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement3;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentStatistics;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionStatistics;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralGeneral;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralMetrics;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentGeneralModes;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralGeneral;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralMetrics;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionGeneralModes;
        internal global::System.Windows.Forms.CheckBox chkDaylightingMode;
        internal global::System.Windows.Forms.CheckBox chkDefaultMode;
        internal global::System.Windows.Forms.CheckBox chkEmergencyMode;
        internal global::System.Windows.Forms.TextBox txtTargetElements;
        internal global::Valrefen.UI.ValrefenNumericTextbox txtPointsSpacing;
        internal global::Valrefen.UI.ValrefenNumericTextbox txtWorkplaneOffset;
        internal global::DevExpress.XtraEditors.CheckButton chkViewDaylightingMode;
        internal global::DevExpress.XtraEditors.CheckButton chkViewEmergencyMode;
        internal global::DevExpress.XtraEditors.CheckButton chkViewDefaultMode;
        internal global::System.Windows.Forms.ComboBox cbxName;
        internal global::System.Windows.Forms.Button btnSelectTargets;
        internal global::System.Windows.Forms.TextBox txtName;
        internal global::System.Windows.Forms.Panel pnlViewer;
        internal global::System.Windows.Forms.Button btnSaveDefaults;
        internal global::System.Windows.Forms.Button btnResetDefaults;
        internal global::System.Windows.Forms.ToolTip ToolTip1;
        internal global::System.Windows.Forms.CheckBox chkHorticultureMode;
        internal global::DevExpress.XtraEditors.CheckButton chkViewPPFDMode;
        internal global::System.Windows.Forms.TabControl tabControlTargetElements;
        internal global::System.Windows.Forms.TabPage tabInclude;
        internal global::System.Windows.Forms.TabPage tabExclude;
        internal global::System.Windows.Forms.Button btnSelectExcluded;
        internal global::System.Windows.Forms.TextBox txtExcluded;
        internal global::System.Windows.Forms.TabPage tabMask;
        internal global::System.Windows.Forms.Button btnSelectMasking;
        internal global::System.Windows.Forms.TextBox txtMasking;
        internal global::System.Windows.Forms.Button btnTargetCategoryForms;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionOptions;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer ContentOptions;
        internal global::Valrefen.UI.CalcPointsRegionOptionsEditor CalcPointsRegionOptionsEditor1;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionControlElement1;
        internal global::DevExpress.XtraBars.Navigation.AccordionContentContainer AccordionContentContainer1;
        internal global::DevExpress.XtraBars.Navigation.AccordionControlElement AccordionFootprints;
        internal global::System.Windows.Forms.Button btnSelectFootprints;
        internal global::System.Windows.Forms.TextBox txtFootprints;
        internal global::System.Windows.Forms.Button btnDrawFootPrint;
        internal global::System.Windows.Forms.CheckBox chkMultipleIntersectionsEnabled;
        internal global::System.Windows.Forms.Button btnMaskCategoryForms;
        internal global::System.Windows.Forms.Button btnExcludeCategoryForms;
        internal global::Valrefen.UI.ValrefenNumericTextbox txtMaximumProjectionDistance;
        internal global::System.Windows.Forms.CheckBox chkMaximumProjectionDistance;
        internal global::System.Windows.Forms.Button btnRefreshViewer;
        internal global::Valrefen.UI.CalcPointsMetricEditor CalcPointsMetricEditor1;

        public int MaximumCalcPointsToDraw { get; set; } = 0;

        /// <summary>
        /// -1 means no entry is selected.
        /// </summary>
        private int SelectedIndex = -1;

        public override void ScaleToDpi()
        {
            // Base scaling runs first. The layout changes below apply only when the DPI factor is
            // anything other than exactly 1.
            base.ScaleToDpi();

            if (DpiFactor == 1f)
                return;

            // Accordion content container auto scroll is causing a scaling problem margin is added under scrollable pane
            ContentGeneralGeneral.AutoScroll = false;
            ContentGeneralMetrics.AutoScroll = false;
            ContentGeneralModes.AutoScroll = false;
            ContentRegionGeometry.AutoScroll = false;
            ContentStatistics.AutoScroll = false;

            // A single-line TextBox with AutoSize on sets its own height from its font, so
            // AutoSize is turned off first; otherwise the Height assignment would not hold. The
            // name box then matches the combo box height.
            txtName.AutoSize = false;
            txtName.Height = cbxName.Height;

            // Refits the statistics grid to its scaled content after the other size changes.
            prpStatistics.BestFit();
        }

        public override void Localize()
        {
            base.Localize();
            // Localizes the accordion elements as a group, after the base localization has run.
            AccordionControlElements.LocalizeAccordionControlElements();

            // Only these two buttons have their tooltips localized through ToolTip1.
            new global::System.Collections.Generic.List<global::System.Windows.Forms.Button>()
            {
                btnResetDefaults,
                btnSaveDefaults
            }.LocalizeToolTips(ToolTip1);
        }

        public override void LoadForm()
        {
            // Updating is true only for the duration of base.LoadForm and is set to false right
            // after, whatever value it held before the call.
            Updating = true;
            base.LoadForm();
            Updating = false;
        }

        /// <summary>
        /// Builds the controls only. No instances, units or view settings are set, and Initialize
        /// is not called.
        /// </summary>
        public ProjectedCalcPointsForm()
        {
            InitializeComponent();
        }

        public ProjectedCalcPointsForm(global::Autodesk.Revit.UI.UIApplication uiApp,
                              global::System.Collections.Generic.IEnumerable<global::Valrefen.Revit.CalcPointsDefinitionInstance> instances,
                              global::Valrefen.Core.Units lengthUnits,
                              global::Valrefen.Core.Units illuminanceUnits,
                              global::Valrefen.Core.CalcPointsStatisticsSettings statisticsSettings,
                              global::Valrefen.Revit.CalculationMode viewMode,
                              global::Valrefen.Core.CalcPoints.Metric viewMetric,
                              global::Valrefen.Helios.HR_DisplayComponent viewLightComponent,
                              global::Valrefen.UI.ValrefenHelpTopicProvider help,
                              global::Valrefen.Core.ValrefenSettingsProviderInfo formSettings,
                              global::Valrefen.Revit.ElumToolsSettingsType defaultCalcPointSettings)
            : base(formSettings, help)
        {
            // Raised before InitializeComponent so everything done while controls and data are set
            // up runs with Updating true. It is cleared just before the first UpdateForm.
            Updating = true;

            InitializeComponent();

            UIApp = uiApp;
            Doc = uiApp.ActiveUIDocument;

            // Copies the sequence into a new collection, so the passed enumerable is walked once.
            // Later counting and indexing then work on the copy.
            Instances = [.. instances];

            LengthUnits = lengthUnits;
            IlluminanceUnits = illuminanceUnits;
            StatisticsSettings = statisticsSettings;

            // A zero enum value counts as unset. A viewMode of 0 becomes CalculationMode.Default
            // and a viewMetric of 0 becomes Metric.Illuminance; any other value is kept as passed.
            ViewMode = viewMode == 0 ? global::Valrefen.Revit.CalculationMode.Default : viewMode;
            ViewMetric = viewMetric == 0 ? global::Valrefen.Core.CalcPoints.Metric.Illuminance : viewMetric;
            ViewLightComponent = viewLightComponent;

            DefaultCalcPointSettings = defaultCalcPointSettings;

            // Must come after the assignments above, because Initialize reads Instances, Doc,
            // LengthUnits, ViewMode and ViewMetric.
            Initialize();

            // If DialogResult is Cancel after Initialize, the constructor stops here. Updating
            // stays true, UpdateForm is not called and Initialized stays false.
            if (DialogResult == global::System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            Updating = false;
            UpdateForm();
            Initialized = true;
        }

        private void Initialize()
        {
            Icon = global::System.Drawing.Icon.FromHandle(global::ElumTools.Resources.Images.EditCalcPointsCommand_Large.GetHicon());

            // For example, three instances A, B and C give "All (3)", A, B, C, while a single
            // instance gives only its own name.
            Names = [.. Instances.Select(i => i.CalcPointsDefinition.Name).ToList()];
            if (Instances.Count > 1)
            {
                Names.Insert(0, $"All ({Instances.Count})");

                // With several instances, the buttons for picking target, excluded and masking
                // elements and the target category button are disabled. The exclude and mask
                // category buttons stay enabled.
                btnSelectTargets.Enabled = false;
                btnTargetCategoryForms.Enabled = false;
                btnSelectExcluded.Enabled = false;
                btnSelectMasking.Enabled = false;
            }

            // Assigning a data source can raise the combo box's selection events. The check below
            // then ends Initialize early if DialogResult has become Cancel by this point.
            cbxName.DataSource = Names;

            if (DialogResult == global::System.Windows.Forms.DialogResult.Cancel) return;

            // Target element ids from every instance's projected options are merged and made
            // distinct. They are parsed into ElementIds, with unparsable ones dropped, and
            // resolved against the first instance's document. Every definition must be a
            // ProjectedDefinition or the cast throws. With no instances, FirstOrDefault gives null
            // and TargetElements becomes null.
            TargetElements = Instances.FirstOrDefault()?.Instance.Document.GetElementsFromIds([.. Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetTargetElementIds())?.Distinct()?.Select(x => global::Valrefen.Revit.ElementInfo.ParseElementId(x)).WhereNotNullValrefen()]);
            // Category ids are parsed with long.Parse, so a non-numeric id throws FormatException.
            // Unlike the element ids they are not made distinct, so a category shared by two
            // instances appears twice.
            TargetCategories = [.. Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetTargetCategoryIds())?.Select(s => new global::Autodesk.Revit.DB.ElementId(long.Parse(s)))?.Select(x => global::Autodesk.Revit.DB.Category.GetCategory(Doc.Document, x))?? []];

            // Same merge as the targets, built from the exclude element ids and exclude category
            // ids.
            ExcludeElements = Instances.FirstOrDefault()?.Instance.Document.GetElementsFromIds([.. Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetExcludeElementIds())?.Distinct()?.Select(x => global::Valrefen.Revit.ElementInfo.ParseElementId(x)).WhereNotNullValrefen()]);
            ExcludeCategories = [.. Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetExcludeCategoryIds())?.Select(s => new global::Autodesk.Revit.DB.ElementId(long.Parse(s)))?.Select(x => global::Autodesk.Revit.DB.Category.GetCategory(Doc.Document, x))?? []];

            // Mask elements follow the same merge as targets, split into two steps. Mask
            // categories follow the category path used above.
            var maskElementIds = Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetMaskElementIds())?.Distinct();
            var elementIds = maskElementIds.Select(x => global::Valrefen.Revit.ElementInfo.ParseElementId(x)).WhereNotNullValrefen();
            MaskElements = Instances.FirstOrDefault()?.Instance.Document.GetElementsFromIds(elementIds);
            MaskCategories = [.. Instances.SelectMany(x => ((global::Valrefen.Core.CalcPoints.ProjectedDefinition)x.CalcPointsDefinition).Options.GetMaskCategoryIds())?.Select(s => new global::Autodesk.Revit.DB.ElementId(long.Parse(s)))?.Select(x => global::Autodesk.Revit.DB.Category.GetCategory(Doc.Document, x))?? []];

            // Runs after all element and category collections are filled.
            InitializeAccordion();
            InitializeLengthUnits();
            InitializeModeMetric();
        }

        private void InitializeLengthUnits()
        {
            // The region options editor and the three length textboxes all get the same display
            // units.
            CalcPointsRegionOptionsEditor1.LengthUnits = LengthUnits;

            txtPointsSpacing.DisplayUnits = LengthUnits;
            txtWorkplaneOffset.DisplayUnits = LengthUnits;
            txtMaximumProjectionDistance.DisplayUnits = LengthUnits;

        }

        private void InitializeModeMetric()
        {
            // Checks the view button that matches ViewMode; Horticulture maps to the PPFD button.
            // Circadian sets no button here.
            switch (ViewMode)
            {
                case global::Valrefen.Revit.CalculationMode.Default:
                    chkViewDefaultMode.Checked = true;
                    break;
                case global::Valrefen.Revit.CalculationMode.Emergency:
                    chkViewEmergencyMode.Checked = true;
                    break;
                case global::Valrefen.Revit.CalculationMode.Daylighting:
                    chkViewDaylightingMode.Checked = true;
                    break;
                case global::Valrefen.Revit.CalculationMode.Horticulture:
                    chkViewPPFDMode.Checked = true;
                    break;
                case global::Valrefen.Revit.CalculationMode.Circadian:
                    break;
            }

            // Sets the metric editor's check state first, then calls OnViewMetricChanged for the
            // initial metric.
            CalcPointsMetricEditor1.SetViewMetricCheckState(ViewMetric);
            OnViewMetricChanged();
        }

        private void InitializeAccordion()
        {
            // Containers are sized before the default expanded state is applied.
            ResizeAccordionContentContainers();
            SetDefaultAccordionExpandedNodes();
        }

        private void SetDefaultAccordionExpandedNodes()
        {
            // BeginUpdate and EndUpdate group the expansion changes into a single update of the
            // accordion.
            AccordionMain.BeginUpdate();

            // In Single mode only the General group is expanded. Otherwise General, its General
            // subgroup and Statistics are opened, and the other listed groups are collapsed.
            if (AccordionMain.ExpandElementMode == global::DevExpress.XtraBars.Navigation.ExpandElementMode.Single)
            {
                AccordionGeneral.Expanded = true;

            }
            else
            {
                AccordionGeneral.Expanded = true;
                AccordionGeneralGeneral.Expanded = true;
                AccordionGeneralMetrics.Expanded = false;
                AccordionGeneralModes.Expanded = false;
                AccordionTargetElements.Expanded = false;
                AccordionOptions.Expanded = false;
                AccordionTargets.Expanded = false;
                AccordionStatistics.Expanded = true;
            }

            AccordionMain.EndUpdate();
        }

        private void ResizeAccordionContentContainers()
        {
            ResizeAccordionContentContainer(ContentGeneralGeneral);
            ResizeAccordionContentContainer(ContentGeneralMetrics);
            ResizeAccordionContentContainer(ContentGeneralModes);
            ResizeAccordionContentContainer(ContentOptions);
            ResizeAccordionContentContainer(ContentRegionGeometry);
            ResizeAccordionContentContainer(ContentStatistics);

            AccordionMain.Refresh();
        }

        private void ResizeAccordionContentContainer(global::DevExpress.XtraBars.Navigation.AccordionContentContainer contentContainer)
        {
            // Height is the lowest bottom edge among the child controls plus the bottom padding.
            // For example, children at Y=8 with height 20 and at Y=40 with height 23 give 63; with
            // a bottom padding of 5 the height becomes 68. A container with no child controls
            // makes Max throw InvalidOperationException.
            var maxDimensions = contentContainer.Controls.Cast<global::System.Windows.Forms.Control>().Max(c => c.Location.Y + c.Size.Height);
            var totalHeight = maxDimensions + contentContainer.Padding.Bottom;
            contentContainer.Height = totalHeight;
        }

        private void CalcPoints_Load(object sender, global::System.EventArgs e)
        {
            // The viewer is built and drawn on every Load, before any selection result is applied.
            InitializeViewer();
            UpdateViewer();

            // Skipped on the first Load. On later loads it applies whatever the current SelectMode
            // left in the matching Selected fields.
            if (LoadedCount > 0)
            {
                switch (SelectMode)
                {
                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.Region:
                        if (SelectedBoundaryElements is object)
                        {
                            // Regions come from the chosen boundary elements. When that set is
                            // empty, each target element is turned into a boundary through
                            // BoundaryElement.Create(x, true) instead.
                            var regions = global::System.Collections.Immutable.ImmutableArray.ToImmutableArray(SelectedBoundaryElements.Select(b => b.Boundary));
                            if (regions.IsNullOrEmptyValrefen()) regions = [.. TargetElements.Select(x => global::Valrefen.Revit.BoundaryElement.Create(x, true)).Select(x => x.Boundary)];
                            // Replaces the geometry regions in each definition. This call passes a
                            // one-argument lambda with true, true, while the other cases pass a
                            // two-argument lambda with false.
                            UpdateAllDefinitions(d => d.WithSimpleDefinition(d.SimpleDefinition.WithGeometry(d.SimpleDefinition.Geometry.WithRegions(regions))), true, true);
                        }

                        break;

                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimLuminaire:
                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimGrid:
                        // For both luminaire and grid aiming, the chosen parameter is written into
                        // the region options' meter aiming.
                        if (SelectedMeterAimingParameter is object)
                        {
                            UpdateAllDefinitions((d, i) => d.WithSimpleDefinition(d.SimpleDefinition
                                .WithOptions(d.SimpleDefinition.Options
                                    .WithRegionOptions(d.SimpleDefinition.Options.RegionOptions
                                        .WithMeterAiming(d.SimpleDefinition.Options.RegionOptions.MeterAiming
                                            .WithParameter(SelectedMeterAimingParameter))))), false);
                        }

                        break;

                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimLineLuminaire:
                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimLineGrid:
                        // The line and point variants below do the same on LineOptions and
                        // PointOptions respectively.
                        if (SelectedMeterAimingParameter is object)
                        {
                            UpdateAllDefinitions((d, i) => d.WithSimpleDefinition(d.SimpleDefinition
                                .WithOptions(d.SimpleDefinition.Options
                                    .WithLineOptions(d.SimpleDefinition.Options.LineOptions
                                        .WithMeterAiming(d.SimpleDefinition.Options.LineOptions.MeterAiming
                                            .WithParameter(SelectedMeterAimingParameter))))), false);
                        }

                        break;

                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimPointLuminaire:
                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.MeterAimPointGrid:
                        if (SelectedMeterAimingParameter is object)
                        {
                            UpdateAllDefinitions((d, i) => d.WithSimpleDefinition(d.SimpleDefinition
                                .WithOptions(d.SimpleDefinition.Options
                                    .WithPointOptions(d.SimpleDefinition.Options.PointOptions
                                        .WithMeterAiming(d.SimpleDefinition.Options.PointOptions.MeterAiming
                                            .WithParameter(SelectedMeterAimingParameter))))), false);
                        }

                        break;

                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.Origin:
                        if (SelectedBoundaryOrigin is object)
                        {
                            // Writes the chosen origin into the region options.
                            UpdateAllDefinitions((d, i) => d.WithSimpleDefinition(d.SimpleDefinition
                                .WithOptions(d.SimpleDefinition.Options
                                    .WithRegionOptions(d.SimpleDefinition.Options.RegionOptions
                                        .WithOrigin(SelectedBoundaryOrigin)))), false);
                        }

                        break;

                    case global::Valrefen.Revit.CalcPointsForm.SelectionMode.ReferenceCategoryGeometry:
                        // No selection value is applied in this mode; the form is only refreshed.
                        UpdateForm();
                        break;
                }
            }

            // Selection state is cleared on every Load so a later Load does not apply the same
            // result again. SelectedBoundaryOrigin is not cleared here.
            SelectedBoundaryElements = default;
            SelectedMeterAimingParameter = default;
            SelectMode = default;

            // Runs after any selection result is applied. LoadedCount increases last, so it is
            // still 0 for everything done during the first Load.
            HandleAccordionGeometryChanges(true);
            LoadedCount += 1;
        }
    }
}
